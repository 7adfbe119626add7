'Base delle classi di test: un database della ditta da stubs/company.sql in un file SQLite temporaneo,
'un'applicazione che lo indica con un file di log temporaneo, e l'entita' guidata come fa l'host
Public MustInherit Class CkdbTestBase
    Implements IDisposable

    ''' <summary>
    ''' Line the tests expect at the end of each control run that finishes; the early exits in
    ''' UsciteAnticipate_SenzaSeparatore end without it.
    ''' </summary>
    Protected Const SEPARATORE As String = "--------------------------------------------------------------------"
    Protected ReadOnly oApp As New CLE__APP
    Protected ReadOnly ds As New DataSet
    Protected ReadOnly oEventi As New List(Of NTSEventArgs)
    ''' <summary>
    ''' Answer given to every MSG_YESNO event: "YES" by default so that EseguiControlli goes ahead,
    ''' and a test sets "NO" to refuse.
    ''' </summary>
    Protected strRisposta As String = "YES"
    ''' <summary>
    ''' WithEvents ties oCleCkdb_RemoteEvent to whichever entity is assigned here, whether by Apri
    ''' or directly by a test.
    ''' </summary>
    Protected WithEvents oCleCkdb As CLE__CKDB
    ''' <summary>
    ''' GetTempFileName creates an empty file, which SQLite opens as a new database; Dispose deletes
    ''' it.
    ''' </summary>
    Private ReadOnly strDb As String = IO.Path.GetTempFileName()

    Protected Sub New()
        ' The whole company.sql script runs as one command text, which Microsoft.Data.Sqlite
        ' executes statement by statement.
        Using dbConn As New Microsoft.Data.Sqlite.SqliteConnection("Data Source=" & strDb)
            dbConn.Open()
            Using dbCmd = dbConn.CreateCommand()
                dbCmd.CommandText = IO.File.ReadAllText(IO.Path.Combine(AppContext.BaseDirectory, "company.sql"))
                dbCmd.ExecuteNonQuery()
            End Using
        End Using
        oApp.ConnectionString = "Data Source=" & strDb
        ' A fresh, empty log file, so Log() returns only the lines the entity wrote during this
        ' test.
        oApp.LogFile = IO.Path.GetTempFileName()
    End Sub

    ''' <summary>
    ''' An entity passed in, such as CLE__CKDBHook, goes through the same Init-then-Apri steps as
    ''' the default one; Init must come first because it sets oApp and creates the DAL.
    ''' </summary>
    Protected Sub Apri(Optional ByVal oEntita As CLE__CKDB = Nothing)
        oCleCkdb = If(oEntita, New CLE__CKDB)
        oCleCkdb.Init(oApp, Nothing, Nothing, "", False, "", "")
        oCleCkdb.Apri("DEMO", ds)
    End Sub

    Protected Sub Spunta(ByVal nCheck As Integer)
        ' The filter compares numcheck as text, so 8 gives "numcheck = '8'"; an unknown number
        ' leaves Select empty and (0) throws; the value is set on the row, so the entity sees it
        ' as a grid edit.
        ds.Tables("TABELLA").Select("numcheck = '" & nCheck & "'")(0)("xx_seleziona") = "S"
    End Sub

    'Un controllo aggiunto alla griglia, con messaggio "valore |0|"
    Protected Sub AggiungiControllo(ByVal nCheck As Integer, ByVal strQuery As String, ByVal strTipoLog As String, ByVal strValoreTest As String, _
     Optional ByVal strMaxRighe As String = "0", Optional ByVal strQuerySql As String = "", _
     Optional ByVal strTipoDb As String = "1", Optional ByVal strTipoQuery As String = "1")
        ' Values are positional and must follow TABELLA's column order; "Prova" is the description
        ' shown in the log header, and "N" leaves the control unticked.
        ds.Tables("TABELLA").Rows.Add("MG", "artico", "Prova", strTipoDb, "1", strQuery, strQuerySql, strTipoQuery, "0", _
         strTipoLog, strValoreTest, strMaxRighe, "valore |0|", nCheck.ToString, "N", "")
    End Sub

    Protected Function Log() As String()
        Return IO.File.ReadAllLines(oApp.LogFile)
    End Function

    ''' <summary>
    ''' Every event is recorded in arrival order; only MSG_YESNO gets an answer.
    ''' </summary>
    Private Sub oCleCkdb_RemoteEvent(ByVal sender As Object, ByVal e As NTSEventArgs) Handles oCleCkdb.RemoteEvent
        oEventi.Add(e)
        If e.strEventType = "MSG_YESNO" Then e.RetValue = strRisposta
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Pooled connections can keep the database file open, and Delete may fail on a file that
        ' is still open.
        Microsoft.Data.Sqlite.SqliteConnection.ClearAllPools()
        IO.File.Delete(strDb)
        IO.File.Delete(oApp.LogFile)
    End Sub

End Class
