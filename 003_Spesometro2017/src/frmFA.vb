' Edits one record held in the Dato array through a dialog. Rigo copies Dato(1) to Dato(16) into
' the controls when editing. OK, or Yes on the Cancel prompt, runs ControllaDati and then Salva,
' which writes the controls back and sets Dato(0) to "1". Answering No on the Cancel prompt sets
' Dato(0) to "" instead, so Dato(0) records whether the values were saved. Two event handlers keep
' the summary-document flag and the CF/PIVA fields mutually exclusive.
Imports System.ComponentModel
Public Class frmFA

    Private Modifica As Boolean = False
    ''' <summary>
    ''' Call this before showing the form; with bModifica False the controls are left as they are.
    ''' The Dato indexes match Salva's one for one. The checkbox is set after the two text boxes, so
    ''' a stored summary flag of true fires its CheckedChanged handler and clears the CF and PIVA
    ''' that were just loaded.
    ''' </summary>
    Public Sub Rigo(ByVal bModifica As Boolean)
        Modifica = bModifica
        If Modifica Then
            txtPIVA.Text = Dato(1)
            txtCF.Text = Dato(2)
            chkDOC_RIEPILOGATIVO.Checked = DaXABoolean(Dato(3))
            txtN_ATTIVE.Value = Dato(4)
            txtN_PASSIVE.Value = Dato(5)
            cmbNOLEGGIO.SelectedValue = Dato(6)
            txtATTIVE_IMPONIBILE.Value = Dato(7)
            txtATTIVE_IMPOSTA.Value = Dato(8)
            txtATTIVE_IVA_NO_ESPOSTA.Value = Dato(9)
            txtATTIVE_NC.Value = Dato(10)
            txtATTIVE_IMPOSTA_NC.Value = Dato(11)
            txtPASSIVE_IMPONIBILE.Value = Dato(12)
            txtPASSIVE_IMPOSTA.Value = Dato(13)
            txtPASSIVE_IVA_NO_ESPOSTA.Value = Dato(14)
            txtPASSIVE_NC.Value = Dato(15)
            txtPASSIVE_IMPOSTA_NC.Value = Dato(16)
        End If

    End Sub

    ''' <summary>
    ''' If validation fails the form stays open, with focus on the field that failed.
    ''' </summary>
    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
        If ControllaDati() Then
            Salva()
            Me.Close()
            Me.Dispose()
        End If
    End Sub

    Private Sub Salva()
        ' Dato(0) = "1" marks the record as saved, while cmdCancel_Click sets it to "" when the
        ' user discards.
        Dato(0) = "1"
        Dato(1) = txtPIVA.Text
        Dato(2) = txtCF.Text
        Dato(3) = DaBooleanAX(chkDOC_RIEPILOGATIVO.Checked)
        Dato(4) = txtN_ATTIVE.Value
        Dato(5) = txtN_PASSIVE.Value
        ' An unselected combo yields Nothing, which is stored as an empty string.
        If Not (cmbNOLEGGIO.SelectedValue = Nothing) Then
            Dato(6) = cmbNOLEGGIO.SelectedValue
        Else
            Dato(6) = ""
        End If
        Dato(7) = txtATTIVE_IMPONIBILE.Value
        Dato(8) = txtATTIVE_IMPOSTA.Value
        Dato(9) = txtATTIVE_IVA_NO_ESPOSTA.Value
        Dato(10) = txtATTIVE_NC.Value
        Dato(11) = txtATTIVE_IMPOSTA_NC.Value
        Dato(12) = txtPASSIVE_IMPONIBILE.Value
        Dato(13) = txtPASSIVE_IMPOSTA.Value
        Dato(14) = txtPASSIVE_IVA_NO_ESPOSTA.Value
        Dato(15) = txtPASSIVE_NC.Value
        Dato(16) = txtPASSIVE_IMPOSTA_NC.Value
    End Sub

    ''' <summary>
    ''' Runs the checks in order and stops at the first one the user does not accept, focusing the
    ''' offending control and returning False. Missing or doubled CF/PIVA cannot be overridden.
    ''' Every other check asks "Forzatura?" with No as the default button, and Yes lets that check
    ''' pass. The CF/PIVA checks are skipped entirely for a summary document.
    ''' </summary>
    Private Function ControllaDati() As Boolean
        On Error GoTo chErr
        Dim s As String
        ControllaDati = True

        If Not chkDOC_RIEPILOGATIVO.Checked Then
            ' Exactly one of CF and PIVA must be filled: both empty fails here, and both filled
            ' fails just below.
            If (Trim(txtCF.Text) = "" And Trim(txtPIVA.Text) = "") Then
                MsgBox("Campo 'Codice fiscale' o 'Partita iva' obbligatorio.", vbExclamation, "Controllo")

                txtCF.Focus()
                ControllaDati = False
                Exit Function
            End If

            'non devono essere contemporaneamente compilati
            If (Trim(txtCF.Text) <> "" And Trim(txtPIVA.Text) <> "") Then
                MsgBox("Indicare solo uno tra 'Codice fiscale' e 'Partita iva' (i campi sono alternativi).", vbExclamation, "Controllo")

                txtCF.Focus()
                ControllaDati = False
                Exit Function
            End If
            '*******************************
            If (Trim(txtCF.Text) <> "") Then
                'per formato
                If Not CheckCodFiscale(txtCF.Text) Then
                    If MsgBox("Campo 'Codice fiscale' formalmente errato. Forzatura?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then
                        txtCF.Focus()
                        ControllaDati = False
                        Exit Function
                    End If
                End If

            End If

            If (Trim(txtPIVA.Text) <> "") Then
                'per formato
                If Not CheckPartitaIVA(txtPIVA.Text, "IT") Then
                    If MsgBox("Campo 'Partita IVA' formalmente errato. Forzatura?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then
                        txtPIVA.Focus()
                        ControllaDati = False
                        Exit Function
                    End If
                End If

            End If
        End If
        'legami
        '+Operazioni attive (da compilare se compilato uno dei campi)

        If txtN_ATTIVE.Value <> 0 Then 'Numero operazioni attive (n. 03)
            ' Worked example: N_ATTIVE = 3 with all five amounts at 0 gives a sum of 0 and raises
            ' this warning. Because the amounts are summed, values that cancel out, such as 100
            ' and -100, also count as an empty section.
            If (txtATTIVE_IMPONIBILE.Value + txtATTIVE_IMPOSTA.Value + txtATTIVE_IVA_NO_ESPOSTA.Value + txtATTIVE_NC.Value + txtATTIVE_IMPOSTA_NC.Value = 0) Then
                If MsgBox("Se compilato il campo numero operazioni attive è obbligatoria la sezioni operazioni attive. Forzatura?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then
                    txtN_ATTIVE.Focus()
                    ControllaDati = False
                    Exit Function
                End If

            End If
        End If

        ' This is the converse check: amounts are present but the count is zero.
        If (txtATTIVE_IMPONIBILE.Value + txtATTIVE_IMPOSTA.Value + txtATTIVE_IVA_NO_ESPOSTA.Value + txtATTIVE_NC.Value + txtATTIVE_IMPOSTA_NC.Value <> 0) Then
            If txtN_ATTIVE.Value = 0 Then
                If MsgBox("Se compilata  la sezioni operazioni attive è obbligatorio il campo numero operazioni attive. Forzatura?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then
                    txtN_ATTIVE.Focus()
                    ControllaDati = False
                    Exit Function
                End If

            End If
        End If
        '+Operazioni passive (da compilare se compilato uno dei campi)
        If txtN_PASSIVE.Value <> 0 Then 'Numero operazioni passive
            ' Same pairing rule as the active section, applied to passive operations.
            If (txtPASSIVE_IMPONIBILE.Value + txtPASSIVE_IMPOSTA.Value + txtPASSIVE_IVA_NO_ESPOSTA.Value + txtPASSIVE_NC.Value + txtPASSIVE_IMPOSTA_NC.Value = 0) Then
                If MsgBox("Se compilato il campo numero operazioni passive è obbligatoria la sezioni operazioni passive. Forzatura?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then
                    txtN_PASSIVE.Focus()
                    ControllaDati = False
                    Exit Function
                End If

            End If
        End If

        If (txtPASSIVE_IMPONIBILE.Value + txtPASSIVE_IMPOSTA.Value + txtPASSIVE_IVA_NO_ESPOSTA.Value + txtPASSIVE_NC.Value + txtPASSIVE_IMPOSTA_NC.Value <> 0) Then
            If txtN_PASSIVE.Value = 0 Then
                If MsgBox("Se compilata  la sezioni operazioni passive è obbligatorio il campo numero operazioni passive. Forzatura?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then
                    txtN_PASSIVE.Focus()
                    ControllaDati = False
                    Exit Function
                End If

            End If
        End If

        ' This runs last, so a record with amounts but zero counts has already passed through the
        ' forced warnings above before reaching this one.
        If txtN_ATTIVE.Value = 0 And txtN_PASSIVE.Value = 0 Then
            If MsgBox("E' necessario specificare almeno una tra operazioni attive e operazioni passive. Forzatura?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then
                txtN_ATTIVE.Focus()
                ControllaDati = False
                Exit Function

            End If
        End If

        Exit Function
chErr:
        ' Any answer from GestioneERRORE other than "N" resumes at the statement after the one
        ' that failed, so validation carries on. An "N" answer returns False and the form stays
        ' open.
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " ControllaDati", False) <> "N" Then
            Resume Next
        Else
            ControllaDati = False
        End If

    End Function

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        ' AbortRetryIgnore (2) Or OkCancel (1) gives 3, the YesNoCancel style, so the prompt shows
        ' Yes, No and Cancel buttons, which is why the cases test Yes and No.
        Select Case MsgBox("Salvare prima di uscire?", MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, Me.Text)
            Case MsgBoxResult.No
                Dato(0) = ""
                Me.Close()
                Me.Dispose()
                Me.DialogResult = DialogResult.Cancel
            Case MsgBoxResult.Yes
                If ControllaDati() Then
                    Salva()
                    Me.Close()
                    Me.Dispose()
                Else
                    ' Resetting DialogResult to None keeps a modal dialog from closing after
                    ' validation fails.
                    Me.DialogResult = DialogResult.None
                End If
            Case Else
                ' Cancel closes the prompt without touching Dato, including Dato(0).
                Me.DialogResult = DialogResult.Cancel
        End Select

    End Sub

    Private Sub chkDOC_RIEPILOGATIVO_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkDOC_RIEPILOGATIVO.CheckedChanged
        ' Clearing the two text boxes fires txtPIVACF_TextChanged, which finds both empty and
        ' keeps this checkbox enabled, so the user can uncheck it again.
        If chkDOC_RIEPILOGATIVO.Checked Then
            txtCF.Text = ""
            txtPIVA.Text = ""
            txtCF.Enabled = False
            txtPIVA.Enabled = False
        Else
            txtCF.Enabled = True
            txtPIVA.Enabled = True
        End If
    End Sub

    Private Sub txtPIVACF_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtPIVA.TextChanged, txtCF.TextChanged
        ' The checkbox can only be toggled while both codes are empty, so a record never carries
        ' both a code and the summary flag through the UI.
        If Len(Trim(txtPIVA.Text + txtCF.Text)) <> 0 Then
            chkDOC_RIEPILOGATIVO.Enabled = False
        Else
            chkDOC_RIEPILOGATIVO.Enabled = True
        End If
    End Sub

End Class
