' Stand-in for the ERP host's framework: the exception that carries an entity's error to the host.
Public Class NTSException
    Inherits Exception

    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub
End Class
