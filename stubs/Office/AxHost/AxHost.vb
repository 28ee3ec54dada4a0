' Stand-in for System.Windows.Forms.AxHost, compiled into the add-in as source (a type declared in
' source takes the place of the referenced one): Mono's AxHost.GetIPictureDispFromPicture throws
' "COM/ActiveX support is not implemented". Only the picture conversion that the add-in's
' PictureDispConverter calls; the picture object comes from the Office stand-in.

Namespace Global.System.Windows.Forms

    Friend MustInherit Class AxHost
        Inherits Control

        Protected Sub New(ByVal clsid As String)
        End Sub

        Protected Shared Function GetIPictureDispFromPicture(ByVal image As Drawing.Image) As Object
            Return New Global.Microsoft.Office.Core.ImagePicture(image)
        End Function
    End Class

End Namespace
