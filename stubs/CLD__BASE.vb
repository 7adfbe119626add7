' Stand-in for the ERP host's framework: the base of the data layers. SQLite, through
' Microsoft.Data.Sqlite, stands in for the company's SQL Server database.
Public Class CLD__BASE

    Public oApp As CLE__APP

    Public Overridable Function Init(ByRef App As CLE__APP) As Boolean
        oApp = App
        Return True
    End Function

    'Connessione aperta al database della ditta (oApp.ConnectionString: Data Source=<file>)
    Public Overridable Function ApriConnessione() As System.Data.Common.DbConnection
        Dim dbConn As New Microsoft.Data.Sqlite.SqliteConnection(oApp.ConnectionString)
        dbConn.Open()
        Return dbConn
    End Function

End Class
