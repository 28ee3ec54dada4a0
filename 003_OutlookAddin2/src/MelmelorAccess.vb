' Wraps database access for an edition read from the registry: when the Startup value Edition is 1
' it uses a SQL Server connection, otherwise a Jet OLE DB connection to an .mdb file.
' ApriConnessione must run first, since it loads the edition and, through ImpostaConnessione,
' builds the connection string from the same registry key before opening. Execute fills the
' class's single DataSet through a fresh adapter built from the connection string, while
' ExecuteNonQuery runs on the open shared connection. SqlCommand and OleDbCommand hold the last
' command text, which both Execute methods reuse when called without text.
Imports System.Windows.Forms

Public Class MelmelorAccess

    ''' <summary>
    ''' Friend so module code can run its own commands on this SQL Server connection; only one of
    ''' the two connections gets a connection string, depending on Edition.
    ''' </summary>
    Friend mySqlConnection As New SqlClient.SqlConnection
    Friend myOleDbConnection As New OleDb.OleDbConnection
    ''' <summary>
    ''' Shared by every Execute call: the tables of one call live here until the next call clears
    ''' their rows.
    ''' </summary>
    Dim myDataset As New DataSet
    ''' <summary>
    ''' Declared Object so it can hold either adapter type; Fill and Dispose on it are resolved
    ''' late, at run time.
    ''' </summary>
    Dim myAdapter As New Object
    Dim myDataTable As New DataTable
    ''' <summary>
    ''' Registry key whose Startup subkey holds the Edition, Server, Security and PathMDB values.
    ''' </summary>
    Dim strRegLegalSystem As String = "HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Forum32"
    
    Dim strSqlCommand As String
    Dim strOleDbCommand As String

    Dim shEdition As Short
    Dim strConnectionString As String
    Dim strServer As String
    Dim strSecurity As String

    Sub ApriConnessione()

        ' A missing value gives 0, which selects the OLE DB branch everywhere Edition is tested.
        shEdition = My.Computer.Registry.GetValue(strRegLegalSystem & "\Startup", "Edition", 0)

        ImpostaConnessione()

        Try

            If Edition = 1 Then
                mySqlConnection.Open()
            Else
                myOleDbConnection.Open()
            End If

        Catch ex As Exception
            ' Open failures are shown and swallowed, so callers go on with a closed connection;
            ' later ExecuteNonQuery calls then return False.
            MessageBox.Show( _
                    "Errore durante l'apertura della connessione al database" & ControlChars.NewLine & _
                    "Messaggio eccezione : " & ex.Message & ControlChars.NewLine & ControlChars.NewLine & _
                    "ConnectionString : " & strConnectionString, _
                    "Errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    Sub ChiudiConnessione()

        ' Close errors are ignored, and closing an already closed connection does nothing, so this
        ' can run before a reopen.
        Try

            If Edition = 1 Then
                mySqlConnection.Close()
            Else
                myOleDbConnection.Close()
            End If

        Catch ex As Exception

        End Try

    End Sub
    Private Sub ImpostaConnessione()

        Dim strServer As String
        Dim strSecurity As String
        Dim strPath As String

        Try

            If shEdition = 1 Then

                strServer = My.Computer.Registry.GetValue(strRegLegalSystem & "\Startup", "Server", Nothing)
                strSecurity = My.Computer.Registry.GetValue(strRegLegalSystem & "\Startup", "Security", Nothing)
                ' The Server value supplies the leading part of the string and Security is
                ' appended directly, so Security needs its own leading semicolon to form a
                ' separate keyword.
                mySqlConnection.ConnectionString = strServer & ";Initial Catalog=Forum32" & strSecurity
                strConnectionString = mySqlConnection.ConnectionString

            Else

                strPath = My.Computer.Registry.GetValue(strRegLegalSystem & "\Startup", "PathMDB", Nothing)
                ' PathMDB must be the full path of the .mdb file; it is inserted as it stands.
                myOleDbConnection.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPath & ";Persist Security Info=False"
                strConnectionString = myOleDbConnection.ConnectionString

            End If

        Catch ex As Exception

            MessageBox.Show( _
                    "Errore durante l'impostazione della connessione del database" & ControlChars.NewLine & _
                    "Messaggio eccezione : " & ex.Message, _
                    "Errore", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End Try

    End Sub
    ReadOnly Property Edition() As Short
        Get
            Return shEdition
        End Get
    End Property
    Property ConnectionString(Optional ByVal bApriConnessione As Boolean = False) As String
        Get
            Return strConnectionString
        End Get
        Set(ByVal Value As String)

            ' With True as the argument the connection is closed and reopened, and ApriConnessione
            ' then rebuilds the connection string from the registry.
            strConnectionString = Value
            If bApriConnessione = True Then
                ChiudiConnessione()
                ApriConnessione()
            End If

        End Set
    End Property
    Property SqlCommand() As String
        Get
            Return strSqlCommand
        End Get
        Set(ByVal Value As String)
            strSqlCommand = Value
        End Set
    End Property
    Property OleDbCommand() As String
        Get
            Return strOleDbCommand
        End Get
        Set(ByVal Value As String)
            strOleDbCommand = Value
        End Set
    End Property

    Function Execute(Optional ByVal strCommand As String = Nothing) As DataTableCollection

        Execute = Nothing

        ' Comparing with Nothing treats an empty string the same way, so both Nothing and "" keep
        ' the previously stored command text.
        If strCommand <> Nothing Then
            strOleDbCommand = strCommand
            strSqlCommand = strCommand
        End If

        If shEdition = 1 Then
            ' The adapter gets the connection string, not the open connection, so it uses a
            ' connection of its own that Fill opens and closes.
            myAdapter = New System.Data.SqlClient.SqlDataAdapter(strSqlCommand, mySqlConnection.ConnectionString)
        Else
            myAdapter = New System.Data.OleDb.OleDbDataAdapter(strOleDbCommand, myOleDbConnection.ConnectionString)
        End If

        ' Clear removes rows but keeps the tables, so the collection returned by the previous call
        ' is emptied now; callers must read it before calling Execute again.
        myDataset.Clear()
        myAdapter.Fill(myDataset)
        myAdapter.Dispose()
        myDataTable.Clear()
        ' The returned collection is the shared DataSet's Tables, not a copy.
        Execute = myDataset.Tables

        myDataset.Dispose()
        myAdapter = Nothing
        myDataTable.Dispose()
        strCommand = Nothing

    End Function
    Function ExecuteNonQuery(Optional ByVal strCommand As String = Nothing) As Boolean

        ExecuteNonQuery = False

        If strCommand <> Nothing Then
            strOleDbCommand = strCommand
            strSqlCommand = strCommand
        End If

        Try

            ' Runs on the shared connection, so ApriConnessione must have opened it; any failure,
            ' including a closed connection or a SQL error, is swallowed and reported only as
            ' False.
            If shEdition = 1 Then

                Dim myCommand As System.Data.SqlClient.SqlCommand
                myCommand = New System.Data.SqlClient.SqlCommand(strSqlCommand, Me.mySqlConnection)
                myCommand.ExecuteNonQuery()

                myCommand.Dispose()
                myCommand = Nothing

            Else

                Dim myCommand As System.Data.OleDb.OleDbCommand
                myCommand = New System.Data.OleDb.OleDbCommand(strOleDbCommand, Me.myOleDbConnection)
                myCommand.ExecuteNonQuery()

                myCommand.Dispose()
                myCommand = Nothing

            End If

            ExecuteNonQuery = True

        Catch ex As Exception

            ExecuteNonQuery = False

        End Try

    End Function

End Class
