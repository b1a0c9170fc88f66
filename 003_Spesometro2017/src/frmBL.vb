' Edits one record held in the shared Dato array through a dialog. Rigo must be called first: it
' sets the BL mode, fills the country and province lists and, when editing, copies Dato(1) to
' Dato(26) into the controls. OK, or Yes in the cancel prompt, runs ControllaDati; if it passes,
' Salva writes the controls back into the same slots, sets Dato(0) to "1" and stores the result of
' SalvaAnagraficha in Dato(26). The identity fields can also be filled from a row of _ANA_CLI_FOR
' picked through frmRicerca, while Modifica and BL keep the mode given to Rigo.
Imports ADODB

Public Class frmBL
    ''' <summary>
    ''' True when Rigo was asked to load an existing row from Dato rather than start with empty
    ''' controls.
    ''' </summary>
    Dim Modifica As Boolean = False
    ''' <summary>
    ''' Set only from Rigo's rBL argument; when True the BL option is forced on and ControllaDati
    ''' skips every amount rule.
    ''' </summary>
    Dim BL As Boolean = False

    Public Sub Rigo(ByVal bModifica As Boolean, ByVal rBL As String)
        ' Only the exact string "BL" turns the mode on; any other value leaves it off.
        If rBL = "BL" Then
            BL = True
        Else
            BL = False
        End If
        ' In BL mode the other two options are cleared and disabled so the record cannot be moved
        ' out of that category; outside BL mode the enabled states are left unchanged.
        If BL Then
            optOP_BL.Enabled = True
            optOP_BL.Checked = True
            optACQ_SERVIZI_NO_RESIDENTI.Checked = False
            optOP_NO_RESIDENTI.Checked = False
            optACQ_SERVIZI_NO_RESIDENTI.Enabled = False
            optOP_NO_RESIDENTI.Enabled = False
        End If
        Me.Modifica = bModifica
        ' The lists must be filled before the SelectedValue assignments below, otherwise a code
        ' read from Dato would have no matching item to select.
        RiempiCombo()
        ' Slots 1 to 26 match the ones Salva writes, so each index names the same field in both
        ' directions.
        If Modifica = True Then
            txtCOGNOME.Text = Dato(1)
            txtNOME.Text = Dato(2)
            txtDATA_NASCITA.Text = Dato(3)
            txtCOMUNE_NASCITA.Text = Dato(4)
            cmbPROVINCIA_NASCITA.SelectedValue = Dato(5)
            cmbSTATO_ESTERO_DOMICILIO.SelectedValue = Dato(6)
            txtDENOMINAZIONE.Text = Dato(7)
            txtCITTA_SEDE_LEGALE.Text = Dato(8)
            cmbSTATO_ESTERO_SEDE_LEGALE.SelectedValue = Dato(9)
            txtINDIRIZZO_SEDE_LEGALE.Text = Dato(10)
            txtCODICE_IVA.Text = Dato(11)
            ' This runs after the BL block above, so in BL mode the stored Dato(12) value decides
            ' the final checked state.
            optOP_BL.Checked = DaXABoolean(Dato(12))
            optOP_NO_RESIDENTI.Checked = DaXABoolean(Dato(13))
            optACQ_SERVIZI_NO_RESIDENTI.Checked = DaXABoolean(Dato(14))
            txtA_IMPONIBILE.Value = Dato(15)
            txtA_IMPOSTA.Value = Dato(16)
            txtA_IMPORTO_BENI.Value = Dato(17)
            txtA_IMPORTO_SERVIZI.Value = Dato(18)
            txtA_NC_IMPONIBILE.Value = Dato(19)
            txtA_NC_IMPOSTA.Value = Dato(20)
            txtP_IMPONIBILE.Value = Dato(21)
            txtP_IMPOSTA.Value = Dato(22)
            txtP_IMPORTO_NO_IVA.Value = Dato(23)
            txtP_NC_IMPONIBILE.Value = Dato(24)
            txtP_NC_IMPOSTA.Value = Dato(25)
            txtID.Value = Dato(26)
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' The dialog closes only when validation passes; on failure ControllaDati has already
        ' shown a message and focused a control, and the form stays open.
        If ControllaDati() = True Then
            Salva()
            Me.Close()
            Me.Dispose()
        End If
    End Sub

    Private Sub Salva()
        ' Marks the row as saved; cmdCancel_Click clears this slot instead when the user declines
        ' to save.
        Dato(0) = "1"
        Dato(1) = txtCOGNOME.Text
        Dato(2) = txtNOME.Text
        Dato(3) = txtDATA_NASCITA.Text
        Dato(4) = txtCOMUNE_NASCITA.Text
        ' An empty selection is stored as an empty string, which Rigo can select again through the
        ' blank first item that RiempiCombo adds.
        If cmbPROVINCIA_NASCITA.SelectedValue = Nothing Then
            Dato(5) = ""
        Else
            Dato(5) = cmbPROVINCIA_NASCITA.SelectedValue
        End If
        If cmbSTATO_ESTERO_DOMICILIO.SelectedValue = Nothing Then
            Dato(6) = ""
        Else
            Dato(6) = cmbSTATO_ESTERO_DOMICILIO.SelectedValue
        End If
        Dato(7) = txtDENOMINAZIONE.Text
        Dato(8) = txtCITTA_SEDE_LEGALE.Text
        If cmbSTATO_ESTERO_SEDE_LEGALE.SelectedValue = Nothing Then
            Dato(9) = ""
        Else
            Dato(9) = cmbSTATO_ESTERO_SEDE_LEGALE.SelectedValue
        End If
        Dato(10) = txtINDIRIZZO_SEDE_LEGALE.Text
        Dato(11) = txtCODICE_IVA.Text
        Dato(12) = DaBooleanAX(optOP_BL.Checked)
        Dato(13) = DaBooleanAX(optOP_NO_RESIDENTI.Checked)
        Dato(14) = DaBooleanAX(optACQ_SERVIZI_NO_RESIDENTI.Checked)
        Dato(15) = txtA_IMPONIBILE.Value
        Dato(16) = txtA_IMPOSTA.Value
        Dato(17) = txtA_IMPORTO_BENI.Value
        Dato(18) = txtA_IMPORTO_SERVIZI.Value
        Dato(19) = txtA_NC_IMPONIBILE.Value
        Dato(20) = txtA_NC_IMPOSTA.Value
        Dato(21) = txtP_IMPONIBILE.Value
        Dato(22) = txtP_IMPOSTA.Value
        Dato(23) = txtP_IMPORTO_NO_IVA.Value
        Dato(24) = txtP_NC_IMPONIBILE.Value
        Dato(25) = txtP_NC_IMPOSTA.Value

        ' Only the id plus Dato(1) to Dato(11), twelve arguments in all, are passed on; the
        ' options and amounts stay only in Dato. CLng turns the id box value into a Long before
        ' the call.
        Dato(26) = SalvaAnagraficha(CLng(txtID.Value), Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11))
    End Sub

    Private Function ControllaDati() As Boolean
        ' Any runtime error jumps to Errore, where GestioneERRORE decides whether checking
        ' continues.
        On Error GoTo Errore

        ' Assumed valid until a rule fails; each failing rule shows one message, focuses a control
        ' and exits, so only the first problem is reported.
        ControllaDati = True
        ' The person group (surname, name, birth date, birth town, province, domicile country) and
        ' the company group (name, city, address, seat country) are alternatives: trimming each
        ' group's concatenated text shows whether any field in it is filled, and both filled is
        ' rejected.
        If Trim(txtCOGNOME.Text & txtNOME.Text & txtDATA_NASCITA.Text & txtCOMUNE_NASCITA.Text & cmbPROVINCIA_NASCITA.Text & cmbSTATO_ESTERO_DOMICILIO.Text) <> "" And Trim(txtDENOMINAZIONE.Text & txtCITTA_SEDE_LEGALE.Text & txtINDIRIZZO_SEDE_LEGALE.Text & cmbSTATO_ESTERO_SEDE_LEGALE.Text) <> "" Then
            MsgBox("Indicare o solo i dati della persona fisica o solo i dati della persona giuridica (i campi sono alternativi).", MsgBoxStyle.Exclamation, "Controllo")
            txtCOGNOME.Focus()
            ControllaDati = False
            Exit Function
        End If
        ' Both empty is rejected as well, so from here on exactly one group is in use.
        If Trim(txtCOGNOME.Text & txtNOME.Text & txtDATA_NASCITA.Text & txtCOMUNE_NASCITA.Text & cmbPROVINCIA_NASCITA.Text & cmbSTATO_ESTERO_DOMICILIO.Text) = "" And Trim(txtDENOMINAZIONE.Text & txtCITTA_SEDE_LEGALE.Text & txtINDIRIZZO_SEDE_LEGALE.Text & cmbSTATO_ESTERO_SEDE_LEGALE.Text) = "" Then
            MsgBox("Indicare i dati della persona fisica o i dati della persona giuridica (i campi sono alternativi).", MsgBoxStyle.Exclamation, "Controllo")
            txtCOGNOME.Focus()
            ControllaDati = False
            Exit Function
        End If
        ' Once the person group is in use, all six of its fields are required; for example a
        ' surname and a birth date with an empty name stop at the 'Nome' message.
        If Trim(txtCOGNOME.Text & txtNOME.Text & txtDATA_NASCITA.Text & txtCOMUNE_NASCITA.Text & cmbPROVINCIA_NASCITA.Text & cmbSTATO_ESTERO_DOMICILIO.Text) <> "" Then
            If Trim(txtCOGNOME.Text) = "" Then
                MsgBox("Campo 'Cognome' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
                txtCOGNOME.Focus()
                ControllaDati = False
                Exit Function
            End If
            If Trim(txtNOME.Text) = "" Then
                MsgBox("Campo 'Nome' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
                txtNOME.Focus()
                ControllaDati = False
                Exit Function
            End If
            If Trim(txtDATA_NASCITA.Text) = "" Then
                MsgBox("Campo 'Data nascita' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
                txtDATA_NASCITA.Focus()
                ControllaDati = False
                Exit Function
            End If
            If Trim(txtCOMUNE_NASCITA.Text) = "" Then
                MsgBox("Campo 'Comune nascita' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
                txtCOMUNE_NASCITA.Focus()
                ControllaDati = False
                Exit Function
            End If
            ' Combo boxes are checked on their displayed text, so the blank first item from
            ' RiempiCombo counts as empty.
            If Trim(cmbPROVINCIA_NASCITA.Text) = "" Then
                MsgBox("Campo 'Provincia nascita' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
                cmbPROVINCIA_NASCITA.Focus()
                ControllaDati = False
                Exit Function
            End If
            If Trim(cmbSTATO_ESTERO_DOMICILIO.Text) = "" Then
                MsgBox("Campo 'Stato estero domicilio' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
                cmbSTATO_ESTERO_DOMICILIO.Focus()
                ControllaDati = False
                Exit Function
            End If
        End If
        ' The same rule for the company group: once any of its four fields has text, all four are
        ' required.
        If Trim(txtDENOMINAZIONE.Text & txtCITTA_SEDE_LEGALE.Text & txtINDIRIZZO_SEDE_LEGALE.Text & cmbSTATO_ESTERO_SEDE_LEGALE.Text) <> "" Then
            If Trim(txtDENOMINAZIONE.Text) = "" Then
                MsgBox("Campo 'Denominazione' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
                txtDENOMINAZIONE.Focus()
                ControllaDati = False
                Exit Function
            End If
            If Trim(txtCITTA_SEDE_LEGALE.Text) = "" Then
                MsgBox("Campo 'Città sede legale' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
                txtCITTA_SEDE_LEGALE.Focus()
                ControllaDati = False
                Exit Function
            End If
            If Trim(txtINDIRIZZO_SEDE_LEGALE.Text) = "" Then
                MsgBox("Campo 'Indirizzo sede legale' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
                txtINDIRIZZO_SEDE_LEGALE.Focus()
                ControllaDati = False
                Exit Function
            End If
            If Trim(cmbSTATO_ESTERO_SEDE_LEGALE.Text) = "" Then
                MsgBox("Campo 'Stato estero sede legale' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
                cmbSTATO_ESTERO_SEDE_LEGALE.Focus()
                ControllaDati = False
                Exit Function
            End If
        End If
        ' Amount rules apply only outside BL mode and only while the BL option is unchecked;
        ' otherwise any amounts are accepted.
        If BL = False Then
            If optOP_BL.Checked = False Then
                ' With the non-resident option also unchecked, the six active-side amounts must
                ' total zero; for example imponibile 100 and imposta 22 give 122 and are rejected.
                If optOP_NO_RESIDENTI.Checked = False Then
                    If txtA_IMPONIBILE.Value + txtA_IMPORTO_BENI.Value + txtA_IMPORTO_SERVIZI.Value + txtA_IMPOSTA.Value + txtA_NC_IMPONIBILE.Value + txtA_NC_IMPOSTA.Value <> 0 Then
                        MsgBox("Non è possibile indicare un importo nelle operazioni attive se non è un'operazione con soggetti non residenti.", MsgBoxStyle.Exclamation, "Controllo")
                        optOP_NO_RESIDENTI.Focus()
                        ControllaDati = False
                        Exit Function
                    End If
                End If
                ' Non-resident operations may carry only the active taxable amount and its tax;
                ' goods, services and both credit-note amounts must total zero.
                If optOP_NO_RESIDENTI.Checked = True Then
                    If txtA_IMPORTO_BENI.Value + txtA_IMPORTO_SERVIZI.Value + txtA_NC_IMPONIBILE.Value + txtA_NC_IMPOSTA.Value <> 0 Then
                        MsgBox("Non è possibile indicare un importo nelle sezioni 4.1, 4.2, 5.1 o 5.2 per operazione con soggetti non residenti.", MsgBoxStyle.Exclamation, "Controllo")
                        optOP_NO_RESIDENTI.Focus()
                        ControllaDati = False
                        Exit Function
                    End If
                End If
                ' Passive-side amounts are allowed only for purchases of services from
                ' non-residents; otherwise all five must total zero.
                If optACQ_SERVIZI_NO_RESIDENTI.Checked = False Then
                    If txtP_IMPONIBILE.Value + txtP_IMPORTO_NO_IVA.Value + txtP_IMPOSTA.Value + txtP_NC_IMPONIBILE.Value + txtP_NC_IMPOSTA.Value <> 0 Then
                        MsgBox("Non è possibile indicare un importo nelle operazioni passive se non è un acquisto di servizi da non residenti.", MsgBoxStyle.Exclamation, "Controllo")
                        optACQ_SERVIZI_NO_RESIDENTI.Focus()
                        ControllaDati = False
                        Exit Function
                    End If
                End If
                ' For those purchases only P_IMPONIBILE and P_IMPOSTA may be non-zero.
                If optACQ_SERVIZI_NO_RESIDENTI.Checked = True Then
                    If txtP_IMPORTO_NO_IVA.Value + txtP_NC_IMPONIBILE.Value + txtP_NC_IMPOSTA.Value <> 0 Then
                        MsgBox("Non è possibile indicare un importo nelle sezioni 7.1, 8.1 e 8.2 per acquisti di servizi da non residenti.", MsgBoxStyle.Exclamation, "Controllo")
                        optOP_NO_RESIDENTI.Focus()
                        ControllaDati = False
                        Exit Function
                    End If
                End If
            End If
        End If
        Exit Function
Errore:
        ' If GestioneERRORE returns anything but "N", Resume Next continues after the failing
        ' statement with the result unchanged; "N" ends the check as failed.
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " ControllaDati", False) <> "N" Then
            Resume Next
        Else
            ControllaDati = False
        End If
    End Function

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' The style adds vbOKCancel (1) and AbortRetryIgnore (2) to get 3, the YesNoCancel button
        ' set, plus the question icon; that is why the cases test Yes and No.
        Select Case MsgBox("Salvare prima di uscire?", vbOKCancel + vbQuestion + MsgBoxStyle.AbortRetryIgnore, Me.Text)
            Case MsgBoxResult.No
                ' An empty Dato(0) records that the row was not saved.
                Dato(0) = ""
                Me.Close()
                Me.Dispose()
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Case MsgBoxResult.Yes
                If ControllaDati() = True Then
                    Salva()
                    Me.Close()
                    Me.Dispose()
                Else
                    ' Setting DialogResult to None keeps a modal form open so the user can correct
                    ' the field that failed.
                    Me.DialogResult = Windows.Forms.DialogResult.None
                End If
            Case Else
                ' Cancel, or closing the prompt, returns Cancel without touching Dato.
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End Select
    End Sub

    Private Sub RiempiCombo()
        Dim RsNazioneD As New ADODB.Recordset

        cmbSTATO_ESTERO_DOMICILIO.Items.Clear()
        cmbSTATO_ESTERO_SEDE_LEGALE.Items.Clear()

        ' Each list starts with a blank item whose value is an empty string, matching what Salva
        ' stores when nothing is selected.
        cmbSTATO_ESTERO_DOMICILIO.Items.Add("", "")
        cmbSTATO_ESTERO_SEDE_LEGALE.Items.Add("", "")
        ' Countries appear by description in alphabetical order and are selected by CODICE, the
        ' value that is saved into Dato.
        RsNazioneD.Open("SELECT * FROM [_PAESI_INTERNAZIONALI] ORDER BY DESCRIZIONE", Base, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Do While Not RsNazioneD.EOF
            cmbSTATO_ESTERO_DOMICILIO.Items.Add(RsNazioneD.Fields("DESCRIZIONE").Value, RsNazioneD.Fields("CODICE").Value)
            cmbSTATO_ESTERO_SEDE_LEGALE.Items.Add(RsNazioneD.Fields("DESCRIZIONE").Value, RsNazioneD.Fields("CODICE").Value)
            RsNazioneD.MoveNext()
        Loop

        RsNazioneD.Close()

        cmbPROVINCIA_NASCITA.Items.Clear()
        cmbPROVINCIA_NASCITA.Items.Add("", "")
        RsNazioneD.Open("SELECT * FROM [_PROVINCE] ORDER BY DESCRIZIONE", Base, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Do While Not RsNazioneD.EOF
            ' Province items show the description followed by the code, e.g. "Roma - RM", while
            ' their value is only the code.
            cmbPROVINCIA_NASCITA.Items.Add(RsNazioneD.Fields("DESCRIZIONE").Value & " - " & RsNazioneD.Fields("CODICE").Value, RsNazioneD.Fields("CODICE").Value)
            RsNazioneD.MoveNext()
        Loop
        RsNazioneD.Close()

    End Sub

    ''' <summary>
    ''' Clears the birth date when IsDate does not accept its text, so ControllaDati then reports
    ''' the field as missing.
    ''' </summary>
    Private Sub txtDATA_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        txtDATA_NASCITA.LostFocus
        Dim tBox As Janus.Windows.GridEX.EditControls.MaskedEditBox

        ' The sender is cast only to read its Name, so more date boxes could share this handler
        ' through new cases.
        tBox = sender

        Select Case tBox.Name
            Case "txtDATA_NASCITA"
                If Not IsDate(txtDATA_NASCITA.Text) Then
                    txtDATA_NASCITA.Text = ""
                End If
        End Select
    End Sub

    Private Sub cmdHelpAna_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelpAna.Click
        ' frmRicerca is built on _ANA_CLI_FOR and shown modally; the chosen key comes back in
        ' RisultatoRicerca, and nothing happens when it is empty.
        frmRicerca.CortruisciRicerca("_ANA_CLI_FOR", "")
        frmRicerca.ShowDialog()

        If RisultatoRicerca <> "" Then
            ' The key goes into txtID first, so a later Salva passes it on to SalvaAnagraficha.
            txtID.Value = CLng(RisultatoRicerca)
            Denominazione_CLIFOR(RisultatoRicerca)
        End If
    End Sub

    Private Sub Denominazione_CLIFOR(ByVal ID As String)
        On Error GoTo Errore
        Dim rsTemp As New ADODB.Recordset

        ' CLng converts the id before it is joined into the SQL text, so a non-numeric id raises
        ' an error that Errore handles.
        rsTemp.Open("SELECT * FROM [_ANA_CLI_FOR] WHERE ID=" & CLng(ID) & "" & "", Base, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)
        ' When no row matches, the form keeps its current values.
        If Not rsTemp.EOF Then
            ' Non-null columns overwrite the form. A null column clears the field, so nothing from
            ' a previously chosen record is kept.
            If Not IsDBNull(rsTemp.Fields("COGNOME").Value) Then txtCOGNOME.Text = rsTemp.Fields("COGNOME").Value Else txtCOGNOME.Text = ""
            If Not IsDBNull(rsTemp.Fields("NOME").Value) Then txtNOME.Text = rsTemp.Fields("NOME").Value Else txtNOME.Text = ""
            If Not IsDBNull(rsTemp.Fields("DATA_NASCITA").Value) Then txtDATA_NASCITA.Text = rsTemp.Fields("DATA_NASCITA").Value Else txtDATA_NASCITA.Text = ""
            If Not IsDBNull(rsTemp.Fields("COMUNE_NASCITA").Value) Then txtCOMUNE_NASCITA.Text = rsTemp.Fields("COMUNE_NASCITA").Value Else txtCOMUNE_NASCITA.Text = ""
            ' Codes are matched against the items loaded by RiempiCombo; a null code selects the
            ' blank item.
            If Not IsDBNull(rsTemp.Fields("PROVINCIA_NASCITA").Value) Then cmbPROVINCIA_NASCITA.SelectedValue = rsTemp.Fields("PROVINCIA_NASCITA").Value Else cmbPROVINCIA_NASCITA.SelectedValue = ""
            If Not IsDBNull(rsTemp.Fields("STATO_ESTERO_DOMICILIO").Value) Then cmbSTATO_ESTERO_DOMICILIO.SelectedValue = rsTemp.Fields("STATO_ESTERO_DOMICILIO").Value Else cmbSTATO_ESTERO_DOMICILIO.SelectedValue = ""
            If Not IsDBNull(rsTemp.Fields("DENOMINAZIONE").Value) Then txtDENOMINAZIONE.Text = rsTemp.Fields("DENOMINAZIONE").Value Else txtDENOMINAZIONE.Text = ""
            If Not IsDBNull(rsTemp.Fields("CITTA_SEDE_LEGALE").Value) Then txtCITTA_SEDE_LEGALE.Text = rsTemp.Fields("CITTA_SEDE_LEGALE").Value Else txtCITTA_SEDE_LEGALE.Text = ""
            If Not IsDBNull(rsTemp.Fields("STATO_ESTERO_SEDE_LEGALE").Value) Then cmbSTATO_ESTERO_SEDE_LEGALE.SelectedValue = rsTemp.Fields("STATO_ESTERO_SEDE_LEGALE").Value Else cmbSTATO_ESTERO_SEDE_LEGALE.SelectedValue = ""
            If Not IsDBNull(rsTemp.Fields("INDIRIZZO_SEDE_LEGALE").Value) Then txtINDIRIZZO_SEDE_LEGALE.Text = rsTemp.Fields("INDIRIZZO_SEDE_LEGALE").Value Else txtINDIRIZZO_SEDE_LEGALE.Text = ""
            If Not IsDBNull(rsTemp.Fields("CODICE_IVA").Value) Then txtCODICE_IVA.Text = rsTemp.Fields("CODICE_IVA").Value Else txtCODICE_IVA.Text = ""
        End If

        rsTemp.Close()
        Exit Sub
Errore:
        ' Errors not answered with "N" resume at the next statement, so one failing column does
        ' not stop the remaining fields from loading.
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " Denominazione_CLIFOR", False) <> "N" Then
            Resume Next
        End If
    End Sub

End Class
