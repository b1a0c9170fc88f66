''' <summary>
''' Dialog for entering or editing one invoice row, exchanged with the caller through the Dato
''' array. Rigo fills the controls from Dato(1) to Dato(9) when editing, and Salva writes them back
''' with Dato(0) set to "1". OK, or Yes at the exit prompt, runs ControllaDati first and saves and
''' closes only if it returns True. Discarding clears Dato(0) instead. The CheckedChanged and
''' TextChanged handlers keep the summary-document, VAT-number, reverse-charge and self-invoice
''' controls consistent, and the LostFocus handler blanks dates that do not parse.
''' </summary>
Public Class frmFR

    Dim Modifica As Boolean = False

    ''' <summary>
    ''' Call before showing the form; with bModifica False the controls keep their designer defaults
    ''' and Dato is not read.
    ''' </summary>
    Public Sub Rigo(ByVal bModifica As Boolean)
        Modifica = bModifica

        If Modifica = True Then
            txtPARTITA_IVA.Text = Dato(1)
            chkDOC_RIEPILOGATIVO.Checked = DaXABoolean(Dato(2))
            txtDATA_DOC.Text = Dato(3)
            txtDATA_REG.Text = Dato(4)
            chkIVA_NON_ESPOSTA.Checked = DaXABoolean(Dato(5))
            chkOP_REV_CHARGE.Checked = DaXABoolean(Dato(6))
            chkAUTOFATTURA.Checked = DaXABoolean(Dato(7))
            txtIMPORTO.Value = Dato(8)
            txtIMPOSTA.Value = Dato(9)

        End If
    End Sub

    ''' <summary>
    ''' The form stays open when validation fails, so the user can correct the field that received
    ''' focus.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If ControllaDati() = True Then
            Salva()
            Me.Close()
            Me.Dispose()
        End If
    End Sub

    Private Sub Salva()
        ' Dato(0) = "1" marks a saved row; the No branch of the exit prompt sets it to "" instead.
        Dato(0) = "1"
        Dato(1) = txtPARTITA_IVA.Text
        Dato(2) = DaBooleanAX(chkDOC_RIEPILOGATIVO.Checked)
        Dato(3) = txtDATA_DOC.Text
        Dato(4) = txtDATA_REG.Text
        Dato(5) = DaBooleanAX(chkIVA_NON_ESPOSTA.Checked)
        Dato(6) = DaBooleanAX(chkOP_REV_CHARGE.Checked)
        Dato(7) = DaBooleanAX(chkAUTOFATTURA.Checked)
        Dato(8) = txtIMPORTO.Value
        Dato(9) = txtIMPOSTA.Value
    End Sub

    Private Function ControllaDati() As Boolean
        On Error GoTo ChiterrApriForm

        ' Each check below sets False, focuses the offending control and exits on the first
        ' failure; prompts answered Yes let the row through.
        ControllaDati = True

        ' A summary document needs no VAT number; otherwise the number is required, and a
        ' malformed one can be forced.
        If chkDOC_RIEPILOGATIVO.Checked = False Then

            If Trim(txtPARTITA_IVA.Text) = "" Then
                MsgBox("Campo 'Partita IVA' obbligatorio.", vbExclamation, "Controllo")
                txtPARTITA_IVA.Focus()
                ControllaDati = False
                Exit Function
            End If

            If Trim(txtPARTITA_IVA.Text) <> "" Then
                If CheckPartitaIVA(txtPARTITA_IVA.Text, "IT") = False Then
                    If MsgBox("Campo 'Partita IVA' formalmente errato. Forzatura?", vbQuestion + vbYesNo + vbDefaultButton2, "Controllo") = vbNo Then
                        txtPARTITA_IVA.Focus()
                        ControllaDati = False
                        Exit Function
                    End If
                End If
            End If

        End If

        If txtDATA_REG.Text <> "" Then

            If IsDate(txtDATA_REG.Text) = True Then

                ' Only registration dates in 2016 are accepted; an empty date skips this check.
                If Year(CDate(txtDATA_REG.Text)) <> 2016L Then
                    MsgBox("Anno registrazione differente dall'anno di riferimento del modello (" & 2016L & ").", vbExclamation, "Controllo")
                    txtDATA_REG.Focus()
                    ControllaDati = False
                    Exit Function
                End If

            Else
                MsgBox("Formato data errato.", vbExclamation, "Controllo")
                txtDATA_REG.Focus()
                ControllaDati = False
                Exit Function
            End If

        End If

        ' Rejects rows whose amounts sum to zero or less, e.g. importo 0 and imposta 0, or importo
        ' -50 and imposta 30.
        If txtIMPORTO.Value + txtIMPOSTA.Value <= 0 Then
            MsgBox("Campo 'Importo o Imposta' devono essere maggiori o diversi da 0.", vbExclamation, "Controllo")
            txtIMPORTO.Focus()
            ControllaDati = False
            Exit Function
        End If


        If txtIMPORTO.Value = 0 Then
            If MsgBox("Campo 'Importo' uguale a 0. Continuare?", vbQuestion + vbYesNo + vbDefaultButton2, "Controllo") = vbNo Then
                txtIMPORTO.Focus()
                ControllaDati = False
                Exit Function
            End If
        End If


        If txtIMPORTO.Value <> 0 Then
            ' Tax at 22% rounded into a Long: importo 1000 gives 220, and imposta 222 then exceeds
            ' it by 2 (> 1), so the user is asked; 221 passes silently.
            Dim nIMPOSTA As Long = (txtIMPORTO.Value * 22) / 100
            If txtIMPOSTA.Value - nIMPOSTA > 1 Then
                If MsgBox("L'imposta non può essere superiore all'aliquota massima dell'importo. Continuare?", vbQuestion + vbYesNo + vbDefaultButton2, "Controllo") = vbNo Then
                    txtIMPOSTA.Focus()
                    ControllaDati = False
                    Exit Function
                End If
            End If
        End If



        Exit Function
ChiterrApriForm:
        ' When GestioneERRORE returns anything but "N", execution resumes after the failing
        ' statement and later checks still run.
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " ControllaDati", False) <> "N" Then
            Resume Next
        Else
            ControllaDati = False
        End If
    End Function

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' The button flags add up to the value of vbYesNoCancel, so the answers are Yes, No or
        ' Cancel.
        Select Case MsgBox("Salvare prima di uscire?", vbQuestion + vbAbortRetryIgnore + vbOKCancel, Me.Text)
            Case MsgBoxResult.No : Dato(0) = "" : Me.Close() : Me.Dispose() : Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Case MsgBoxResult.Yes
                If ControllaDati() = True Then
                    Salva()
                    Me.Close()
                    Me.Dispose()
                Else
                    Me.DialogResult = Windows.Forms.DialogResult.None
                End If
            ' Cancel, or closing the prompt, leaves Dato untouched.
            Case Else
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End Select

    End Sub

    Private Sub chkDOC_RIEPILOGATIVO_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDOC_RIEPILOGATIVO.CheckedChanged

        ' Clearing the text fires txtPARTITA_IVA_TextChanged, which re-enables this checkbox
        ' because the text is now empty.
        If chkDOC_RIEPILOGATIVO.Checked = True Then
            txtPARTITA_IVA.Text = ""
            chkAUTOFATTURA.Checked = False
            txtPARTITA_IVA.Enabled = False
            chkAUTOFATTURA.Enabled = False
        Else
            txtPARTITA_IVA.Enabled = True
            ' Self-invoice is re-enabled only when neither summary document nor reverse charge is
            ' checked; the reverse-charge handler mirrors this test.
            If chkOP_REV_CHARGE.Checked = False Then chkAUTOFATTURA.Enabled = True
        End If

    End Sub

    Private Sub chkOP_REV_CHARGE_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOP_REV_CHARGE.CheckedChanged

        If chkOP_REV_CHARGE.Checked = True Then
            chkAUTOFATTURA.Checked = False
            chkAUTOFATTURA.Enabled = False
        Else
            If chkDOC_RIEPILOGATIVO.Checked = False Then chkAUTOFATTURA.Enabled = True
        End If

    End Sub

    Private Sub txtPARTITA_IVA_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPARTITA_IVA.TextChanged

        ' A non-blank VAT number locks out the summary-document option, so the two cannot both be
        ' set.
        If Len(Trim(txtPARTITA_IVA.Text)) <> 0 Then
            chkDOC_RIEPILOGATIVO.Enabled = False
        Else
            chkDOC_RIEPILOGATIVO.Enabled = True
        End If

    End Sub

    Private Sub txtDATA_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDATA_DOC.LostFocus, txtDATA_REG.LostFocus

        ' Invalid dates are emptied on leaving the field, so ControllaDati usually sees either ""
        ' or a parseable date.
        Select Case DirectCast(sender, Janus.Windows.GridEX.EditControls.MaskedEditBox).Name
            Case "txtDATA_DOC"
                If Not IsDate(txtDATA_DOC.Text) Then txtDATA_DOC.Text = ""
            Case "txtDATA_REG"
                If Not IsDate(txtDATA_REG.Text) Then txtDATA_REG.Text = ""
        End Select

    End Sub

End Class
