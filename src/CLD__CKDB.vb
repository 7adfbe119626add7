Option Strict Off
Option Explicit On

'DAL dell'entita' (BD__CKDB): esegue sul database della ditta le query dei controlli
Public Class CLD__CKDB
    Inherits CLD__BASE

    'Esegue strQuery cosi' com'e' e ne restituisce le righe nella tabella QUERY di un nuovo dataset,
    'con le colonne nell'ordine della SELECT; in caso di errore strError ne riceve il messaggio
    Public Overridable Function EseguiQuery(ByVal strQuery As String, ByRef dtsQuery As DataSet, ByRef strError As String) As Boolean
        Dim dtQuery As DataTable
        Dim oValori() As Object
        Dim strNome As String
        Try
            dtsQuery = New DataSet
            dtQuery = dtsQuery.Tables.Add("QUERY")
            Using dbConn As System.Data.Common.DbConnection = ApriConnessione()
                Using dbCmd As System.Data.Common.DbCommand = dbConn.CreateCommand()
                    dbCmd.CommandText = strQuery
                    Using dbReader As System.Data.Common.DbDataReader = dbCmd.ExecuteReader()
                        For i As Integer = 0 To dbReader.FieldCount - 1
                            'la stessa colonna presa da due tabelle prende l'indice in coda al nome
                            strNome = dbReader.GetName(i)
                            If dtQuery.Columns.Contains(strNome) Then strNome = strNome & i
                            dtQuery.Columns.Add(strNome, GetType(Object))
                        Next
                        ReDim oValori(dbReader.FieldCount - 1)
                        Do While dbReader.Read()
                            dbReader.GetValues(oValori)
                            dtQuery.Rows.Add(oValori)
                        Loop
                    End Using
                End Using
            End Using
            Return True
        Catch ex As Exception
            strError = ex.Message
            Return False
        End Try
    End Function

End Class
