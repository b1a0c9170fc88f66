' Handles a double-click on a row of any of eleven grids by opening the detail dialog that matches
' that grid, then calling AggiungiRiga on the same grid with True and 25 values of Dato.
' RiempiDati runs on the grid before the dialog's Rigo call.
Imports Janus.Windows.GridEX
Imports MondoAbacoGestioneErrore
Partial Public Class frmModello
    Inherits System.Windows.Forms.Form

    Private Sub rptcLista_RowDoubleClick(ByVal sender As Object, ByVal e As Janus.Windows.GridEX.RowActionEventArgs) Handles _
                rptcFE.RowDoubleClick, rptcFA.RowDoubleClick, rptcSA.RowDoubleClick, rptcBL.RowDoubleClick, rptcNE.RowDoubleClick, rptcDF.RowDoubleClick, rptcFR.RowDoubleClick, rptcNR.RowDoubleClick, rptcFN.RowDoubleClick, rptcTU.RowDoubleClick, rptcSE.RowDoubleClick

        Dim lGrid As Janus.Windows.GridEX.GridEX
        lGrid = CType(sender, Janus.Windows.GridEX.GridEX)

        ' An empty grid has no row to open, so nothing runs.
        If lGrid.RowCount = 0 Then Exit Sub
        RiempiDati(lGrid)

        ' The dialog is chosen by the control's Name string, so renaming a grid without updating
        ' its Case would skip the dialog yet still reach AggiungiRiga.
        Select Case CType(sender, System.Windows.Forms.Control).Name
            Case "rptcFA"
                frmFA.Rigo(True)
                frmFA.ShowDialog()
            Case "rptcSA"
                frmSA.Rigo(True)
                frmSA.ShowDialog()
            Case "rptcBL"
                ' BL and SE are the only dialogs whose Rigo also receives TipoDati_A_D_BL_SE.
                frmBL.Rigo(True, TipoDati_A_D_BL_SE)
                frmBL.ShowDialog()
            Case "rptcFE"
                frmFE.Rigo(True)
                frmFE.ShowDialog()
            Case "rptcNE"
                frmNE.Rigo(True)
                frmNE.ShowDialog()
            Case "rptcDF"
                frmDF.Rigo(True)
                frmDF.ShowDialog()
            Case "rptcFR"
                frmFR.Rigo(True)
                frmFR.ShowDialog()
            Case "rptcNR"
                frmNR.Rigo(True)
                frmNR.ShowDialog()
            Case "rptcFN"
                frmFN.Rigo(True)
                frmFN.ShowDialog()
            Case "rptcTU"
                frmTU.Rigo(True)
                frmTU.ShowDialog()
            Case "rptcSE"
                frmSE.Rigo(True, TipoDati_A_D_BL_SE)
                frmSE.ShowDialog()
        End Select
        ' Dato is read only after ShowDialog returns, so the values passed are those current once
        ' the dialog has closed.
        AggiungiRiga(lGrid, True, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), _
                                  Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), _
                                  Dato(11), Dato(12), Dato(13), Dato(14), Dato(15), _
                                    Dato(16), Dato(17), Dato(18), Dato(19), Dato(20), _
                                      Dato(21), Dato(22), Dato(23), Dato(24), Dato(25))

    End Sub
End Class
