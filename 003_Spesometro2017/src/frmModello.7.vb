' Saves the model shown in the form: one header row in AB_FRONTESPIZIO, then the detail rows of
' each section into its own table (FA, SA, BL, FE, NE, DF, FR, NR, FN, TU, SE), all keyed by the
' header's ID. Salva first inserts or updates the header and reads its ID back into lblID. Only
' then does it rewrite each section: it deletes every stored row with that ID and inserts the rows
' still present in the matching dataset table. One ADODB recordset serves every table, so each
' section must close it before the next opens it. The form is disabled while a progress bar counts
' through each section, and at the end the user may launch ControlloFormale.
Imports Janus.Windows.UI.Tab
Imports ADODB
Imports Janus.Windows.GridEX


Partial Public Class frmModello
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The order is fixed because every section row takes its ID from lblID, and lblID is only
    ''' filled after the header's Update. The shown code opens no transaction around these writes,
    ''' so rows already updated before a stopping error stay in the database.
    ''' </summary>
    Private Sub Salva()

        ' With On Error active, any failing call jumps to LblErrore instead of raising to the
        ' caller. This includes CLng on label text that isn't numeric and any failing Open, Update
        ' or Execute.
        On Error GoTo LblErrore

        ' The same recordset object is used first for the header and then, one after another, for
        ' every section table.
        Dim rsModello As New ADODB.Recordset
        ' Serves as the loop index of every section loop; PROGRESSIVO is derived from it.
        Dim Progressivo As Integer


        ' The form is disabled for the whole save because the section loops call
        ' Application.DoEvents, and input processed by those calls can't reach a disabled form's
        ' controls.
        Me.Cursor = Cursors.WaitCursor
        Me.Enabled = False

        ' An empty lblID means the header has never been stored, so the whole table is opened as a
        ' keyset recordset only to append a new row to it.
        If lblID.Text = "" Then
            rsModello.Open("SELECT * FROM AB_FRONTESPIZIO", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            rsModello.AddNew()
        Else
            ' With an ID only that row is fetched. If the row no longer exists, a new one is
            ' appended instead, and the ID read back after Update replaces the one in lblID.
            rsModello.Open("SELECT * FROM AB_FRONTESPIZIO WHERE ID=" & CLng(lblID.Text) & "", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsModello.EOF Then
                rsModello.AddNew()
            End If
        End If

        ' Every field from here down to Update is written on both paths, so an existing header is
        ' fully overwritten with the form's current state.
        rsModello.Fields("CodiceAna").Value = CodAnaAzienda
        rsModello.Fields("ANNO").Value = lblANNO.Text


        Dim CxTipoImpegno As String
        ' TIPO_IMPEGNO is "2" only when the second option button is checked; any other state of
        ' the options saves "1".
        CxTipoImpegno = "1"
        If optTIPO_IMPEGNO_2.Checked = True Then CxTipoImpegno = "2"


        ' Monthly periods store the month as entered; quarterly ones store "T" plus the quarter,
        ' e.g. quarter 3 gives "T3". SE, whose month is always chosen, stores it. Any other value
        ' leaves MESE as it was.
        Select Case TipoDati_A_D_BL_SE
            Case "A", "D", "BL"
                If optPeriodo1.Checked = True Then
                    rsModello.Fields("MESE").Value = udMese.Text
                Else
                    rsModello.Fields("MESE").Value = "T" & udTrimestre.Text
                End If
            Case "SE"
                rsModello.Fields("MESE").Value = udMese.Text
        End Select

        ' TIPOINVIO, TIPO_DATI and both protocol numbers are copied as they stand from form state,
        ' with no check here.
        rsModello.Fields("TIPOINVIO").Value = TipoModello
        rsModello.Fields("PROTOCOLLO_SOST_ANN").Value = lblPROTOCOLLO_SOST_ANN.Text
        rsModello.Fields("PROTOCOLLO").Value = lblPROTOCOLLO.Text

        rsModello.Fields("TIPO_DATI").Value = TipoDati_A_D_BL_SE

        rsModello.Fields("DATAIMPEGNO").Value = txtDATAIMPEGNO.Text

        rsModello.Fields("TIPO_IMPEGNO").Value = CxTipoImpegno

        ' Both counters are set to 1 on every save, whatever they held before.
        rsModello.Fields("PROGRESSIVO_INVIO").Value = 1
        rsModello.Fields("TOT_INVII").Value = 1

        ' Each section flag is True when its label shows any text and False when the label is
        ' empty. The same test repeats for every section below, SA through TU.
        If lblFA.Text = "" Then
            rsModello.Fields("FA").Value = False
        Else
            rsModello.Fields("FA").Value = True
        End If

        If lblSA.Text = "" Then
            rsModello.Fields("SA").Value = False
        Else
            rsModello.Fields("SA").Value = True
        End If

        If lblBL.Text = "" Then
            rsModello.Fields("BL").Value = False
        Else
            rsModello.Fields("BL").Value = True
        End If


        If lblFE.Text = "" Then
            rsModello.Fields("FE").Value = False
        Else
            rsModello.Fields("FE").Value = True
        End If

        If lblFR.Text = "" Then
            rsModello.Fields("FR").Value = False
        Else
            rsModello.Fields("FR").Value = True
        End If

        If lblNE.Text = "" Then
            rsModello.Fields("NE").Value = False
        Else
            rsModello.Fields("NE").Value = True
        End If

        If lblNR.Text = "" Then
            rsModello.Fields("NR").Value = False
        Else
            rsModello.Fields("NR").Value = True
        End If

        If lblDF.Text = "" Then
            rsModello.Fields("DF").Value = False
        Else
            rsModello.Fields("DF").Value = True
        End If

        If lblFN.Text = "" Then
            rsModello.Fields("FN").Value = False
        Else
            rsModello.Fields("FN").Value = True
        End If

        If lblSE.Text = "" Then
            rsModello.Fields("SE").Value = False
        Else
            rsModello.Fields("SE").Value = True
        End If

        If lblTU.Text = "" Then
            rsModello.Fields("TU").Value = False
        Else
            rsModello.Fields("TU").Value = True
        End If

        '----------------------------------------
        '   CAMPI QUADRO FA
        '----------------------------------------

        If lblFA001.Text <> "" Then
            ' Each count field takes the label's text through CLng, or 0 when the label is empty.
            ' For example "12" saves 12 and "" saves 0, while text that CLng can't convert goes to
            ' the error handler.
            rsModello.Fields("FA001").Value = CLng(lblFA001.Text)
        Else
            rsModello.Fields("FA001").Value = 0
        End If

        If lblSA002.Text <> "" Then
            rsModello.Fields("SA002").Value = CLng(lblSA002.Text)
        Else
            rsModello.Fields("SA002").Value = 0
        End If


        '----------------------------------------
        'CAMPI QUADRO BL
        '----------------------------------------

        If lblBL003_1.Text <> "" Then
            ' BL keeps three separate counts, each following the same rule: the label's value, or
            ' 0 when empty.
            rsModello.Fields("BL003_1").Value = CLng(lblBL003_1.Text)
        Else
            rsModello.Fields("BL003_1").Value = 0
        End If

        If lblBL003_2.Text <> "" Then
            rsModello.Fields("BL003_2").Value = CLng(lblBL003_2.Text)
        Else
            rsModello.Fields("BL003_2").Value = 0
        End If

        If lblBL003_3.Text <> "" Then
            rsModello.Fields("BL003_3").Value = CLng(lblBL003_3.Text)
        Else
            rsModello.Fields("BL003_3").Value = 0
        End If


        '----------------------------------------
        '   CAMPI QUADRO FE
        '----------------------------------------

        If lblFE004_1.Text <> "" Then
            ' FE and FR each store two counts, with the same empty-means-zero rule.
            rsModello.Fields("FE004_1").Value = CLng(lblFE004_1.Text)
        Else
            rsModello.Fields("FE004_1").Value = 0
        End If

        If lblFE004_2.Text <> "" Then
            rsModello.Fields("FE004_2").Value = CLng(lblFE004_2.Text)
        Else
            rsModello.Fields("FE004_2").Value = 0
        End If

        '----------------------------------------
        '   CAMPI QUADRO FR
        '----------------------------------------


        If lblFR005_1.Text <> "" Then
            rsModello.Fields("FR005_1").Value = CLng(lblFR005_1.Text)
        Else
            rsModello.Fields("FR005_1").Value = 0
        End If

        If lblFR005_2.Text <> "" Then
            rsModello.Fields("FR005_2").Value = CLng(lblFR005_2.Text)
        Else
            rsModello.Fields("FR005_2").Value = 0
        End If


        '----------------------------------------
        '   CAMPI QUADRO NE
        '----------------------------------------


        If lblNE006.Text <> "" Then
            ' NE, NR, DF, FN, SE and TU each store a single count under the same rule.
            rsModello.Fields("NE006").Value = CLng(lblNE006.Text)
        Else
            rsModello.Fields("NE006").Value = 0
        End If


        '----------------------------------------
        '   CAMPI QUADRO NR
        '----------------------------------------


        If lblNR007.Text <> "" Then
            rsModello.Fields("NR007").Value = CLng(lblNR007.Text)
        Else
            rsModello.Fields("NR007").Value = 0
        End If


        '----------------------------------------
        '   CAMPI QUADRO DF
        '----------------------------------------


        If lblDF008.Text <> "" Then
            rsModello.Fields("DF008").Value = CLng(lblDF008.Text)
        Else
            rsModello.Fields("DF008").Value = 0
        End If


        '----------------------------------------
        '   CAMPI QUADRO FN
        '----------------------------------------


        If lblFN009.Text <> "" Then
            rsModello.Fields("FN009").Value = CLng(lblFN009.Text)
        Else
            rsModello.Fields("FN009").Value = 0
        End If

        '----------------------------------------
        '   CAMPI QUADRO SE
        '----------------------------------------


        If lblSE010.Text <> "" Then
            rsModello.Fields("SE010").Value = CLng(lblSE010.Text)
        Else
            rsModello.Fields("SE010").Value = 0
        End If


        '----------------------------------------
        '   CAMPI QUADRO TU
        '----------------------------------------


        If lblTU011.Text <> "" Then
            rsModello.Fields("TU011").Value = CLng(lblTU011.Text)
        Else
            rsModello.Fields("TU011").Value = 0
        End If


        ' INVIATO is reset to False on every save, so a header that was saved again after being
        ' sent is marked as not sent.
        rsModello.Fields("INVIATO").Value = False

        ' Update writes the header row; the ID field is read only after it, because the section
        ' rows need the key as stored.
        rsModello.Update()

        ' lblID is refreshed when it was empty, or when the requested row was missing and a new
        ' one was appended. This way every later delete and insert uses the key actually stored.
        If lblID.Text = "" OrElse CLng(lblID.Text) <> CLng(rsModello.Fields("ID").Value) Then
            lblID.Text = rsModello.Fields("ID").Value
        End If

        ' The recordset must be closed here because the same object is reopened on each section
        ' table below, and ADO refuses Open on a recordset that is already open.
        rsModello.Close()

        ' The progress bar stays visible through all sections and is hidden again on both the
        ' normal and the error exit.
        stbPanelLeftTempo.Visible = True
        pgbTempo.Visible = True


        '---------------------------------------------------------------------------
        '               Memorizzazione dei  dati in FA
        '---------------------------------------------------------------------------

        If lblID.Text <> "" Then
            ' By now lblID holds the stored key, so the delete also runs for a header created in
            ' this save. It runs before the grid is checked, so a section left empty in the form
            ' is also left empty in the database.
            Base.Execute("DELETE * FROM FA WHERE ID=" & CLng(lblID.Text) & "")
        End If

        ' The loop is gated on the grid's row count but walks the rows of dsFA's table. Those rows
        ' include rows marked deleted, which is why Maximum equals the number of iterations.
        If rptcFA.RowCount > 0 Then

            pgbTempo.Maximum = dsFA.Tables("FA").Rows.Count
            ' The bar restarts from its minimum for each section, since every section sets its own
            ' Maximum.
            pgbTempo.Value = pgbTempo.Minimum
            rsModello.Open("SELECT * FROM FA", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

            ' Progressivo is the row's index in the DataTable with deleted rows counted, so
            ' PROGRESSIVO can skip numbers. With rows 0, 1 and 2 where row 1 is deleted, the
            ' stored values are 1 and 3.
            For Progressivo = 0 To dsFA.Tables("FA").Rows.Count - 1

                Dim RigaDSFA As DataRow
                RigaDSFA = dsFA.Tables("FA").Rows.Item(Progressivo)

                ' Deleted rows are skipped because reading the current values of a DataRow in
                ' Deleted state throws. Their stored copies are already gone, since the delete
                ' above removed every row for this ID.
                If Not RigaDSFA.RowState = DataRowState.Deleted Then
                    rsModello.AddNew()
                    ' ID links the detail row to the header saved above, and CodiceAna repeats the
                    ' company code written on the header.
                    rsModello.Fields("ID").Value = CLng(lblID.Text)
                    rsModello.Fields("CodiceAna").Value = CodAnaAzienda
                    rsModello.Fields("PROGRESSIVO").Value = Progressivo + 1
                    ' The FA values are copied unchanged from the dataset row: identifiers, counts
                    ' of active and passive documents, and the amounts for each side.
                    rsModello.Fields("PIVA").Value = RigaDSFA!PIVA
                    rsModello.Fields("CF").Value = RigaDSFA!CF
                    rsModello.Fields("DOC_RIEPILOGATIVO").Value = RigaDSFA!DOC_RIEPILOGATIVO

                    rsModello.Fields("N_ATTIVE").Value = RigaDSFA!N_ATTIVE
                    rsModello.Fields("N_PASSIVE").Value = RigaDSFA!N_PASSIVE
                    rsModello.Fields("NOLEGGIO_LEASING").Value = RigaDSFA!NOLEGGIO_LEASING

                    rsModello.Fields("ATTIVE_IMPONIBILE").Value = RigaDSFA!ATTIVE_IMPONIBILE
                    rsModello.Fields("ATTIVE_IMPOSTA").Value = RigaDSFA!ATTIVE_IMPOSTA
                    rsModello.Fields("ATTIVE_IVA_NO_ESPOSTA").Value = RigaDSFA!ATTIVE_IVA_NO_ESPOSTA
                    rsModello.Fields("ATTIVE_NC").Value = RigaDSFA!ATTIVE_NC
                    rsModello.Fields("ATTIVE_IMPOSTA_NC").Value = RigaDSFA!ATTIVE_IMPOSTA_NC

                    rsModello.Fields("PASSIVE_IMPONIBILE").Value = RigaDSFA!PASSIVE_IMPONIBILE
                    rsModello.Fields("PASSIVE_IMPOSTA").Value = RigaDSFA!PASSIVE_IMPOSTA
                    rsModello.Fields("PASSIVE_IVA_NO_ESPOSTA").Value = RigaDSFA!PASSIVE_IVA_NO_ESPOSTA
                    rsModello.Fields("PASSIVE_NC").Value = RigaDSFA!PASSIVE_NC
                    rsModello.Fields("PASSIVE_IMPOSTA_NC").Value = RigaDSFA!PASSIVE_IMPOSTA_NC

                    rsModello.Update()
                End If
                ' The bar advances once per table row, skipped rows included. DoEvents lets the
                ' bar repaint while the loop runs.
                pgbTempo.Value = pgbTempo.Value + 1
                Application.DoEvents()

            Next Progressivo
            ' Closed so the SA section can reopen the same object on its own table.
            rsModello.Close()
        End If


        '---------------------------------------------------------------------------
        '               Memorizzazione dei  dati in SA
        '---------------------------------------------------------------------------

        If lblID.Text <> "" Then
            ' SA follows the same delete-then-reinsert rule as FA, using dsSA and rptcSA. Its rows
            ' carry only CF, the operation count, the amount and the leasing flag.
            Base.Execute("DELETE * FROM SA WHERE ID=" & CLng(lblID.Text) & "")
        End If


        If rptcSA.RowCount > 0 Then

            pgbTempo.Maximum = dsSA.Tables("SA").Rows.Count
            pgbTempo.Value = pgbTempo.Minimum
            rsModello.Open("SELECT * FROM SA", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

            For Progressivo = 0 To dsSA.Tables("SA").Rows.Count - 1

                Dim RigaDSSA As DataRow
                RigaDSSA = dsSA.Tables("SA").Rows.Item(Progressivo)

                If Not RigaDSSA.RowState = DataRowState.Deleted Then
                    rsModello.AddNew()
                    ' The keys are set the same way in every section: the header ID, the company
                    ' code and the table index plus one.
                    rsModello.Fields("ID").Value = CLng(lblID.Text)
                    rsModello.Fields("CodiceAna").Value = CodAnaAzienda
                    rsModello.Fields("PROGRESSIVO").Value = Progressivo + 1
                    rsModello.Fields("CF").Value = RigaDSSA!CF
                    rsModello.Fields("N_OPERAZIONI").Value = RigaDSSA!N_OPERAZIONI
                    rsModello.Fields("IMPORTO").Value = RigaDSSA!IMPORTO
                    rsModello.Fields("NOLEGGIO_LEASING").Value = RigaDSSA!NOLEGGIO_LEASING
                    rsModello.Update()
                End If
                pgbTempo.Value = pgbTempo.Value + 1
                Application.DoEvents()
            Next Progressivo
            rsModello.Close()
        End If


        '---------------------------------------------------------------------------
        '               Memorizzazione dei  dati in BL
        '---------------------------------------------------------------------------

        If lblID.Text <> "" Then
            ' BL follows the same delete-then-reinsert rule, using dsBL and rptcBL.
            Base.Execute("DELETE * FROM BL WHERE ID=" & CLng(lblID.Text) & "")
        End If


        If rptcBL.RowCount > 0 Then

            pgbTempo.Maximum = dsBL.Tables("BL").Rows.Count
            pgbTempo.Value = pgbTempo.Minimum
            rsModello.Open("SELECT * FROM BL", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

            For Progressivo = 0 To dsBL.Tables("BL").Rows.Count - 1

                Dim RigaDSBL As DataRow
                RigaDSBL = dsBL.Tables("BL").Rows.Item(Progressivo)

                If Not RigaDSBL.RowState = DataRowState.Deleted Then
                    rsModello.AddNew()
                    rsModello.Fields("ID").Value = CLng(lblID.Text)
                    rsModello.Fields("CodiceAna").Value = CodAnaAzienda
                    rsModello.Fields("PROGRESSIVO").Value = Progressivo + 1

                    ' BL rows hold both the personal fields and the company fields of the
                    ' counterpart, each copied as the dataset row has it, whichever of the two is
                    ' filled.
                    rsModello.Fields("COGNOME").Value = RigaDSBL!COGNOME
                    rsModello.Fields("NOME").Value = RigaDSBL!NOME

                    rsModello.Fields("DATA_NASCITA").Value = RigaDSBL!DATA_NASCITA
                    rsModello.Fields("COMUNE_NASCITA").Value = RigaDSBL!COMUNE_NASCITA
                    rsModello.Fields("PROVINCIA_NASCITA").Value = RigaDSBL!PROVINCIA_NASCITA
                    rsModello.Fields("STATO_ESTERO_DOMICILIO").Value = RigaDSBL!STATO_ESTERO_DOMICILIO


                    rsModello.Fields("DENOMINAZIONE").Value = RigaDSBL!DENOMINAZIONE
                    rsModello.Fields("CITTA_SEDE_LEGALE").Value = RigaDSBL!CITTA_SEDE_LEGALE
                    rsModello.Fields("STATO_ESTERO_SEDE_LEGALE").Value = RigaDSBL!STATO_ESTERO_SEDE_LEGALE
                    rsModello.Fields("INDIRIZZO_SEDE_LEGALE").Value = RigaDSBL!INDIRIZZO_SEDE_LEGALE
                    rsModello.Fields("CODICE_IVA").Value = RigaDSBL!CODICE_IVA

                    rsModello.Fields("OP_BL").Value = RigaDSBL!OP_BL
                    rsModello.Fields("OP_NO_RESIDENTI").Value = RigaDSBL!OP_NO_RESIDENTI
                    rsModello.Fields("ACQ_SERVIZI_NO_RESIDENTI").Value = RigaDSBL!ACQ_SERVIZI_NO_RESIDENTI

                    rsModello.Fields("A_IMPONIBILE").Value = RigaDSBL!A_IMPONIBILE
                    rsModello.Fields("A_IMPOSTA").Value = RigaDSBL!A_IMPOSTA
                    rsModello.Fields("A_IMPORTO_BENI").Value = RigaDSBL!A_IMPORTO_BENI
                    rsModello.Fields("A_IMPORTO_SERVIZI").Value = RigaDSBL!A_IMPORTO_SERVIZI

                    rsModello.Fields("A_NC_IMPONIBILE").Value = RigaDSBL!A_NC_IMPONIBILE
                    rsModello.Fields("A_NC_IMPOSTA").Value = RigaDSBL!A_NC_IMPOSTA

                    rsModello.Fields("P_IMPONIBILE").Value = RigaDSBL!P_IMPONIBILE
                    rsModello.Fields("P_IMPOSTA").Value = RigaDSBL!P_IMPOSTA
                    rsModello.Fields("P_IMPORTO_NO_IVA").Value = RigaDSBL!P_IMPORTO_NO_IVA

                    rsModello.Fields("P_NC_IMPONIBILE").Value = RigaDSBL!P_NC_IMPONIBILE
                    rsModello.Fields("P_NC_IMPOSTA").Value = RigaDSBL!P_NC_IMPOSTA

                    ' ID_ANA is copied through from the dataset row as it is; Salva sets no rule
                    ' for it.
                    rsModello.Fields("ID_ANA").Value = RigaDSBL!ID_ANA

                    rsModello.Update()
                End If

                pgbTempo.Value = pgbTempo.Value + 1
                Application.DoEvents()
            Next Progressivo
            rsModello.Close()
        End If


        '---------------------------------------------------------------------------
        '               Memorizzazione dei  dati in FE
        '---------------------------------------------------------------------------

        If lblID.Text <> "" Then
            ' FE follows the same delete-then-reinsert rule, using dsFE and rptcFE.
            Base.Execute("DELETE * FROM FE WHERE ID=" & CLng(lblID.Text) & "")
        End If

        If rptcFE.RowCount > 0 Then

            pgbTempo.Maximum = dsFE.Tables("FE").Rows.Count
            pgbTempo.Value = pgbTempo.Minimum
            rsModello.Open("SELECT * FROM FE", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

            For Progressivo = 0 To dsFE.Tables("FE").Rows.Count - 1

                Dim RigaDSFE As DataRow
                RigaDSFE = dsFE.Tables("FE").Rows.Item(Progressivo)

                If Not RigaDSFE.RowState = DataRowState.Deleted Then

                    rsModello.AddNew()
                    rsModello.Fields("ID").Value = CLng(lblID.Text)
                    rsModello.Fields("CodiceAna").Value = CodAnaAzienda
                    rsModello.Fields("PROGRESSIVO").Value = Progressivo + 1

                    rsModello.Fields("PARTITA_IVA").Value = RigaDSFE!PARTITA_IVA
                    rsModello.Fields("CODICE_FISCALE").Value = RigaDSFE!CODICE_FISCALE
                    rsModello.Fields("DOC_RIEPILOGATIVO").Value = RigaDSFE!DOC_RIEPILOGATIVO

                    rsModello.Fields("IVA_NON_ESPOSTA").Value = RigaDSFE!IVA_NON_ESPOSTA
                    rsModello.Fields("NOLEGGIO_LEASING").Value = RigaDSFE!NOLEGGIO_LEASING
                    rsModello.Fields("AUTOFATTURA").Value = RigaDSFE!AUTOFATTURA

                    rsModello.Fields("DATA_DOC").Value = RigaDSFE!DATA_DOC
                    rsModello.Fields("DATA_REG").Value = RigaDSFE!DATA_REG
                    rsModello.Fields("N_DOC").Value = RigaDSFE!N_DOC


                    rsModello.Fields("IMPORTO").Value = RigaDSFE!IMPORTO
                    rsModello.Fields("IMPOSTA").Value = RigaDSFE!IMPOSTA
                    ' CONFERMA_IMPORTO gets "X" only when IMPORTO is above 999999, so 1000000 gets
                    ' "X" and 999999 gets an empty string. The same threshold is applied in NE,
                    ' DF, FR, NR, FN, TU and SE.
                    If RigaDSFE!IMPORTO > 999999 Then
                        rsModello.Fields("CONFERMA_IMPORTO").Value = "X"
                    Else
                        rsModello.Fields("CONFERMA_IMPORTO").Value = ""
                    End If

                    rsModello.Update()

                End If
                pgbTempo.Value = pgbTempo.Value + 1
                Application.DoEvents()
            Next Progressivo
            rsModello.Close()
        End If

        '---------------------------------------------------------------------------
        '               Memorizzazione dei  dati in NE
        '---------------------------------------------------------------------------

        If lblID.Text <> "" Then
            ' NE follows the same delete-then-reinsert rule, using dsNE and rptcNE.
            Base.Execute("DELETE * FROM NE WHERE ID=" & CLng(lblID.Text) & "")
        End If

        If rptcNE.RowCount > 0 Then

            pgbTempo.Maximum = dsNE.Tables("NE").Rows.Count
            pgbTempo.Value = pgbTempo.Minimum
            rsModello.Open("SELECT * FROM NE", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

            For Progressivo = 0 To dsNE.Tables("NE").Rows.Count - 1

                Dim RigaDSNE As DataRow
                RigaDSNE = dsNE.Tables("NE").Rows.Item(Progressivo)
                ' In this section the progress step and DoEvents sit inside this If, so deleted
                ' rows don't advance the bar. With 5 rows of which 2 are deleted, the bar ends at
                ' 3 against a Maximum of 5.
                If Not RigaDSNE.RowState = DataRowState.Deleted Then
                rsModello.AddNew()
                rsModello.Fields("ID").Value = CLng(lblID.Text)
                rsModello.Fields("CodiceAna").Value = CodAnaAzienda
                rsModello.Fields("PROGRESSIVO").Value = Progressivo + 1
                ' NE rows carry both PARTITA_IVA and CODICE_FISCALE along with the document data,
                ' but no summary or leasing flags.
                rsModello.Fields("PARTITA_IVA").Value = RigaDSNE!PARTITA_IVA
                rsModello.Fields("CODICE_FISCALE").Value = RigaDSNE!CODICE_FISCALE

                rsModello.Fields("DATA_DOC").Value = RigaDSNE!DATA_DOC
                rsModello.Fields("DATA_REG").Value = RigaDSNE!DATA_REG
                rsModello.Fields("N_DOC").Value = RigaDSNE!N_DOC


                rsModello.Fields("IMPORTO").Value = RigaDSNE!IMPORTO
                rsModello.Fields("IMPOSTA").Value = RigaDSNE!IMPOSTA
                If RigaDSNE!IMPORTO > 999999 Then
                    rsModello.Fields("CONFERMA_IMPORTO").Value = "X"
                Else
                    rsModello.Fields("CONFERMA_IMPORTO").Value = ""
                End If

                rsModello.Update()
                pgbTempo.Value = pgbTempo.Value + 1
                Application.DoEvents()
                End If
            Next Progressivo
            rsModello.Close()
        End If

        '---------------------------------------------------------------------------
        '               Memorizzazione dei  dati in DF
        '---------------------------------------------------------------------------

        If lblID.Text <> "" Then
            ' DF follows the same delete-then-reinsert rule, using dsDF and rptcDF.
            Base.Execute("DELETE * FROM DF WHERE ID=" & CLng(lblID.Text) & "")
        End If

        If rptcDF.RowCount > 0 Then

            pgbTempo.Maximum = dsDF.Tables("DF").Rows.Count
            pgbTempo.Value = pgbTempo.Minimum
            rsModello.Open("SELECT * FROM DF", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

            For Progressivo = 0 To dsDF.Tables("DF").Rows.Count - 1

                Dim RigaDSDF As DataRow
                RigaDSDF = dsDF.Tables("DF").Rows.Item(Progressivo)

                If Not RigaDSDF.RowState = DataRowState.Deleted Then
                    rsModello.AddNew()
                    rsModello.Fields("ID").Value = CLng(lblID.Text)
                    rsModello.Fields("CodiceAna").Value = CodAnaAzienda
                    rsModello.Fields("PROGRESSIVO").Value = Progressivo + 1
                    ' DF rows store a single operation date, DATA_OP, instead of separate document
                    ' and registration dates. They also store an amount without a tax field.
                    rsModello.Fields("CF").Value = RigaDSDF!CF
                    rsModello.Fields("DATA_OP").Value = RigaDSDF!DATA_OP
                    rsModello.Fields("IMPORTO").Value = RigaDSDF!IMPORTO
                    rsModello.Fields("NOLEGGIO_LEASING").Value = RigaDSDF!NOLEGGIO_LEASING
                    If RigaDSDF!IMPORTO > 999999 Then
                        rsModello.Fields("CONFERMA_IMPORTO").Value = "X"
                    Else
                        rsModello.Fields("CONFERMA_IMPORTO").Value = ""
                    End If


                    rsModello.Update()
                End If
                pgbTempo.Value = pgbTempo.Value + 1
                Application.DoEvents()
            Next Progressivo
            rsModello.Close()
        End If


        '---------------------------------------------------------------------------
        '               Memorizzazione dei  dati in FR
        '---------------------------------------------------------------------------

        If lblID.Text <> "" Then
            ' FR follows the same delete-then-reinsert rule, using dsFR and rptcFR.
            Base.Execute("DELETE * FROM FR WHERE ID=" & CLng(lblID.Text) & "")
        End If


        If rptcFR.RowCount > 0 Then

            pgbTempo.Maximum = dsFR.Tables("FR").Rows.Count
            pgbTempo.Value = pgbTempo.Minimum
            rsModello.Open("SELECT * FROM FR", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

            For Progressivo = 0 To dsFR.Tables("FR").Rows.Count - 1

                Dim RigaDSFR As DataRow
                RigaDSFR = dsFR.Tables("FR").Rows.Item(Progressivo)

                If Not RigaDSFR.RowState = DataRowState.Deleted Then
                    rsModello.AddNew()
                    rsModello.Fields("ID").Value = CLng(lblID.Text)
                    rsModello.Fields("CodiceAna").Value = CodAnaAzienda
                    rsModello.Fields("PROGRESSIVO").Value = Progressivo + 1

                    ' FR rows store PARTITA_IVA but no CODICE_FISCALE or document number, and they
                    ' add the OP_REV_CHARGE flag beside the VAT and self-invoice flags.
                    rsModello.Fields("PARTITA_IVA").Value = RigaDSFR!PARTITA_IVA

                    rsModello.Fields("DOC_RIEPILOGATIVO").Value = RigaDSFR!DOC_RIEPILOGATIVO

                    rsModello.Fields("DATA_DOC").Value = RigaDSFR!DATA_DOC
                    rsModello.Fields("DATA_REG").Value = RigaDSFR!DATA_REG

                    rsModello.Fields("IVA_NON_ESPOSTA").Value = RigaDSFR!IVA_NON_ESPOSTA
                    rsModello.Fields("OP_REV_CHARGE").Value = RigaDSFR!OP_REV_CHARGE
                    rsModello.Fields("AUTOFATTURA").Value = RigaDSFR!AUTOFATTURA

                    rsModello.Fields("IMPORTO").Value = RigaDSFR!IMPORTO
                    rsModello.Fields("IMPOSTA").Value = RigaDSFR!IMPOSTA
                    If RigaDSFR!IMPORTO > 999999 Then
                        rsModello.Fields("CONFERMA_IMPORTO").Value = "X"
                    Else
                        rsModello.Fields("CONFERMA_IMPORTO").Value = ""
                    End If

                    rsModello.Update()
                End If
                pgbTempo.Value = pgbTempo.Value + 1
                Application.DoEvents()
            Next Progressivo
            rsModello.Close()
        End If

        '---------------------------------------------------------------------------
        '               Memorizzazione dei  dati in NR
        '---------------------------------------------------------------------------

        If lblID.Text <> "" Then
            ' NR follows the same delete-then-reinsert rule, using dsNR and rptcNR.
            Base.Execute("DELETE * FROM NR WHERE ID=" & CLng(lblID.Text) & "")
        End If


        If rptcNR.RowCount > 0 Then

            pgbTempo.Maximum = dsNR.Tables("NR").Rows.Count
            pgbTempo.Value = pgbTempo.Minimum
            rsModello.Open("SELECT * FROM NR", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

            For Progressivo = 0 To dsNR.Tables("NR").Rows.Count - 1

                Dim RigaDSNR As DataRow
                RigaDSNR = dsNR.Tables("NR").Rows.Item(Progressivo)

                If Not RigaDSNR.RowState = DataRowState.Deleted Then
                    rsModello.AddNew()
                    rsModello.Fields("ID").Value = CLng(lblID.Text)
                    rsModello.Fields("CodiceAna").Value = CodAnaAzienda
                    rsModello.Fields("PROGRESSIVO").Value = Progressivo + 1

                    ' NR rows keep the smallest set of fields: VAT number, the two dates, amount
                    ' and tax.
                    rsModello.Fields("PARTITA_IVA").Value = RigaDSNR!PARTITA_IVA
                    rsModello.Fields("DATA_DOC").Value = RigaDSNR!DATA_DOC
                    rsModello.Fields("DATA_REG").Value = RigaDSNR!DATA_REG
                    rsModello.Fields("IMPORTO").Value = RigaDSNR!IMPORTO
                    rsModello.Fields("IMPOSTA").Value = RigaDSNR!IMPOSTA
                    If RigaDSNR!IMPORTO > 999999 Then
                        rsModello.Fields("CONFERMA_IMPORTO").Value = "X"
                    Else
                        rsModello.Fields("CONFERMA_IMPORTO").Value = ""
                    End If

                    rsModello.Update()
                End If
                pgbTempo.Value = pgbTempo.Value + 1
                Application.DoEvents()
            Next Progressivo
            rsModello.Close()
        End If

        '---------------------------------------------------------------------------
        '               Memorizzazione dei  dati in FN
        '---------------------------------------------------------------------------

        If lblID.Text <> "" Then
            ' FN follows the same delete-then-reinsert rule, using dsFN and rptcFN.
            Base.Execute("DELETE * FROM FN WHERE ID=" & CLng(lblID.Text) & "")
        End If

        If rptcFN.RowCount > 0 Then

            pgbTempo.Maximum = dsFN.Tables("FN").Rows.Count
            pgbTempo.Value = pgbTempo.Minimum
            rsModello.Open("SELECT * FROM FN", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

            For Progressivo = 0 To dsFN.Tables("FN").Rows.Count - 1

                Dim RigaDSFN As DataRow
                RigaDSFN = dsFN.Tables("FN").Rows.Item(Progressivo)


                If Not RigaDSFN.RowState = DataRowState.Deleted Then
                    rsModello.AddNew()
                    rsModello.Fields("ID").Value = CLng(lblID.Text)
                    rsModello.Fields("CodiceAna").Value = CodAnaAzienda
                    rsModello.Fields("PROGRESSIVO").Value = Progressivo + 1

                    ' FN rows hold the personal and company fields of the counterpart like BL, but
                    ' they also carry document data and the leasing flag. They have no CODICE_IVA
                    ' or ID_ANA.
                    rsModello.Fields("COGNOME").Value = RigaDSFN!COGNOME
                    rsModello.Fields("NOME").Value = RigaDSFN!NOME
                    rsModello.Fields("DATA_NASCITA").Value = RigaDSFN!DATA_NASCITA
                    rsModello.Fields("COMUNE_NASCITA").Value = RigaDSFN!COMUNE_NASCITA
                    rsModello.Fields("PROVINCIA_NASCITA").Value = RigaDSFN!PROVINCIA_NASCITA

                    rsModello.Fields("STATO_ESTERO_DOMICILIO").Value = RigaDSFN!STATO_ESTERO_DOMICILIO
                    rsModello.Fields("DENOMINAZIONE").Value = RigaDSFN!DENOMINAZIONE
                    rsModello.Fields("CITTA_SEDE_LEGALE").Value = RigaDSFN!CITTA_SEDE_LEGALE
                    rsModello.Fields("STATO_ESTERO_SEDE_LEGALE").Value = RigaDSFN!STATO_ESTERO_SEDE_LEGALE
                    rsModello.Fields("INDIRIZZO_SEDE_LEGALE").Value = RigaDSFN!INDIRIZZO_SEDE_LEGALE

                    rsModello.Fields("DATA_DOC").Value = RigaDSFN!DATA_DOC
                    rsModello.Fields("DATA_REG").Value = RigaDSFN!DATA_REG
                    rsModello.Fields("N_DOC").Value = RigaDSFN!N_DOC

                    rsModello.Fields("NOLEGGIO_LEASING").Value = RigaDSFN!NOLEGGIO_LEASING

                    rsModello.Fields("IMPORTO").Value = RigaDSFN!IMPORTO
                    rsModello.Fields("IMPOSTA").Value = RigaDSFN!IMPOSTA
                    If RigaDSFN!IMPORTO > 999999 Then
                        rsModello.Fields("CONFERMA_IMPORTO").Value = "X"
                    Else
                        rsModello.Fields("CONFERMA_IMPORTO").Value = ""
                    End If


                    rsModello.Update()
                End If
                pgbTempo.Value = pgbTempo.Value + 1
                Application.DoEvents()

            Next Progressivo
            rsModello.Close()
        End If


        '---------------------------------------------------------------------------
        '               Memorizzazione dei  dati in TU
        '---------------------------------------------------------------------------

        If lblID.Text <> "" Then
            ' TU follows the same delete-then-reinsert rule, using dsTU and rptcTU.
            Base.Execute("DELETE * FROM TU WHERE ID=" & CLng(lblID.Text) & "")
        End If

        If rptcTU.RowCount > 0 Then

            pgbTempo.Maximum = dsTU.Tables("TU").Rows.Count
            pgbTempo.Value = pgbTempo.Minimum
            rsModello.Open("SELECT * FROM TU", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

            For Progressivo = 0 To dsTU.Tables("TU").Rows.Count - 1

                Dim RigaDSTU As DataRow
                RigaDSTU = dsTU.Tables("TU").Rows.Item(Progressivo)

                If Not RigaDSTU.RowState = DataRowState.Deleted Then
                    rsModello.AddNew()
                    rsModello.Fields("ID").Value = CLng(lblID.Text)
                    rsModello.Fields("CodiceAna").Value = CodAnaAzienda
                    rsModello.Fields("PROGRESSIVO").Value = Progressivo + 1

                    rsModello.Fields("COGNOME").Value = RigaDSTU!COGNOME
                    rsModello.Fields("NOME").Value = RigaDSTU!NOME
                    rsModello.Fields("DATA_NASCITA").Value = RigaDSTU!DATA_NASCITA
                    rsModello.Fields("COMUNE_NASCITA").Value = RigaDSTU!COMUNE_NASCITA
                    rsModello.Fields("PROVINCIA_NASCITA").Value = RigaDSTU!PROVINCIA_NASCITA

                    ' TU rows hold a foreign residence (city, country and address) in place of the
                    ' registered-office fields that the other person-and-company sections use.
                    rsModello.Fields("CITTA_ESTERO_RESIDENZA").Value = RigaDSTU!CITTA_ESTERO_RESIDENZA
                    rsModello.Fields("STATO_ESTERO_RESIDENZA").Value = RigaDSTU!STATO_ESTERO_RESIDENZA
                    rsModello.Fields("INDIRIZZO_RESIDENZA").Value = RigaDSTU!INDIRIZZO_RESIDENZA

                    rsModello.Fields("DATA_DOC").Value = RigaDSTU!DATA_DOC
                    rsModello.Fields("DATA_REG").Value = RigaDSTU!DATA_REG
                    rsModello.Fields("N_DOC").Value = RigaDSTU!N_DOC

                    rsModello.Fields("IMPORTO").Value = RigaDSTU!IMPORTO
                    rsModello.Fields("IMPOSTA").Value = RigaDSTU!IMPOSTA
                    If RigaDSTU!IMPORTO > 999999 Then
                        rsModello.Fields("CONFERMA_IMPORTO").Value = "X"
                    Else
                        rsModello.Fields("CONFERMA_IMPORTO").Value = ""
                    End If


                    rsModello.Update()
                End If

                pgbTempo.Value = pgbTempo.Value + 1
                Application.DoEvents()

            Next Progressivo
            rsModello.Close()
        End If


        '---------------------------------------------------------------------------
        '               Memorizzazione dei  dati in SE
        '---------------------------------------------------------------------------

        If lblID.Text <> "" Then
            ' SE is the last section and follows the same delete-then-reinsert rule, using dsSE
            ' and rptcSE.
            Base.Execute("DELETE * FROM SE WHERE ID=" & CLng(lblID.Text) & "")
        End If


        If rptcSE.RowCount > 0 Then

            pgbTempo.Maximum = dsSE.Tables("SE").Rows.Count
            pgbTempo.Value = pgbTempo.Minimum
            rsModello.Open("SELECT * FROM SE", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

            For Progressivo = 0 To dsSE.Tables("SE").Rows.Count - 1

                Dim RigaDSSE As DataRow
                RigaDSSE = dsSE.Tables("SE").Rows.Item(Progressivo)
                If Not RigaDSSE.RowState = DataRowState.Deleted Then
                    rsModello.AddNew()
                    rsModello.Fields("ID").Value = CLng(lblID.Text)
                    rsModello.Fields("CodiceAna").Value = CodAnaAzienda
                    rsModello.Fields("PROGRESSIVO").Value = Progressivo + 1
                    rsModello.Fields("COGNOME").Value = RigaDSSE!COGNOME
                    rsModello.Fields("NOME").Value = RigaDSSE!NOME
                    rsModello.Fields("DATA_NASCITA").Value = RigaDSSE!DATA_NASCITA
                    rsModello.Fields("COMUNE_NASCITA").Value = RigaDSSE!COMUNE_NASCITA
                    rsModello.Fields("PROVINCIA_NASCITA").Value = RigaDSSE!PROVINCIA_NASCITA

                    rsModello.Fields("STATO_ESTERO_DOMICILIO").Value = RigaDSSE!STATO_ESTERO_DOMICILIO
                    rsModello.Fields("DENOMINAZIONE").Value = RigaDSSE!DENOMINAZIONE
                    rsModello.Fields("CITTA_SEDE_LEGALE").Value = RigaDSSE!CITTA_SEDE_LEGALE
                    rsModello.Fields("STATO_ESTERO_SEDE_LEGALE").Value = RigaDSSE!STATO_ESTERO_SEDE_LEGALE
                    rsModello.Fields("INDIRIZZO_SEDE_LEGALE").Value = RigaDSSE!INDIRIZZO_SEDE_LEGALE
                    rsModello.Fields("CODICE_IVA").Value = RigaDSSE!CODICE_IVA


                    rsModello.Fields("DATA_DOC").Value = RigaDSSE!DATA_DOC
                    rsModello.Fields("DATA_REG").Value = RigaDSSE!DATA_REG
                    rsModello.Fields("N_DOC").Value = RigaDSSE!N_DOC

                    rsModello.Fields("IMPORTO").Value = RigaDSSE!IMPORTO
                    rsModello.Fields("IMPOSTA").Value = RigaDSSE!IMPOSTA
                    If RigaDSSE!IMPORTO > 999999 Then
                        rsModello.Fields("CONFERMA_IMPORTO").Value = "X"
                    Else
                        rsModello.Fields("CONFERMA_IMPORTO").Value = ""
                    End If

                    ' Like BL, SE rows also carry ID_ANA from the dataset row.
                    rsModello.Fields("ID_ANA").Value = RigaDSSE!ID_ANA
                    rsModello.Update()
                    ' As in NE, the bar advances only for rows that are written, so deleted rows
                    ' leave it short of its Maximum.
                    pgbTempo.Value = pgbTempo.Value + 1
                    Application.DoEvents()
                End If
            Next Progressivo
            rsModello.Close()
        End If


        ' The formal check is offered only after every section has been written. Until it returns,
        ' the form stays disabled and the progress bar stays visible.
        If MsgBox("Vuoi eseguire il controllo formale dei quadri?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Controllo Formale") = MsgBoxResult.Yes Then
            ControlloFormale()
        End If

        ' The cursor, form and progress controls are restored only on the normal path; the handler
        ' below restores them on a stop.
        Me.Cursor = Cursors.Default
        Me.Enabled = True

        stbPanelLeftTempo.Visible = False
        pgbTempo.Visible = False

        ' Exit Sub keeps the normal path from falling into the error handler.
        Exit Sub

LblErrore:
        ' When GestioneERRORE returns anything other than "N", Resume Next continues with the
        ' statement after the one that failed, so the failing field or row is passed over and the
        ' save goes on. With "N" the save stops here.
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " Salva", False) <> "N" Then Resume Next

        ' On a stop the shared recordset is handed to ChiudiRecordset, whichever table it was open
        ' on at that moment.
        ChiudiRecordset(rsModello)

        ' The form is re-enabled on the error path as well; otherwise it would stay disabled after
        ' a failed save.
        Me.Cursor = Cursors.Default
        Me.Enabled = True

        stbPanelLeftTempo.Visible = False
        pgbTempo.Visible = False


    End Sub


End Class
