Option Strict On
Option Explicit On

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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ProjectConverter.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property envdte05() As String
            Get
                Return ResourceManager.GetString("envdte05", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property envdte08() As String
            Get
                Return ResourceManager.GetString("envdte08", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property envdte10() As String
            Get
                Return ResourceManager.GetString("envdte10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property prjVS05Name() As String
            Get
                Return ResourceManager.GetString("prjVS05Name", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property prjVS08Name() As String
            Get
                Return ResourceManager.GetString("prjVS08Name", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property prjVS10Name() As String
            Get
                Return ResourceManager.GetString("prjVS10Name", resourceCulture)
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

        Friend ReadOnly Property vcproj05() As String
            Get
                Return ResourceManager.GetString("vcproj05", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property vcproj08() As String
            Get
                Return ResourceManager.GetString("vcproj08", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property vcproj10() As String
            Get
                Return ResourceManager.GetString("vcproj10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ver05() As String
            Get
                Return ResourceManager.GetString("ver05", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ver08() As String
            Get
                Return ResourceManager.GetString("ver08", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ver10() As String
            Get
                Return ResourceManager.GetString("ver10", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
