' A dialog edits one record held in the shared Dato array. Rigo fills the two combo boxes from the
' Base connection and, when editing, copies Dato(1) to Dato(13) into the controls. OK, or Yes in
' the cancel prompt, runs ControllaDati; if it passes, Salva copies the controls back into Dato
' and sets Dato(0) to "1". Answering No on cancel clears Dato(0), so the caller can tell a saved
' record from a discarded one.
Imports ADODB

Public Class frmTU

    ''' <summary>
    ''' Set by Rigo; when True, the controls are prefilled from Dato.
    ''' </summary>
    Dim Modifica As Boolean = False

    ''' <summary>
    ''' Call this before showing the form. RiempiCombo runs first so the codes in Dato(5) and
    ''' Dato(7) already exist in the lists when SelectedValue is assigned.
    ''' </summary>
    Public Sub Rigo(ByVal bModifica As Boolean)
        Modifica = bModifica
        RiempiCombo()
        If Modifica Then
            txtCOGNOME.Text = Dato(1)
            txtNOME.Text = Dato(2)
            txtDATA_NASCITA.Text = Dato(3)
            txtCOMUNE_NASCITA.Text = Dato(4)
            cmbPROVINCIA_NASCITA.SelectedValue = Dato(5)
            txtCITTA_ESTERO_RESIDENZA.Text = Dato(6)
            cmbSTATO_ESTERO_RESIDENZA.SelectedValue = Dato(7)
            txtINDIRIZZO_RESIDENZA.Text = Dato(8)
            txtDATA_DOC.Text = Dato(9)
            txtDATA_REG.Text = Dato(10)
            txtN_DOC.Text = Dato(11)
            txtIMPORTO.Value = Dato(12)
            txtIMPOSTA.Value = Dato(13)
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If ControllaDati() Then
            Salva()
            Me.Close()
            Me.Dispose()
        End If
    End Sub

    Private Sub Salva()
        ' Marks the record as saved for the caller; the No branch of cmdCancel_Click sets it to
        ' "".
        Dato(0) = "1"
        Dato(1) = txtCOGNOME.Text
        Dato(2) = txtNOME.Text
        Dato(3) = txtDATA_NASCITA.Text
        Dato(4) = txtCOMUNE_NASCITA.Text
        ' An empty combo selection is stored as an empty string, matching the blank first item
        ' added by RiempiCombo.
        If cmbPROVINCIA_NASCITA.SelectedValue = Nothing Then
            Dato(5) = ""
        Else
            Dato(5) = cmbPROVINCIA_NASCITA.SelectedValue
        End If
        Dato(6) = txtCITTA_ESTERO_RESIDENZA.Text
        If cmbSTATO_ESTERO_RESIDENZA.SelectedValue = Nothing Then
            Dato(7) = ""
        Else
            Dato(7) = cmbSTATO_ESTERO_RESIDENZA.SelectedValue
        End If
        Dato(8) = txtINDIRIZZO_RESIDENZA.Text
        Dato(9) = txtDATA_DOC.Text
        Dato(10) = txtDATA_REG.Text
        Dato(11) = txtN_DOC.Text
        Dato(12) = txtIMPORTO.Value
        Dato(13) = txtIMPOSTA.Value
    End Sub

    ''' <summary>
    ''' The checks run in order and stop at the first failure, which shows a message, focuses the
    ''' offending control and returns False. The two Yes/No warnings default to No.
    ''' </summary>
    Private Function ControllaDati() As Boolean
        On Error GoTo Errore

        Dim iAliquotaMassimaDelMinore As Long

        ControllaDati = True

        If Trim(txtN_DOC.Text) = "" Then
            MsgBox("Campo 'Numero Fattura' obbligatorio.", vbExclamation, "Controllo")
            txtN_DOC.Focus()
            ControllaDati = False
            Exit Function
        End If

        ' An empty registration date is accepted; otherwise it must parse as a date and fall in
        ' 2016.
        If txtDATA_REG.Text <> "" Then
            If IsDate(txtDATA_REG.Text) Then
                If Year(CDate(txtDATA_REG.Text)) <> 2016 Then
                    MsgBox("Anno registrazione differente dall'anno di riferimento del modello (" & 2016 & ").", vbExclamation, "Controllo")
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

        ' The sum is tested, so 100 plus -100 is rejected just like two zeros.
        If txtIMPORTO.Value + txtIMPOSTA.Value = 0 Then
            MsgBox("Campo 'Importo o Imposta' devono essere diversi da 0.", vbExclamation, "Controllo")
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
            ' Assigning to a Long rounds to a whole number. For example, importo 1000 gives 220,
            ' so imposta 221.5 exceeds it by 1.5 and triggers the warning, while 221 (exactly 1
            ' over) does not.
            iAliquotaMassimaDelMinore = (txtIMPORTO.Value * 22 / 100)
            If txtIMPOSTA.Value - iAliquotaMassimaDelMinore > 1 Then
                If MsgBox("L'imposta non può essere superiore all'aliquota massima dell'importo. Continuare?", vbQuestion + vbYesNo + vbDefaultButton2, "Controllo") = vbNo Then
                    txtIMPOSTA.Focus()
                    ControllaDati = False
                    Exit Function
                End If
            End If
        End If

        Exit Function

Errore:
        ' Any answer from GestioneERRORE other than "N" resumes at the statement after the failing
        ' one; "N" makes the check fail.
        If GestioneERRORE(Err().Number, Err().Description, Me.Text & " ControllaDati", False) <> "N" Then
            Resume Next
        Else
            ControllaDati = False
        End If

    End Function

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        ' vbAbortRetryIgnore (2) plus vbOKCancel (1) equals 3, the same value as vbYesNoCancel, so
        ' the box shows Yes, No and Cancel. Cancel falls into Case Else.
        Select Case MsgBox("Salvare prima di uscire?", vbQuestion + vbAbortRetryIgnore + vbOKCancel, Me.Text)
            Case vbNo
                Dato(0) = ""
                Me.Close()
                Me.Dispose()
                Me.DialogResult = Windows.Forms.DialogResult.Cancel

            Case vbYes
                If ControllaDati() Then
                    Salva()
                    Me.Close()
                    Me.Dispose()
                Else
                    ' A DialogResult of None keeps the form open so the user can correct the data.
                    Me.DialogResult = Windows.Forms.DialogResult.None
                End If

            Case Else
                Me.DialogResult = Windows.Forms.DialogResult.Cancel

        End Select
    End Sub

    Private Sub RiempiCombo()
        Dim myrsTemp As New Recordset

        cmbSTATO_ESTERO_RESIDENZA.Items.Clear()
        ' The blank first item lets the user leave the country unset; Salva stores it as "".
        cmbSTATO_ESTERO_RESIDENZA.Items.Add("", "")

        myrsTemp.Open("SELECT * FROM [_PAESI_INTERNAZIONALI] ORDER BY DESCRIZIONE", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Do While Not myrsTemp.EOF
            cmbSTATO_ESTERO_RESIDENZA.Items.Add(myrsTemp.Fields("DESCRIZIONE").Value, myrsTemp.Fields("CODICE").Value)
            myrsTemp.MoveNext()
        Loop
        myrsTemp.Close()

        cmbPROVINCIA_NASCITA.Items.Clear()
        cmbPROVINCIA_NASCITA.Items.Add("", "")
        myrsTemp.Open("SELECT * FROM [_PROVINCE] ORDER BY DESCRIZIONE", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Do While Not myrsTemp.EOF
            ' The province list shows "description - code" but uses the bare code as its value,
            ' which is what Dato(5) holds.
            cmbPROVINCIA_NASCITA.Items.Add(myrsTemp.Fields("DESCRIZIONE").Value & " - " & myrsTemp.Fields("CODICE").Value, myrsTemp.Fields("CODICE").Value)
            myrsTemp.MoveNext()
        Loop
        myrsTemp.Close()
    End Sub

    Private Sub txtDATA_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDATA_DOC.LostFocus, txtDATA_NASCITA.LostFocus, txtDATA_REG.LostFocus

        ' One handler serves all three date boxes. It clears any text that is not a valid date, so
        ' later checks and Salva see either an empty field or a real date.
        Select Case CType(sender, Janus.Windows.GridEX.EditControls.MaskedEditBox).Name
            Case "txtDATA_DOC"
                If Not IsDate(txtDATA_DOC.Text) Then txtDATA_DOC.Text = ""

            Case "txtDATA_NASCITA"
                If Not IsDate(txtDATA_NASCITA.Text) Then txtDATA_NASCITA.Text = ""

            Case "txtDATA_REG"
                If Not IsDate(txtDATA_REG.Text) Then txtDATA_REG.Text = ""

        End Select

    End Sub

End Class
