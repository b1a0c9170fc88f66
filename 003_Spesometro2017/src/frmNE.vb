' Validates and edits one document row held in the shared Dato array. Rigo copies slots 1 to 7
' into the boxes when editing, and Salva writes the boxes back into the same slots after
' ControllaDati accepts them. The OK button and the Yes answer of the Cancel prompt both run
' ControllaDati and then Salva before closing, so Dato changes only for data that passed the
' checks or was forced past them. Dato(0) is set to "1" on save and cleared when the user
' discards, which records the exit taken.
Imports System.Data.OleDb
Imports System.Object
Imports Janus.Windows.GridEX

Public Class frmNE
    ''' <summary>
    ''' Holds the mode passed to Rigo. When it is False the boxes keep their designer values instead
    ''' of being loaded from Dato.
    ''' </summary>
    Dim Modifica As Boolean = False

    ''' <summary>
    ''' Call this before showing the form. With True it loads the boxes in the same slot order Salva
    ''' uses, so an edit brings each field back to its own slot.
    ''' </summary>
    Public Sub Rigo(bModifica As Boolean)
        Modifica = bModifica
        If Modifica Then
            Me.txtPARTITA_IVA.Text = Dato(1)
            Me.txtCODICE_FISCALE.Text = Dato(2)
            Me.txtDATA_DOC.Text = Dato(3)
            Me.txtDATA_REG.Text = Dato(4)
            Me.txtN_DOC.Text = Dato(5)
            Me.txtIMPORTO.Value = Dato(6)
            Me.txtIMPOSTA.Value = Dato(7)
        End If
    End Sub

    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
        If ControllaDati() Then
            Salva()
            Me.Close()
            Me.Dispose()
        End If
    End Sub

    Private Sub Salva()
        ' Slot 0 is the saved marker. Slots 6 and 7 take the numeric Value of the amount boxes
        ' rather than text.
        Dato(0) = ("1")
        Dato(1) = (Me.txtPARTITA_IVA.Text)
        Dato(2) = (Me.txtCODICE_FISCALE.Text)
        Dato(3) = (Me.txtDATA_DOC.Text)
        Dato(4) = (Me.txtDATA_REG.Text)
        Dato(5) = (Me.txtN_DOC.Text)
        Dato(6) = Me.txtIMPORTO.Value
        Dato(7) = Me.txtIMPOSTA.Value
    End Sub

    Private Function ControllaDati() As Boolean
        ' Any runtime error jumps to Errore. Each failing check shows a message, focuses the field
        ' and returns False at once, so the user fixes one problem per click.
        On Error GoTo Errore
        Dim bDati As Boolean = True

        If Trim(txtPARTITA_IVA.Text) = "" And Trim(txtCODICE_FISCALE.Text) = "" Then
            MsgBox("Campo 'Partita IVA o Codice Fiscale' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
            txtPARTITA_IVA.Focus()
            bDati = False
            Return bDati
        Else
            If Trim(txtPARTITA_IVA.Text) <> "" Then
                If Not CheckPartitaIVA(txtPARTITA_IVA.Text, "IT") Then
                    ' DefaultButton2 makes No the default, so pressing Enter refuses a malformed
                    ' VAT number. Answering Yes forces it through and the checks go on.
                    If MsgBox("Campo 'Partita IVA' formalmente errato. Forzatura?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then
                        txtPARTITA_IVA.Focus()
                        bDati = False
                        Return bDati
                    End If
                End If
            End If

            If Trim(txtCODICE_FISCALE.Text) <> "" Then
                If Not CheckCodFiscale(txtCODICE_FISCALE.Text) Then
                    If MsgBox("Campo 'Codice fiscale' formalmente errato. Forzatura?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then
                        txtCODICE_FISCALE.Focus()
                        bDati = False
                        Return bDati
                    End If
                End If
            End If

            ' Unlike the other failures, this one does not return. The later checks still run and
            ' may show further messages, but the result stays False.
            If Trim(txtCODICE_FISCALE.Text) <> "" And Trim(txtPARTITA_IVA.Text) <> "" Then
                MsgBox("Indicare solo uno tra 'Codice fiscale', 'Partita iva' e 'Docum. Riepilog.' (i campi sono alternativi).", MsgBoxStyle.Exclamation, "Controllo")
                txtCODICE_FISCALE.Focus()
                bDati = False
            End If
        End If

        If Trim(txtN_DOC.Text) = "" Then
            MsgBox("Campo 'Numero documento' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
            txtN_DOC.Focus()
            bDati = False
            Return bDati
        End If

        ' An empty registration date is allowed. The LostFocus handler blanks text that is not a
        ' date, so a bad date typed here usually arrives empty. A filled date must fall in 2016.
        If txtDATA_REG.Text <> "" Then
            If IsDate(txtDATA_REG.Text) Then
                If Year(CDate(Me.txtDATA_REG.Text)) <> 2016 Then
                    MsgBox("Anno registrazione differente dall'anno di riferimento del modello (" & 2016 & ").", MsgBoxStyle.Exclamation, "Controllo")
                    Me.txtDATA_REG.Focus()
                    bDati = False
                    Return bDati
                End If
            Else
                MsgBox("Formato data errato.", MsgBoxStyle.Exclamation, "Controllo")
                Me.txtDATA_REG.Focus()
                bDati = False
                Return bDati
            End If
        End If

        ' The test is on the sum, so opposite values such as 100 and -100 are refused, as are two
        ' zeros.
        If Me.txtIMPORTO.Value + Me.txtIMPOSTA.Value = 0 Then
            MsgBox("Campo 'Importo o Imposta' devono essere diversi da 0.", MsgBoxStyle.Exclamation, "Controllo")
            Me.txtIMPORTO.Focus()
            bDati = False
            Return bDati
        End If

        If Me.txtIMPORTO.Value = 0 Then
            If MsgBox("Campo 'Importo' uguale a 0. Continuare?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then
                Me.txtIMPORTO.Focus()
                bDati = False
                Return bDati
            End If
        End If

        ' Mixed signs only ask for confirmation. A zero on either side never triggers this prompt.
        If Me.txtIMPORTO.Value > 0 And Me.txtIMPOSTA.Value < 0 Then
            If MsgBox("Importo e imposta devono avere lo stesso segno. Continuare?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then
                Me.txtIMPOSTA.Focus()
                bDati = False
                Return bDati
            End If
        ElseIf Me.txtIMPORTO.Value < 0 And Me.txtIMPOSTA.Value > 0 Then
            If MsgBox("Importo e imposta devono avere lo stesso segno. Continuare?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then
                Me.txtIMPOSTA.Focus()
                bDati = False
                Return bDati
            End If
        End If

        ' Checks that the tax does not exceed 22 percent of the amount by more than 1, comparing
        ' absolute values. Assigning to Long rounds each value to a whole number first. For
        ' example, amount -1000 and tax -230 become 1000 and 230, aliq22 is 220, and 230 - 220 =
        ' 10 > 1, so the user is asked.
        If Me.txtIMPORTO.Value <> 0 Then
            Dim valimporto As Long
            Dim valimposta As Long
            Dim aliq22 As Long

            valimporto = Me.txtIMPORTO.Value
            valimposta = Me.txtIMPOSTA.Value

            If valimporto < 0 Then valimporto = valimporto * -1 'se importo in negativo lo prendo in positivo per calcoli 
            If valimposta < 0 Then valimposta = valimposta * -1 'se imposta in negativo lo prendo in positivo per calcoli 

            aliq22 = valimporto * 22 / 100

            If valimposta - aliq22 > 1 Then
                If MsgBox("L'imposta non può essere superiore all'aliquota massima dell'importo. Continuare?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then
                    Me.txtIMPOSTA.Focus()
                    bDati = False
                    Return bDati
                End If
            End If
        End If

        ' Returning here keeps normal flow from falling into the error handler.
        Return bDati
Errore:
        ' Unless GestioneERRORE returns "N", execution resumes at the line after the one that
        ' failed. Otherwise the data are refused.
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " ControllaDati", False) <> "N" Then Resume Next
        bDati = False
        Return bDati
    End Function

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        ' Yes validates and saves like OK, and keeps the form open if the checks fail. No clears
        ' Dato(0) and closes without saving.
        Select Case MsgBox("Salvare prima di uscire?", CType(MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, MsgBoxStyle), Me.Text)
            Case Is = MsgBoxResult.No
                Dato(0) = ""
                Me.Close()
                Me.Dispose()
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Case Is = MsgBoxResult.Yes
                If ControllaDati() Then
                    Salva()
                    Me.Close()
                    Me.Dispose()
                Else
                    Me.DialogResult = Windows.Forms.DialogResult.None
                End If
            Case Else
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End Select
    End Sub

    Private Sub txtDATA_LostFocus(sender As Object, e As System.EventArgs) Handles txtDATA_DOC.LostFocus, txtDATA_REG.LostFocus
        ' The cast works because only the two date boxes are wired to this handler. The Name picks
        ' which box to clear.
        Select Case CType(sender, Janus.Windows.GridEX.EditControls.MaskedEditBox).Name
            Case Is = "txtDATA_DOC"
                If Not IsDate(txtDATA_DOC.Text) Then
                    txtDATA_DOC.Text = ""
                End If
            Case Is = "txtDATA_REG"
                If Not IsDate(txtDATA_REG.Text) Then
                    txtDATA_REG.Text = ""
                End If
        End Select
    End Sub
End Class
