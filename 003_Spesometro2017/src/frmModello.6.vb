' Keeps the form's per-section summary labels and grid commands in step with the grids' contents.
' CalcolaTotali takes one grid, picks its section by the grid's Name, and writes that section's
' row count and an "X" presence flag into paired labels. For BL, FE and FR, the count is handled
' by ContaBL, ContaFE and ContaFR instead. AbilitaControlli turns six command-manager commands on
' or off depending on whether the first tab page is selected.
Imports Janus.Windows.GridEX
Imports Microsoft.VisualBasic.FileIO
Imports ADODB
Imports DllModello2017.Modello

Partial Public Class frmModello
    Inherits System.Windows.Forms.Form

    'Aggiorno i conteggi del totale dei Quadri FA SA BL FE NE DF FR NR FN TU SE
    Public Sub CalcolaTotali(ByVal Griglia As GridEX)
        ' The wait cursor is shown for the whole update and is reset to the default after the
        ' Select Case, including when the grid name matches no case.
        Me.Cursor = Cursors.WaitCursor
        ' Matching is on the exact grid Name string. A grid with any other name changes no label,
        ' so a renamed grid would silently stop updating its section.
        Select Case Griglia.Name
            Case Is = "rptcFA"
                ' RowCount, an Integer, is implicitly converted to text. For example, a grid with
                ' 3 rows shows "3" here and "X" in lblFA, while an empty grid shows "0" and a
                ' blank flag.
                lblFA001.Text = Griglia.RowCount
                ' The flag label is "X" only when the grid has at least one row and is cleared
                ' otherwise, so it always reflects the current row count rather than keeping an
                ' earlier "X".
                If Griglia.RowCount > 0 Then
                    lblFA.Text = "X"
                Else
                    lblFA.Text = ""
                End If

            Case Is = "rptcSA"
                lblSA002.Text = Griglia.RowCount
                If Griglia.RowCount > 0 Then
                    lblSA.Text = "X"
                Else
                    lblSA.Text = ""
                End If
            Case Is = "rptcBL"
                ' BL has no direct RowCount label in this branch; ContaBL is called, and only the
                ' flag is set here from the row count. FE and FR follow the same pattern.
                ContaBL()
                If Griglia.RowCount > 0 Then
                    lblBL.Text = "X"
                Else
                    lblBL.Text = ""
                End If
            Case Is = "rptcFE"
                ContaFE()
                If Griglia.RowCount > 0 Then
                    lblFE.Text = "X"
                Else
                    lblFE.Text = ""
                End If
            Case Is = "rptcNE"
                lblNE006.Text = Griglia.RowCount
                If Griglia.RowCount > 0 Then
                    lblNE.Text = "X"
                Else
                    lblNE.Text = ""
                End If
            Case Is = "rptcDF"
                lblDF008.Text = Griglia.RowCount
                If Griglia.RowCount > 0 Then
                    lblDF.Text = "X"
                Else
                    lblDF.Text = ""
                End If
            Case Is = "rptcFR"
                ContaFR()
                If Griglia.RowCount > 0 Then
                    lblFR.Text = "X"
                Else
                    lblFR.Text = ""
                End If
            Case Is = "rptcNR"
                lblNR007.Text = Griglia.RowCount
                If Griglia.RowCount > 0 Then
                    lblNR.Text = "X"
                Else
                    lblNR.Text = ""
                End If
            Case Is = "rptcFN"
                lblFN009.Text = Griglia.RowCount
                If Griglia.RowCount > 0 Then
                    lblFN.Text = "X"
                Else
                    lblFN.Text = ""
                End If
            Case Is = "rptcTU"
                lblTU011.Text = Griglia.RowCount
                If Griglia.RowCount > 0 Then
                    lblTU.Text = "X"
                Else
                    lblTU.Text = ""
                End If
            Case Is = "rptcSE"
                lblSE010.Text = Griglia.RowCount
                If Griglia.RowCount > 0 Then
                    lblSE.Text = "X"
                Else
                    lblSE.Text = ""
                End If
        End Select
        ' Restores the pointer set at the start of the method.
        Me.Cursor = Cursors.Default
    End Sub

#Region "Menu Contestuale griglie"

    ''' <summary>
    ''' Menu contestuale abilita e disabilita delle voci. Disabilitate nella pagina 0
    ''' </summary>
    Private Sub AbilitaControlli()
        ' Any tab except index 0 enables all six commands, including list printing, CSV export and
        ' section deletion.
        If tabModello.SelectedIndex <> 0 Then
            uiCommandManagerStandard.Commands("cmdInserisci").Enabled = Janus.Windows.UI.InheritableBoolean.True
            uiCommandManagerStandard.Commands("cmdModifica").Enabled = Janus.Windows.UI.InheritableBoolean.True
            uiCommandManagerStandard.Commands("cmdElimina").Enabled = Janus.Windows.UI.InheritableBoolean.True
            uiCommandManagerStandard.Commands("cmdStampaLista").Enabled = Janus.Windows.UI.InheritableBoolean.True
            uiCommandManagerStandard.Commands("cmdExportCSV").Enabled = Janus.Windows.UI.InheritableBoolean.True
            uiCommandManagerStandard.Commands("cmdEliminaQuadro").Enabled = Janus.Windows.UI.InheritableBoolean.True
        Else
            ' On tab index 0 the same six commands are disabled, so they cannot be used from that
            ' page.
            uiCommandManagerStandard.Commands("cmdInserisci").Enabled = Janus.Windows.UI.InheritableBoolean.False
            uiCommandManagerStandard.Commands("cmdModifica").Enabled = Janus.Windows.UI.InheritableBoolean.False
            uiCommandManagerStandard.Commands("cmdElimina").Enabled = Janus.Windows.UI.InheritableBoolean.False
            uiCommandManagerStandard.Commands("cmdStampaLista").Enabled = Janus.Windows.UI.InheritableBoolean.False
            uiCommandManagerStandard.Commands("cmdExportCSV").Enabled = Janus.Windows.UI.InheritableBoolean.False
            uiCommandManagerStandard.Commands("cmdEliminaQuadro").Enabled = Janus.Windows.UI.InheritableBoolean.False
        End If
    End Sub

    Private Sub tabModello_SelectedTabChanged(ByVal sender As Object, ByVal e As Janus.Windows.UI.Tab.TabEventArgs) Handles tabModello.SelectedTabChanged

    End Sub

#End Region

End Class
