' Stand-in for the ERP host's framework: the common conversions and the error handling that the
' entity calls, nothing more.
Public Module CLN__STD

    'Testo del valore: "" per Nothing o DBNull
    Public Function NTSCStr(ByVal oValore As Object) As String
        If oValore Is Nothing OrElse IsDBNull(oValore) Then Return ""
        Return oValore.ToString
    End Function

    'Numero intero del valore: 0 per vuoto, DBNull o testo non numerico
    Public Function NTSCInt(ByVal oValore As Object) As Integer
        If oValore Is Nothing OrElse IsDBNull(oValore) OrElse Not IsNumeric(oValore) Then Return 0
        Return CInt(Fix(CDbl(oValore)))
    End Function

    'Restituisce il messaggio dell'errore (con strInfo in coda) e, se richiesto, lo scrive nel file di log
    Public Function GestError(ByVal ex As Exception, ByVal oObj As Object, ByVal strNote As String, _
     ByVal strInfo As String, ByVal strLogFile As String, ByVal bLog As Boolean) As String
        Dim strMsg As String = ex.Message
        If NTSCStr(strInfo) <> "" Then strMsg = strMsg & " " & strInfo
        If bLog AndAlso NTSCStr(strLogFile) <> "" Then
            IO.File.AppendAllText(strLogFile, strMsg & Environment.NewLine)
        End If
        Return strMsg
    End Function

    Public Function ValoriUguali(ByVal str1 As String, ByVal str2 As String) As Boolean
        Return String.Equals(str1, str2)
    End Function

End Module
