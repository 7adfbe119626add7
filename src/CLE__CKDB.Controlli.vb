' Runs the database consistency checks flagged in the TABELLA table of dsShared and writes their
' results to the log. EseguiControlli confirms the selection with the user and passes each
' selected numcheck to LanciaControllo. LanciaControllo reads that check's settings and runs its
' SQL through oCldCkdb. It then compares the row count or the first value with valoretest, as
' tipolog selects, and logs one message per offending row, filled in by ResolveMsg.
' BeforeColUpdate and AfterColUpdate work as a pair: the first marks unchanged values in
' strPrevCelValue so the second skips them, and both call optional per-column methods found by
' reflection.
Imports SytaVan.CLN__STD

Partial Public Class CLE__CKDB
    Inherits CLE__BASN

#Region "Gestione UI"
    ''' <summary>
    ''' Returns True only after every selected check has been launched. It returns False when
    ''' nothing is selected, when the user answers NO, or when an exception is handled.
    ''' bckMostraQuery is passed on so each check can log the SQL it runs.
    ''' </summary>
    Public Overridable Function EseguiControlli(ByVal bckMostraQuery As Boolean) As Boolean
        Dim bRet As Boolean = False
        Dim oEventArgs As NTSEventArgs = Nothing
        Try
            'Verifico se è stato selezionato qualche controllo
            For i As Integer = 0 To dsShared.Tables("TABELLA").Rows.Count - 1
                ' A row counts as selected only when xx_seleziona converts to exactly "S". The
                ' scan stops at the first such row because it only needs to know that one exists.
                If NTSCStr(dsShared.Tables("TABELLA").Rows.Item(i)("xx_seleziona")) = "S" Then
                    bRet = True
                    Exit For
                End If
            Next i

            If Not bRet Then
                ' With no selection the user gets a message and nothing runs, and the function
                ' keeps its False result.
                ThrowRemoteEvent(New NTSEventArgs("", oApp.Tr(Me, 128381460686165898, "Nessun controllo selezionato.")))
                Exit Function
            End If

            oEventArgs = New NTSEventArgs("MSG_YESNO", oApp.Tr(Me, 128381483542780694, "Procedere con i controlli di coerenza selezionati?"))
            ThrowRemoteEvent(oEventArgs)
            ' Only an explicit NO aborts. Any other RetValue left in the event args lets the
            ' checks run.
            If oEventArgs.RetValue = "NO" Then
                Exit Function
            End If

            'Vado a verificare i controlli da eseguire
            For i As Integer = 0 To dsShared.Tables("TABELLA").Rows.Count - 1
                If NTSCStr(dsShared.Tables("TABELLA").Rows.Item(i)("xx_seleziona")) = "S" Then
                    ' Checks run in table row order. LanciaControllo's Boolean result is ignored,
                    ' so a check that is skipped or fails shows up only in the log and does not
                    ' stop the following ones.
                    LanciaControllo(NTSCInt(dsShared.Tables("TABELLA").Rows.Item(i)("numcheck")), bckMostraQuery)
                End If
            Next i

            EseguiControlli = True

        Catch ex As Exception
            ' When GestErrorCallThrow says so, the error is rethrown to the caller as an
            ' NTSException. Otherwise it is reported through a remote event and the function
            ' returns False. The other methods below handle errors the same way.
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            End If
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function

    'Lancia solo il controllo numero nCheck
    Public Overridable Function LanciaControllo(ByVal nCheck As Integer, ByVal bckMostraQuery As Boolean) As Boolean
        Dim strError As String = ""
        Dim dtsQuery As DataSet = Nothing
        Dim strQuery As String
        Dim dtrSelect() As DataRow
        Dim strdescr As String
        Dim strGravita As String
        Dim strTipoDB As String
        Dim strDaEseguireQuando As String
        Dim strTipoLog As String
        Dim strValoretest As String
        Dim strMaxRiga As String
        Dim strMsg As String
        Dim strQuerySql As String
        Dim strTipoQuery As String
        Dim bErrore As Boolean

        Try
            bErrore = False

            ' The number is quoted inside the filter expression. If several rows share the same
            ' numcheck, only the first one returned is used.
            dtrSelect = dsShared.Tables("TABELLA").Select("numcheck = '" & nCheck & "'", Nothing)
            If dtrSelect.Length > 0 Then
                strdescr = NTSCStr(dtrSelect(0).Item("descr"))
                strTipoDB = NTSCStr(dtrSelect(0).Item("tipodb"))
                strGravita = NTSCStr(dtrSelect(0).Item("gravita"))
                strQuery = NTSCStr(dtrSelect(0).Item("query"))
                strQuerySql = NTSCStr(dtrSelect(0).Item("querysql"))
                strTipoQuery = NTSCStr(dtrSelect(0).Item("tipoquery"))
                strDaEseguireQuando = NTSCStr(dtrSelect(0).Item("daeseguirequando"))
                strTipoLog = NTSCStr(dtrSelect(0).Item("tipolog"))
                strValoretest = NTSCStr(dtrSelect(0).Item("valoretest"))
                strMaxRiga = NTSCStr(dtrSelect(0).Item("maxrighelog"))
                strMsg = NTSCStr(dtrSelect(0).Item("msg"))
            Else
                ' Format pads the number to five digits, so check 42 is logged as [00042]. This
                ' exit and the other early exits return False and write neither a summary nor the
                ' separator line.
                LogWrite("Controllo [" & Format(nCheck, "00000") & "] non trovato", False)
                Exit Function
            End If

            LogWrite("Esecuzione controllo [" & Format(nCheck, "00000") & "]: " & strdescr, False)
            ' Checks with tipodb "2" concern ARCPROC and are skipped here, leaving only a log
            ' line.
            If strTipoDB = "2" Then
                LogWrite("Controllo [" & Format(nCheck, "00000") & "] non eseguibile in quanto riguarda l'archivio procedura ARCPROC", False)
                Exit Function
            End If
            ' Only query-type checks (tipoquery "1") can be evaluated by this method. Any other
            ' type is logged and skipped.
            If strTipoQuery <> "1" Then
                LogWrite("Controllo [" & Format(nCheck, "00000") & "] non eseguibile in quanto la tipologia di controllo non abilitato, sono abilitati solo i controlli QUERY (1)", False)
                Exit Function
            End If

            ' querysql wins over query whenever it is not empty, so query is used only as a
            ' fallback.
            If strQuerySql <> "" Then
                strQuery = strQuerySql
            End If
            If strQuery = "" Then
                LogWrite("Controllo [" & Format(nCheck, "00000") & "] non eseguibile in quanto manca il comando SQL", False)
                Exit Function
            Else
                If bckMostraQuery Then LogWrite("Controllo [" & Format(nCheck, "00000") & "]: Query eseguita:" & strQuery, False)
                ' The lines after this call read strError and the QUERY table of dtsQuery, so
                ' EseguiQuery must fill both.
                oCldCkdb.EseguiQuery(strQuery, dtsQuery, strError)
            End If

            ' Any error text ends the check before evaluation, with no summary.
            If Len(strError) <> 0 Then
                LogWrite("Controllo [" & Format(nCheck, "00000") & "] errore durante l'eseguzione: " & strError, False)
                Exit Function
            End If

            'Valutazione della query
            'è il risultato della query effettivo
            Dim nNumRec As Integer
            ' Cases 0 to 5 compare this row count against valoretest. Cases 6 to 11 use it only to
            ' make sure a first row exists.
            nNumRec = dtsQuery.Tables("QUERY").Rows.Count


            'TIPOLOG = 0 = VALORISI
            'TIPOLOG = 1 = VALORISINO
            'TIPOLOG = 2 = MINORE DI VALORE
            'TIPOLOG = 3 = MAGGIORE DI VALORE
            'TIPOLOG = 4 = MINORE O UGUALE DI VALORE
            'TIPOLOG = 5 = MAGGIORE O UGUALE DI VALORE

            'TIPOLOG = 6 = VALORISI VALORE NUMERICO PRIMO CAMPO DEL PRIMO RECORD
            'TIPOLOG = 7 = VALORISINO VALORE NUMERICO PRIMO CAMPO DEL PRIMO RECORD
            'TIPOLOG = 8 = MINORE DI VALORE NUMERICO PRIMO CAMPO DEL PRIMO RECORD
            'TIPOLOG = 9 = MAGGIORE DI VALORE NUMERICO PRIMO CAMPO DEL PRIMO RECORD
            'TIPOLOG = 10 = MINORE O UGUALE DI VALORE NUMERICO PRIMO CAMPO DEL PRIMO RECORD
            'TIPOLOG = 11 = MAGGIORE O UGUALE DI VALORE NUMERICO PRIMO CAMPO DEL PRIMO RECORD

            Dim nLastInsertLog As Integer
            ' nLastInsertLog is the 1-based number of the row being logged. Afterwards it is the
            ' message count used by the summary.
            nLastInsertLog = 0
            With dtsQuery.Tables("QUERY").Rows
                Select Case strTipoLog
                    ' Example: valoretest "0" with a query returning no rows logs msg once.
                    ' Valoretest "3" with exactly 3 rows logs each row through ResolveMsg. Any
                    ' other row count logs nothing, and the check succeeds.
                    Case "0"
                        If nNumRec = NTSCInt(strValoretest) Then
                            ' With zero rows there is no row to fill placeholders from, so msg is
                            ' logged as written. nLastInsertLog stays 0, and the summary counts
                            ' this one message.
                            If nNumRec = 0 Then
                                LogWrite(strMsg, False)
                                bErrore = True
                            Else
                                ' One message is logged per result row, capped by maxrighelog, and
                                ' 0 means no cap. With 5 rows and maxrighelog 3, rows 1-3 are
                                ' logged and the counter ends at 4 when the loop exits, and the
                                ' summary counts 3. With maxrighelog 0 all 5 are logged and it
                                ' ends at 5.
                                Do While nLastInsertLog <= .Count - 1
                                    nLastInsertLog = nLastInsertLog + 1
                                    ' This test is the reverse of the one used by the other cases
                                    ' but gives the same result: stop once the counter passes a
                                    ' positive maxrighelog.
                                    If nLastInsertLog > NTSCInt(strMaxRiga) And NTSCInt(strMaxRiga) > 0 Then
                                        Exit Do
                                    Else
                                        ' The counter is incremented before use, so counter 1
                                        ' reads row index 0 and the last pass reads the last row.
                                        LogWrite(ResolveMsg(strMsg, dtsQuery.Tables("QUERY").Rows(nLastInsertLog - 1)), False)
                                        bErrore = True
                                    End If
                                Loop
                            End If
                        End If
                    Case "1"
                        ' Example: valoretest "0" with 4 rows logs up to 4 messages. With no rows
                        ' the count matches, so nothing is logged.
                        If Not (nNumRec = NTSCInt(strValoretest)) Then
                            If nNumRec = 0 Then
                                LogWrite(strMsg, False)
                                bErrore = True
                            Else
                                Do While nLastInsertLog <= .Count - 1
                                    nLastInsertLog = nLastInsertLog + 1
                                    ' Cap rule shared by cases 1 to 11: keep logging while the
                                    ' counter is within maxrighelog, or without limit when
                                    ' maxrighelog is 0, and stop otherwise.
                                    If nLastInsertLog <= NTSCInt(strMaxRiga) Or (NTSCInt(strMaxRiga) = 0) Then
                                        LogWrite(ResolveMsg(strMsg, dtsQuery.Tables("QUERY").Rows(nLastInsertLog - 1)), False)
                                        bErrore = True
                                    Else
                                        Exit Do
                                    End If
                                Loop
                            End If
                        End If
                    Case "2"
                        ' Example: valoretest "5" with 2 rows logs both rows. With no rows it logs
                        ' msg as written.
                        If nNumRec < NTSCInt(strValoretest) Then
                            If nNumRec = 0 Then
                                LogWrite(strMsg, False)
                                bErrore = True
                            Else
                                Do While nLastInsertLog <= .Count - 1
                                    nLastInsertLog = nLastInsertLog + 1
                                    If nLastInsertLog <= NTSCInt(strMaxRiga) Or (NTSCInt(strMaxRiga) = 0) Then
                                        LogWrite(ResolveMsg(strMsg, dtsQuery.Tables("QUERY").Rows(nLastInsertLog - 1)), False)
                                        bErrore = True
                                    Else
                                        Exit Do
                                    End If
                                Loop
                            End If
                        End If
                    Case "3"
                        ' Here the zero-row branch can be reached only with a negative valoretest,
                        ' since 0 must exceed it.
                        If nNumRec > NTSCInt(strValoretest) Then
                            If nNumRec = 0 Then
                                LogWrite(strMsg, False)
                                bErrore = True
                            Else
                                Do While nLastInsertLog <= .Count - 1
                                    nLastInsertLog = nLastInsertLog + 1
                                    If nLastInsertLog <= NTSCInt(strMaxRiga) Or (NTSCInt(strMaxRiga) = 0) Then
                                        LogWrite(ResolveMsg(strMsg, dtsQuery.Tables("QUERY").Rows(nLastInsertLog - 1)), False)
                                        bErrore = True
                                    Else
                                        Exit Do
                                    End If
                                Loop
                            End If
                        End If
                    Case "4"
                        ' Example: valoretest "2" with 1 row logs that row; with 3 rows nothing is
                        ' logged.
                        If nNumRec <= NTSCInt(strValoretest) Then
                            If nNumRec = 0 Then
                                LogWrite(strMsg, False)
                                bErrore = True
                            Else
                                Do While nLastInsertLog <= .Count - 1
                                    nLastInsertLog = nLastInsertLog + 1
                                    If nLastInsertLog <= NTSCInt(strMaxRiga) Or (NTSCInt(strMaxRiga) = 0) Then
                                        LogWrite(ResolveMsg(strMsg, dtsQuery.Tables("QUERY").Rows(nLastInsertLog - 1)), False)
                                        bErrore = True
                                    Else
                                        Exit Do
                                    End If
                                Loop
                            End If
                        End If
                    Case "5"
                        ' With valoretest "0" or lower, every result, even an empty one, meets the
                        ' condition.
                        If nNumRec >= NTSCInt(strValoretest) Then
                            If nNumRec = 0 Then
                                LogWrite(strMsg, False)
                                bErrore = True
                            Else
                                Do While nLastInsertLog <= .Count - 1
                                    nLastInsertLog = nLastInsertLog + 1
                                    If nLastInsertLog <= NTSCInt(strMaxRiga) Or (NTSCInt(strMaxRiga) = 0) Then
                                        LogWrite(ResolveMsg(strMsg, dtsQuery.Tables("QUERY").Rows(nLastInsertLog - 1)), False)
                                        bErrore = True
                                    Else
                                        Exit Do
                                    End If
                                Loop
                            End If
                        End If
                    Case "6"
                        'Il primo campo del primo record della query deve essere valorizzato
                        If nNumRec > 0 Then
                            ' Cases 6 to 11 read the first field of the first row through ToString
                            ' and NTSCInt and compare it with valoretest. An empty result logs
                            ' nothing and ends as a success. When the comparison holds, every row
                            ' is logged within maxrighelog, not only the first. Example:
                            ' valoretest "0" with a first field of 0 and 3 rows gives 3 messages.
                            If NTSCInt(dtsQuery.Tables("QUERY").Rows(0).Item(0).ToString) = NTSCInt(strValoretest) Then
                                Do While nLastInsertLog <= .Count - 1
                                    nLastInsertLog = nLastInsertLog + 1
                                    If nLastInsertLog <= NTSCInt(strMaxRiga) Or (NTSCInt(strMaxRiga) = 0) Then
                                        LogWrite(ResolveMsg(strMsg, dtsQuery.Tables("QUERY").Rows(nLastInsertLog - 1)), False)
                                        bErrore = True
                                    Else
                                        Exit Do
                                    End If
                                Loop
                            End If
                        End If
                    Case "7"
                        'Il primo campo del primo record della query deve essere valorizzato
                        If nNumRec > 0 Then
                            ' Example: valoretest "0" with a first field of 7 logs the rows, and a
                            ' first field of 0 logs nothing.
                            If Not (NTSCInt(dtsQuery.Tables("QUERY").Rows(0).Item(0).ToString) = NTSCInt(strValoretest)) Then
                                Do While nLastInsertLog <= .Count - 1
                                    nLastInsertLog = nLastInsertLog + 1
                                    If nLastInsertLog <= NTSCInt(strMaxRiga) Or (NTSCInt(strMaxRiga) = 0) Then
                                        LogWrite(ResolveMsg(strMsg, dtsQuery.Tables("QUERY").Rows(nLastInsertLog - 1)), False)
                                        bErrore = True
                                    Else
                                        Exit Do
                                    End If
                                Loop
                            End If
                        End If
                    Case "8"
                        'Il primo campo del primo record della query deve essere valorizzato
                        If nNumRec > 0 Then
                            If NTSCInt(dtsQuery.Tables("QUERY").Rows(0).Item(0).ToString) < NTSCInt(strValoretest) Then
                                Do While nLastInsertLog <= .Count - 1
                                    nLastInsertLog = nLastInsertLog + 1
                                    If nLastInsertLog <= NTSCInt(strMaxRiga) Or (NTSCInt(strMaxRiga) = 0) Then
                                        LogWrite(ResolveMsg(strMsg, dtsQuery.Tables("QUERY").Rows(nLastInsertLog - 1)), False)
                                        bErrore = True
                                    Else
                                        Exit Do
                                    End If
                                Loop
                            End If
                        End If
                    Case "9"
                        'Il primo campo del primo record della query deve essere valorizzato
                        If nNumRec > 0 Then
                            ' Example: valoretest "100" with a first field of 150 logs the rows,
                            ' and a first field of 100 logs nothing.
                            If NTSCInt(dtsQuery.Tables("QUERY").Rows(0).Item(0).ToString) > NTSCInt(strValoretest) Then
                                Do While nLastInsertLog <= .Count - 1
                                    nLastInsertLog = nLastInsertLog + 1
                                    If nLastInsertLog <= NTSCInt(strMaxRiga) Or (NTSCInt(strMaxRiga) = 0) Then
                                        LogWrite(ResolveMsg(strMsg, dtsQuery.Tables("QUERY").Rows(nLastInsertLog - 1)), False)
                                        bErrore = True
                                    Else
                                        Exit Do
                                    End If
                                Loop
                            End If
                        End If
                    Case "10"
                        'Il primo campo del primo record della query deve essere valorizzato
                        If nNumRec > 0 Then
                            If NTSCInt(dtsQuery.Tables("QUERY").Rows(0).Item(0).ToString) <= NTSCInt(strValoretest) Then
                                Do While nLastInsertLog <= .Count - 1
                                    nLastInsertLog = nLastInsertLog + 1
                                    If nLastInsertLog <= NTSCInt(strMaxRiga) Or (NTSCInt(strMaxRiga) = 0) Then
                                        LogWrite(ResolveMsg(strMsg, dtsQuery.Tables("QUERY").Rows(nLastInsertLog - 1)), False)
                                        bErrore = True
                                    Else
                                        Exit Do
                                    End If
                                Loop
                            End If
                        End If
                    Case "11"
                        'Il primo campo del primo record della query deve essere valorizzato
                        If nNumRec > 0 Then
                            If NTSCInt(dtsQuery.Tables("QUERY").Rows(0).Item(0).ToString) >= NTSCInt(strValoretest) Then
                                Do While nLastInsertLog <= .Count - 1
                                    nLastInsertLog = nLastInsertLog + 1
                                    If nLastInsertLog <= NTSCInt(strMaxRiga) Or (NTSCInt(strMaxRiga) = 0) Then
                                        LogWrite(ResolveMsg(strMsg, dtsQuery.Tables("QUERY").Rows(nLastInsertLog - 1)), False)
                                        bErrore = True
                                    Else
                                        Exit Do
                                    End If
                                Loop
                            End If
                        End If
                    ' An unknown tipolog is treated as an error, and the summary counts its
                    ' one message.
                    Case Else
                        LogWrite("Controllo [" & Format(nCheck, "00000") & "] tipo di controllo " & strTipoLog & " non gestito", False)
                        bErrore = True
                End Select
            End With


            ' The summary line reports the messages logged. nLastInsertLog stays 0 when the one
            ' message was logged outside the loop, and is one past maxrighelog when the cap ended it.
            If Not bErrore Then
                LogWrite("Esecuzione controllo [" & Format(nCheck, "00000") & "] terminata con successo.", False)
            Else
                ' Example: 5 rows with maxrighelog 3 leave the counter at 4, which is reset here
                ' to 3. 2 rows with maxrighelog 3 leave it at 2, which is used as is. A message
                ' logged outside the loop leaves 0, which is raised to 1.
                If nLastInsertLog = 0 Then
                    nLastInsertLog = 1
                ElseIf nLastInsertLog > NTSCInt(strMaxRiga) And NTSCInt(strMaxRiga) > 0 Then
                    nLastInsertLog = NTSCInt(strMaxRiga)
                End If
                LogWrite("Esecuzione controllo [" & Format(nCheck, "00000") & "] terminata con i " & nLastInsertLog & " messaggi sopra indicati.", False)
            End If

            ' Only checks that reached evaluation write this line, so it separates each completed
            ' check from the next in the log.
            LogWrite("--------------------------------------------------------------------", False)

            ' True means the check was evaluated, whether or not it found problems.
            LanciaControllo = True
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            End If
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try
    End Function

    'Sostituisce il campo di tabella a partire da una query scalare
    '|numerocampo|
    '| = separatore
    Public Overridable Function ResolveMsg(ByVal strMsgIn As String, ByVal dtr As DataRow) As String
        Dim strTemp As String
        Dim strTokenValue As String
        Try
            ' Each column i of the row replaces every "|i|" token in the message. Example:
            ' "Articolo |0| giacenza |1|" with a row holding "A10" and 5 gives "Articolo A10
            ' giacenza 5". Tokens whose index is beyond the row's columns stay in the text.
            strTemp = strMsgIn
            For i As Integer = 0 To dtr.Table.Columns.Count - 1
                strTokenValue = NTSCStr(dtr.Item(i))
                ' The closing bar keeps "|1|" from matching the start of "|10|". Columns are
                ' replaced in index order, so a value that itself contains a later token such as
                ' "|2|" is replaced again.
                strTemp = strTemp.Replace("|" & i & "|", strTokenValue)
            Next
        Catch ex As Exception
            ' Any failure falls back to the untouched message instead of stopping the check.
            strTemp = strMsgIn
        End Try
        Return strTemp
    End Function


    Public Overridable Sub BeforeColUpdate(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim strMsg As String = ""
        Dim method As System.Reflection.MethodInfo
        Dim strFuncMethod As String
        Try

            ' When the proposed value equals the current one, the column name is recorded in upper
            ' case with a trailing semicolon, e.g. "DESCR;". AfterColUpdate checks for this marker
            ' and skips the change, and validation and the column handlers do not run.
            If ValoriUguali(e.ProposedValue.ToString, e.Row(e.Column.ColumnName).ToString) Then
                strPrevCelValue = strPrevCelValue & e.Column.ColumnName.ToUpper & ";"
                Exit Sub
            End If
            ' A failed cell check throws, and the exception lands in this method's own Catch,
            ' where it is rethrown or reported like any other error.
            If Not CheckCellaShort(e, strMsg) Then
                Throw New NTSException(oApp.Tr(Me, 128381234472230345, strMsg))
            End If
            strFuncMethod = "BeforeColUpdate_" & e.Column.ColumnName.ToLower
            ' GetMethod with only a name finds public methods and matches case-sensitively. A
            ' handler must therefore be public and named after the lower-case column, e.g.
            ' BeforeColUpdate_descr, and it receives the same sender and event args.
            method = Me.GetType().GetMethod(strFuncMethod)
            If Not method Is Nothing Then method.Invoke(Me, New Object() {sender, e})

        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            End If
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try

    End Sub

    Public Overridable Sub AfterColUpdate(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim method As System.Reflection.MethodInfo
        Dim strFuncMethod As String
        Try
            ' The marker left by BeforeColUpdate is removed together with its semicolon once
            ' found, so a later real change to the same column is processed normally.
            If strPrevCelValue.IndexOf(e.Column.ColumnName.ToUpper & ";") > -1 Then
                strPrevCelValue = strPrevCelValue.Remove(strPrevCelValue.IndexOf(e.Column.ColumnName.ToUpper & ";"), e.Column.ColumnName.ToUpper.Length + 1)
                Exit Sub
            End If
            ' Only real changes reach this point and mark the data as modified.
            bHasChanges = True

            ' The GRIAGG event carries the table and column names joined by "§", e.g.
            ' "TABELLA§xx_seleziona".
            ThrowRemoteEvent(New NTSEventArgs("GRIAGG", e.Column.Table.TableName & "§" & e.Column.ColumnName))

            ' The row's pending edit is ended before the per-column handler runs.
            e.Row.EndEdit()

            strFuncMethod = "AfterColUpdate_" & e.Column.ColumnName.ToLower
            ' Same reflection lookup as in BeforeColUpdate, using the AfterColUpdate_ prefix.
            method = Me.GetType().GetMethod(strFuncMethod)
            If Not method Is Nothing Then method.Invoke(Me, New Object() {sender, e})
        Catch ex As Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(ex, Me, "", oApp.InfoError, "", False))
            End If
            ThrowRemoteEvent(New NTSEventArgs("", GestError(ex, Me, "", oApp.InfoError, "", False)))
        End Try

    End Sub

#End Region


End Class
