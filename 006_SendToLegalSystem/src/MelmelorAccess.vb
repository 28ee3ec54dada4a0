' Wraps database access for either a SQL Server database through SqlClient or a file database
' through OleDb, chosen by the Edition value read from the Startup registry key. ApriConnessione
' rereads that value, has ImpostaConnessione build the matching connection string from the same
' key, and opens one of the two long-lived connections, which ChiudiConnessione closes. Execute
' fills a shared DataSet through an adapter that opens its own connection from a connection
' string. ExecuteNonQuery runs on the already-open connection, so ApriConnessione must come first.
' Both take an optional command text that, when given, replaces the stored SqlCommand and
' OleDbCommand texts.
Imports System.Data.SqlClient
Imports System.Data.OleDb

Public Class MelmelorAccess

    ''' <summary>
    ''' Only one of the two connections is used at a time: Edition 1 selects mySqlConnection, and
    ''' every other value selects myOleDbConnection.
    ''' </summary>
    Friend mySqlConnection As New SqlClient.SqlConnection
    Friend myOleDbConnection As New OleDb.OleDbConnection

    Private myDataset As New DataSet
    ''' <summary>
    ''' Declared as Object, so the Fill and Dispose calls in Execute are late-bound and work for
    ''' either adapter type.
    ''' </summary>
    Private myAdapter As Object = New Object
    Private myDataTable As New DataTable
    Private strRegLegalSystem As String = "HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Forum32"
    Private strSqlCommand As String, strOleDbCommand As String
    Private shEdition As Short
    Private strConnectionString As String
    Private strServer As String, strSecurity As String

    Public Sub New()
        ' A missing registry value yields the default 0, which selects the OleDb path.
        shEdition = My.Computer.Registry.GetValue(strRegLegalSystem & "\Startup", "Edition", 0)
    End Sub

    Public Sub ApriConnessione()
        ' Rereading the edition here lets a registry change take effect on the next open without
        ' creating a new instance.
        shEdition = My.Computer.Registry.GetValue(strRegLegalSystem & "\Startup", "Edition", 0)
        Call ImpostaConnessione()
        Try
            If Edition = 1 Then
                mySqlConnection.Open()
            Else
                myOleDbConnection.Open()
            End If
        Catch ex As Exception
            ' Open failures are shown to the user together with the connection string and are not
            ' rethrown, so callers get no exception when the open fails.
            System.Windows.Forms.MessageBox.Show("Errore durante l'apertura della connessione al database" & vbCrLf & _
                "Messaggio eccezione : " & ex.Message.ToString & vbCrLf & vbCrLf & "ConnectionString : " & strConnectionString, _
                "Errore", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
        End Try
    End Sub
    Public Sub ChiudiConnessione()
        ' Any error on close is swallowed, so closing a connection that was never opened raises
        ' nothing.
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
        Try
            ' These locals shadow the class fields of the same names, so those fields are left
            ' untouched.
            Dim strServer As String, strSecurity As String
            If shEdition = 1 Then
                strServer = My.Computer.Registry.GetValue(strRegLegalSystem & "\Startup", "Server", Nothing)
                strSecurity = My.Computer.Registry.GetValue(strRegLegalSystem & "\Startup", "Security", Nothing)
                ' The Security value is appended right after the catalog name, so it must carry
                ' its own leading semicolon: Server "Data Source=SRV" and Security ";Integrated
                ' Security=True" give Data Source=SRV, then the catalog, then ;Integrated
                ' Security=True.
                mySqlConnection.ConnectionString = strServer & _
                    ";Initial Catalog=Forum32" & strSecurity

                ' strConnectionString keeps a copy for the error message in ApriConnessione and
                ' for the ConnectionString property.
                strConnectionString = mySqlConnection.ConnectionString
            Else
                Dim strDb As String
                strDb = My.Computer.Registry.GetValue(strRegLegalSystem & "\Startup", "PathMDB", Nothing)
                myOleDbConnection.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                    "Data Source=" & strDb & ";" & _
                    "Persist Security Info=False"

                strConnectionString = myOleDbConnection.ConnectionString
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("Errore durante l'impostazione della connessione del database" & vbCrLf & _
                "Messaggio eccezione : " & ex.Message.ToString, "Errore", Windows.Forms.MessageBoxButtons.OK, _
                Windows.Forms.MessageBoxIcon.Information)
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
        Set(value As String)
            strConnectionString = value
            ' ApriConnessione rebuilds strConnectionString from the registry, so on reopen the
            ' value just stored is replaced by the registry-built one.
            If bApriConnessione Then
                Call ChiudiConnessione()
                Call ApriConnessione()
            End If
        End Set
    End Property

    Property SqlCommand() As String
        Get
            Return strSqlCommand
        End Get
        Set(value As String)
            strSqlCommand = value
        End Set
    End Property

    Property OleDbCommand() As String
        Get
            Return strOleDbCommand
        End Get
        Set(value As String)
            strOleDbCommand = value
        End Set
    End Property

    Function Execute(Optional ByVal strCommand As String = Nothing, Optional ByVal strConnection As String = Nothing) As DataTableCollection

        Execute = Nothing
        ' Comparing with Nothing treats an empty string the same way, so both an omitted and an
        ' empty command keep the previously stored command text.
        If strCommand <> Nothing Then
            strOleDbCommand = strCommand
            strSqlCommand = strCommand
        End If
        If shEdition = 1 Then
            If strConnection = Nothing Then
                strConnection = mySqlConnection.ConnectionString
            End If
            ' The adapter gets a connection string rather than the shared connection, so Fill
            ' opens and closes its own connection and Execute works even when ApriConnessione has
            ' not opened one.
            myAdapter = New SqlClient.SqlDataAdapter(strSqlCommand, strConnection)
        Else
            If strConnection = Nothing Then
                strConnection = myOleDbConnection.ConnectionString
            End If
            myAdapter = New OleDb.OleDbDataAdapter(strOleDbCommand, strConnection)
        End If
        'Devo annullare le tabelle 
        myDataset.Clear()
        ' Tables are removed, not just emptied, so the tables Fill creates for this command (one
        ' per result set) are the only ones returned.
        myDataset.Tables.Clear()
        myAdapter.Fill(myDataset)
        myAdapter.Dispose()
        myDataTable.Clear()
        ' The returned collection belongs to the shared DataSet. The next call clears its rows and
        ' tables, so copy anything that has to survive.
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
            If shEdition = 1 Then
                ' Runs on the shared connection, which must already be open; otherwise the call
                ' throws and the method returns False.
                Dim mSQLCmd As New SqlClient.SqlCommand(strSqlCommand, mySqlConnection)
                mSQLCmd.ExecuteNonQuery()
                mSQLCmd.Dispose()
                mSQLCmd = Nothing
            Else
                Dim mOleDbCmd As New OleDb.OleDbCommand(strOleDbCommand, myOleDbConnection)
                mOleDbCmd.ExecuteNonQuery()
                mOleDbCmd.Dispose()
                mOleDbCmd = Nothing
            End If
            ExecuteNonQuery = True
        Catch ex As Exception
            ' The exception is discarded, so callers only see False.
            ExecuteNonQuery = False
        End Try
    End Function

End Class
