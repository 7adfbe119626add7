'Un test per ogni lavoro dell'entita', guidata come fa l'host
Public Class CkdbTests
    Inherits CkdbTestBase

    <Fact>
    Public Sub Init_CreaIlDalDeiControlliEGliPassaLApp()
        oCleCkdb = New CLE__CKDB
        Assert.True(oCleCkdb.Init(oApp, Nothing, Nothing, "", False, "", ""))
        ' "BD__CKDB".Substring(4) gives "CKDB", so CLE__BASN.Init searches for SytaVan.CLD__CKDB
        ' from the entity's type upward; the next assert expects that class rather than the
        ' CLD__BASE fallback.
        Assert.Equal("BD__CKDB", oCleCkdb.strNomeDal)
        Assert.IsType(Of CLD__CKDB)(oCleCkdb.ocldBase)
        ' The entity's own field and the base field must be one object, so DAL calls through
        ' either reach the same instance.
        Assert.Same(oCleCkdb.ocldBase, oCleCkdb.oCldCkdb)
        Assert.Same(oApp, oCleCkdb.oCldCkdb.oApp)
    End Sub

    <Fact>
    Public Sub Apri_CaricaIControlliSenzaSpunta()
        Apri()
        Dim dt As DataTable = ds.Tables("TABELLA")
        ' The demo script yields this many controls, and descriptions are prefixed with the number
        ' padded to five digits.
        Assert.Equal(141, dt.Rows.Count)
        Assert.All(dt.Rows.Cast(Of DataRow), Sub(dtr) Assert.Equal("N", NTSCStr(dtr("xx_seleziona"))))
        Assert.Equal("[00008] Articoli: presenza di fasi articoli su articoli NON a fase.", NTSCStr(dt.Select("numcheck = '8'")(0)("xx_descrizione")))
        ' Loading the grid must not count as a user change.
        Assert.False(oCleCkdb.bHasChanges)
    End Sub

    <Fact>
    Public Sub Spunta_SegnaLaModificaEAvvisaLaGriglia()
        Apri()
        Spunta(8)
        Assert.True(oCleCkdb.bHasChanges)
        ' Ticking raises exactly one GRIAGG event, with the table and column joined by "§".
        Assert.Equal("GRIAGG", oEventi.Single.strEventType)
        Assert.Equal("TABELLA§xx_seleziona", oEventi.Single.strMessage)

        'lo stesso valore non cambia nulla
        oCleCkdb.bHasChanges = False
        ' Writing the value the cell already holds must raise no change flag, no event, and leave
        ' strPrevCelValue empty.
        Spunta(8)
        Assert.False(oCleCkdb.bHasChanges)
        Assert.Single(oEventi)
        Assert.Equal("", oCleCkdb.strPrevCelValue)
    End Sub

    <Fact>
    Public Sub Spunta_RifiutaIlValoreCheCheckCellaShortRifiuta()
        Apri()
        Dim dtr As DataRow = ds.Tables("TABELLA").Rows(0)
        ds.Tables("TABELLA").Columns("xx_seleziona").MaxLength = 1
        ' With MaxLength 1, "SI" is 2 characters long, so CheckCellaShort fails; the NTSException
        ' comes out of the assignment itself, and the cell keeps "N".
        Assert.Throws(Of NTSException)(Sub() dtr("xx_seleziona") = "SI")
        Assert.Equal("N", NTSCStr(dtr("xx_seleziona")))
        Assert.False(oCleCkdb.bHasChanges)
        Assert.Empty(oEventi)
    End Sub

    <Fact>
    Public Sub Spunta_ChiamaGliHookDellEntitaDerivata()
        Dim oHook As New CLE__CKDBHook
        Apri(oHook)
        Spunta(8)
        ' Before sees the old value N and the proposed S; After runs next and sees the stored S.
        Assert.Equal("Before N>S;After S;", oHook.strChiamate)
    End Sub

    <Fact>
    Public Sub EseguiControlli_SenzaSpuntaOSenzaConfermaNonEsegueNulla()
        Apri()
        ' With nothing ticked, EseguiControlli returns False after a single message event and asks
        ' no question.
        Assert.False(oCleCkdb.EseguiControlli(False))
        Assert.Equal("Nessun controllo selezionato.", oEventi.Single.strMessage)

        Spunta(8)
        strRisposta = "NO"
        Assert.False(oCleCkdb.EseguiControlli(False))
        Assert.Equal("MSG_YESNO", oEventi.Last.strEventType)
        ' Refusing the question leaves the log empty, so no control ran.
        Assert.Empty(Log())
    End Sub

    <Fact>
    Public Sub EseguiControlli_EsegueISpuntatiInOrdineDiTabella()
        Apri()
        ' Ticked as 15 then 8, but the log shows 8 first: the run follows the order of the table
        ' rows, not the order of ticking.
        Spunta(15)
        Spunta(8)
        Assert.True(oCleCkdb.EseguiControlli(False))
        Assert.Equal("Procedere con i controlli di coerenza selezionati?", oEventi.Last.strMessage)
        Assert.Equal({"Esecuzione controllo [00008]: Articoli: presenza di fasi articoli su articoli NON a fase.",
                      "Esecuzione controllo [00015]: Articoli: presenza di articoli a fase con ultima fase a zero"},
                     Log().Where(Function(s) s.Contains("]: ")))
    End Sub

    <Fact>
    Public Sub LanciaControllo_ScriveNelLogLeAnomalieTrovate()
        Apri()
        ' On the demo data, control 8 finds two phases for article A1; the footer counts those 2
        ' lines.
        Assert.True(oCleCkdb.LanciaControllo(8, False))
        Assert.Equal({"Esecuzione controllo [00008]: Articoli: presenza di fasi articoli su articoli NON a fase.",
                      "Presenza di fase 1 su articolo A1 NON gestito a fasi.",
                      "Presenza di fase 2 su articolo A1 NON gestito a fasi.",
                      "Esecuzione controllo [00008] terminata con i 2 messaggi sopra indicati.",
                      SEPARATORE}, Log())
    End Sub

    <Fact>
    Public Sub ResolveMsg_SostituisceISegnapostoConLaRiga()
        Dim dt As New DataTable
        dt.Columns.Add("codart")
        dt.Columns.Add("quant")
        oCleCkdb = New CLE__CKDB
        ' |0| takes A1, |1| takes the DBNull as empty text (hence the double space), and |2| has
        ' no column, so it stays literal.
        Assert.Equal("Art A1 qty  |2|", oCleCkdb.ResolveMsg("Art |0| qty |1| |2|", dt.Rows.Add("A1", DBNull.Value)))
    End Sub

End Class

'Entita' derivata come quelle dell'host, con gli hook pubblici della colonna xx_seleziona
Public Class CLE__CKDBHook
    Inherits CLE__CKDB

    Public strChiamate As String = ""

    ''' <summary>
    ''' Records the current cell value and the proposed one, so the test can check both the call
    ''' order and what each hook sees.
    ''' </summary>
    Public Sub BeforeColUpdate_xx_seleziona(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        strChiamate &= "Before " & NTSCStr(e.Row(e.Column)) & ">" & NTSCStr(e.ProposedValue) & ";"
    End Sub

    Public Sub AfterColUpdate_xx_seleziona(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        strChiamate &= "After " & NTSCStr(e.Row(e.Column)) & ";"
    End Sub

End Class
