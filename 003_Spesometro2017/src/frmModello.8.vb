' Loads a saved declaration into this form and summarises its sections, keeps the period controls
' consistent, exports a grid to a file and checks the data before use. RichiamaModelloEsistente
' reads the header row, then, unless TipoModello is "2", reads each section table for the same ID
' into its own dataset and binds it to its report control. The "X" labels mark sections that have
' rows, and the count labels come from RecordCount or from the Conta* helpers. For a new
' declaration (rmID = 0) it may offer an import from an external company program and then sets the
' period to create.
Imports ADODB
Imports System.IO
Partial Public Class frmModello
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' rmID selects the header and every section row through the same ID filter. When
    ''' NuovoSoststitutivo is True, lblID keeps its current text and the import prompts are skipped,
    ''' but the section data for rmID is still loaded.
    ''' </summary>
    Sub RichiamaModelloEsistente(ByVal rmID As Long, ByVal NuovoSoststitutivo As Boolean)

        ' On an error, GestioneERRORE decides what happens: any answer other than "N" resumes at
        ' the next statement, so one failing table load does not stop the loading of the remaining
        ' sections.
        On Error GoTo gesError

        ' rmID is a Long, so the filter is built without quotes, for example " WHERE ID=15".
        Dim sSQLWhere As String = " WHERE ID=" & rmID & ""


        Dim rs As New ADODB.Recordset

        Dim rsClient As New ADODB.Recordset


        Dim mese As String
        ' "01" is the fallback month when there is no header row or its MESE is null.
        mese = "01"

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        rs.Open("SELECT * FROM AB_FRONTESPIZIO " & sSQLWhere & "", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        If rs.EOF = False Then

            If Not NuovoSoststitutivo Then
                lblID.Text = rs.Fields("ID").Value
            End If

            If Not IsDBNull(rs.Fields("DATAIMPEGNO").Value) Then
                txtDATAIMPEGNO.Text = rs.Fields("DATAIMPEGNO").Value
            End If

            If Not IsDBNull(rs.Fields("MESE").Value) Then
                mese = rs.Fields("MESE").Value
            Else
                mese = "01"
            End If
            ' The month is shown only when the monthly option is already selected; a quarterly
            ' declaration leaves udMese unchanged.
            If optPeriodo1.Checked Then udMese.Text = mese
            ' Option 1 is the default. Any non-null TIPO_IMPEGNO other than "1" selects option 2.
            optTIPO_IMPEGNO_1.Checked = True
            optTIPO_IMPEGNO_2.Checked = False

            If Not IsDBNull(rs.Fields("TIPO_IMPEGNO").Value) Then
                If rs.Fields("TIPO_IMPEGNO").Value = "1" Then
                    optTIPO_IMPEGNO_1.Checked = True
                    optTIPO_IMPEGNO_2.Checked = False
                Else
                    optTIPO_IMPEGNO_1.Checked = False
                    optTIPO_IMPEGNO_2.Checked = True

                End If
            End If

        End If
        rs.Close()

        ' When TipoModello is "2", no section is loaded and no import is offered, but the period
        ' setup further down still runs for rmID = 0.
        If Not TipoModello = "2" Then

            ''FA
            rsClient.Open("SELECT * FROM FA " & sSQLWhere & "", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            If rsClient.EOF = False Then
                ' Moving to the last row and back positions through the whole keyset so that
                ' RecordCount, read next, reflects every matching row.
                rsClient.MoveLast()
                rsClient.MoveFirst()
                lblFA.Text = "X"
                lblFA001.Text = rsClient.RecordCount
            End If

            ' rsClient is opened again for each following table with no Close in between, so every
            ' Fill call here must leave the recordset closed before the next Open.
            daFA.Fill(dsFA, rsClient, "FA")
            rptcFA.SetDataBinding(dsFA, "FA")

            ''SA
            rsClient.Open("SELECT * FROM SA " & sSQLWhere & "", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            If rsClient.EOF = False Then
                rsClient.MoveLast()
                rsClient.MoveFirst()
                lblSA.Text = "X"
                lblSA002.Text = rsClient.RecordCount
            End If
            daSA.Fill(dsSA, rsClient, "SA")
            rptcSA.SetDataBinding(dsSA, "SA")
            ''BL
            rsClient.Open("SELECT * FROM BL " & sSQLWhere & "", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            If rsClient.EOF = False Then
                lblBL.Text = "X"
            End If
            daBL.Fill(dsBL, rsClient, "BL")
            rptcBL.SetDataBinding(dsBL, "BL")
            ' BL rows are split into three flag counts rather than one total, so the count comes
            ' from the filled dataset instead of RecordCount.
            ContaBL()

            'FE
            rsClient.Open("SELECT * FROM FE " & sSQLWhere & "", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            If rsClient.EOF = False Then
                lblFE.Text = "X"
            End If
            daFE.Fill(dsFE, rsClient, "FE")
            rptcFE.SetDataBinding(dsFE, "FE")
            ' FE rows are counted in two groups by the DOC_RIEPILOGATIVO flag, read from the
            ' filled dataset.
            ContaFE()
            'NE
            rsClient.Open("SELECT * FROM NE " & sSQLWhere & "", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            If rsClient.EOF = False Then
                rsClient.MoveLast()
                rsClient.MoveFirst()
                lblNE.Text = "X"
                lblNE006.Text = rsClient.RecordCount
            End If
            daNE.Fill(dsNE, rsClient, "NE")
            rptcNE.SetDataBinding(dsNE, "NE")


            'DF
            rsClient.Open("SELECT * FROM DF " & sSQLWhere & "", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            If rsClient.EOF = False Then
                rsClient.MoveLast()
                rsClient.MoveFirst()
                lblDF.Text = "X"
                lblDF008.Text = rsClient.RecordCount
            End If
            daDF.Fill(dsDF, rsClient, "DF")
            rptcDF.SetDataBinding(dsDF, "DF")

            ''FR
            rsClient.Open("SELECT * FROM FR " & sSQLWhere & "", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            If rsClient.EOF = False Then
                lblFR.Text = "X"
            End If
            daFR.Fill(dsFR, rsClient, "FR")
            rptcFR.SetDataBinding(dsFR, "FR")
            ' FR uses the same two-group split as FE, computed by ContaFR.
            ContaFR()

            rsClient.Open("SELECT * FROM NR " & sSQLWhere & "", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            If rsClient.EOF = False Then
                rsClient.MoveLast()
                rsClient.MoveFirst()
                lblNR.Text = "X"
                lblNR007.Text = rsClient.RecordCount
            End If
            daNR.Fill(dsNR, rsClient, "NR")
            rptcNR.SetDataBinding(dsNR, "NR")


            ''nuovo FN
            rsClient.Open("SELECT * FROM FN " & sSQLWhere & "", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            If rsClient.EOF = False Then
                rsClient.MoveLast()
                rsClient.MoveFirst()
                lblFN.Text = "X"
                lblFN009.Text = rsClient.RecordCount
            End If
            daFN.Fill(dsFN, rsClient, "FN")
            rptcFN.SetDataBinding(dsFN, "FN")
            ''fine nuovo FN


            ''TU
            rsClient.Open("SELECT * FROM TU " & sSQLWhere & "", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            If rsClient.EOF = False Then
                rsClient.MoveLast()
                rsClient.MoveFirst()
                lblTU.Text = "X"
                lblTU011.Text = rsClient.RecordCount
            End If
            daTU.Fill(dsTU, rsClient, "TU")
            rptcTU.SetDataBinding(dsTU, "TU")


            'SE
            rsClient.Open("SELECT * FROM SE " & sSQLWhere & "", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            If rsClient.EOF = False Then
                rsClient.MoveLast()
                rsClient.MoveFirst()
                lblSE.Text = "X"
                lblSE010.Text = rsClient.RecordCount
            End If
            daSE.Fill(dsSE, rsClient, "SE")
            rptcSE.SetDataBinding(dsSE, "SE")
            System.Windows.Forms.Cursor.Current = Cursors.Default

            ' Import is offered only for data types other than BL and SE, only for a new
            ' declaration (rmID = 0) and only when the form is not loading a substitute. The three
            ' company checks below are independent, so more than one prompt can appear in turn.
            If TipoDati_A_D_BL_SE <> "BL" And TipoDati_A_D_BL_SE <> "SE" Then
                If Not NuovoSoststitutivo Then

                    If rmID = 0 Then

                        If AziendaAbaco Then
                            ' The Jalvevio import is offered only when the program-folder setting
                            ' under AbaAziendale\Costanti is non-empty.
                            If GetSetting("AbaAziendale", "Costanti", "CartellaProgramma", "") <> "" Then
                                If MsgBox("Vuoi importare i quadri da Jalvevio Enterprise?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Jalvevio Enterprise") = MsgBoxResult.Yes Then
                                    ' The form is made visible before the import runs, so that it
                                    ' shows while the import works.
                                    Me.Visible = True
                                    ImportaAbaco(TipoDati_A_D_BL_SE)
                                End If
                            End If
                        End If

                        If AziendaGestionale Then
                            ' The management and billing imports handle only data type "D"; for
                            ' any other type the user gets an information message instead of a
                            ' prompt.
                            If TipoDati_A_D_BL_SE = "D" Then
                                If MsgBox("Vuoi importare i quadri da Mondo Jalvevio Gestionale?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Jalvevio Enterprise") = MsgBoxResult.Yes Then
                                    Me.Visible = True
                                    ImportaAbacoGestionale(TipoDati_A_D_BL_SE)
                                End If
                            Else
                                MsgBox("Il programma importa solo i dati dei quadri analitici (FE - FR -NE - DF - FN - TU - SE)", MsgBoxStyle.Information, "Controllo:")
                            End If
                        End If

                        If AziendaParcellazione Then
                            If TipoDati_A_D_BL_SE = "D" Then
                                If MsgBox("Vuoi importare i quadri da Mondo Jalvevio Parcellazione?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Jalvevio Enterprise") = MsgBoxResult.Yes Then
                                    Me.Visible = True
                                    ImportaAbacoParcellazione(TipoDati_A_D_BL_SE)
                                End If
                            Else
                                MsgBox("Il programma importa solo i dati dei quadri analitici (FE - FR -NE - DF - FN - TU - SE)", MsgBoxStyle.Information, "Controllo:")
                            End If
                        End If

                    End If
                End If
            End If

        End If

        ' A new declaration gets its period set whatever TipoModello is.
        If rmID = 0 Then
            SettaPeriodoDaCreare()
        End If

        System.Windows.Forms.Cursor.Current = Cursors.Default

        Exit Sub
gesError:
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " RichiamaModelloEsistente", False) <> "N" Then
            Resume Next
        End If

    End Sub

    ''' <summary>
    ''' Counts the FR rows in two groups: rows whose DOC_RIEPILOGATIVO is not "X" go in slot 1 and
    ''' rows marked "X" go in slot 2. Slot 0 of the array is never used.
    ''' </summary>
    Private Sub ContaFR()
        Dim CountFR(2) As Long
        CountFR(1) = 0
        CountFR(2) = 0

        Dim r As DataRow
        For Each r In dsFR.Tables("FR").Rows
            ' Deleted rows are skipped, because their field values cannot be read as current
            ' values and they are no longer part of the section.
            If Not r.RowState = DataRowState.Deleted Then
                If Not r("DOC_RIEPILOGATIVO") = "X" Then
                    CountFR(1) += 1
                Else
                    CountFR(2) += 1
                End If
            End If
        Next

        lblFR005_1.Text = CountFR(1)

        lblFR005_2.Text = CountFR(2)

    End Sub

    ''' <summary>
    ''' Each of the three flags is counted on its own, so a row with OP_BL and OP_NO_RESIDENTI both
    ''' "X" adds 1 to slot 1 and 1 to slot 2.
    ''' </summary>
    Private Sub ContaBL()
        Dim CountBL(3) As Long
        CountBL(1) = 0
        CountBL(2) = 0
        CountBL(3) = 0

        Dim r As DataRow
        For Each r In dsBL.Tables("BL").Rows
            If Not r.RowState = DataRowState.Deleted Then
                If r("OP_BL") = "X" Then
                    CountBL(1) += 1
                End If
                If r("OP_NO_RESIDENTI") = "X" Then
                    CountBL(2) += 1
                End If
                If r("ACQ_SERVIZI_NO_RESIDENTI") = "X" Then
                    CountBL(3) += 1
                End If

            End If
        Next
        lblBL003_1.Text = CountBL(1)
        lblBL003_2.Text = CountBL(2)
        lblBL003_3.Text = CountBL(3)
    End Sub

    ''' <summary>
    ''' Same split as ContaFR: slot 1 counts the rows not marked as summary documents and slot 2
    ''' counts those marked "X".
    ''' </summary>
    Private Sub ContaFE()
        Dim CountFE(2) As Long
        CountFE(1) = 0
        CountFE(2) = 0

        Dim r As DataRow
        For Each r In dsFE.Tables("FE").Rows
            If Not r.RowState = DataRowState.Deleted Then
                If Not r("DOC_RIEPILOGATIVO") = "X" Then
                    CountFE(1) += 1
                Else
                    CountFE(2) += 1
                End If
            End If
        Next
        lblFE004_1.Text = CountFE(1)

        lblFE004_2.Text = CountFE(2)

    End Sub


    ''' <summary>
    ''' Enables the month selector only for the monthly option and the quarter selector only for the
    ''' quarterly option. A disabled option leaves its selector's enabled state as it is.
    ''' </summary>
    Private Sub optPeriodo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPeriodo2.CheckedChanged, optPeriodo1.CheckedChanged
        If optPeriodo1.Enabled = True Then
            udMese.Enabled = optPeriodo1.Checked
        End If
        If optPeriodo2.Enabled = True Then
            udTrimestre.Enabled = optPeriodo2.Checked
        End If
    End Sub

    ''' <summary>
    ''' Despite the name, the grid is written in the exporter's XML format under the chosen file
    ''' name. Cancelling the dialog does nothing. FileMode.Create overwrites any existing file with
    ''' that name.
    ''' </summary>
    Sub EsportaCSVJanus(ByVal Lista As Janus.Windows.GridEX.GridEX, ByVal NomeQuadro As String)
        On Error GoTo gesError

        Dim fStream As FileStream = Nothing
        Dim savFile As New SaveFileDialog
        savFile.FileName = NomeQuadro
        savFile.DefaultExt = "xml"
        savFile.Filter = "file dati xml|*.xml"
        If savFile.ShowDialog = Windows.Forms.DialogResult.OK Then

            ' The shared exporter is pointed at the given grid and sheet name on every call, so
            ' each export uses only the values set here.
            GridEXExporterQuadro.GridEX = Lista
            GridEXExporterQuadro.SheetName = NomeQuadro
            fStream = New FileStream(savFile.FileName, System.IO.FileMode.Create)
            GridEXExporterQuadro.Export(fStream)
            fStream.Close()
            fStream.Dispose()

            MsgBox("Esportazione terminata", MsgBoxStyle.Information, "Controllo:")
        End If

        Exit Sub
gesError:
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " EsportaCSVJanus", False) <> "N" Then
            Resume Next
        End If
        ' This is reached only when GestioneERRORE answers "N"; the stream opened before the
        ' error, if any, is then closed.
        If fStream IsNot Nothing Then fStream.Close()

    End Sub

    ''' <summary>
    ''' Returns True unless an intermediary tax code is present and the commitment date is empty. In
    ''' that case it opens the data tab, puts focus on the date field and returns False.
    ''' </summary>
    Private Function ControllaDati() As Boolean
        ControllaDati = True


        ' Only the tax code is trimmed; the date field counts as missing only when its text is
        ' exactly empty.
        If Not Trim(lblINTERMEDIARIOCF.Text) = "" Then

            If txtDATAIMPEGNO.Text = "" Then
                MsgBox("Data dell'impegno a trasmettere obbligatoria in presenza di intermediario.", MsgBoxStyle.Exclamation, "Controllo")
                tabModello.TabPages.Item("UiTabPageDati").Selected = True
                txtDATAIMPEGNO.Focus()
                Return False
            End If
        Else
            ' With no intermediary, the jump goes to the end and the function keeps the True set
            ' at its start.
            GoTo chiudi
        End If

chiudi:

    End Function

End Class
