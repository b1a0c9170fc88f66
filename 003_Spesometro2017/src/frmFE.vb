' Edits one invoice record held in the shared Dato array. Rigo loads positions 1 to 11 into the
' controls when editing. OK, or Yes at the cancel prompt, runs ControllaDati and then Salva, which
' writes the controls back and sets Dato(0) to "1". Choosing not to save clears Dato(0) instead.
' Event handlers keep the summary-document checkbox and the VAT number/tax code boxes mutually
' exclusive, and blank out unparseable dates when focus leaves a date box.
Imports System.Math
Imports ZallaFen.CheckCFPIVA
Imports ZallaFen.GestioneERRORE

Public Class frmFE
    ''' <summary>
    ''' Set by Rigo and read only there, so it decides whether the controls are filled from Dato.
    ''' </summary>
    Dim Modifica As Boolean = False

    ''' <summary>
    ''' When bModifica is False the controls keep their designer defaults, which suits a new record.
    ''' Index order must match Salva exactly.
    ''' </summary>
    Public Sub Rigo(ByVal bModifica As Boolean)
        Modifica = bModifica

        If Modifica Then
            txtPARTITA_IVA.Text = Dato(1)
            txtCODICE_FISCALE.Text = Dato(2)
            ' Flag positions are stored in a non-Boolean form and converted through DaXABoolean,
            ' mirrored by DaBooleanAX in Salva.
            chkDOC_RIEPILOGATIVO.Checked = DaXABoolean(Dato(3))
            chkIVA_NON_ESPOSTA.Checked = DaXABoolean(Dato(4))
            cmbNOLEGGIO.SelectedValue = Dato(5)
            chkAUTOFATTURA.Checked = DaXABoolean(Dato(6))
            txtDATA_DOC.Text = Dato(7)
            txtDATA_REG.Text = Dato(8)
            txtN_DOC.Text = Dato(9)
            txtIMPORTO.Value = Dato(10)
            txtIMPOSTA.Value = Dato(11)
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Nothing is written to Dato unless validation passes, so a rejected form leaves the array
        ' as it was.
        If ControllaDati() Then
            Salva()
            Me.Close()
            Me.Dispose()
        End If
    End Sub

    Private Sub Salva()

        ' Position 0 is the marker that the form committed a record; cmdCancel_Click clears it on
        ' discard.
        Dato(0) = "1"
        Dato(1) = txtPARTITA_IVA.Text
        Dato(2) = txtCODICE_FISCALE.Text
        Dato(3) = DaBooleanAX(chkDOC_RIEPILOGATIVO.Checked)
        Dato(4) = DaBooleanAX(chkIVA_NON_ESPOSTA.Checked)
        ' An unselected combo yields an empty string rather than Nothing in Dato(5).
        If Not cmbNOLEGGIO.SelectedValue = Nothing Then
            Dato(5) = cmbNOLEGGIO.SelectedValue
        Else
            Dato(5) = ""
        End If
        Dato(6) = DaBooleanAX(chkAUTOFATTURA.Checked)
        Dato(7) = txtDATA_DOC.Text
        Dato(8) = txtDATA_REG.Text
        Dato(9) = txtN_DOC.Text
        Dato(10) = txtIMPORTO.Value
        Dato(11) = txtIMPOSTA.Value

    End Sub

    ''' <summary>
    ''' Checks run in a fixed order and stop at the first failure, focusing the offending control.
    ''' The party checks apply only when the summary flag is off, and the two "Forzatura?" prompts
    ''' let the user accept a formally invalid value.
    ''' </summary>
    Private Function ControllaDati() As Boolean
        On Error GoTo Errore

        ControllaDati = True

        'controllo del campo Partita IVA o Codice fiscale    
        If chkDOC_RIEPILOGATIVO.Checked = False Then


            If Trim(txtPARTITA_IVA.Text) = "" And Trim(txtCODICE_FISCALE.Text) = "" Then
                If Not chkDOC_RIEPILOGATIVO.Checked Then
                    MsgBox("Campo 'Partita IVA o Codice Fiscale' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
                    txtPARTITA_IVA.Focus()
                    ControllaDati = False
                    Exit Function
                End If
            End If

            ' With the summary box unchecked, exactly one of tax code or VAT number must be
            ' filled; both empty was rejected just above.
            If Trim(txtCODICE_FISCALE.Text) <> "" And Trim(txtPARTITA_IVA.Text) <> "" Then
                If Not chkDOC_RIEPILOGATIVO.Checked Then
                    MsgBox("Indicare solo uno tra 'Codice fiscale', 'Partita iva' e 'Docum. Riepilog.' (i campi sono alternativi).", MsgBoxStyle.Exclamation, "Controllo")
                    txtCODICE_FISCALE.Focus()
                    ControllaDati = False
                    Exit Function
                End If
            End If

            'Controllo formale della CF o della PI, se NON si forza                
            If Trim(txtPARTITA_IVA.Text) <> "" Then
                ' The VAT number is validated as Italian ("IT").
                If CheckPartitaIVA(txtPARTITA_IVA.Text, "IT") = False Then
                    If MsgBox("Campo 'Partita IVA' formalmente errato. Forzatura?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then
                        txtPARTITA_IVA.Focus()
                        ControllaDati = False
                        Exit Function
                    End If
                End If
            End If

            If Trim(txtCODICE_FISCALE.Text) <> "" Then
                If CheckCodFiscale(txtCODICE_FISCALE.Text) = False Then
                    If MsgBox("Campo 'Codice fiscale' formalmente errato. Forzatura?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then
                        txtCODICE_FISCALE.Focus()
                        ControllaDati = False
                        Exit Function
                    End If
                End If
            End If
        End If

        'controllo documento
        If Trim(txtN_DOC.Text) = "" Then
            MsgBox("Campo 'Numero documento' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
            txtN_DOC.Focus()
            ControllaDati = False
            Exit Function
        End If

        ' An empty registration date is allowed. A date outside 2016 is refused. txtDATA_DOC gets
        ' no check here beyond clearing in txtDATA_LostFocus.
        If txtDATA_REG.Text <> "" Then
            If IsDate(txtDATA_REG.Text) Then
                If Year(CDate(txtDATA_REG.Text)) <> 2016 Then
                    MsgBox("Anno registrazione differente dall'anno di riferimento del modello" & " (" & 2016 & ").", MsgBoxStyle.Exclamation, "Controllo")
                    txtDATA_REG.Focus()
                    ControllaDati = False
                    Exit Function
                End If
            Else
                MsgBox("Formato data errato.", MsgBoxStyle.Exclamation, "Controllo")
                txtDATA_REG.Focus()
                ControllaDati = False
                Exit Function
            End If
        End If

        'controllo Importo
        If txtIMPORTO.Value < 0 Then
            MsgBox("Campo 'Importo' deve essere maggiore o uguale a 0.", MsgBoxStyle.Exclamation, "Controllo")
            txtIMPORTO.Focus()
            ControllaDati = False
            Exit Function
        End If
        If txtIMPOSTA.Value < 0 Then
            MsgBox("Campo 'Imposta' deve essere maggiore o uguale a 0.", MsgBoxStyle.Exclamation, "Controllo")
            txtIMPOSTA.Focus()
            ControllaDati = False
            Exit Function
        End If

        ' Both values are already known to be zero or more, so this only rejects the case where
        ' both are zero.
        If txtIMPORTO.Value + txtIMPOSTA.Value <= 0 Then
            MsgBox("Campo 'Importo o Imposta' devono essere maggiori o diversi da 0.", MsgBoxStyle.Exclamation, "Controllo")
            txtIMPORTO.Focus()
            ControllaDati = False
            Exit Function
        End If

        If txtIMPORTO.Value <> 0 Then 'Se Importo è 0, la sua imposta è illimitata.

            ' Assigning to Long rounds to a whole number. For example, Importo 100 gives aliq 22;
            ' Imposta 23 differs by 1 and passes, while Imposta 23.5 differs by 1.5 and triggers
            ' the confirmation.
            Dim aliq As Long = (txtIMPORTO.Value * 22) / 100 'prendo come aliquota max vigente ad oggi
            If txtIMPOSTA.Value - aliq > 1 Then 'Riporto più 1 EURO di differenza dall'aliquota massima: chiedo conferma.
                If MsgBox("L'imposta non può essere superiore all'aliquota massima dell'importo. Continuare?", MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Controllo") = MsgBoxResult.No Then
                    txtIMPOSTA.Focus()
                    ControllaDati = False
                    Exit Function
                End If
            End If

        End If



        Exit Function
Errore:
        ' With "N", the data are refused. Resume Next continues with the statement after the
        ' failing one.
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " ControllaDati", False) = "N" Then
            ControllaDati = False
            Exit Function
        Else
            Resume Next
        End If
    End Function

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        'Uscita senza salvare, ma confermo
        Select Case MsgBox("Salvare prima di uscire?", MsgBoxStyle.OkCancel + MsgBoxStyle.Question + MsgBoxStyle.AbortRetryIgnore, Me.Text)
            ' OkCancel plus AbortRetryIgnore add up to the Yes/No/Cancel button set, so these
            ' cases match the buttons shown. No discards the edit by clearing the Dato(0) marker.
            Case MsgBoxResult.No
                Dato(0) = ""
                Me.Close()
                Me.Dispose()
                DialogResult = Windows.Forms.DialogResult.Cancel
            Case MsgBoxResult.Yes
                ' Same path as OK. On failure, DialogResult is reset to None so the click does not
                ' close the form and the user can correct the flagged field.
                If ControllaDati() Then
                    Salva()
                    Me.Close()
                    Me.Dispose()
                Else
                    DialogResult = Windows.Forms.DialogResult.None
                End If
            ' Cancel leaves Dato untouched and just backs out.
            Case Else
                DialogResult = Windows.Forms.DialogResult.Cancel
        End Select


    End Sub

    ''' <summary>
    ''' Clearing the two boxes raises txtPIVACF_TextChanged, which re-enables this checkbox because
    ''' both are now empty. The user can therefore uncheck it again to restore the fields.
    ''' </summary>
    Private Sub chkDOC_RIEPILOGATIVO_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDOC_RIEPILOGATIVO.CheckedChanged
        If chkDOC_RIEPILOGATIVO.Checked Then
            txtCODICE_FISCALE.Text = ""
            txtPARTITA_IVA.Text = ""
            txtCODICE_FISCALE.Enabled = False
            txtPARTITA_IVA.Enabled = False
        Else
            txtCODICE_FISCALE.Enabled = True
            txtPARTITA_IVA.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Any non-blank text in either box locks the summary checkbox. This enforces from the UI side
    ''' the same exclusivity that ControllaDati checks.
    ''' </summary>
    Private Sub txtPIVACF_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPARTITA_IVA.TextChanged, txtCODICE_FISCALE.TextChanged
        If Len(Trim(txtPARTITA_IVA.Text & txtCODICE_FISCALE.Text)) <> 0 Then
            chkDOC_RIEPILOGATIVO.Enabled = False
        Else
            chkDOC_RIEPILOGATIVO.Enabled = True
        End If
    End Sub

    Private Sub txtDATA_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDATA_DOC.LostFocus, txtDATA_REG.LostFocus
        ' Both date boxes share this handler, so the sender's control name selects which box to
        ' test.
        Select Case DirectCast(sender, Janus.Windows.GridEX.EditControls.MaskedEditBox).Name
            Case "txtDATA_DOC"
                ' An unparseable date is wiped rather than kept. ControllaDati then treats the
                ' registration date as absent instead of reporting a format error.
                If Not IsDate(txtDATA_DOC.Text) Then
                    txtDATA_DOC.Text = ""
                End If
            Case "txtDATA_REG"
                If Not IsDate(txtDATA_REG.Text) Then
                    txtDATA_REG.Text = ""
                End If
        End Select
    End Sub


End Class
