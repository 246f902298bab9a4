' Stand-in for Visual Studio's automation model (EnvDTE): not Visual Studio; plain .NET classes.
Namespace EnvDTE
    Public Interface Solution
    End Interface
End Namespace
