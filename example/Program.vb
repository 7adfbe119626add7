'La partenza: fa su una console la parte dell'host ERP che carica l'entita' dei controlli di coerenza
'  dotnet run --project example -- <database della ditta> <codice ditta> [numero controllo ...] [/q]
Module Program

    ''' <summary>
    ''' WithEvents lets oCleCkdb_RemoteEvent show the entity's messages on the console and answer
    ''' its yes/no prompts.
    ''' </summary>
    Private WithEvents oCleCkdb As CLE__CKDB

    Function Main(ByVal args() As String) As Integer
        Dim oApp As New CLE__APP
        Dim ds As New DataSet
        Dim bMostraQuery As Boolean = False
        Dim nControlli As Integer = 0

        If args.Length < 2 Then
            Console.WriteLine("Uso: dotnet run --project example -- <database della ditta> <codice ditta> [numero controllo ...] [/q]")
            Return 1
        End If
        oApp.ConnectionString = "Data Source=" & args(0)
        ' The entity appends its log lines to this temporary file, which Main prints and then
        ' deletes.
        oApp.LogFile = IO.Path.GetTempFileName()
        Try
            oCleCkdb = New CLE__CKDB
            oCleCkdb.Init(oApp, Nothing, Nothing, "", False, "", "")
            oCleCkdb.Apri(args(1), ds)

            'spunta nella griglia i controlli indicati
            For Each strArg As String In args.Skip(2)
                If strArg.ToLower = "/q" Then
                    bMostraQuery = True
                Else
                    ' Each argument other than /q counts as a check number and ticks every row
                    ' whose numcheck matches it.
                    nControlli += 1
                    For Each dtrControllo As DataRow In ds.Tables("TABELLA").Rows
                        If NTSCInt(dtrControllo("numcheck")) = NTSCInt(strArg) Then dtrControllo("xx_seleziona") = "S"
                    Next
                End If
            Next
            ' With no check numbers given, the available checks are only listed, and
            ' EseguiControlli still runs.
            If nControlli = 0 Then
                For Each dtrControllo As DataRow In ds.Tables("TABELLA").Rows
                    Console.WriteLine(dtrControllo("xx_descrizione"))
                Next
            End If

            ' EseguiControlli asks for confirmation through a MSG_YESNO event before any query
            ' runs.
            oCleCkdb.EseguiControlli(bMostraQuery)
        Catch ex As NTSException
            Console.WriteLine(ex.Message)
        End Try
        ' The log is printed even after an NTSException, and Main still returns 0.
        Console.Write(IO.File.ReadAllText(oApp.LogFile))
        IO.File.Delete(oApp.LogFile)
        Return 0
    End Function

    Private Sub oCleCkdb_RemoteEvent(ByVal sender As Object, ByVal e As NTSEventArgs) Handles oCleCkdb.RemoteEvent
        ' Event types other than "" and MSG_YESNO, such as GRIAGG, are ignored.
        Select Case e.strEventType
            Case ""
                Console.WriteLine(e.strMessage)
            Case "MSG_YESNO"
                Console.WriteLine(e.strMessage & " (S/N)")
                ' Any reply other than S or Y, including an empty line, answers NO and stops the
                ' run.
                Select Case NTSCStr(Console.ReadLine()).Trim.ToUpper
                    Case "S", "Y"
                        e.RetValue = "YES"
                    Case Else
                        e.RetValue = "NO"
                End Select
        End Select
    End Sub

End Module
