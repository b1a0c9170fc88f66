' Manages the rows of the form's report grids through the shared Dato array, where slot d holds
' the value for grid column d and slot 0 is left unused because column 0 carries the progressive
' number. RiempiDati clears Dato with SvuotaDati and copies the selected grid row into it.
' AggiungiRiga either writes Dato back into the selected row or, for a new row, builds a DataRow
' in the dataset table chosen by the grid's name. EliminaRiga removes the selected row and
' EliminaQuadro removes all rows of a grid. After a change the grid is refetched and CalcolaTotali
' recomputes its totals, unless the InsRigoDaImportazione flag skips that during import.
Partial Public Class frmModello
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Takes its values from the form-level Dato array, not from the arguments after aModifica.
    ''' With aModifica False it appends a new row to the table matching the grid. With aModifica
    ''' True it overwrites the grid's selected row. Dato must be filled with the indices this method
    ''' reads before the call.
    ''' </summary>
    Public Sub AggiungiRiga(ByVal Griglia As Janus.Windows.GridEX.GridEX, ByVal aModifica As Boolean, ByVal ParamArray gDato() As Object)

        Dim gRow As Janus.Windows.GridEX.GridEXRow
        Dim C As Integer = 0
        Dim dRiga As DataRow
        Dim NomeRpt As String = ""

        If Not aModifica Then ' se nuovo rigo

            ' The grid name selects the table: "rptcXX" maps to dsXX.Tables("XX"), and NomeRpt
            ' holds "XX". A name matching no case adds no row, but the refresh and totals below
            ' still run.
            Select Case Griglia.Name
                Case Is = "rptcBL"
                    NomeRpt = "BL"

                    dRiga = dsBL.Tables(NomeRpt).NewRow
                    ' The row is added to the table while still empty, and the values are then set
                    ' between BeginEdit and EndEdit. The DataRow defers its change events and
                    ' validation until EndEdit, so the table sees the row as complete only then.
                    dsBL.Tables(NomeRpt).Rows.Add(dRiga)
                    dRiga.BeginEdit()
                    ' The progressive number comes from the grid's row count and not from the
                    ' table. With the grid showing 3 rows, the new row gets 4.
                    dRiga("PROGRESSIVO") = Griglia.RowCount + 1
                    dRiga("COGNOME") = Dato(1)
                    dRiga("NOME") = Dato(2)
                    dRiga("DATA_NASCITA") = Dato(3)
                    dRiga("COMUNE_NASCITA") = Dato(4)
                    dRiga("PROVINCIA_NASCITA") = Dato(5)
                    dRiga("STATO_ESTERO_DOMICILIO") = Dato(6)
                    dRiga("DENOMINAZIONE") = Dato(7)
                    dRiga("CITTA_SEDE_LEGALE") = Dato(8)
                    dRiga("STATO_ESTERO_SEDE_LEGALE") = Dato(9)
                    dRiga("INDIRIZZO_SEDE_LEGALE") = Dato(10)
                    dRiga("CODICE_IVA") = Dato(11)
                    dRiga("OP_BL") = Dato(12)
                    dRiga("OP_NO_RESIDENTI") = Dato(13)
                    dRiga("ACQ_SERVIZI_NO_RESIDENTI") = Dato(14)
                    ' Amount columns go through ClngDaStr, while the personal and address fields
                    ' before them are stored as Dato holds them.
                    dRiga("A_IMPONIBILE") = ClngDaStr(Dato(15))
                    dRiga("A_IMPOSTA") = ClngDaStr(Dato(16))
                    dRiga("A_IMPORTO_BENI") = ClngDaStr(Dato(17))
                    dRiga("A_IMPORTO_SERVIZI") = ClngDaStr(Dato(18))
                    dRiga("A_NC_IMPONIBILE") = ClngDaStr(Dato(19))
                    dRiga("A_NC_IMPOSTA") = ClngDaStr(Dato(20))
                    dRiga("P_IMPONIBILE") = ClngDaStr(Dato(21))
                    dRiga("P_IMPOSTA") = ClngDaStr(Dato(22))
                    dRiga("P_IMPORTO_NO_IVA") = ClngDaStr(Dato(23))
                    dRiga("P_NC_IMPONIBILE") = ClngDaStr(Dato(24))
                    dRiga("P_NC_IMPOSTA") = ClngDaStr(Dato(25))
                    ' ID_ANA takes the last slot, so a BL row needs Dato filled through index 26.
                    dRiga("ID_ANA") = ClngDaStr(Dato(26))
                    dRiga.EndEdit()

                Case Is = "rptcDF"
                    NomeRpt = "DF"

                    ' Same pattern with a shorter layout: Dato(1) to Dato(4), with the amount in
                    ' slot 3.
                    dRiga = dsDF.Tables(NomeRpt).NewRow
                    dsDF.Tables(NomeRpt).Rows.Add(dRiga)
                    dRiga.BeginEdit()
                    dRiga("PROGRESSIVO") = Griglia.RowCount + 1
                    dRiga("CF") = Dato(1)
                    dRiga("DATA_OP") = Dato(2)
                    dRiga("IMPORTO") = ClngDaStr(Dato(3))
                    dRiga("NOLEGGIO_LEASING") = Dato(4)
                    dRiga.EndEdit()

                Case Is = "rptcFA"
                    NomeRpt = "FA"

                    dRiga = dsFA.Tables(NomeRpt).NewRow
                    dsFA.Tables(NomeRpt).Rows.Add(dRiga)
                    dRiga.BeginEdit()
                    dRiga("PROGRESSIVO") = Griglia.RowCount + 1
                    dRiga("PIVA") = Dato(1)
                    dRiga("CF") = Dato(2)
                    dRiga("DOC_RIEPILOGATIVO") = Dato(3)
                    ' The operation counts go through CintDaStr, while the amounts that follow go
                    ' through ClngDaStr.
                    dRiga("N_ATTIVE") = CintDaStr(Dato(4))
                    dRiga("N_PASSIVE") = CintDaStr(Dato(5))
                    dRiga("NOLEGGIO_LEASING") = Dato(6)
                    dRiga("ATTIVE_IMPONIBILE") = ClngDaStr(Dato(7))
                    dRiga("ATTIVE_IMPOSTA") = ClngDaStr(Dato(8))
                    dRiga("ATTIVE_IVA_NO_ESPOSTA") = ClngDaStr(Dato(9))
                    dRiga("ATTIVE_NC") = ClngDaStr(Dato(10))
                    dRiga("ATTIVE_IMPOSTA_NC") = ClngDaStr(Dato(11))
                    dRiga("PASSIVE_IMPONIBILE") = ClngDaStr(Dato(12))
                    dRiga("PASSIVE_IMPOSTA") = ClngDaStr(Dato(13))
                    dRiga("PASSIVE_IVA_NO_ESPOSTA") = ClngDaStr(Dato(14))
                    dRiga("PASSIVE_NC") = ClngDaStr(Dato(15))
                    dRiga("PASSIVE_IMPOSTA_NC") = ClngDaStr(Dato(16))
                    dRiga.EndEdit()

                Case Is = "rptcFE"
                    NomeRpt = "FE"

                    dRiga = dsFE.Tables(NomeRpt).NewRow
                    dsFE.Tables(NomeRpt).Rows.Add(dRiga)
                    dRiga.BeginEdit()
                    dRiga("PROGRESSIVO") = Griglia.RowCount + 1
                    dRiga("PARTITA_IVA") = Dato(1)
                    dRiga("CODICE_FISCALE") = Dato(2)
                    dRiga("DOC_RIEPILOGATIVO") = Dato(3)
                    dRiga("IVA_NON_ESPOSTA") = Dato(4)
                    dRiga("NOLEGGIO_LEASING") = Dato(5)
                    dRiga("AUTOFATTURA") = Dato(6)
                    dRiga("DATA_DOC") = Dato(7)
                    dRiga("DATA_REG") = Dato(8)
                    dRiga("N_DOC") = Dato(9)
                    dRiga("IMPORTO") = ClngDaStr(Dato(10))
                    dRiga("IMPOSTA") = ClngDaStr(Dato(11))
                    dRiga.EndEdit()


                Case Is = "rptcFN"
                    NomeRpt = "FN"

                    dRiga = dsFN.Tables(NomeRpt).NewRow
                    dsFN.Tables(NomeRpt).Rows.Add(dRiga)
                    dRiga.BeginEdit()
                    dRiga("PROGRESSIVO") = Griglia.RowCount + 1
                    dRiga("COGNOME") = Dato(1)
                    dRiga("NOME") = Dato(2)
                    dRiga("DATA_NASCITA") = Dato(3)
                    dRiga("COMUNE_NASCITA") = Dato(4)
                    dRiga("PROVINCIA_NASCITA") = Dato(5)
                    dRiga("STATO_ESTERO_DOMICILIO") = Dato(6)
                    dRiga("DENOMINAZIONE") = Dato(7)
                    dRiga("CITTA_SEDE_LEGALE") = Dato(8)
                    dRiga("STATO_ESTERO_SEDE_LEGALE") = Dato(9)
                    dRiga("INDIRIZZO_SEDE_LEGALE") = Dato(10)
                    dRiga("DATA_DOC") = Dato(11)
                    dRiga("DATA_REG") = Dato(12)
                    dRiga("N_DOC") = Dato(13)
                    dRiga("NOLEGGIO_LEASING") = Dato(14)
                    dRiga("IMPORTO") = ClngDaStr(Dato(15))
                    dRiga("IMPOSTA") = ClngDaStr(Dato(16))
                    dRiga.EndEdit()


                Case Is = "rptcFR"
                    NomeRpt = "FR"

                    dRiga = dsFR.Tables(NomeRpt).NewRow
                    dsFR.Tables(NomeRpt).Rows.Add(dRiga)
                    dRiga.BeginEdit()
                    dRiga("PROGRESSIVO") = Griglia.RowCount + 1
                    dRiga("PARTITA_IVA") = Dato(1)
                    dRiga("DOC_RIEPILOGATIVO") = Dato(2)
                    dRiga("DATA_DOC") = Dato(3)
                    dRiga("DATA_REG") = Dato(4)
                    dRiga("IVA_NON_ESPOSTA") = Dato(5)
                    dRiga("OP_REV_CHARGE") = Dato(6)
                    dRiga("AUTOFATTURA") = Dato(7)
                    dRiga("IMPORTO") = ClngDaStr(Dato(8))
                    dRiga("IMPOSTA") = ClngDaStr(Dato(9))
                    dRiga.EndEdit()


                Case Is = "rptcNE"
                    NomeRpt = "NE"

                    dRiga = dsNE.Tables(NomeRpt).NewRow
                    dsNE.Tables(NomeRpt).Rows.Add(dRiga)
                    dRiga.BeginEdit()
                    dRiga("PROGRESSIVO") = Griglia.RowCount + 1
                    dRiga("PARTITA_IVA") = Dato(1)
                    dRiga("CODICE_FISCALE") = Dato(2)
                    dRiga("DATA_DOC") = Dato(3)
                    dRiga("DATA_REG") = Dato(4)
                    dRiga("N_DOC") = Dato(5)
                    dRiga("IMPORTO") = ClngDaStr(Dato(6))
                    dRiga("IMPOSTA") = ClngDaStr(Dato(7))
                    dRiga.EndEdit()

                Case Is = "rptcNR"
                    NomeRpt = "NR"

                    dRiga = dsNR.Tables(NomeRpt).NewRow
                    dsNR.Tables(NomeRpt).Rows.Add(dRiga)
                    dRiga.BeginEdit()
                    dRiga("PROGRESSIVO") = Griglia.RowCount + 1
                    dRiga("PARTITA_IVA") = Dato(1)
                    dRiga("DATA_DOC") = Dato(2)
                    dRiga("DATA_REG") = Dato(3)
                    dRiga("IMPORTO") = ClngDaStr(Dato(4))
                    dRiga("IMPOSTA") = ClngDaStr(Dato(5))
                    dRiga.EndEdit()

                Case Is = "rptcSA"
                    NomeRpt = "SA"

                    dRiga = dsSA.Tables(NomeRpt).NewRow
                    dsSA.Tables(NomeRpt).Rows.Add(dRiga)
                    dRiga.BeginEdit()
                    dRiga("PROGRESSIVO") = Griglia.RowCount + 1
                    dRiga("CF") = Dato(1)
                    ' N_OPERAZIONI is the only count in this layout, so it is the only slot passed
                    ' through CintDaStr.
                    dRiga("N_OPERAZIONI") = CintDaStr(Dato(2))
                    dRiga("IMPORTO") = ClngDaStr(Dato(3))
                    dRiga("NOLEGGIO_LEASING") = Dato(4)
                    dRiga.EndEdit()


                Case Is = "rptcSE"
                    NomeRpt = "SE"

                    dRiga = dsSE.Tables(NomeRpt).NewRow
                    dsSE.Tables(NomeRpt).Rows.Add(dRiga)
                    dRiga.BeginEdit()
                    dRiga("PROGRESSIVO") = Griglia.RowCount + 1
                    dRiga("COGNOME") = Dato(1)
                    dRiga("NOME") = Dato(2)
                    dRiga("DATA_NASCITA") = Dato(3)
                    dRiga("COMUNE_NASCITA") = Dato(4)
                    dRiga("PROVINCIA_NASCITA") = Dato(5)
                    dRiga("STATO_ESTERO_DOMICILIO") = Dato(6)
                    dRiga("DENOMINAZIONE") = Dato(7)
                    dRiga("CITTA_SEDE_LEGALE") = Dato(8)
                    dRiga("STATO_ESTERO_SEDE_LEGALE") = Dato(9)
                    dRiga("INDIRIZZO_SEDE_LEGALE") = Dato(10)
                    dRiga("CODICE_IVA") = Dato(11)
                    dRiga("DATA_DOC") = Dato(12)
                    dRiga("DATA_REG") = Dato(13)
                    dRiga("N_DOC") = Dato(14)
                    dRiga("IMPORTO") = ClngDaStr(Dato(15))
                    dRiga("IMPOSTA") = ClngDaStr(Dato(16))
                    ' SE reuses the BL personal and address layout, then adds document fields and
                    ' ends with ID_ANA in slot 17.
                    dRiga("ID_ANA") = ClngDaStr(Dato(17))
                    dRiga.EndEdit()

                Case Is = "rptcTU"
                    NomeRpt = "TU"

                    dRiga = dsTU.Tables(NomeRpt).NewRow
                    dsTU.Tables(NomeRpt).Rows.Add(dRiga)
                    dRiga.BeginEdit()
                    dRiga("PROGRESSIVO") = Griglia.RowCount + 1
                    dRiga("COGNOME") = Dato(1)
                    dRiga("NOME") = Dato(2)
                    dRiga("DATA_NASCITA") = Dato(3)
                    dRiga("COMUNE_NASCITA") = Dato(4)
                    dRiga("PROVINCIA_NASCITA") = Dato(5)
                    dRiga("CITTA_ESTERO_RESIDENZA") = Dato(6)
                    dRiga("STATO_ESTERO_RESIDENZA") = Dato(7)
                    dRiga("INDIRIZZO_RESIDENZA") = Dato(8)
                    dRiga("DATA_DOC") = Dato(9)
                    dRiga("DATA_REG") = Dato(10)
                    dRiga("N_DOC") = Dato(11)
                    dRiga("IMPORTO") = ClngDaStr(Dato(12))
                    dRiga("IMPOSTA") = ClngDaStr(Dato(13))
                    dRiga.EndEdit()

            End Select
            'visualizzo e totalizzo solo se non importato
            If Not InsRigoDaImportazione Then
                ' Refetch makes the grid show the row just added to its table, and CalcolaTotali
                ' then works on the refreshed grid. During an import both are skipped row by row.
                Griglia.Refetch()
                CalcolaTotali(Griglia)
            End If

        Else 'modifica riga esistente
            ' With an empty grid there is no selected row to edit, so nothing changes.
            If Griglia.RecordCount > 0 Then
                gRow = Griglia.SelectedItems(0).GetRow
                ' The cell text is converted to Integer by the implicit assignment; a cell showing
                ' "7" gives C = 7.
                C = gRow.Cells(0).Text
                Dim d As Integer

                gRow.BeginEdit()

                ' Column 0 is written back with its own value, so the progressive number survives
                ' the edit while the other columns are replaced.
                gRow.Cells(0).Value = CStr(C)

                ' Column d receives Dato(d), the same index mapping RiempiDati uses to fill Dato.
                ' Dato therefore needs at least Columns.Count - 1 slots after 0.
                For d = 1 To Griglia.RootTable.Columns.Count - 1
                    gRow.Cells(d).Value = Dato(d)
                Next

                gRow.EndEdit()
                'visualizzo e totalizzo solo se non importato
                Griglia.Refetch()
                ' Unlike the add branch, this branch refetches even during an import; only the
                ' totals are skipped.
                If Not InsRigoDaImportazione Then
                    CalcolaTotali(Griglia)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Deletes the first selected row and recomputes the totals. A selection must exist, because
    ''' SelectedItems(0) is read without a check.
    ''' </summary>
    Private Sub EliminaRiga(ByVal Griglia As Janus.Windows.GridEX.GridEX)
        Dim gRow As Janus.Windows.GridEX.GridEXRow

        gRow = Griglia.SelectedItems(0).GetRow
        gRow.Delete()
        Griglia.Refetch()
        CalcolaTotali(Griglia)
    End Sub

    ''' <summary>
    ''' Empties a whole grid one row at a time, with the form disabled and a wait cursor shown so no
    ''' input arrives mid-loop.
    ''' </summary>
    Private Sub EliminaQuadro(ByVal Griglia As Janus.Windows.GridEX.GridEX)
        Dim gRow As Janus.Windows.GridEX.GridEXRow

        Me.Cursor = Cursors.WaitCursor
        Me.Enabled = False

        If Griglia.RowCount > 0 Then
            Do While Griglia.RowCount > 0
                ' Each pass makes row 0 current, so the first selected item is the top row, and
                ' deletes it.
                Griglia.Row = 0
                gRow = Griglia.SelectedItems(0).GetRow
                gRow.Delete()
                ' Refetching after every delete reloads the grid, so RowCount and row 0 reflect
                ' the rows still remaining on the next pass.
                Griglia.Refetch()
            Loop
            ' Totals are computed once, after the last row is gone, rather than on every pass.
            CalcolaTotali(Griglia)

        End If
        ' The cursor and the enabled state are restored only on this normal path at the end.
        Me.Cursor = Cursors.Default
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Resets every slot of Dato, index 0 included, to Nothing and keeps the array's length.
    ''' </summary>
    Private Sub SvuotaDati()
        Dim D As Integer
        For D = LBound(Dato) To UBound(Dato)
            Dato(D) = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Loads the selected grid row into Dato so AggiungiRiga can write it back with aModifica True.
    ''' </summary>
    Private Sub RiempiDati(ByVal Griglia As Janus.Windows.GridEX.GridEX)
        Dim d As Integer
        Dim gRow As Janus.Windows.GridEX.GridEXRow

        ' Clearing first leaves Nothing in any slot past the grid's columns, instead of values
        ' left over from an earlier row or grid.
        SvuotaDati()

        gRow = Griglia.SelectedItems(0).GetRow
        ' Column 0 is skipped, so Dato(0) stays Nothing. A grid with 5 columns fills Dato(1) to
        ' Dato(4).
        For d = 1 To Griglia.RootTable.Columns.Count - 1
            If Not IsDBNull(gRow.Cells(d).Value) Then
                Dato(d) = gRow.Cells(d).Value
            Else
                ' A database null becomes an empty string, so the copied slots never hold DBNull.
                Dato(d) = ""
            End If
        Next

    End Sub

End Class
