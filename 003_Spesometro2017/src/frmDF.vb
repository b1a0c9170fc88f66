' Dialog for entering one record (fiscal code, document date, amount and a rental choice),
' exchanged with the caller through the shared Dato array from Modulo2017. Rigo should be called
' before the form is used, to set edit mode and, when editing, to prefill the controls from
' Dato(1) to Dato(4). Confirming runs ControllaDati, and only if it passes does Salva write the
' controls back into Dato, setting Dato(0) to "1". Discarding clears Dato(0) instead.
Imports DllModello2017.Modulo2017
Public Class frmDF

    Dim Modifica As Boolean = False

#Region "Assegnazione Valori"
    Public Sub Rigo(ByVal bModifica As Boolean)

        Modifica = bModifica

        ' When not editing, the controls keep their designer defaults and Dato is not read.
        If Modifica Then
            Me.txtCF.Text = Dato(1)
            Me.txtDATA_DOC.Text = Dato(2)
            Me.txtIMPORTO.Value = Dato(3)
            Me.cmbNOLEGGIO.SelectedValue = Dato(4)
        End If
    End Sub
#End Region

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If ControllaDati() Then
            Salva()
            Me.Close()
            Me.Dispose()
        End If
    End Sub

    Private Sub Salva()

        Dato(0) = "1"
        Dato(1) = Me.txtCF.Text
        Dato(2) = Me.txtDATA_DOC.Text
        Dato(3) = Me.txtIMPORTO.Value
        ' An empty combo selection stores "" in Dato(4) rather than Nothing.
        If Not Me.cmbNOLEGGIO.SelectedValue = Nothing Then
            Dato(4) = Me.cmbNOLEGGIO.SelectedValue
        Else
            Dato(4) = ""
        End If
    End Sub

    Private Function ControllaDati() As Boolean

        ' Any runtime error during the checks jumps to Errore below.
        On Error GoTo Errore

        ControllaDati = True

        If Trim(Me.txtCF.Text) = "" Then
            MsgBox("Campo 'Codice Fiscale' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
            Me.txtCF.Focus()
            ControllaDati = False
            Exit Function
        Else
            If Not (Trim(Me.txtCF.Text) = "") Then
                ' A fiscal code that fails CheckCodFiscale can still be accepted if the user
                ' answers Yes. No is the default button and makes the check return False.
                If CheckCodFiscale(Me.txtCF.Text) = False Then
                    If MsgBox("Campo 'Codice fiscale' formalmente errato. Forzatura?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then
                        Me.txtCF.Focus()
                        ControllaDati = False
                        Exit Function
                    End If
                End If
            End If
        End If

        If Me.txtDATA_DOC.Text = "" Then
            MsgBox("Data obbligatoria.", MsgBoxStyle.Exclamation, "Controllo")
            Me.txtDATA_DOC.Focus()
            ControllaDati = False
            Exit Function
        Else
            If IsDate(Me.txtDATA_DOC.Text) Then
                ' Only dates in 2016 pass. For example, 15/03/2017 is a valid date but is rejected
                ' here.
                If Year(Me.txtDATA_DOC.Text) <> 2016 Then
                    MsgBox("Anno emissione nota differente dall'anno di riferimento del modello (" & 2016L & ").", MsgBoxStyle.Exclamation, "Controllo")
                    Me.txtDATA_DOC.Focus()
                    ControllaDati = False
                    Exit Function
                End If
            Else
                MsgBox("Formato data errato.", MsgBoxStyle.Exclamation, "Controllo")
                Me.txtDATA_DOC.Focus()
                ControllaDati = False
                Exit Function
            End If
        End If

        ' The amount must be at least 3600: 3599.99 fails and 3600 passes.
        If Me.txtIMPORTO.Value < 3600 Then
            MsgBox("Inserire un importo maggiore o uguale a 3.600 euro", MsgBoxStyle.Exclamation, "Controllo")
            Me.txtIMPORTO.Focus()
            ControllaDati = False
            Exit Function
        End If

        Exit Function
Errore:
        ' Unless GestioneERRORE returns "N", Resume Next continues after the failing statement.
        ' The result then stays True unless a later check sets it to False.
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " ControllaDati", False) <> "N" Then
            Resume Next
        Else
            ControllaDati = False
        End If
    End Function

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' AbortRetryIgnore (2) plus OkCancel (1) gives 3, the YesNoCancel button set, and Question
        ' (32) adds the icon. The cases below therefore handle Yes, No and the Cancel button.
        Select Case MsgBox("Salvare prima di uscire?", MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.OkCancel + +MsgBoxStyle.Question, Me.Text)
            Case MsgBoxResult.No
                ' Clearing Dato(0) separates a discarded dialog from one saved through Salva,
                ' which sets it to "1".
                Dato(0) = ""
                Me.Close()
                Me.Dispose()
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Case MsgBoxResult.Yes
                If ControllaDati() Then
                    Salva()
                    Me.Close()
                    Me.Dispose()
                Else
                    ' DialogResult None keeps the form open so the user can correct the flagged
                    ' field.
                    Me.DialogResult = Windows.Forms.DialogResult.None
                End If
            Case Else
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End Select
    End Sub

    Private Sub txtDATA_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDATA_DOC.LostFocus

        Dim txtControl As String

        txtControl = CType(sender, Janus.Windows.GridEX.EditControls.MaskedEditBox).Name

        Select Case txtControl

            Case Is = "txtDATA_DOC"

                ' An unparseable date is blanked when the box loses focus, so ControllaDati later
                ' reports it as missing rather than malformed.
                If Not IsDate(txtDATA_DOC.Text) Then
                    txtDATA_DOC.Text = ""
                End If
        End Select
    End Sub
End Class
