' Stand-in for Visual Studio's automation model (the Windows CE part of the VC project engine,
' VCProjectWCEPlatformLibrary): not Visual Studio. A .vcproj Tool named VCCLWCE...CompilerTool gives one of
' these classes, and its platform becomes a VCPlatformWCE; the code tells them apart by class name.
Namespace VCProjectWCEPlatformLibrary

    Public Class VCCLWCEARMCompilerTool
        Inherits VCCLCompilerTool
    End Class

    Public Class VCCLWCEMIPSCompilerTool
        Inherits VCCLCompilerTool
    End Class

    Public Class VCCLWCESHCompilerTool
        Inherits VCCLCompilerTool
    End Class

    Public Class VCCLWCEX86CompilerTool
        Inherits VCCLCompilerTool
    End Class

    Public Class VCPlatformWCE
        Inherits VCPlatform

        Friend Sub New(name As String, settings As Dictionary(Of String, String))
            MyBase.New(name, settings)
        End Sub
    End Class

End Namespace
