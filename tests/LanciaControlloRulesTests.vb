'Le regole su cui LanciaControllo si basa, con controlli aggiunti alla griglia come potrebbe l'host
Public Class LanciaControlloRulesTests
    Inherits CkdbTestBase

    ''' <summary>
    ''' Header written first by every run that finds its control: number padded to five digits, then
    ''' the description.
    ''' </summary>
    Private Const INTESTAZIONE As String = "Esecuzione controllo [09001]: Prova"
    ''' <summary>
    ''' Footer written when a control reports no messages.
    ''' </summary>
    Private Const SUCCESSO As String = "Esecuzione controllo [09001] terminata con successo."

    ''' <summary>
    ''' xUnit creates a new instance for each test, so every test starts with a freshly loaded grid
    ''' and an empty log.
    ''' </summary>
    Public Sub New()
        Apri()
    End Sub

    'Due righe, 3 e 4: le regole 0-5 confrontano il numero di righe, le 6-11 il primo campo (3),
    'ciascuna sul valore uguale, dove si vede se il confronto e' stretto
    <Theory>
    <InlineData("0", "2", True)>
    <InlineData("1", "2", False)>
    <InlineData("2", "2", False)>
    <InlineData("3", "2", False)>
    <InlineData("4", "2", True)>
    <InlineData("5", "2", True)>
    <InlineData("6", "3", True)>
    <InlineData("7", "3", False)>
    <InlineData("8", "3", False)>
    <InlineData("9", "3", False)>
    <InlineData("10", "3", True)>
    <InlineData("11", "3", True)>
    Public Sub Tipolog_ConfrontaRigheOPrimoCampoConValoretest(ByVal strTipoLog As String, ByVal strValoreTest As String, ByVal bSegnala As Boolean)
        ' The query returns two rows, 3 and 4, so the row-count rules compare 2 with 2 and the
        ' first-field rules compare 3 with 3; at equality, rules 0, 4 and 5 (and 6, 10 and 11)
        ' report, while 1, 2 and 3 (and 7, 8 and 9) do not.
        AggiungiControllo(9001, "SELECT 3 AS n UNION ALL SELECT 4", strTipoLog, strValoreTest)
        Assert.True(oCleCkdb.LanciaControllo(9001, False))
        If bSegnala Then
            ' A reporting rule writes one message per row, with |0| taken from each row's first
            ' column, not only the first row.
            Assert.Equal({INTESTAZIONE, "valore 3", "valore 4", "Esecuzione controllo [09001] terminata con i 2 messaggi sopra indicati.", SEPARATORE}, Log())
        Else
            Assert.Equal({INTESTAZIONE, SUCCESSO, SEPARATORE}, Log())
        End If
    End Sub

    <Fact>
    Public Sub Tipolog_SenzaRighe()
        'regole sul numero di righe: il messaggio va nel log com'e'; regole sul primo campo: nulla
        AggiungiControllo(9001, "SELECT ar_codart FROM artico WHERE ar_codart = 'X'", "0", "0")
        AggiungiControllo(9002, "SELECT ar_codart FROM artico WHERE ar_codart = 'X'", "6", "0")
        Assert.True(oCleCkdb.LanciaControllo(9001, False))
        Assert.True(oCleCkdb.LanciaControllo(9002, False))
        ' No rows: rule 0 compares a count of 0 with 0 and writes the message with |0| unresolved,
        ' counted as 1; rule 6 has no first field and ends in success.
        Assert.Equal({INTESTAZIONE, "valore |0|", "Esecuzione controllo [09001] terminata con i 1 messaggi sopra indicati.", SEPARATORE,
                      "Esecuzione controllo [09002]: Prova", "Esecuzione controllo [09002] terminata con successo.", SEPARATORE}, Log())
    End Sub

    <Fact>
    Public Sub MaxRigheLog_LimitaIMessaggi()
        'la regola 0 scrive il limite come condizione d'uscita, le altre come condizione di scrittura
        AggiungiControllo(9001, "SELECT 1 UNION ALL SELECT 2 UNION ALL SELECT 3", "0", "3", "2")
        AggiungiControllo(9002, "SELECT 1 UNION ALL SELECT 2 UNION ALL SELECT 3", "11", "0", "2")
        oCleCkdb.LanciaControllo(9001, False)
        oCleCkdb.LanciaControllo(9002, False)
        ' Three rows with a limit of 2: both rule 0 (3 equals 3) and rule 11 write only the first
        ' two rows, and the footer counts 2.
        Assert.Equal({INTESTAZIONE, "valore 1", "valore 2", "Esecuzione controllo [09001] terminata con i 2 messaggi sopra indicati.", SEPARATORE,
                      "Esecuzione controllo [09002]: Prova", "valore 1", "valore 2", "Esecuzione controllo [09002] terminata con i 2 messaggi sopra indicati.", SEPARATORE}, Log())
    End Sub

    <Fact>
    Public Sub QuerySql_PrevaleSuQuery_EMostraQueryLaScrive()
        AggiungiControllo(9001, "SELECT 'query'", "5", "1", strQuerySql:="SELECT 'querysql'")
        ' True makes the run log the text it executes; that text is querysql, not query, and rule
        ' 5 reports one row at a count of 1.
        oCleCkdb.LanciaControllo(9001, True)
        Assert.Equal({INTESTAZIONE, "Controllo [09001]: Query eseguita:SELECT 'querysql'", "valore querysql",
                      "Esecuzione controllo [09001] terminata con i 1 messaggi sopra indicati.", SEPARATORE}, Log())
    End Sub

    <Fact>
    Public Sub UsciteAnticipate_SenzaSeparatore()
        AggiungiControllo(9001, "SELECT 1", "0", "1", strTipoDb:="2")
        AggiungiControllo(9002, "SELECT 1", "0", "1", strTipoQuery:="2")
        AggiungiControllo(9003, "", "0", "1")
        AggiungiControllo(9004, "SELECT x FROM tabella_assente", "0", "1")
        ' An unknown number logs only "non trovato", with no header.
        Assert.False(oCleCkdb.LanciaControllo(99999, False))
        Assert.False(oCleCkdb.LanciaControllo(9001, False))
        Assert.False(oCleCkdb.LanciaControllo(9002, False))
        Assert.False(oCleCkdb.LanciaControllo(9003, False))
        ' Each early exit returns False and writes neither a footer nor a separator; 9003 has an
        ' empty query, and 9004 fails in SQLite.
        Assert.False(oCleCkdb.LanciaControllo(9004, False))
        Dim strLog() As String = Log()
        Assert.Equal({"Controllo [99999] non trovato",
                      INTESTAZIONE, "Controllo [09001] non eseguibile in quanto riguarda l'archivio procedura ARCPROC",
                      "Esecuzione controllo [09002]: Prova", "Controllo [09002] non eseguibile in quanto la tipologia di controllo non abilitato, sono abilitati solo i controlli QUERY (1)",
                      "Esecuzione controllo [09003]: Prova", "Controllo [09003] non eseguibile in quanto manca il comando SQL",
                      "Esecuzione controllo [09004]: Prova"}, strLog.Take(8))
        Assert.StartsWith("Controllo [09004] errore durante l'eseguzione: ", strLog(8))
        ' The error line carries SQLite's message, which names the missing table.
        Assert.Contains("tabella_assente", strLog(8))
        Assert.Equal(9, strLog.Length)
    End Sub

    <Fact>
    Public Sub Tipolog_SconosciutoEUnErrore()
        AggiungiControllo(9001, "SELECT 1", "12", "1")
        ' Rule 12 is unknown: the run still returns True, counts the error line as one message,
        ' and closes with the separator.
        Assert.True(oCleCkdb.LanciaControllo(9001, False))
        Assert.Equal({INTESTAZIONE, "Controllo [09001] tipo di controllo 12 non gestito",
                      "Esecuzione controllo [09001] terminata con i 1 messaggi sopra indicati.", SEPARATORE}, Log())
    End Sub

End Class
