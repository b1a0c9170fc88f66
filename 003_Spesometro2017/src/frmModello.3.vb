' Handles the commands of the form's menu bar, button bar and row context menu from one routine
' that switches on the command key. Most commands act on the grid of the selected tab: tab indexes
' 1 to 11 map in order to rptcFA, rptcSA, rptcBL, rptcFE, rptcNE, rptcDF, rptcFR, rptcNR, rptcFN,
' rptcTU and rptcSE, and any other index leaves rptcFA as the default. Row insert and edit pass
' data through the shared Dato array: SvuotaDati clears it, RiempiDati loads it from the selected
' row when editing, the detail form is shown modally, and "1" in Dato(0) afterwards triggers
' AggiungiRiga. The two print commands first run ControllaDati and Salva, then hand the record ID
' held in lblID to the print objects.
Imports System.Windows.Forms
Imports Janus.Windows.GridEX
Imports Janus.Windows.UI.Dock
Imports Janus.Windows.UI.CommandBars
Imports System.Drawing.Printing
Imports MondoAbaco
Imports DllModello2017
Imports ADODB


Partial Public Class frmModello
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Keys are matched as exact strings, so both the "cmd..." keys and caption-style keys such as
    ''' "PROVINCE" or "Informazioni Su..." must match the command definitions; an unmatched key does
    ''' nothing.
    ''' </summary>
    Private Sub uiCommandManagerStandard_CommandClick(ByVal sender As Object, ByVal e As CommandEventArgs) Handles UiCommandBarMenu.CommandClick, UiCommandBarBottoni.CommandClick, UiContextMenuRighi.CommandClick
        Select Case e.Command.Key
            ' ControllaUscita is set before Close so that code running while the form closes can
            ' see which exit was chosen; Resume Next discards any error raised by Close and GoTo 0
            ' restores normal error handling.
            Case "cmdCambiaModello"
                ControllaUscita = True
                On Error Resume Next
                Me.Close()
                On Error GoTo 0
            ' Same exit pattern as above, but it raises the InviaFile flag instead, so closing
            ' code can tell this exit apart from the change-model one.
            Case "cmdInviaFile"
                InviaFile = True
                On Error Resume Next
                Me.Close()
                On Error GoTo 0
            Case "cmdSalva"
                ' Salva runs only when ControllaDati returns True, so data that fails validation
                ' is never written.
                If ControllaDati() Then Salva()
            Case "cmdEliminaModello"
                ' A non-empty lblID means the model already has a stored ID, so its rows must be
                ' removed from the database. An empty label means there is nothing stored and only
                ' the form is closed.
                If lblID.Text <> "" Then
                    If MsgBox("Confermi eliminazione modello corrente?", _
                          MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, _
                          Me.Text) = MsgBoxResult.Yes Then
                        ' Val reads the leading number of the label, so a label of "42" deletes
                        ' rows with ID=42 from the frontispiece table and from the eleven section
                        ' tables. Each Execute runs on its own, so an error partway through leaves
                        ' the earlier tables already cleared.
                        Base.Execute("DELETE * FROM AB_FRONTESPIZIO WHERE ID=" & Val(lblID.Text) & "")
                        Base.Execute("DELETE * FROM FA WHERE ID=" & Val(lblID.Text) & "")
                        Base.Execute("DELETE * FROM SA WHERE ID=" & Val(lblID.Text) & "")
                        Base.Execute("DELETE * FROM BL WHERE ID=" & Val(lblID.Text) & "")
                        Base.Execute("DELETE * FROM FE WHERE ID=" & Val(lblID.Text) & "")
                        Base.Execute("DELETE * FROM NE WHERE ID=" & Val(lblID.Text) & "")
                        Base.Execute("DELETE * FROM DF WHERE ID=" & Val(lblID.Text) & "")
                        Base.Execute("DELETE * FROM FR WHERE ID=" & Val(lblID.Text) & "")
                        Base.Execute("DELETE * FROM NR WHERE ID=" & Val(lblID.Text) & "")
                        Base.Execute("DELETE * FROM FN WHERE ID=" & Val(lblID.Text) & "")
                        Base.Execute("DELETE * FROM TU WHERE ID=" & Val(lblID.Text) & "")
                        Base.Execute("DELETE * FROM SE WHERE ID=" & Val(lblID.Text) & "")
                        ' ControllaUscita is cleared before closing, then the management form is
                        ' shown and this form is closed and disposed.
                        ControllaUscita = False
                        frmGestioneModello.Show()
                        Me.Close()
                        Me.Dispose()
                    End If
                Else
                    ' The model was never saved, so confirming only returns to the management form
                    ' and closes this one without any database call.
                    If MsgBox("Confermi eliminazione modello corrente?", _
                          MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, _
                          Me.Text) = MsgBoxResult.Yes Then
                        frmGestioneModello.Show()
                        ControllaUscita = False
                        On Error Resume Next
                        Me.Close()
                        Me.Dispose()
                        ' Resetting Err.Number drops any error that Resume Next swallowed during
                        ' Close or Dispose before normal handling is restored.
                        Err.Number = 0
                        On Error GoTo 0
                    End If
                End If
            ' The print title comes from the selected tab's caption, while the grid comes from the
            ' index switch; for example, index 3 prints rptcBL with tab 3's caption as document
            ' name and page header. The footer shows today's short date and the page is landscape.
            Case "cmdStampaLista"
                Dim rptC As Janus.Windows.GridEX.GridEX = rptcFA
                Dim strDescrizione As String = tabModello.TabPages(tabModello.SelectedIndex).Text
                Select Case tabModello.SelectedIndex
                    Case 1
                        rptC = rptcFA
                    Case 2
                        rptC = rptcSA
                    Case 3
                        rptC = rptcBL
                    Case 4
                        rptC = rptcFE
                    Case 5
                        rptC = rptcNE
                    Case 6
                        rptC = rptcDF
                    Case 7
                        rptC = rptcFR
                    Case 8
                        rptC = rptcNR
                    Case 9
                        rptC = rptcFN
                    Case 10
                        rptC = rptcTU
                    Case 11
                        rptC = rptcSE
                End Select
                printDocument.GridEX = rptC
                printDocument.DocumentName = strDescrizione
                printDocument.PageHeaderCenter = strDescrizione
                printDocument.PageFooterCenter = FormatDateTime(Now, DateFormat.ShortDate)
                printDocument.DefaultPageSettings.Landscape = True

                ' A new preview form is built each time and receives the print document, this form
                ' as owner, and the form's caption.
                Dim frmP As New frmPrintPreview
                frmP.Show(Me.printDocument, Me, Me.Text)

            ' Dato is cleared before the detail form opens so values left from an earlier insert
            ' or edit do not carry over. Rigo(False) puts the detail form in new-row mode. Only BL
            ' and SE also receive TipoDati_A_D_BL_SE.
            Case "cmdInserisci"
                Dim rptC As Janus.Windows.GridEX.GridEX = rptcFA
                'Pulisce il contenuto dell'array Dato
                SvuotaDati()
                'Valorizza l'array Dato[] con i valori da inviare al form dettaglio
                Select Case tabModello.SelectedIndex
                    Case 1
                        rptC = rptcFA
                        frmFA.Rigo(False)
                        frmFA.ShowDialog()
                    Case 2
                        rptC = rptcSA
                        frmSA.Rigo(False)
                        frmSA.ShowDialog()
                    Case 3
                        rptC = rptcBL
                        frmBL.Rigo(False, TipoDati_A_D_BL_SE)
                        frmBL.ShowDialog()
                    Case 4
                        rptC = rptcFE
                        frmFE.Rigo(False)
                        frmFE.ShowDialog()
                    Case 5
                        rptC = rptcNE
                        frmNE.Rigo(False)
                        frmNE.ShowDialog()
                    Case 6
                        rptC = rptcDF
                        frmDF.Rigo(False)
                        frmDF.ShowDialog()
                    Case 7
                        rptC = rptcFR
                        frmFR.Rigo(False)
                        frmFR.ShowDialog()
                    Case 8
                        rptC = rptcNR
                        frmNR.Rigo(False)
                        frmNR.ShowDialog()
                    Case 9
                        rptC = rptcFN
                        frmFN.Rigo(False)
                        frmFN.ShowDialog()
                    Case 10
                        rptC = rptcTU
                        frmTU.Rigo(False)
                        frmTU.ShowDialog()
                    Case 11
                        rptC = rptcSE
                        frmSE.Rigo(False, TipoDati_A_D_BL_SE)
                        frmSE.ShowDialog()
                End Select
                'Aggiunge un rigo al grid in base alla riuscita della maschera rigo
                'Rigo riuscito
                If Dato(0) = "1" Then
                    AggiungiRiga(rptC, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), _
                                 Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), Dato(13), Dato(14), Dato(15), _
                                 Dato(16), Dato(17), Dato(18), Dato(19), Dato(20))
                End If
            ' Each tab repeats the same steps. It exits if the grid is empty; RowCount is used as
            ' a condition, so zero means False. It checks that a row is selected, loads Dato from
            ' the grid, opens the detail form in edit mode with Rigo(True), and afterwards updates
            ' the row if Dato(0) is "1".
            Case "cmdModifica"
                Dim rptC As Janus.Windows.GridEX.GridEX = rptcFA
                Dim Row As GridEXRow
                SvuotaDati()
                Select Case tabModello.SelectedIndex
                    Case 1
                        rptC = rptcFA
                        If rptC.RowCount Then
                            'Riempie l'array Dato[] con i valori del rigo da modificare
                            On Error Resume Next
                            ' Reading SelectedItems.Item(0) fails when nothing is selected; Resume
                            ' Next skips the failed assignment, Row stays Nothing and the handler
                            ' exits. Leaving the Sub also ends the Resume Next mode.
                            Row = rptC.SelectedItems.Item(0).GetRow
                            If Row Is Nothing Then Exit Sub
                            On Error GoTo 0
                            ' RiempiDati takes the grid itself rather than Row, so Row serves only
                            ' as the selection guard above.
                            RiempiDati(rptC)
                            frmFA.Rigo(True)
                            frmFA.ShowDialog()
                        Else
                            Exit Sub
                        End If
                    Case 2
                        rptC = rptcSA
                        If rptC.RowCount Then
                            'Riempie l'array Dato[] con i valori del rigo da modificare
                            On Error Resume Next
                            Row = rptC.SelectedItems.Item(0).GetRow
                            If Row Is Nothing Then Exit Sub
                            On Error GoTo 0
                            RiempiDati(rptC)
                            frmSA.Rigo(True)
                            frmSA.ShowDialog()
                        Else
                            Exit Sub
                        End If
                    Case 3
                        rptC = rptcBL
                        If rptC.RowCount Then
                            'Riempie l'array Dato[] con i valori del rigo da modificare
                            On Error Resume Next
                            Row = rptC.SelectedItems.Item(0).GetRow
                            If Row Is Nothing Then Exit Sub
                            On Error GoTo 0
                            RiempiDati(rptC)
                            ' BL and SE are the only detail forms in edit mode that also receive
                            ' TipoDati_A_D_BL_SE, matching the insert branch.
                            frmBL.Rigo(True, TipoDati_A_D_BL_SE)
                            frmBL.ShowDialog()
                        Else
                            Exit Sub
                        End If
                    Case 4
                        rptC = rptcFE
                        If rptC.RowCount Then
                            'Riempie l'array Dato[] con i valori del rigo da modificare
                            On Error Resume Next
                            Row = rptC.SelectedItems.Item(0).GetRow
                            If Row Is Nothing Then Exit Sub
                            On Error GoTo 0
                            RiempiDati(rptC)
                            frmFE.Rigo(True)
                            frmFE.ShowDialog()
                        Else
                            Exit Sub
                        End If
                    Case 5
                        rptC = rptcNE
                        If rptC.RowCount Then
                            'Riempie l'array Dato[] con i valori del rigo da modificare
                            On Error Resume Next
                            Row = rptC.SelectedItems.Item(0).GetRow
                            If Row Is Nothing Then Exit Sub
                            On Error GoTo 0
                            RiempiDati(rptC)
                            frmNE.Rigo(True)
                            frmNE.ShowDialog()
                        Else
                            Exit Sub
                        End If
                    Case 6
                        rptC = rptcDF
                        If rptC.RowCount Then
                            'Riempie l'array Dato[] con i valori del rigo da modificare
                            On Error Resume Next
                            Row = rptC.SelectedItems.Item(0).GetRow
                            If Row Is Nothing Then Exit Sub
                            On Error GoTo 0
                            RiempiDati(rptC)
                            frmDF.Rigo(True)
                            frmDF.ShowDialog()
                        Else
                            Exit Sub
                        End If
                    Case 7
                        rptC = rptcFR
                        If rptC.RowCount Then
                            'Riempie l'array Dato[] con i valori del rigo da modificare
                            On Error Resume Next
                            Row = rptC.SelectedItems.Item(0).GetRow
                            If Row Is Nothing Then Exit Sub
                            On Error GoTo 0
                            RiempiDati(rptC)
                            frmFR.Rigo(True)
                            frmFR.ShowDialog()
                        Else
                            Exit Sub
                        End If
                    Case 8
                        rptC = rptcNR
                        If rptC.RowCount Then
                            'Riempie l'array Dato[] con i valori del rigo da modificare
                            On Error Resume Next
                            Row = rptC.SelectedItems.Item(0).GetRow
                            If Row Is Nothing Then Exit Sub
                            On Error GoTo 0
                            RiempiDati(rptC)
                            frmNR.Rigo(True)
                            frmNR.ShowDialog()
                        Else
                            Exit Sub
                        End If
                    Case 9
                        rptC = rptcFN
                        If rptC.RowCount Then
                            'Riempie l'array Dato[] con i valori del rigo da modificare
                            On Error Resume Next
                            Row = rptC.SelectedItems.Item(0).GetRow
                            If Row Is Nothing Then Exit Sub
                            On Error GoTo 0
                            RiempiDati(rptC)
                            frmFN.Rigo(True)
                            frmFN.ShowDialog()
                        Else
                            Exit Sub
                        End If
                    Case 10
                        rptC = rptcTU
                        If rptC.RowCount Then
                            'Riempie l'array Dato[] con i valori del rigo da modificare
                            On Error Resume Next
                            Row = rptC.SelectedItems.Item(0).GetRow
                            If Row Is Nothing Then Exit Sub
                            On Error GoTo 0
                            RiempiDati(rptC)
                            frmTU.Rigo(True)
                            frmTU.ShowDialog()
                        Else
                            Exit Sub
                        End If
                    Case 11
                        rptC = rptcSE
                        If rptC.RowCount Then
                            'Riempie l'array Dato[] con i valori del rigo da modificare
                            On Error Resume Next
                            Row = rptC.SelectedItems.Item(0).GetRow
                            If Row Is Nothing Then Exit Sub
                            On Error GoTo 0
                            RiempiDati(rptC)
                            frmSE.Rigo(True, TipoDati_A_D_BL_SE)
                            frmSE.ShowDialog()
                        Else
                            Exit Sub
                        End If
                End Select
                'Aggiorna il RIGO
                If Dato(0) = "1" Then
                    AggiungiRiga(rptC, True, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), _
                                        Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), _
                                        Dato(12), Dato(13), Dato(14), Dato(15), Dato(16), Dato(17), _
                                        Dato(18), Dato(19), Dato(20), Dato(21), Dato(22), Dato(23), _
                                        Dato(24), Dato(25))
                End If
            ' The current tab's grid is chosen as in the other commands, and EliminaRiga runs only
            ' when that grid has rows; this handler asks for no confirmation.
            Case "cmdElimina"
                Dim rptC As Janus.Windows.GridEX.GridEX = rptcFA
                Select Case tabModello.SelectedIndex
                    Case 1
                        rptC = rptcFA
                    Case 2
                        rptC = rptcSA
                    Case 3
                        rptC = rptcBL
                    Case 4
                        rptC = rptcFE
                    Case 5
                        rptC = rptcNE
                    Case 6
                        rptC = rptcDF
                    Case 7
                        rptC = rptcFR
                    Case 8
                        rptC = rptcNR
                    Case 9
                        rptC = rptcFN
                    Case 10
                        rptC = rptcTU
                    Case 11
                        rptC = rptcSE
                End Select
                If rptC.RowCount Then EliminaRiga(rptC)
            ' The two-letter section code goes into the confirmation text; for example, tab 7 asks
            ' "Verranno cancellati tutti i righi del quadro FR. Continuare?". DefaultButton2 makes
            ' No the default answer.
            Case "cmdEliminaQuadro"
                Dim strDescrizione As String = "FA"
                Dim rptC As Janus.Windows.GridEX.GridEX = rptcFA
                Select Case tabModello.SelectedIndex
                    Case 1
                        rptC = rptcFA
                        strDescrizione = "FA"
                    Case 2
                        rptC = rptcSA
                        strDescrizione = "SA"
                    Case 3
                        rptC = rptcBL
                        strDescrizione = "BL"
                    Case 4
                        rptC = rptcFE
                        strDescrizione = "FE"
                    Case 5
                        rptC = rptcNE
                        strDescrizione = "NE"
                    Case 6
                        rptC = rptcDF
                        strDescrizione = "DF"
                    Case 7
                        rptC = rptcFR
                        strDescrizione = "FR"
                    Case 8
                        rptC = rptcNR
                        strDescrizione = "NR"
                    Case 9
                        rptC = rptcFN
                        strDescrizione = "FN"
                    Case 10
                        rptC = rptcTU
                        strDescrizione = "TU"
                    Case 11
                        rptC = rptcSE
                        strDescrizione = "SE"
                End Select
                ' An empty grid skips both the question and EliminaQuadro.
                If rptC.RowCount Then
                    If MsgBox("Verranno cancellati tutti i righi del " & _
                              "quadro " & strDescrizione & ". Continuare?", _
                              MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, _
                              "Eliminazione quadro") = MsgBoxResult.Yes Then
                        EliminaQuadro(rptC)
                    End If
                End If

            ' AbilitaOpt is called on the import form before it is shown modally, so its setup is
            ' in place when the dialog opens.
            Case "Importa Elenchi da File CSV"
                frmImportaCSV.AbilitaOpt()
                frmImportaCSV.ShowDialog()
            Case "Paesi internazionali"
                ' Each table command loads a different table into the same frmTabelle, sets its
                ' caption and shows it without blocking. The numeric arguments differ only for the
                ' activity-code table (2, 6 instead of 2, 2).
                frmTabelle.RichiamaTabelle("_PAESI_INTERNAZIONALI", 2, 2)
                frmTabelle.Text = "Tabella Paesi internazionali"
                frmTabelle.Show()
            Case "PROVINCE"
                frmTabelle.RichiamaTabelle("_PROVINCE", 2, 2)
                frmTabelle.Text = "Tabella province italiane"
                frmTabelle.Show()
            Case "CODICEATTIVITA"
                frmTabelle.RichiamaTabelle("_CODICEATTIVITA", 2, 6)
                frmTabelle.Text = "Tabella codici attività"
                frmTabelle.Show()
            Case "Informazioni Su..."
                ' A new About form is created on each click and shown with this form as owner.
                Dim frmI As New frmAbout
                frmI.Show(Me)
            Case "Controlla Aggiornamenti"
                ControlloAggiornamentoSito(False)
            ' The model is validated and saved before printing, and lblID is checked after Salva,
            ' so printing runs only if the model has an ID at that point. The form is disabled
            ' while the print runs. The page folder is taken from the directory of CartellaDtb;
            ' for example, "C:\Dati\archivio.mdb" gives "C:\Dati\Modelli\Pagine".
            Case "cmdStampaModello"
                Dim percorso As String
                Dim objModello As clsModelloComunicazione2017
                If ControllaDati() Then
                    Salva()
                    If Len(lblID.Text) > 0 Then
                        Me.Enabled = False
                        percorso = System.IO.Path.GetDirectoryName(CartellaDtb) & "\Modelli\Pagine"
                        Cursor.Current = Cursors.WaitCursor
                        objModello = New DllModello2017.clsModelloComunicazione2017
                        Cursor.Current = Cursors.WaitCursor
                        objModello = New DllModello2017.clsModelloComunicazione2017
                        Cursor.Current = Cursors.WaitCursor
                        ' InizializzaStampa receives the page folder, ConnessioneVista, False and
                        ' this form, and must run before CreaStampa, which gets the record ID as
                        ' text.
                        objModello.InizializzaStampa(percorso, ConnessioneVista, False, Me)
                        objModello.CreaStampa(lblID.Text)
                        Cursor.Current = Cursors.WaitCursor
                        Me.Refresh()
                    End If
                    ' These reset steps run whether or not an ID was present: the object reference
                    ' is released, the cursor restored and the form enabled again.
                    objModello = Nothing
                    Cursor.Current = Cursors.Default
                    Me.Enabled = True
                    Me.Refresh()
                End If
            ' This print needs the intermediary's tax code. The model's company code is read from
            ' the frontispiece, that company's INTERMEDIARIOCF is looked up, and the print runs
            ' only when the field is not empty.
            Case "cmdStampaImpegno"
                Dim rs As Recordset
                Dim IntermediarioCF As String
                Dim percorso As String
                Dim objImpegnoATrasmettere As clsModelloImpegnoATrasmettere2017
                If ControllaDati() Then
                    Salva()
                    If Len(lblID.Text) > 0 Then

                        rs = New Recordset
                        IntermediarioCF = ""
                        ' The recordset is opened keyset and read-only because it is only read.
                        ' The same Recordset object is reopened for the second query after Close.
                        rs.Open("SELECT * FROM AB_FRONTESPIZIO WHERE ID=" & Val(lblID.Text) & "", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                        If Not rs.EOF Then
                            'Legge il Codice Anagrafica dell'azienda selezionata
                            CodAnaAzienda = rs.Fields("CodiceAna").Value
                        End If
                        rs.Close()
                        'Legge i dati dell'azienda selezionata dall'anagrafica delle aziende
                        rs.Open("SELECT * FROM AB_AZIENDE WHERE CODICEANA='" & Replace(CodAnaAzienda, "'", "''") & "'", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                        ' A missing company row or a DBNull field leaves IntermediarioCF empty,
                        ' which shows the "Intermediario non presente" message instead of
                        ' printing.
                        If Not rs.EOF AndAlso Not IsDBNull(rs.Fields("INTERMEDIARIOCF").Value) Then
                            IntermediarioCF = rs.Fields("INTERMEDIARIOCF").Value
                        End If
                        rs.Close()

                        Me.Enabled = False
                        percorso = System.IO.Path.GetDirectoryName(CartellaDtb) & "\Modelli\Pagine"
                        Cursor.Current = Cursors.WaitCursor
                        objImpegnoATrasmettere = New DllModello2017.clsModelloImpegnoATrasmettere2017
                        Cursor.Current = Cursors.WaitCursor
                        objImpegnoATrasmettere = New DllModello2017.clsModelloImpegnoATrasmettere2017
                        Cursor.Current = Cursors.WaitCursor
                        If Len(IntermediarioCF) > 0 Then
                            ' Unlike the model print, this InizializzaStampa call takes only the
                            ' page folder and ConnessioneVista before CreaStampa receives the ID.
                            objImpegnoATrasmettere.InizializzaStampa(percorso, ConnessioneVista)
                            Me.Refresh()
                            Cursor.Current = Cursors.WaitCursor
                            objImpegnoATrasmettere.CreaStampa(lblID.Text)
                        Else
                            MsgBox("Intermediario non presente", MsgBoxStyle.Information, "Controllo:")
                        End If
                    End If
                    ' Cleanup runs whether the print was produced, skipped for a missing
                    ' intermediary, or skipped for a missing ID.
                    objImpegnoATrasmettere = Nothing
                    Cursor.Current = Cursors.Default
                    Me.Enabled = True
                    Me.Refresh()
                End If


            ' ImportaAbaco receives the same TipoDati_A_D_BL_SE value that the BL and SE detail
            ' forms use.
            Case "cmdImportDaAbaco"
                ImportaAbaco(TipoDati_A_D_BL_SE)
            ' The export name is "Quadro" followed by the section code; for example, tab 2 exports
            ' rptcSA as "QuadroSA". EsportaCSVJanus runs only when the chosen grid has rows.
            Case "cmdExportCSV"
                Dim strDescrizione As String = "QuadroFA"
                Dim rptC As Janus.Windows.GridEX.GridEX = rptcFA
                Select Case tabModello.SelectedIndex
                    Case 1
                        rptC = rptcFA
                        strDescrizione = "QuadroFA"
                    Case 2
                        rptC = rptcSA
                        strDescrizione = "QuadroSA"
                    Case 3
                        rptC = rptcBL
                        strDescrizione = "QuadroBL"
                    Case 4
                        rptC = rptcFE
                        strDescrizione = "QuadroFE"
                    Case 5
                        rptC = rptcNE
                        strDescrizione = "QuadroNE"
                    Case 6
                        rptC = rptcDF
                        strDescrizione = "QuadroDF"
                    Case 7
                        rptC = rptcFR
                        strDescrizione = "QuadroFR"
                    Case 8
                        rptC = rptcNR
                        strDescrizione = "QuadroNR"
                    Case 9
                        rptC = rptcFN
                        strDescrizione = "QuadroFN"
                    Case 10
                        rptC = rptcTU
                        strDescrizione = "QuadroTU"
                    Case 11
                        rptC = rptcSE
                        strDescrizione = "QuadroSE"
                End Select
                If rptC.RowCount Then
                    EsportaCSVJanus(rptC, strDescrizione)
                End If
        End Select
    End Sub

End Class
