Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("QAVSConfig.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property QACAnalyseAll() As String
            Get
                Return ResourceManager.GetString("QACAnalyseAll", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QACPPAnalyseAll() As String
            Get
                Return ResourceManager.GetString("QACPPAnalyseAll", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RichEdit() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RichEdit", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sQCCBLabel() As String
            Get
                Return ResourceManager.GetString("sQCCBLabel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sQCGBox() As String
            Get
                Return ResourceManager.GetString("sQCGBox", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sQPCBLabel() As String
            Get
                Return ResourceManager.GetString("sQPCBLabel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sQPGBox() As String
            Get
                Return ResourceManager.GetString("sQPGBox", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sReadme03() As String
            Get
                Return ResourceManager.GetString("sReadme03", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sReadme05() As String
            Get
                Return ResourceManager.GetString("sReadme05", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sReadme08() As String
            Get
                Return ResourceManager.GetString("sReadme08", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sReadme10() As String
            Get
                Return ResourceManager.GetString("sReadme10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property usrGuide03() As String
            Get
                Return ResourceManager.GetString("usrGuide03", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property usrGuide05() As String
            Get
                Return ResourceManager.GetString("usrGuide05", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property usrGuide08() As String
            Get
                Return ResourceManager.GetString("usrGuide08", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property usrGuide10() As String
            Get
                Return ResourceManager.GetString("usrGuide10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property vsMessage() As String
            Get
                Return ResourceManager.GetString("vsMessage", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
