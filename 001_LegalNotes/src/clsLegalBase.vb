''' <summary>
''' The settings LegalNotes takes from the suite: the connection string and the user filter.
''' </summary>
Public Class clsLegalBase
    Friend strRegLegalSystem As String = "HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Forum32"

    ''' <summary>
    ''' The SQL Server connection string, built as the other parts build theirs from the Startup
    ''' values: Server, then the Forum32 catalog, then Security, which must begin with ";".
    ''' </summary>
    Public ReadOnly Property StringaConnessione() As String
        Get
            Dim Server, Security As String
            Server = My.Computer.Registry.GetValue(strRegLegalSystem & "\Startup", "Server", Nothing)
            Security = My.Computer.Registry.GetValue(strRegLegalSystem & "\Startup", "Security", Nothing)
            Return Server & ";Initial Catalog=Forum32" & Security
        End Get
    End Property

    ''' <summary>
    ''' The ID_Utente whose alarms alone are shown, or "" for all users. Neither the code nor the
    ''' suite names a source for this filter, so there is none: every user's alarms are shown.
    ''' </summary>
    Public Function FiltroVisualizzazioneAdempimenti(ByVal n As Integer) As String
        Return ""
    End Function
End Class
