' Converts between .NET Image objects and OLE StdPicture objects through AxHost's protected shared
' conversion helpers, which only a derived class can call.
Imports System.Windows.Forms

Public Class ImagetoStdConverter

    Inherits System.Windows.Forms.AxHost

    Sub New()
        ' AxHost's constructor needs a class id string; the shared converters never create an
        ' instance.
        MyBase.New("59EE46BA-677D-4d20-BF10-8D8067CB8B33")

    End Sub

    Public Shared Function ImageToIPicture(ByVal Image As System.Drawing.Image) As stdole.StdPicture

        ImageToIPicture = System.Windows.Forms.AxHost.GetIPictureFromPicture(Image)

    End Function

    Public Shared Function IPictureToImage(ByVal Image As stdole.StdPicture) As System.Drawing.Image

        IPictureToImage = System.Windows.Forms.AxHost.GetPictureFromIPicture(Image)

    End Function

End Class
