' Edits one record holding a person's or company's details together with a document's dates,
' number, amount and tax, and exchanges these values with the shared Dato array by position. Rigo
' fills the country and province lists from the database and, when editing, loads Dato(1) to
' Dato(16) into the controls. OK, or Yes on the cancel prompt, runs ControllaDati and then Salva,
' which writes the controls back into the same slots and sets Dato(0) to "1". Answering No clears
' Dato(0) instead, so slot 0 tells the caller whether the values were saved.
Imports ADODB
Public Class frmFN
    ''' <summary>
    ''' Set only by Rigo; decides whether the controls are loaded from Dato or left empty.
    ''' </summary>
    Private Modifica As Boolean = False
    Public Sub Rigo(bModifica As Boolean)
        Modifica = bModifica
        ' Runs before any values are loaded so the combo items already exist when SelectedValue is
        ' assigned a code.
        RiempiCombo()
        If Modifica Then
            ' The slot order here must match the order Salva writes back.
            Me.txtCOGNOME.Text = Dato(1)
            Me.txtNOME.Text = Dato(2)
            Me.txtDATA_NASCITA.Text = Dato(3)
            Me.txtCOMUNE_NASCITA.Text = Dato(4)
            Me.cmbPROVINCIA_NASCITA.SelectedValue = Dato(5)
            Me.cmbSTATO_ESTERO_DOMICILIO.SelectedValue = Dato(6)
            Me.txtDENOMINAZIONE.Text = Dato(7)
            Me.txtCITTA_SEDE_LEGALE.Text = Dato(8)
            Me.cmbSTATO_ESTERO_SEDE_LEGALE.SelectedValue = Dato(9)
            Me.txtINDIRIZZO_SEDE_LEGALE.Text = Dato(10)
            Me.txtDATA_DOC.Text = Dato(11)
            Me.txtDATA_REG.Text = Dato(12)
            Me.txtN_DOC.Text = Dato(13)
            Me.cmbNOLEGGIO.SelectedValue = Dato(14)
            Me.txtIMPORTO.Value = Dato(15)
            Me.txtIMPOSTA.Value = Dato(16)
        End If
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        If ControllaDati() Then
            Salva()
            Me.Close()
            Me.Dispose()
        End If

    End Sub

    Private Sub Salva()
        ' Marks the record as confirmed; cmdCancel_Click sets this slot to an empty string when
        ' the user declines to save.
        Dato(0) = "1"
        Dato(1) = Me.txtCOGNOME.Text
        Dato(2) = Me.txtNOME.Text
        Dato(3) = Me.txtDATA_NASCITA.Text
        Dato(4) = Me.txtCOMUNE_NASCITA.Text
        ' A combo with no selection is stored as an empty string, the same value as the blank
        ' first item added in RiempiCombo.
        If Me.cmbPROVINCIA_NASCITA.SelectedValue = Nothing Then
            Dato(5) = ""
        Else
            Dato(5) = Me.cmbPROVINCIA_NASCITA.SelectedValue
        End If
        If Me.cmbSTATO_ESTERO_DOMICILIO.SelectedValue = Nothing Then
            Dato(6) = ""
        Else
            Dato(6) = Me.cmbSTATO_ESTERO_DOMICILIO.SelectedValue
        End If
        Dato(7) = Me.txtDENOMINAZIONE.Text
        Dato(8) = Me.txtCITTA_SEDE_LEGALE.Text
        If Me.cmbSTATO_ESTERO_SEDE_LEGALE.SelectedValue = Nothing Then
            Dato(9) = ""
        Else
            Dato(9) = Me.cmbSTATO_ESTERO_SEDE_LEGALE.SelectedValue
        End If
        Dato(10) = Me.txtINDIRIZZO_SEDE_LEGALE.Text
        Dato(11) = Me.txtDATA_DOC.Text
        Dato(12) = Me.txtDATA_REG.Text
        Dato(13) = Me.txtN_DOC.Text
        If Not Me.cmbNOLEGGIO.SelectedValue = Nothing Then
            Dato(14) = Me.cmbNOLEGGIO.SelectedValue
        Else
            Dato(14) = ""
        End If
        Dato(15) = Me.txtIMPORTO.Value
        Dato(16) = Me.txtIMPOSTA.Value
    End Sub


    Private Function ControllaDati() As Boolean
        On Error GoTo ErrDrive
        ' Starts as True. Each failing check shows a message, moves focus to the field and exits
        ' with False, so only the first broken rule is reported.
        ControllaDati = True

        ' An empty registration date is accepted; a filled one must parse as a date and fall in
        ' 2016.
        If Me.txtDATA_REG.Text <> "" Then
            If IsDate(Me.txtDATA_REG.Text) Then
                If Year(CDate(Me.txtDATA_REG.Text)) <> 2016 Then
                    MsgBox("Anno registrazione differente dall'anno di riferimento del modello (" & 2016 & ").", MsgBoxStyle.Exclamation, "Controllo")
                    Me.txtDATA_REG.Focus()
                    ControllaDati = False
                    Exit Function
                End If
            Else
                MsgBox("Formato data errato.", MsgBoxStyle.Exclamation, "Controllo")
                Me.txtDATA_REG.Focus()
                ControllaDati = False
                Exit Function
            End If
        End If
        If Me.txtIMPORTO.Value < 0 Then
            MsgBox("Campo 'Importo' deve essere maggiore o uguale a 0.", MsgBoxStyle.Exclamation, "Controllo")
            Me.txtIMPORTO.Focus()
            ControllaDati = False
            Exit Function
        End If
        If Me.txtIMPOSTA.Value < 0 Then
            MsgBox("Campo 'Imposta' deve essere maggiore o uguale a 0.", MsgBoxStyle.Exclamation, "Controllo")
            Me.txtIMPOSTA.Focus()
            ControllaDati = False
            Exit Function
        End If
        ' Both values are already known to be non-negative here, so this rejects only the case
        ' where both are zero.
        If Me.txtIMPORTO.Value + Me.txtIMPOSTA.Value <= 0 Then
            MsgBox("Campo 'Importo o Imposta' devono essere maggiori o diversi da 0.", MsgBoxStyle.Exclamation, "Controllo")
            Me.txtIMPORTO.Focus()
            ControllaDati = False
            Exit Function
        End If

        If Me.txtIMPORTO.Value <> 0 Then
            ' Computes the tax expected at 22 percent, held as a whole number. For an amount of
            ' 100 it is 22, so a tax of 23 passes (difference 1) while 23.5 triggers the prompt
            ' (difference 1.5).
            Dim Aliquota As Long = (Me.txtIMPORTO.Value * 22) / 100
            If Me.txtIMPOSTA.Value - Aliquota > 1 Then  '1 perchè si ammette un arroton. di 1 Euro
                ' This is a warning, not a hard rule: Yes keeps the data valid, and No is the
                ' default button.
                If MsgBox("L'imposta non può essere superiore all'aliquota massima dell'importo. Continuare?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Controllo") = MsgBoxResult.No Then
                    Me.txtIMPOSTA.Focus()
                    ControllaDati = False
                    Exit Function
                End If
            End If
        End If

        Exit Function
' On a runtime error, GestioneERRORE decides the outcome. Any answer other than "N" resumes at the
' next statement, while "N" makes the check fail.
ErrDrive:
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " ControllaDati", False) <> "N" Then
            Resume Next
        Else
            ControllaDati = False
        End If

        Exit Function
    End Function

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        ' Yes validates and saves, and No discards the edits by clearing Dato(0). Any other answer
        ' only sets the result to Cancel and leaves Dato untouched.
        Select Case MsgBox("Salvare prima di uscire?", vbQuestion + vbOKCancel + vbAbortRetryIgnore, Me.Text)
            Case MsgBoxResult.No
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
                    ' When the form is shown as a dialog, None keeps it open so the user can
                    ' correct the field that failed.
                    Me.DialogResult = Windows.Forms.DialogResult.None
                End If
            Case Else
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End Select

    End Sub

    Private Sub RiempiCombo()
        Dim rsCombo As New Recordset
        Me.cmbSTATO_ESTERO_DOMICILIO.Items.Clear()
        Me.cmbSTATO_ESTERO_SEDE_LEGALE.Items.Clear()
        ' Each list starts with a blank entry whose value is empty, so a record without a country
        ' can be shown and saved as blank.
        Me.cmbSTATO_ESTERO_DOMICILIO.Items.Add("", "")
        Me.cmbSTATO_ESTERO_SEDE_LEGALE.Items.Add("", "")
        ' One read-only pass over the country table fills both country combos, with the
        ' description as the text and CODICE as the value. The same Recordset is closed and then
        ' reopened below for the provinces.
        rsCombo.Open("SELECT * FROM [_PAESI_INTERNAZIONALI] ORDER BY DESCRIZIONE", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Do Until rsCombo.EOF
            Me.cmbSTATO_ESTERO_DOMICILIO.Items.Add(rsCombo.Fields("DESCRIZIONE").Value, rsCombo.Fields("CODICE").Value)
            Me.cmbSTATO_ESTERO_SEDE_LEGALE.Items.Add(rsCombo.Fields("DESCRIZIONE").Value, rsCombo.Fields("CODICE").Value)
            rsCombo.MoveNext()
        Loop
        rsCombo.Close()

        Me.cmbPROVINCIA_NASCITA.Items.Clear()
        Me.cmbPROVINCIA_NASCITA.Items.Add("", "")
        rsCombo.Open("SELECT * FROM [_PROVINCE] ORDER BY DESCRIZIONE", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Do Until rsCombo.EOF
            ' The displayed text is the description followed by " - " and the code, but only the
            ' code is stored as the value.
            Me.cmbPROVINCIA_NASCITA.Items.Add(rsCombo.Fields("DESCRIZIONE").Value & " - " & rsCombo.Fields("CODICE").Value, rsCombo.Fields("CODICE").Value)
            rsCombo.MoveNext()
        Loop
        rsCombo.Close()

    End Sub

    ''' <summary>
    ''' This one handler serves all three date boxes: text that is not a valid date is cleared when
    ''' the field loses focus, so incomplete input becomes empty instead of being kept.
    ''' </summary>
    Private Sub txtDATA_LostFocus(sender As Object, e As EventArgs) Handles txtDATA_NASCITA.LostFocus, txtDATA_DOC.LostFocus, txtDATA_REG.LostFocus
        ' The control's name selects which box to check; a sender that is not a MaskedEditBox
        ' would cause an invalid cast.
        Select Case CType(sender, Janus.Windows.GridEX.EditControls.MaskedEditBox).Name
            Case Is = "txtDATA_DOC"
                If Not IsDate(Me.txtDATA_DOC.Text) Then Me.txtDATA_DOC.Text = ""
            Case Is = "txtDATA_NASCITA"
                If Not IsDate(Me.txtDATA_NASCITA.Text) Then Me.txtDATA_NASCITA.Text = ""
            Case Is = "txtDATA_REG"
                If Not IsDate(Me.txtDATA_REG.Text) Then Me.txtDATA_REG.Text = ""
        End Select
    End Sub
End Class
