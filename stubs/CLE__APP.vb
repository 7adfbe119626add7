' Stand-in for the ERP host's framework: the application object that the host hands to the entity.
Public Class CLE__APP

    Public InfoError As String = ""
    Public ErrorLogFile As String = ""
    'Impostati dall'host: file dove LogWrite accoda le righe e database della ditta
    Public LogFile As String = ""
    Public ConnectionString As String = ""

    'Nessuna tabella di traduzione: il testo resta quello dato
    Public Function Tr(ByVal oObj As Object, ByVal nId As Long, ByVal strText As String) As String
        Return strText
    End Function

End Class
