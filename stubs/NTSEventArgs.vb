' Stand-in for the ERP host's framework: a remote event raised by an entity for the host to answer.
Public Class NTSEventArgs
    Inherits EventArgs

    Public ReadOnly strEventType As String
    Public ReadOnly strMessage As String
    'Risposta dell'host, "YES" o "NO" a MSG_YESNO
    Public RetValue As String = ""

    Public Sub New(ByVal strEventType As String, ByVal strMessage As String)
        Me.strEventType = strEventType
        Me.strMessage = strMessage
    End Sub
End Class
