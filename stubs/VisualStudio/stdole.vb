' Stand-in for Visual Studio's OLE automation type library (stdole): not Visual Studio. The served
' stdole package only forwards to Visual Studio's interop assembly, whose EnvDTE types clash with
' this stand-in's, so the one type the code names is declared here.
Namespace stdole
    Public Interface StdPicture
    End Interface
End Namespace
