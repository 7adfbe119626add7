' Stand-in for the ERP host's framework: the base of the business entities, called members only.
' The remoting parameters of Init are not served.
Public Class CLE__BASN

    Public oApp As CLE__APP
    Public ocldBase As CLD__BASE
    Public strNomeDal As String = "BD__BASE"
    Public strDittaCorrente As String
    Public strPrevCelValue As String = ""

    Public Event RemoteEvent(ByVal sender As Object, ByVal e As NTSEventArgs)

    Public Overridable Function Init(ByRef App As CLE__APP, ByRef oScriptEngine As INT__SCRIPT, _
     ByRef oCleLbmenu As Object, ByVal strTabella As String, ByVal bRemoting As Boolean, _
     ByVal strRemoteServer As String, ByVal strRemotePort As String) As Boolean
        Dim tEntita As Type = Me.GetType()
        Dim tDal As Type = Nothing

        oApp = App
        'il DAL BD__XXXX e' la classe CLD__XXXX dell'assembly dell'entita' (o di quella da cui deriva)
        Do While tDal Is Nothing AndAlso tEntita IsNot Nothing
            tDal = tEntita.Assembly.GetType("SytaVan.CLD__" & strNomeDal.Substring(4))
            tEntita = tEntita.BaseType
        Loop
        If tDal Is Nothing Then tDal = GetType(CLD__BASE)
        ocldBase = CType(Activator.CreateInstance(tDal), CLD__BASE)
        Return True
    End Function

    Public Sub ThrowRemoteEvent(ByVal e As NTSEventArgs)
        RaiseEvent RemoteEvent(Me, e)
    End Sub

    'Accoda la riga al file di log dell'applicazione
    Public Sub LogWrite(ByVal strText As String, ByVal bOpzione As Boolean)
        IO.File.AppendAllText(oApp.LogFile, strText & Environment.NewLine)
    End Sub

    'Rifiuta un testo piu' lungo della lunghezza massima della colonna, dove impostata
    Public Overridable Function CheckCellaShort(ByVal e As DataColumnChangeEventArgs, ByRef strMsg As String) As Boolean
        If e.Column.MaxLength > -1 AndAlso NTSCStr(e.ProposedValue).Length > e.Column.MaxLength Then
            strMsg = "Il valore di " & e.Column.ColumnName & " supera la lunghezza massima di " & e.Column.MaxLength & " caratteri."
            Return False
        End If
        Return True
    End Function

    'L'entita' e' chiamata direttamente: i suoi errori arrivano al chiamante come NTSException
    Public Function GestErrorCallThrow() As Boolean
        Return True
    End Function

End Class
