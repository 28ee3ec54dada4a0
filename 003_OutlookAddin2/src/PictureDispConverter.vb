''' <summary>
''' Turns an image into the OLE picture that a command bar button takes for Picture and Mask. The
''' conversion is AxHost's protected one, so the class derives from AxHost but is never created.
''' </summary>
Friend Class PictureDispConverter
    Inherits System.Windows.Forms.AxHost

    Private Sub New()
        MyBase.New("{5d0c3c5e-8f63-4c1a-9b55-3f7c2a1e6d40}")
    End Sub

    Public Shared Function ToIPictureDisp(ByVal image As System.Drawing.Image) As stdole.IPictureDisp
        Return CType(GetIPictureDispFromPicture(image), stdole.IPictureDisp)
    End Function
End Class
