' Fills the form's labels with the company's identity and intermediary details when it opens, and
' offers to save when it closes. The load handler reads one AB_AZIENDE row, chosen by
' CodAnaAzienda, through the Base connection. The closing handler acts only when ControllaUscita
' is set. After a save or a discard it shows frmInvioTelematico if InviaFile is set, otherwise
' frmGestioneModello, then disposes this form.
Partial Public Class frmModello
    Inherits System.Windows.Forms.Form

    Private Sub frmModello_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo Errore
        tabModello.TabIndex = 0

        Dim Rec As New ADODB.Recordset
        If CodAnaAzienda <> "" Then
            If AziendaAbaco Then uiCommandManagerStandard.Commands.Item("cmdImportDaAbaco").Visible = Janus.Windows.UI.InheritableBoolean.True
            ' Single quotes are doubled so the code can sit inside the SQL literal, e.g. O'X
            ' becomes O''X.
            Rec.Open("SELECT * FROM AB_AZIENDE WHERE CodiceAna='" & Replace(CodAnaAzienda, "'", "''") & "'", Base, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)
            If Not Rec.EOF Then
                If Not IsDBNull(Rec.Fields.Item("CF").Value) Then lblCodiceFiscale.Text = Rec.Fields.Item("CF").Value
                If Not IsDBNull(Rec.Fields.Item("PARTITAIVA").Value) Then lblPartitaIVA.Text = Rec.Fields.Item("PARTITAIVA").Value
                If Not IsDBNull(Rec.Fields.Item("Persona").Value) Then
                    ' When Persona is true the name is COGNOME, a space, then NOME; if COGNOME is
                    ' null, the label keeps its earlier text and NOME is appended to it.
                    If Rec.Fields.Item("Persona").Value Then
                        If Not IsDBNull(Rec.Fields.Item("COGNOME").Value) Then lblRagioneSociale.Text = Rec.Fields.Item("COGNOME").Value
                        If Not IsDBNull(Rec.Fields.Item("NOME").Value) Then lblRagioneSociale.Text = lblRagioneSociale.Text & " " & Rec.Fields.Item("NOME").Value
                    Else
                        If Not IsDBNull(Rec.Fields.Item("RS").Value) Then lblRagioneSociale.Text = Rec.Fields.Item("RS").Value
                    End If
                End If
                stbPanelLeftAna.Text = lblRagioneSociale.Text
                If Not IsDBNull(Rec.Fields.Item("INTERMEDIARIOCF").Value) Then lblINTERMEDIARIOCF.Text = Rec.Fields.Item("INTERMEDIARIOCF").Value
                If Not IsDBNull(Rec.Fields.Item("INTERMEDIARIONCAF").Value) Then lblINTERMEDIARIONCAF.Text = Rec.Fields.Item("INTERMEDIARIONCAF").Value
                If Not IsDBNull(Rec.Fields.Item("INTERMEDIARIORS").Value) Then lblINTERMEDIARIORS.Text = Rec.Fields.Item("INTERMEDIARIORS").Value
            End If
            Rec.Close()
        End If
        Exit Sub
Errore:
        ' Unless the handler answers "N", execution resumes at the line after the one that failed.
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " frmModello_Load", False) <> "N" Then Resume Next
    End Sub

    Private Sub frmModello_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If ControllaUscita Then
            ' OkCancel plus AbortRetryIgnore add up to the Yes/No/Cancel button set, which is why
            ' the cases test vbYes and vbCancel.
            Select Case MsgBox("Salvo le modifiche?", MsgBoxStyle.Question + MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore, Me.Text)
                Case vbYes
                    If ControllaDati() Then
                        Salva()
                        If InviaFile Then
                            frmInvioTelematico.Show()
                        Else
                            frmGestioneModello.Show()
                        End If
                        On Error Resume Next
                        Me.Dispose()
                        On Error GoTo 0
                    Else
                        ' Failed validation cancels the close, so the form stays open with the
                        ' edits intact.
                        e.Cancel = True
                    End If
                Case vbCancel
                    e.Cancel = True
                ' Any other answer, such as No, drops the changes and then leaves the same way a
                ' save would.
                Case Else
                    If InviaFile Then
                        frmInvioTelematico.Show()
                    Else
                        frmGestioneModello.Show()
                    End If
                    On Error Resume Next
                    Me.Dispose()
                    On Error GoTo 0
            End Select
        End If
    End Sub

End Class
