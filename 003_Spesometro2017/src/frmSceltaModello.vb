''' <summary>
''' Dialog that picks between two model options and reports the pick through basModulo.ModelloNuovo.
''' SceltaModello should be called before showing it: if AB_FRONTESPIZIO has no row for the company,
''' send type and data type, it preselects option 1, otherwise option 2. OK sets ModelloNuovo True
''' only for option 1, while Cancel leaves it unchanged.
''' </summary>
Public Class frmSceltaModello

    Sub SceltaModello(TipoModello As String, TipoDati As String)

        On Error GoTo L0

        Dim rs As New ADODB.Recordset

        ' Single quotes are doubled so each value stays inside its SQL string literal.
        rs.Open("SELECT * FROM [AB_FRONTESPIZIO] WHERE CodiceAna='" & Replace(basModulo.CodAnaAzienda, "'", "''") & _
                "' AND TIPOINVIO='" & Replace(TipoModello, "'", "''") & "' AND TIPO_DATI='" & Replace(TipoDati, "'", "''") & "'", basModulo.Base, 3, 3)

        If rs.EOF Then
            optModello1.Checked = True
            optModello2.Checked = False
        Else
            optModello2.Checked = True
            optModello1.Checked = False
        End If

        rs.Close()

        Exit Sub

L0:
        ' Unless the handler answers "N", execution resumes at the line after the failure.
        If basGestioneErrore.GestioneERRORE(Err.Number, Err.Description, Me.Text & " SceltaModello", False) <> "N" Then
            Resume Next
        End If

    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If optModello1.Checked = True Then
            basModulo.ModelloNuovo = True
        Else
            basModulo.ModelloNuovo = False
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
