Imports System.Text

''' <summary>
''' On load, builds a Google Maps query from the shared address, city, state and postal-code values,
''' percent-escaping each, and shows it in the embedded browser, so those values must be set before
''' the form opens.
''' </summary>
Public Class frmGoogle

    Private Sub frmGoogle_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim szTempInd As String = String.Empty
            Dim szTempCity As String = String.Empty
            Dim szTempState As String = String.Empty
            Dim szTempCodCap As String = String.Empty
            Dim builder As StringBuilder = New StringBuilder
            builder.Append("http://maps.google.com/maps?q=")
            ' Each part is added only when not empty and ends with ",+", so missing parts leave no
            ' gap; the postal code comes last, without a separator.
            If szIndirizzo <> String.Empty Then
                ' Street and number are escaped together: "Via Roma" and "5" give
                ' "Via%20Roma%205,+".
                szTempInd = Uri.EscapeDataString(szIndirizzo + " " + szNumCiv)
                builder.Append(szTempInd + ",+")
            End If
            If szCitta <> String.Empty Then
                szTempCity = Uri.EscapeDataString(szCitta)
                builder.Append(szTempCity + ",+")
            End If
            If szState <> String.Empty Then
                szTempState = Uri.EscapeDataString(szState)
                builder.Append(szTempState + ",+")
            End If
            If szCapCode <> String.Empty Then
                szTempCodCap = Uri.EscapeDataString(szCapCode)
                builder.Append(szTempCodCap)
            End If
            ' With no parts at all, the bare "q=" URL is loaded.
            WebBrowser1.Navigate(builder.ToString())
        Catch Ex As Exception
            ' Failures are shown in a message box instead of leaving the Load handler.
            MsgBox(Ex.Message, MsgBoxStyle.OkOnly, "Unable to Retrieve Map")
        End Try
    End Sub
End Class
