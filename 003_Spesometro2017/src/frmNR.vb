' Edits one row of five values: a VAT number, two dates, an amount and a tax, exchanged with the
' caller through the Dato array. Rigo loads the controls from Dato(1) to Dato(5) when editing an
' existing row. OK, or Yes on Cancel, runs ControllaDati, and only if it returns True does Salva
' write the controls back and set Dato(0) to "1". Answering No on Cancel clears Dato(0) instead,
' so Dato(0) records whether the row was saved. ControllaDati stops at the first failing check,
' moves focus to that control and returns False, which keeps the form open.
Option Strict Off
Option Explicit On

Imports ZallaFenGestioneErrore.basGestioneErrore

Public Class frmNR
    ''' <summary>
    ''' Set only by Rigo, and records whether the form was opened on an existing row.
    ''' </summary>
    Dim Modifica As Boolean = False

    ''' <summary>
    ''' Call this before showing the form. With False, the controls keep their designer values and
    ''' Dato stays untouched until Salva runs.
    ''' </summary>
    Sub Rigo(ByVal bModifica As Boolean)
        Modifica = bModifica

        If Modifica = True Then
            txtPARTITA_IVA.Text = Dato(1)
            txtDATA_DOC.Text = Dato(2)
            txtDATA_REG.Text = Dato(3)
            txtIMPORTO.Value = Dato(4)
            txtIMPOSTA.Value = Dato(5)
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If ControllaDati() = True Then
            Salva()
            Me.Close()
            Me.Dispose()
        End If
    End Sub

    Private Sub Salva()
        ' Setting slot 0 to "1" flags a completed save. The No branch of cmdCancel_Click clears
        ' this slot instead.
        Dato(0) = "1"
        Dato(1) = txtPARTITA_IVA.Text
        Dato(2) = txtDATA_DOC.Text
        Dato(3) = txtDATA_REG.Text
        Dato(4) = txtIMPORTO.Value
        Dato(5) = txtIMPOSTA.Value


    End Sub
    Private Function ControllaDati() As Boolean
        On Error GoTo errControllo

        ' Starts as True, so reaching the final Exit Function after every check has passed accepts
        ' the data.
        ControllaDati = True

        If Trim(txtPARTITA_IVA.Text) = "" Then
            MsgBox("Campo 'Partita IVA' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
            txtPARTITA_IVA.Focus()
            ControllaDati = False
            Exit Function
        End If

        If Trim(txtPARTITA_IVA.Text) <> "" Then
            If CheckPartitaIVA(txtPARTITA_IVA.Text, "IT") = False Then
                ' A malformed VAT number can be forced through. DefaultButton2 makes No the
                ' default answer, so pressing Enter rejects the entry.
                If MsgBox("Campo 'Partita IVA' formalmente errato. Forzatura?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then
                    txtPARTITA_IVA.Focus()
                    ControllaDati = False
                    Exit Function
                End If
            End If
        End If

        ' An empty registration date is accepted. The LostFocus handler empties any text that is
        ' not a date, so this check normally sees either a blank field or a valid date.
        If txtDATA_REG.Text <> "" Then
            If IsDate(txtDATA_REG.Text) = True Then
                ' The reference year is fixed at 2016, both here and in the message.
                If Year(CDate(txtDATA_REG.Text)) <> 2016 Then
                    MsgBox("Anno registrazione differente dall'anno di riferimento del modello (" & 2016 & ").", MsgBoxStyle.Exclamation, "Controllo")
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

        ' Only the sum is tested, and the user gets no option to continue here.
        If txtIMPORTO.Value + txtIMPOSTA.Value = 0 Then
            MsgBox("Campo 'Importo o Imposta' devono essere diversi da 0.", MsgBoxStyle.Exclamation, "Controllo")
            txtIMPORTO.Focus()
            ControllaDati = False
            Exit Function
        End If

        If txtIMPORTO.Value = 0 Then
            If MsgBox("Campo 'Importo' uguale a 0. Continuare?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then
                txtIMPORTO.Focus()
                ControllaDati = False
                Exit Function
            End If
        End If

        ' Mixed signs only trigger a warning. If either value is zero, both branches are skipped.
        If txtIMPORTO.Value > 0 And txtIMPOSTA.Value < 0 Then
            If MsgBox("Importo e imposta devono avere lo stesso segno. Continuare?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then
                txtIMPOSTA.Focus()
                ControllaDati = False
                Exit Function
            End If

        ElseIf txtIMPORTO.Value < 0 And txtIMPOSTA.Value > 0 Then
            If MsgBox("Importo e imposta devono avere lo stesso segno. Continuare?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then
                txtIMPOSTA.Focus()
                ControllaDati = False
                Exit Function
            End If
        End If

        ' Both values are converted to Long and made positive, so the 22 percent ceiling also
        ' applies to negative entries.
        If txtIMPORTO.Value <> 0 Then
            Dim Importo As Long = txtIMPORTO.Value
            Dim Imposta As Long = txtIMPOSTA.Value

            If Importo < 0 Then Importo = Importo * -1
            If Imposta < 0 Then Imposta = Imposta * -1

            ' For example, an Importo of 1000 gives a Calcolo of 220. An Imposta of 221 passes
            ' because the difference must exceed 1, while 222 prompts the user.
            Dim Calcolo As Long = Importo * 22 / 100

            If Imposta - Calcolo > 1 Then
                If MsgBox("L'imposta non può essere superiore all'aliquota massima dell'importo. Continuare?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then
                    txtIMPOSTA.Focus()
                    ControllaDati = False
                    Exit Function
                End If
            End If
        End If

        Exit Function
errControllo:
        ' Any result other than "N" resumes at the statement after the failing one. "N" refuses
        ' the data.
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " ControllaDati", False) <> "N" Then Resume Next
        ControllaDati = False
        Exit Function
    End Function

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' The Select Case handles No and Yes separately. Any other answer leaves Dato unchanged
        ' and sets DialogResult to Cancel.
        Select Case MsgBox("Salvare prima di uscire?", MsgBoxStyle.Question + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.OkCancel, Me.Text)
            Case MsgBoxResult.No   ' Prosegue il processo senza salvare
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
                    ' Setting DialogResult to None keeps the form open after a failed check, so
                    ' the user can correct the data.
                    Me.DialogResult = Windows.Forms.DialogResult.None
                End If

            Case Else
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Clears any text that IsDate rejects when the field loses focus, so a partly typed date is
    ''' never kept.
    ''' </summary>
    Private Sub txtDATA_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDATA_DOC.LostFocus, txtDATA_REG.LostFocus
        Select Case CType(sender, Janus.Windows.GridEX.EditControls.MaskedEditBox).Name
            Case "txtDATA_DOC"
                If Not IsDate(txtDATA_DOC.Text) Then txtDATA_DOC.Text = ""
            Case "txtDATA_REG"
                If Not IsDate(txtDATA_REG.Text) Then txtDATA_REG.Text = ""
        End Select
    End Sub

End Class
