' Edits one row held in the shared Dato array. Rigo loads the row into the controls when editing,
' and on confirmation ControllaDati validates the inputs before Salva writes them back with
' Dato(0) set to "1". Cancel asks whether to save first, and discarding empties Dato(0).
Option Explicit On

Public Class frmSA

    Dim Modifica As Boolean = False

    Public Sub Rigo(ByVal bModifica As Boolean)

        Modifica = bModifica

        ' Controls are filled only in edit mode, so Rigo(False) leaves them at their defaults for
        ' a new row.
        If Modifica Then
            txtCF.Text = Dato(1)
            txtN_OPERAZIONI.Value = Dato(2)
            txtIMPORTO.Value = Dato(3)
            cmbNOLEGGIO.SelectedValue = Dato(4)
        End If

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
                            Handles cmdOK.Click

        If ControllaDati() Then
            Call Salva()
            Me.Close()
            Me.Dispose()
        End If

    End Sub

    Private Sub Salva()

        Dato(0) = "1"
        Dato(1) = txtCF.Text
        Dato(2) = txtN_OPERAZIONI.Value
        Dato(3) = txtIMPORTO.Value

        ' An empty combo selection is stored as "", so Dato(4) never receives Nothing.
        If Not cmbNOLEGGIO.SelectedValue = Nothing Then
            Dato(4) = cmbNOLEGGIO.SelectedValue
        Else
            Dato(4) = ""
        End If

    End Sub

    Private Function ControllaDati() As Boolean
        On Error GoTo Errore

        Dim rsData As New ADODB.Recordset
        Dim bPassaggio As Boolean = False

        ' Starts True; each failing check sets False, focuses its field and exits, so checks run
        ' in order and stop at the first failure.
        ControllaDati = True

        If Trim(txtCF.Text) = "" Then MsgBox("Campo 'Codice Fiscale' obbligatorio.", MsgBoxStyle.Exclamation, "Controllo") : txtCF.Focus() : ControllaDati = False : Exit Function

        If CheckCodFiscale(txtCF.Text) = False Then
            ' A malformed tax code is only a warning: Yes accepts it, while No, the default
            ' button, fails validation.
            If MsgBox("Campo 'Codice Fiscale' formalmente errato. Forzatura?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then txtCF.Focus() : ControllaDati = False : Exit Function
        End If

        ' For example, 3599 fails and 3600 passes.
        If txtIMPORTO.Value < 3600 Then MsgBox("Inserire un importo maggiore o uguale a 3.600 euro", _
                                               MsgBoxStyle.Exclamation, "Controllo") : txtIMPORTO.Focus() : ControllaDati = False : Exit Function


        Exit Function
Errore:
        ' If GestioneERRORE returns "N", execution resumes after the failing line; otherwise the
        ' function returns its current value.
        If (GestioneERRORE(Err.Number, Err.Description, Me.Text & " ControllaDati")) = "N" Then Resume Next

    End Function

    Private Sub cmdCancel_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) _
                               Handles cmdCancel.Click

        Select Case MsgBox("Salvare prima di uscire?", _
                           MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, Me.Text)

            Case MsgBoxResult.No
                ' Discarding empties Dato(0) and closes the form.
                Dato(0) = ""
                Me.Close()
                Me.Dispose()
                Me.DialogResult = Windows.Forms.DialogResult.Cancel

            Case MsgBoxResult.Yes
                ' Takes the same validate-then-save path as OK; on failure, DialogResult is reset
                ' to None.
                If ControllaDati() Then
                    Call Salva()
                    Me.Close()
                    Me.Dispose()
                Else
                    Me.DialogResult = Windows.Forms.DialogResult.None
                End If

            Case Else
                ' Dismissing the prompt sets DialogResult to Cancel and leaves Dato untouched.
                Me.DialogResult = Windows.Forms.DialogResult.Cancel

        End Select

    End Sub

End Class
