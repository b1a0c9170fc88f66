' Runs a dialog for editing one detail record, exchanging data with the calling screen through the
' shared Dato array. Rigo must be called first: it sets the mode flags, fills the combos and, in
' edit mode, copies Dato(1) to Dato(17) into the controls. OK, or Yes on the cancel prompt, runs
' ControllaDati and then Salva, which writes the controls back into the same Dato slots and sets
' Dato(0) to "1"; No clears Dato(0). The SE flag switches the expected registration year between
' 2017 and 2016 and changes the rules for state code "037" and the VAT code. The lookup button
' copies a record from _ANA_CLI_FOR into the person and company fields.
Option Explicit On
Imports ADODB
Imports Janus.Windows.GridEX.EditControls

Public Class frmSE

    ''' <summary>
    ''' Set only by Rigo; when True the controls are loaded from Dato instead of keeping their
    ''' designer defaults.
    ''' </summary>
    Private Modifica As Boolean = False
    ''' <summary>
    ''' True only when Rigo receives exactly "SE"; it selects the 2017 year check and the stricter
    ''' "037" and VAT code rules in ControllaDati.
    ''' </summary>
    Private SE As Boolean = False
    ''' <summary>
    ''' Riceve dati da maschera precedente
    ''' </summary>
    Public Sub Rigo(ByVal bModifica As Boolean, ByVal rSE As String)

        ' Any other value, including an empty string, selects the non-SE rules.
        If rSE = "SE" Then
            SE = True
        Else
            SE = False
        End If

        Modifica = bModifica
        ' The combos must hold their items before the SelectedValue assignments below, because a
        ' value can only be matched against items that exist.
        Call RiempiCombo()

        If Modifica = True Then
            ' Dato slot layout: 1 to 6 person data, 7 to 10 company data, 11 VAT code, 12 to 14
            ' document data, 15 and 16 amounts, 17 record ID. Salva writes the same layout back,
            ' so any change to a slot must be made in both methods.
            txtCOGNOME.Text = Dato(1)
            txtNOME.Text = Dato(2)
            txtDATA_NASCITA.Text = Dato(3)
            txtCOMUNE_NASCITA.Text = Dato(4)

            ' Province and state slots hold CODICE values, which RiempiCombo stores as each item's
            ' value.
            cmbPROVINCIA_NASCITA.SelectedValue = Dato(5)
            cmbSTATO_ESTERO_DOMICILIO.SelectedValue = Dato(6)
            txtDENOMINAZIONE.Text = Dato(7)
            txtCITTA_SEDE_LEGALE.Text = Dato(8)
            cmbSTATO_ESTERO_SEDE_LEGALE.SelectedValue = Dato(9)
            txtINDIRIZZO_SEDE_LEGALE.Text = Dato(10)
            txtCODICE_IVA.Text = Dato(11)
            txtDATA_DOC.Text = Dato(12)
            txtDATA_REG.Text = Dato(13)
            txtN_DOC.Text = Dato(14)
            txtIMPORTO.Value = Dato(15)
            txtIMPOSTA.Value = Dato(16)
            txtID.Value = Dato(17)
        End If
    End Sub

    ''' <summary>
    ''' Click OK esce dalla maschera
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Salva runs only after every check passes; on failure the form stays open with focus on
        ' the field that failed.
        If ControllaDati() Then
            Call Salva()
            Me.Close()
            Me.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Salva i dati del dettaglio
    ''' </summary>
    Private Sub Salva()
        'registro
        Dato(0) = "1"
        ' Dato(0) was just set to "1", which the No branch of cmdCancel_Click clears to an empty
        ' string, so the caller can tell a save from a discard.
        Dato(1) = txtCOGNOME.Text
        Dato(2) = txtNOME.Text
        Dato(3) = txtDATA_NASCITA.Text
        Dato(4) = txtCOMUNE_NASCITA.Text
        ' No selection and the empty first item both compare equal to Nothing here, so both are
        ' stored as an empty string.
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
        Dato(12) = txtDATA_DOC.Text
        Dato(13) = txtDATA_REG.Text
        Dato(14) = txtN_DOC.Text
        Dato(15) = txtIMPORTO.Value
        Dato(16) = txtIMPOSTA.Value
        ' SalvaAnagraficha gets the current ID (from Rigo or from the lookup) plus the person,
        ' company and VAT fields. Its return value goes into slot 17, so a later Rigo call in edit
        ' mode shows that ID.
        Dato(17) = SalvaAnagraficha(txtID.Value, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11))

    End Sub

    ''' <summary>
    ''' Controllo che siano inseriti i campi obbligatori
    ''' </summary>
    Private Function ControllaDati() As Boolean
        On Error GoTo errTrap

        ' Starts True; each failed check shows a message, focuses the field, sets False and exits,
        ' so only the first problem found is reported.
        ControllaDati = True

        'controllo in Numero Fattura
        If Trim(txtN_DOC.Text) = "" Then
            MsgBox("Campo 'Numero Fattura' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
            txtN_DOC.Focus()
            ControllaDati = False
            Exit Function
        End If

        'controllo la data di registrazione
        If txtDATA_REG.Text <> "" Then
            If IsDate(txtDATA_REG.Text) = True Then
                ' Example: "15/03/2016" passes only when SE is False; with SE True only a 2017
                ' year passes.
                If SE = True Then
                    If Year(CDate(txtDATA_REG.Text)) <> 2017 Then
                        MsgBox("Anno registrazione differente dall'anno di riferimento del modello (2017)", MsgBoxStyle.Exclamation, "Controllo")
                        txtDATA_REG.Focus()
                        ControllaDati = False
                        Exit Function
                    End If
                Else
                    If Year(CDate(txtDATA_REG.Text)) <> 2016 Then
                        MsgBox("Anno registrazione differente dall'anno di riferimento del modello (2016).", MsgBoxStyle.Exclamation, "Controllo")
                        txtDATA_REG.Focus()
                        ControllaDati = False
                        Exit Function
                    End If
                End If
            Else
                MsgBox("Formato data errato.", MsgBoxStyle.Exclamation, "Controllo")
                txtDATA_REG.Focus()
                ControllaDati = False
                Exit Function
            End If
        End If

        'importo o imposta <=0
        If txtIMPORTO.Value + txtIMPOSTA.Value <= 0 Then
            MsgBox("Campo 'Importo o Imposta' devono essere maggiori o diversi da 0.", 48, "Controllo")
            txtIMPORTO.Focus()
            ControllaDati = False
            Exit Function
        End If

        ' A zero amount with a positive tax is allowed only after confirmation; No is the default
        ' button.
        If txtIMPORTO.Value = 0 Then
            If MsgBox("Campo 'Importo' uguale a 0. Continuare?", vbQuestion + vbYesNo + vbDefaultButton2, "Controllo") = vbNo Then
                txtIMPORTO.Focus()
                ControllaDati = False
                Exit Function
            End If
        End If
        If txtIMPORTO.Value <> 0 Then
            ' 22% of the amount, converted to Long, so the fraction is rounded away. Example:
            ' amount 1000 gives 220; a tax of 221 differs by 1 and passes, 222 asks for
            ' confirmation. Amount 10 gives 2, so a tax of 3.5 asks.
            Dim lAliMax As Long = txtIMPORTO.Value * 22 / 100
            If (txtIMPOSTA.Value - lAliMax) > 1 Then
                If MsgBox("L'imposta non può essere superiore all'aliquota massima dell'importo. Continuare?", vbQuestion + vbYesNo + vbDefaultButton2, "Controllo") = vbNo Then
                    txtIMPOSTA.Focus()
                    ControllaDati = False
                    Exit Function
                End If
            End If
        End If


        ' The person group (surname to domicile state) and the company group (name to legal seat
        ' state) are alternatives: both filled or both empty is rejected. Combo Text is used, so
        ' any selected non-empty item counts as filled.
        If Trim(txtCOGNOME.Text & txtNOME.Text & txtDATA_NASCITA.Text & txtCOMUNE_NASCITA.Text & cmbPROVINCIA_NASCITA.Text & cmbSTATO_ESTERO_DOMICILIO.Text) <> "" And Trim(txtDENOMINAZIONE.Text & txtCITTA_SEDE_LEGALE.Text & txtINDIRIZZO_SEDE_LEGALE.Text & cmbSTATO_ESTERO_SEDE_LEGALE.Text) <> "" Then
            MsgBox("Indicare o solo i dati della persona fisica o solo i dati della persona giuridica (i campi sono alternativi).", MsgBoxStyle.Exclamation, "Controllo")
            txtCOGNOME.Focus()
            ControllaDati = False
            Exit Function
        ElseIf Trim(txtCOGNOME.Text & txtNOME.Text & txtDATA_NASCITA.Text & txtCOMUNE_NASCITA.Text & cmbPROVINCIA_NASCITA.Text & cmbSTATO_ESTERO_DOMICILIO.Text) = "" And Trim(txtDENOMINAZIONE.Text & txtCITTA_SEDE_LEGALE.Text & txtINDIRIZZO_SEDE_LEGALE.Text & cmbSTATO_ESTERO_SEDE_LEGALE.Text) = "" Then
            MsgBox("Indicare i dati della persona fisica o i dati della persona giuridica (i campi sono alternativi).", MsgBoxStyle.Exclamation, "Controllo")
            txtCOGNOME.Focus()
            ControllaDati = False
            Exit Function
        ElseIf Trim(txtCOGNOME.Text & txtNOME.Text & txtDATA_NASCITA.Text & txtCOMUNE_NASCITA.Text & cmbPROVINCIA_NASCITA.Text & cmbSTATO_ESTERO_DOMICILIO.Text) <> "" Then
            If Trim(txtCOGNOME.Text) = "" Then
                MsgBox("Campo 'Cognome' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
                txtCOGNOME.Focus()
                ControllaDati = False
                Exit Function
            ElseIf Trim(txtNOME.Text) = "" Then
                MsgBox("Campo 'Nome' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
                txtNOME.Focus()
                ControllaDati = False
                Exit Function
            ElseIf Trim(txtDATA_NASCITA.Text) = "" Then
                MsgBox("Campo 'Data nascita' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
                txtDATA_NASCITA.Focus()
                ControllaDati = False
                Exit Function
            ElseIf Trim(txtCOMUNE_NASCITA.Text) = "" Then
                MsgBox("Campo 'Comune nascita' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
                txtCOMUNE_NASCITA.Focus()
                ControllaDati = False
                Exit Function
            ElseIf Trim(cmbPROVINCIA_NASCITA.Text) = "" Then
                MsgBox("Campo 'Provincia nascita' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
                cmbPROVINCIA_NASCITA.Focus()
                ControllaDati = False
                Exit Function
            ElseIf Trim(cmbSTATO_ESTERO_DOMICILIO.Text) = "" Then
                MsgBox("Campo 'Stato estero domicilio' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
                cmbSTATO_ESTERO_DOMICILIO.Focus()
                ControllaDati = False
                Exit Function
            Else
                ' In SE mode the domicile state must be code "037" and the VAT code is required.
                ' Otherwise the VAT code may be filled only when the state is "037".
                If SE = True Then
                    If cmbSTATO_ESTERO_DOMICILIO.SelectedValue <> "037" Then
                        MsgBox("Lo stato estero del domicilio può essere solo di San Marino", MsgBoxStyle.Exclamation, "Controllo")
                        txtCODICE_IVA.Focus()
                        ControllaDati = False
                        Exit Function
                    End If
                    If Trim(txtCODICE_IVA.Text) = "" Then
                        MsgBox("Il codice identificativo IVA obbligatorio per Acquisti da operatori di San Marino", MsgBoxStyle.Exclamation, "Controllo")
                        txtCODICE_IVA.Focus()
                        ControllaDati = False
                        Exit Function
                    End If
                Else
                    If cmbSTATO_ESTERO_DOMICILIO.SelectedValue <> "037" And txtCODICE_IVA.Text <> "" Then
                        MsgBox("Il codice identificativo IVA può essere indicato esclusivamente nel caso di Acquisti da operatori di San Marino", MsgBoxStyle.Exclamation, "Controllo")
                        txtCODICE_IVA.Focus()
                        ControllaDati = False
                        Exit Function
                    End If
                End If
            End If
        End If

        ' Both groups filled and both empty were rejected above, so this block runs only when the
        ' person group is empty and the company group is in use.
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
            ' The same SE and VAT code rules as for the person's domicile, applied to the legal
            ' seat state.
            If SE = True Then
                If cmbSTATO_ESTERO_SEDE_LEGALE.SelectedValue <> "037" Then
                    MsgBox("Lo stato estero della sede legale può essere solo di San Marino", MsgBoxStyle.Exclamation, "Controllo")
                    txtCODICE_IVA.Focus()
                    ControllaDati = False
                    Exit Function
                End If
                If Trim(txtCODICE_IVA.Text) = "" Then
                    MsgBox("Il codice identificativo IVA obbligatorio per Acquisti da operatori di San Marino", MsgBoxStyle.Exclamation, "Controllo")
                    txtCODICE_IVA.Focus()
                    ControllaDati = False
                    Exit Function
                End If
            Else
                If cmbSTATO_ESTERO_SEDE_LEGALE.SelectedValue <> "037" And txtCODICE_IVA.Text <> "" Then
                    MsgBox("Il codice identificativo IVA può essere indicato esclusivamente nel caso di Acquisti da operatori di San Marino", MsgBoxStyle.Exclamation, "Controllo")
                    txtCODICE_IVA.Focus()
                    ControllaDati = False
                    Exit Function
                End If
            End If
        End If


        ' Reached only when every check passed, so the function returns True.
        Exit Function
errTrap:
        ' An "N" answer refuses the data.
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " ControllaDati", False) <> "N" Then
            ' Resume Next continues after the failing statement, so the remaining checks still run
            ' and the function can still return True.
            Resume Next
        Else
            ControllaDati = False
        End If
    End Function

    ''' <summary>
    ''' Click esce senza salvare
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Yes, No and Cancel map to save-and-close, discard-and-close, and no change to Dato.
        Select Case MsgBox("Salvare prima di uscire?", vbQuestion + vbYesNoCancel, Me.Text)
            Case MsgBoxResult.No
                ' An empty Dato(0) tells the caller nothing was saved; the other slots keep
                ' whatever they held before.
                Dato(0) = ""
                Me.Close()
                Me.Dispose()
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Case MsgBoxResult.Yes
                ' The same path as OK: Salva runs only after validation passes.
                If ControllaDati() Then
                    Call Salva()
                    Me.Close()
                    Me.Dispose()
                Else
                    ' None keeps a modal dialog open so the user can correct the field that
                    ' ControllaDati focused.
                    Me.DialogResult = Windows.Forms.DialogResult.None
                End If
            Case Else
                ' Reached by Cancel or by closing the message box; Dato is left untouched.
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' A single Recordset is reused for both queries, so each must be closed before the next Open.
    ''' Both use the shared connection Base and read-only cursors.
    ''' </summary>
    Private Sub RiempiCombo()
        Dim Rs As Recordset = New Recordset

        cmbSTATO_ESTERO_DOMICILIO.Items.Clear()
        cmbSTATO_ESTERO_SEDE_LEGALE.Items.Clear()
        ' The leading empty item, with value "", lets the user clear a selection; Salva stores it
        ' as an empty string.
        cmbSTATO_ESTERO_DOMICILIO.Items.Add("", "")
        cmbSTATO_ESTERO_SEDE_LEGALE.Items.Add("", "")
        Rs.Open("SELECT * FROM [_PAESI_INTERNAZIONALI] ORDER BY DESCRIZIONE", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Do While Not Rs.EOF
            ' Both state combos get the same list, with DESCRIZIONE shown and CODICE as the value
            ' that Rigo and Salva use.
            cmbSTATO_ESTERO_DOMICILIO.Items.Add(Rs.Fields("DESCRIZIONE").Value, Rs.Fields("CODICE").Value)
            cmbSTATO_ESTERO_SEDE_LEGALE.Items.Add(Rs.Fields("DESCRIZIONE").Value, Rs.Fields("CODICE").Value)
            Rs.MoveNext()
        Loop
        Rs.Close()

        cmbPROVINCIA_NASCITA.Items.Clear()
        cmbPROVINCIA_NASCITA.Items.Add("", "")
        Rs.Open("SELECT * FROM [_PROVINCE] ORDER BY DESCRIZIONE", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Do While Not Rs.EOF
            ' Shown as "DESCRIZIONE - CODICE", but the value is CODICE alone, matching what Salva
            ' stores in Dato(5).
            cmbPROVINCIA_NASCITA.Items.Add(Rs.Fields("DESCRIZIONE").Value & " - " & Rs.Fields("CODICE").Value, Rs.Fields("CODICE").Value)
            Rs.MoveNext()
        Loop
        Rs.Close()
    End Sub

    ''' <summary>
    ''' One handler serves the three date boxes, choosing the control by its Name. Any text that
    ''' IsDate rejects is erased on leaving the box, so Salva stores an unparseable date as an empty
    ''' string.
    ''' </summary>
    Private Sub txtDATA_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDATA_DOC.LostFocus, txtDATA_NASCITA.LostFocus, txtDATA_REG.LostFocus
        ' The cast assumes every attached control is a MaskedEditBox.
        Dim Oggetto As String = CType(sender, MaskedEditBox).Name

        Select Case Oggetto
            Case "txtDATA_DOC"
                If IsDate(txtDATA_DOC.Text) = False Then
                    txtDATA_DOC.Text = ""
                End If
            Case "txtDATA_NASCITA"
                If IsDate(txtDATA_NASCITA.Text) = False Then
                    txtDATA_NASCITA.Text = ""
                End If
            Case "txtDATA_REG"
                If IsDate(txtDATA_REG.Text) = False Then
                    txtDATA_REG.Text = ""
                End If
        End Select
    End Sub

    Private Sub cmdHelpAna_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelpAna.Click
        ' The search form returns its choice through the shared RisultatoRicerca; an empty value
        ' means nothing was chosen.
        frmRicerca.CortruisciRicerca("_ANA_CLI_FOR", "")
        frmRicerca.ShowDialog()

        If RisultatoRicerca <> "" Then
            ' CLng requires the returned value to be numeric text.
            txtID.Value = CLng(RisultatoRicerca)
            Call Denominazione_CLIFOR(RisultatoRicerca)
        End If

    End Sub

    ''' <summary>
    ''' Loads one _ANA_CLI_FOR row by ID and copies only non-null columns. Fields whose column is
    ''' null keep their current text, so picking a company after typing person data leaves both
    ''' groups filled, and ControllaDati then rejects the record.
    ''' </summary>
    Private Sub Denominazione_CLIFOR(ByVal ID As String)
        On Error GoTo errTrap
        'Recordset Risultato ricerca
        Dim Rs_CLIFOR As Recordset = New Recordset

        ' The ID passes through CLng before it is put into the SQL text, so only a number reaches
        ' the query; a non-numeric ID raises an error that goes to errTrap.
        Rs_CLIFOR.Open("SELECT * FROM [_ANA_CLI_FOR] WHERE ID=" & CLng(ID) & "", Base, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
        If Rs_CLIFOR.EOF = False Then

            If IsDBNull(Rs_CLIFOR.Fields("COGNOME").Value) = False Then
                txtCOGNOME.Text = Rs_CLIFOR.Fields("COGNOME").Value
            End If
            If IsDBNull(Rs_CLIFOR.Fields("NOME").Value) = False Then
                txtNOME.Text = Rs_CLIFOR.Fields("NOME").Value
            End If
            If IsDBNull(Rs_CLIFOR.Fields("DATA_NASCITA").Value) = False Then
                txtDATA_NASCITA.Text = Rs_CLIFOR.Fields("DATA_NASCITA").Value
            End If
            If IsDBNull(Rs_CLIFOR.Fields("COMUNE_NASCITA").Value) = False Then
                txtCOMUNE_NASCITA.Text = Rs_CLIFOR.Fields("COMUNE_NASCITA").Value
            End If
            If IsDBNull(Rs_CLIFOR.Fields("PROVINCIA_NASCITA").Value) = False Then
                ' Province and state columns hold codes that are matched against the CODICE values
                ' loaded by RiempiCombo.
                cmbPROVINCIA_NASCITA.SelectedValue = Rs_CLIFOR.Fields("PROVINCIA_NASCITA").Value
            End If
            If IsDBNull(Rs_CLIFOR.Fields("STATO_ESTERO_DOMICILIO").Value) = False Then
                cmbSTATO_ESTERO_DOMICILIO.SelectedValue = Rs_CLIFOR.Fields("STATO_ESTERO_DOMICILIO").Value
            End If

            If IsDBNull(Rs_CLIFOR.Fields("DENOMINAZIONE").Value) = False Then
                txtDENOMINAZIONE.Text = Rs_CLIFOR.Fields("DENOMINAZIONE").Value
            End If
            If IsDBNull(Rs_CLIFOR.Fields("CITTA_SEDE_LEGALE").Value) = False Then
                txtCITTA_SEDE_LEGALE.Text = Rs_CLIFOR.Fields("CITTA_SEDE_LEGALE").Value
            End If
            If IsDBNull(Rs_CLIFOR.Fields("STATO_ESTERO_SEDE_LEGALE").Value) = False Then
                cmbSTATO_ESTERO_SEDE_LEGALE.SelectedValue = Rs_CLIFOR.Fields("STATO_ESTERO_SEDE_LEGALE").Value
            End If
            If IsDBNull(Rs_CLIFOR.Fields("INDIRIZZO_SEDE_LEGALE").Value) = False Then
                txtINDIRIZZO_SEDE_LEGALE.Text = Rs_CLIFOR.Fields("INDIRIZZO_SEDE_LEGALE").Value
            End If

            If IsDBNull(Rs_CLIFOR.Fields("CODICE_IVA").Value) = False Then
                txtCODICE_IVA.Text = Rs_CLIFOR.Fields("CODICE_IVA").Value
            End If

        End If
        Rs_CLIFOR.Close()

        Exit Sub
errTrap:
        ' Any answer other than "N" resumes after the failing statement, so the remaining fields
        ' are still copied.
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " Denominazione_CLIFOR", False) <> "N" Then
            Resume Next
        End If
    End Sub

End Class
