Imports Microsoft.VisualStudio.Shell.Interop
Imports Microsoft.VisualStudio.Shell

#Region "Types"


#End Region
