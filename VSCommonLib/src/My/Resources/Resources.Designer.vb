Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("VSCommonLib.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property AddinInitFile() As String
            Get
                Return ResourceManager.GetString("AddinInitFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property addOpt() As String
            Get
                Return ResourceManager.GetString("addOpt", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property arm05fi() As String
            Get
                Return ResourceManager.GetString("arm05fi", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property arm08fi() As String
            Get
                Return ResourceManager.GetString("arm08fi", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property arm10fi() As String
            Get
                Return ResourceManager.GetString("arm10fi", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property armQC05cmp() As String
            Get
                Return ResourceManager.GetString("armQC05cmp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property armQC08cmp() As String
            Get
                Return ResourceManager.GetString("armQC08cmp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property armQC10cmp() As String
            Get
                Return ResourceManager.GetString("armQC10cmp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property armQP05cmp() As String
            Get
                Return ResourceManager.GetString("armQP05cmp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property armQP08cmp() As String
            Get
                Return ResourceManager.GetString("armQP08cmp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property armQP10cmp() As String
            Get
                Return ResourceManager.GetString("armQP10cmp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConfigDialogFile() As String
            Get
                Return ResourceManager.GetString("ConfigDialogFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property licenceTool() As String
            Get
                Return ResourceManager.GetString("licenceTool", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property prjConv03() As String
            Get
                Return ResourceManager.GetString("prjConv03", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property prjConv05() As String
            Get
                Return ResourceManager.GetString("prjConv05", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property prjConv08() As String
            Get
                Return ResourceManager.GetString("prjConv08", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property prjConv10() As String
            Get
                Return ResourceManager.GetString("prjConv10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property prodName03() As String
            Get
                Return ResourceManager.GetString("prodName03", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property prodName05() As String
            Get
                Return ResourceManager.GetString("prodName05", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property prodName08() As String
            Get
                Return ResourceManager.GetString("prodName08", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property prodName10() As String
            Get
                Return ResourceManager.GetString("prodName10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QAC64KEY() As String
            Get
                Return ResourceManager.GetString("QAC64KEY", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property qacConfTxt03() As String
            Get
                Return ResourceManager.GetString("qacConfTxt03", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property qacConfTxt05() As String
            Get
                Return ResourceManager.GetString("qacConfTxt05", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property qacConfTxt08() As String
            Get
                Return ResourceManager.GetString("qacConfTxt08", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property qacConfTxt10() As String
            Get
                Return ResourceManager.GetString("qacConfTxt10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property qacfg() As String
            Get
                Return ResourceManager.GetString("qacfg", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property qacFormat() As String
            Get
                Return ResourceManager.GetString("qacFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QACKEY() As String
            Get
                Return ResourceManager.GetString("QACKEY", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QACPP64KEY() As String
            Get
                Return ResourceManager.GetString("QACPP64KEY", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property qacppConfTxt03() As String
            Get
                Return ResourceManager.GetString("qacppConfTxt03", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property qacppConfTxt05() As String
            Get
                Return ResourceManager.GetString("qacppConfTxt05", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property qacppConfTxt08() As String
            Get
                Return ResourceManager.GetString("qacppConfTxt08", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property qacppConfTxt10() As String
            Get
                Return ResourceManager.GetString("qacppConfTxt10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property qacppFormat() As String
            Get
                Return ResourceManager.GetString("qacppFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QACPPKEY() As String
            Get
                Return ResourceManager.GetString("QACPPKEY", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property qacppsrc() As String
            Get
                Return ResourceManager.GetString("qacppsrc", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property qacsrc() As String
            Get
                Return ResourceManager.GetString("qacsrc", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property qadefanl() As String
            Get
                Return ResourceManager.GetString("qadefanl", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property qadefcmp() As String
            Get
                Return ResourceManager.GetString("qadefcmp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property qadefmsg() As String
            Get
                Return ResourceManager.GetString("qadefmsg", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property qaps() As String
            Get
                Return ResourceManager.GetString("qaps", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property qcmin() As String
            Get
                Return ResourceManager.GetString("qcmin", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property qmax() As String
            Get
                Return ResourceManager.GetString("qmax", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property qp05min() As String
            Get
                Return ResourceManager.GetString("qp05min", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property qp08min() As String
            Get
                Return ResourceManager.GetString("qp08min", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property qp10min() As String
            Get
                Return ResourceManager.GetString("qp10min", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMsg03() As String
            Get
                Return ResourceManager.GetString("sMsg03", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMsg05() As String
            Get
                Return ResourceManager.GetString("sMsg05", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMsg08() As String
            Get
                Return ResourceManager.GetString("sMsg08", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMsg10() As String
            Get
                Return ResourceManager.GetString("sMsg10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property textFileListToLong() As String
            Get
                Return ResourceManager.GetString("textFileListToLong", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property vcprojengine05() As String
            Get
                Return ResourceManager.GetString("vcprojengine05", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property vcprojengine08() As String
            Get
                Return ResourceManager.GetString("vcprojengine08", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property vcprojengine10() As String
            Get
                Return ResourceManager.GetString("vcprojengine10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property vs10() As String
            Get
                Return ResourceManager.GetString("vs10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property win32QC05cmp() As String
            Get
                Return ResourceManager.GetString("win32QC05cmp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property win32QC08cmp() As String
            Get
                Return ResourceManager.GetString("win32QC08cmp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property win32QC10_81cmp() As String
            Get
                Return ResourceManager.GetString("win32QC10_81cmp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property win32QC10cmp() As String
            Get
                Return ResourceManager.GetString("win32QC10cmp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property win32QP05cmp() As String
            Get
                Return ResourceManager.GetString("win32QP05cmp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property win32QP08cmp() As String
            Get
                Return ResourceManager.GetString("win32QP08cmp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property win32QP10cmp() As String
            Get
                Return ResourceManager.GetString("win32QP10cmp", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
