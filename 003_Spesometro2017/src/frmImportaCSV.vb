' Lets the user pick one of eleven record layouts (FA, SA, BL, FE, NE, DF, FR, NR, FN, TU, SE) and
' either write a sample semicolon-delimited file for it or import such a file into the matching
' grid of frmModello. The sample writer emits a numbered header row and a placeholder row whose
' field count equals the column count the importer demands for the same layout, so a generated
' file passes that check. The importer loads the file with Chilkat.Csv, rejects it on a
' column-count mismatch, then for each row clears the shared Dato array, cleans each cell through
' TogliSpazi and VBL, normalises flags, dates and amounts, and passes the values to
' frmModello.AggiungiRiga. After the loop it refetches the grid, recalculates totals and can run
' the formal check. AbilitaOpt keeps the radio buttons in step with the enabled tab pages of
' frmModello and picks a default layout.
Imports Janus.Windows.GridEX
Imports System.Text
Imports Janus.Windows.EditControls
Imports System.IO
''' <summary>
''' Each handler reads the checked optModelloXX radio button to decide the layout, so both the
''' sample writer and the importer follow whichever layout is selected when the button is clicked.
''' </summary>
Public Class frmImportaCSV

    ''' <summary>
    ''' Writes a two-line sample file for the selected layout: a header of numbered field labels and
    ''' one row of placeholder patterns (9 for digits, A for letters, X for a tick flag, GG/MM/AAAA
    ''' for a date). Placeholder lengths match the truncation lengths the importer applies, e.g. 24
    ''' A's for the surname and VBL(..., 24) on import.
    ''' </summary>
    Private Sub cmdGeneraFileEsempio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGeneraFileEsempio.Click
        Dim NomeFile As String = ""
        ' Upper bound 25 gives slots 0 to 25; slot 0 is never used and the BL layout fills all of
        ' 1 to 25, its largest field count.
        Dim Colonna(25) As String
        Dim strVId As String = ""
        Dim x As Integer = 0
        Dim strVal As String = ""

        ' Only the proposed file name depends on the layout; if no radio button is checked the
        ' dialog keeps whatever name it last held.
        If optModelloFA.Checked Then
            SaveFileDialogCSV.FileName = "dettaglioFA.csv"
        ElseIf optModelloSA.Checked Then
            SaveFileDialogCSV.FileName = "dettaglioSA.csv"
        ElseIf optModelloBL.Checked Then
            SaveFileDialogCSV.FileName = "dettaglioBL.csv"
        ElseIf optModelloFE.Checked Then
            SaveFileDialogCSV.FileName = "dettaglioFE.csv"
        ElseIf optModelloNE.Checked Then
            SaveFileDialogCSV.FileName = "dettaglioNE.csv"
        ElseIf optModelloDF.Checked Then
            SaveFileDialogCSV.FileName = "dettaglioDF.csv"
        ElseIf optModelloFR.Checked Then
            SaveFileDialogCSV.FileName = "dettaglioFR.csv"
        ElseIf optModelloNR.Checked Then
            SaveFileDialogCSV.FileName = "dettaglioNR.csv"
        ElseIf optModelloFN.Checked Then
            SaveFileDialogCSV.FileName = "dettaglioFN.csv"
        ElseIf optModelloTU.Checked Then
            SaveFileDialogCSV.FileName = "dettaglioTU.csv"
        ElseIf optModelloSE.Checked Then
            SaveFileDialogCSV.FileName = "dettaglioSE.csv"
        End If
        SaveFileDialogCSV.Title = "Crea file CSV"

        ' The dialog opens in the user's Documents folder on every click.
        SaveFileDialogCSV.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

        ' Cancel leaves without touching the form state, which is still enabled at this point.
        If SaveFileDialogCSV.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub
        NomeFile = SaveFileDialogCSV.FileName

        ' Guards against the dialog returning OK with no name.
        If NomeFile = "" Then Exit Sub

        ' The form is disabled and shows the wait cursor while writing; the Finally block below
        ' restores both whatever happens.
        Me.Enabled = False
        Me.UseWaitCursor = True
        ' There is no Catch, so an I/O error still propagates to the caller, but only after
        ' Finally has re-enabled the form.
        Try

        ' Removes an existing file of the same name before the writer recreates it.
        If System.IO.File.Exists(NomeFile) Then Kill(NomeFile)

        ' Each branch below follows the same steps: build the header string, fill Colonna(1..N),
        ' write the header, join Colonna(1..N) into one line and write it.
        If optModelloFA.Checked Then
            ' append False means create or overwrite; Encoding.UTF8 keeps accented labels such as
            ' Città intact and writes a byte-order mark at the start.
            Using w As StreamWriter = New StreamWriter(NomeFile, False, Encoding.UTF8)
                strVId = ""
                ' Each label ends with a semicolon except the last, so 16 labels produce exactly
                ' 16 fields and no empty trailing column.
                strVId = strVId & "1) Partita IVA;"
                strVId = strVId & "2) Codice fiscale;"
                strVId = strVId & "3) Docum. Riepilog.;"
                strVId = strVId & "4) N. Op. Attive;"
                strVId = strVId & "5) N. Op. Passive;"
                strVId = strVId & "6) Noleggio Leasing;"
                strVId = strVId & "7) Att. Tot.imponibile, non imp., esenti;"
                strVId = strVId & "8) Att. Tot.imposta;"
                strVId = strVId & "9) Att. Oper. con IVA non esposta;"
                strVId = strVId & "10) Att. Tot. note di variazione;"
                strVId = strVId & "11) Att. Tot imposta note di variazione.;"
                strVId = strVId & "12) Pass. Tot.imponibile, non imp., esenti;"
                strVId = strVId & "13) Pass. Tot.imposta;"
                strVId = strVId & "14) Pass. Oper. con IVA non esposta;"
                strVId = strVId & "15) Pass. Tot. note di variazione;"
                strVId = strVId & "16) Pass. Tot imposta note di variazione."


                ' Partita IVA is shown as 11 digits and the codice fiscale as a 16-character
                ' pattern, matching VBL lengths 11 and 16 on import.
                Colonna(1) = "99999999999;"
                Colonna(2) = "AAAAAA99A99A999A;"
                Colonna(3) = "X;"
                Colonna(4) = "9999;"
                Colonna(5) = "9999;"
                Colonna(6) = "A;"
                Colonna(7) = "999999999;"
                Colonna(8) = "999999999;"
                Colonna(9) = "999999999;"
                Colonna(10) = "999999999;"
                Colonna(11) = "999999999;"
                Colonna(12) = "999999999;"
                Colonna(13) = "999999999;"
                Colonna(14) = "999999999;"
                Colonna(15) = "999999999;"
                ' The last placeholder has no trailing semicolon, keeping the value row at the
                ' same field count as the header.
                Colonna(16) = "999999999"

                w.WriteLine(strVId)

                strVal = ""

                x = 1
                ' Concatenates slots 1 to 16 in order; each already carries its own separator, so
                ' no delimiter is added here.
                Do While x <= 16
                    strVal = strVal & Colonna(x)
                    x = x + 1
                Loop

                ' Header first, then the placeholder row; when importing this file the header is
                ' skipped only if the first-row-header box is ticked.
                w.WriteLine(strVal)
                ' Close is called explicitly, and the Using block then disposes the already closed
                ' writer.
                w.Close()
            End Using
        ElseIf optModelloSA.Checked Then
            ' SA layout: 4 fields, the count cmdImporta requires for SA.
            Using w As StreamWriter = New StreamWriter(NomeFile, False, Encoding.UTF8)
                strVId = ""
                strVId = strVId & "1) Codice Fiscale del Cliente;"
                strVId = strVId & "2) N. delle operazioni;"
                strVId = strVId & "3) Importo complessivo;"
                strVId = strVId & "4) Noleggio Leasing"


                Colonna(1) = "AAAAAA99A99A999A;"
                Colonna(2) = "9999;"
                Colonna(3) = "999999999;"
                Colonna(4) = "A"

                w.WriteLine(strVId)

                strVal = ""

                x = 1
                Do While x <= 4
                    strVal = strVal & Colonna(x)
                    x = x + 1
                Loop

                w.WriteLine(strVal)
                w.Close()
            End Using
        ElseIf optModelloBL.Checked Then
            ' BL layout: 25 fields numbered by section (1.x to 8.x), the count cmdImporta requires
            ' for BL.
            Using w As StreamWriter = New StreamWriter(NomeFile, False, Encoding.UTF8)
                strVId = ""
                strVId = strVId & "1.1) Cognome;"
                strVId = strVId & "1.2) Nome;"
                strVId = strVId & "1.3) Data di nascita;"
                strVId = strVId & "1.4) Comune/Stato estero di nascita;"
                strVId = strVId & "1.5) Prov.;"
                strVId = strVId & "1.6) Cod. Stato Est.;"
                strVId = strVId & "1.7) Denominazione/Ragione sociale;"
                strVId = strVId & "1.8) Città estera della sede legale;"
                strVId = strVId & "1.9) Cod. Stato est. sede;"
                strVId = strVId & "1.10) Indirizzo estero della sede legale;"
                strVId = strVId & "2.1) Codice identificativo IVA;"
                strVId = strVId & "2.2) Op. con paesi con fisc. priv.;"
                strVId = strVId & "2.3) Op. con soggetti non resid.;"
                strVId = strVId & "2.4) Acq. servizi da non resid.;"
                strVId = strVId & "3.1) Att. Tot.imponibile, non imp., esenti;"
                strVId = strVId & "3.2) Att. Tot.imposta;"
                strVId = strVId & "4.1) Att. Oper. no IVA cessione beni;"
                strVId = strVId & "4.2) Att. Oper. no IVA prest. servizi;"
                strVId = strVId & "5.1) Att. Tot imponibile note di variazione.;"
                strVId = strVId & "5.2) Att. Tot imposta note di variazione.;"
                strVId = strVId & "6.1) Pass. Tot.imponibile, non imp., esenti;"
                strVId = strVId & "6.2) Pass. Tot.imposta;"
                strVId = strVId & "7.1) Pass. Oper. con IVA non esposta;"
                strVId = strVId & "8.1) Pass. Tot. note di variazione;"
                strVId = strVId & "8.2) Pass. Tot imposta note di variazione."


                ' Widths 24, 20, 40, 2, 3, 60, 40, 3, 40 and 16 mirror the VBL lengths applied to
                ' BL columns 0 to 10 on import.
                Colonna(1) = "AAAAAAAAAAAAAAAAAAAAAAAA;"
                Colonna(2) = "AAAAAAAAAAAAAAAAAAAA;"
                Colonna(3) = "GG/MM/AAAA;"
                Colonna(4) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                Colonna(5) = "AA;"
                Colonna(6) = "AAA;"
                Colonna(7) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                Colonna(8) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                Colonna(9) = "AAA;"
                Colonna(10) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                Colonna(11) = "AAAAAAAAAAAAAAAA;"
                Colonna(12) = "X;"
                Colonna(13) = "X;"
                Colonna(14) = "X;"
                Colonna(15) = "999999999;"
                Colonna(16) = "999999999;"
                Colonna(17) = "999999999;"
                Colonna(18) = "999999999;"
                Colonna(19) = "999999999;"
                Colonna(20) = "999999999;"
                Colonna(21) = "999999999;"
                Colonna(22) = "999999999;"
                Colonna(23) = "999999999;"
                Colonna(24) = "999999999;"
                Colonna(25) = "999999999"

                w.WriteLine(strVId)

                strVal = ""

                x = 1
                Do While x <= 25
                    strVal = strVal & Colonna(x)
                    x = x + 1
                Loop

                w.WriteLine(strVal)
                w.Close()
            End Using
        ElseIf optModelloFE.Checked Then
            ' FE layout: 11 fields, the count cmdImporta requires for FE.
            Using w As StreamWriter = New StreamWriter(NomeFile, False, Encoding.UTF8)
                strVId = ""
                strVId = strVId & "1) Partita IVA;"
                strVId = strVId & "2) Codice fiscale;"
                strVId = strVId & "3) Docum. Riepilog.;"
                strVId = strVId & "4) Iva non esposta in fattura;"
                strVId = strVId & "5) Noleggio Leasing;"
                strVId = strVId & "6) Auto Fattura;"
                strVId = strVId & "7) Data documento;"
                strVId = strVId & "8) Data registr.;"
                strVId = strVId & "9) N. Fatt./Doc.Riep.;"
                strVId = strVId & "10) Importo;"
                strVId = strVId & "11) Imposta"

                Colonna(1) = "99999999999;"
                Colonna(2) = "AAAAAA99A99A999A;"
                Colonna(3) = "X;"
                Colonna(4) = "X;"
                Colonna(5) = "A;"
                Colonna(6) = "X;"
                Colonna(7) = "GG/MM/AAAA;"
                Colonna(8) = "GG/MM/AAAA;"
                Colonna(9) = "AAAAAAAAAAAAAAAA;"
                Colonna(10) = "999999999;"
                Colonna(11) = "999999999"

                w.WriteLine(strVId)

                strVal = ""

                x = 1
                Do While x <= 11
                    strVal = strVal & Colonna(x)
                    x = x + 1
                Loop

                w.WriteLine(strVal)
                w.Close()
            End Using
        ElseIf optModelloNE.Checked Then
            ' NE layout: 7 fields, matching the NE check in cmdImporta.
            Using w As StreamWriter = New StreamWriter(NomeFile, False, Encoding.UTF8)
                strVId = ""
                strVId = strVId & "1) Partita IVA;"
                strVId = strVId & "2) Codice fiscale;"
                strVId = strVId & "3) Data documento;"
                strVId = strVId & "4) Data registr.;"
                strVId = strVId & "5) N. Nota;"
                strVId = strVId & "6) Importo;"
                strVId = strVId & "7) Imposta"


                Colonna(1) = "99999999999;"
                Colonna(2) = "AAAAAA99A99A999A;"
                Colonna(3) = "GG/MM/AAAA;"
                Colonna(4) = "GG/MM/AAAA;"
                Colonna(5) = "AAAAAAAAAAAAAAAA;"
                Colonna(6) = "999999999;"
                Colonna(7) = "999999999"

                w.WriteLine(strVId)

                strVal = ""

                x = 1
                Do While x <= 7
                    strVal = strVal & Colonna(x)
                    x = x + 1
                Loop

                w.WriteLine(strVal)
                w.Close()
            End Using
        ElseIf optModelloDF.Checked Then
            ' DF layout: 4 fields, matching the DF check in cmdImporta.
            Using w As StreamWriter = New StreamWriter(NomeFile, False, Encoding.UTF8)
                strVId = ""
                strVId = strVId & "1) Codice fiscale cliente;"
                strVId = strVId & "2) Data operazione;"
                strVId = strVId & "3) Importo compl.;"
                strVId = strVId & "4) Noleggio Leasing"

                Colonna(1) = "AAAAAA99A99A999A;"
                Colonna(2) = "GG/MM/AAAA;"
                Colonna(3) = "999999999;"
                Colonna(4) = "A"

                w.WriteLine(strVId)

                strVal = ""

                x = 1
                Do While x <= 4
                    strVal = strVal & Colonna(x)
                    x = x + 1
                Loop

                w.WriteLine(strVal)
                w.Close()
            End Using
        ElseIf optModelloFR.Checked Then
            ' FR layout: 9 fields, matching the FR check in cmdImporta.
            Using w As StreamWriter = New StreamWriter(NomeFile, False, Encoding.UTF8)
                strVId = ""
                strVId = strVId & "1) Partita IVA;"
                strVId = strVId & "2) Docum. Riepilog.;"
                strVId = strVId & "3) Data documento;"
                strVId = strVId & "4) Data registr.;"
                strVId = strVId & "5) Iva non esposta in fattura;"
                strVId = strVId & "6) Oper.in reverse charge;"
                strVId = strVId & "7) Auto Fattura;"
                strVId = strVId & "8) Importo;"
                strVId = strVId & "9) Imposta"

                Colonna(1) = "99999999999;"
                Colonna(2) = "X;"
                Colonna(3) = "GG/MM/AAAA;"
                Colonna(4) = "GG/MM/AAAA;"
                Colonna(5) = "X;"
                Colonna(6) = "X;"
                Colonna(7) = "X;"
                Colonna(8) = "999999999;"
                Colonna(9) = "999999999"

                w.WriteLine(strVId)

                strVal = ""

                x = 1
                Do While x <= 9
                    strVal = strVal & Colonna(x)
                    x = x + 1
                Loop

                w.WriteLine(strVal)
                w.Close()
            End Using
        ElseIf optModelloNR.Checked Then
            ' NR layout: 5 fields, matching the NR check in cmdImporta.
            Using w As StreamWriter = New StreamWriter(NomeFile, False, Encoding.UTF8)
                strVId = ""
                strVId = strVId & "1) Partita IVA;"
                strVId = strVId & "2) Data documento;"
                strVId = strVId & "3) Data registr.;"
                strVId = strVId & "4) Importo;"
                strVId = strVId & "5) Imposta"

                Colonna(1) = "99999999999;"
                Colonna(2) = "GG/MM/AAAA;"
                Colonna(3) = "GG/MM/AAAA;"
                Colonna(4) = "999999999;"
                Colonna(5) = "999999999"

                w.WriteLine(strVId)

                strVal = ""

                x = 1
                Do While x <= 5
                    strVal = strVal & Colonna(x)
                    x = x + 1
                Loop

                w.WriteLine(strVal)
                w.Close()
            End Using
        ElseIf optModelloFN.Checked Then
            ' FN layout: 16 fields, matching the FN check in cmdImporta.
            Using w As StreamWriter = New StreamWriter(NomeFile, False, Encoding.UTF8)
                strVId = ""
                strVId = strVId & "1) Cognome;"
                strVId = strVId & "2) Nome;"
                strVId = strVId & "3) Data di nascita;"
                strVId = strVId & "4) Comune/Stato estero di nascita;"
                strVId = strVId & "5) Prov.;"
                strVId = strVId & "6) Cod. Stato Est.;"
                strVId = strVId & "7) Denominazione/Ragione sociale;"
                strVId = strVId & "8) Città estera della sede legale;"
                strVId = strVId & "9) Cod. Stato est. sede;"
                strVId = strVId & "10) Indirizzo estero della sede legale;"
                strVId = strVId & "11) Data emissione doc/fatt.;"
                strVId = strVId & "12) Data reg.fatura;"
                strVId = strVId & "13) N.Fattura;"
                strVId = strVId & "14) Noleggio Leasing;"
                strVId = strVId & "15) Importo;"
                strVId = strVId & "16) Imposta"

                Colonna(1) = "AAAAAAAAAAAAAAAAAAAAAAAA;"
                Colonna(2) = "AAAAAAAAAAAAAAAAAAAA;"
                Colonna(3) = "GG/MM/AAAA;"
                Colonna(4) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                Colonna(5) = "AA;"
                Colonna(6) = "AAA;"
                Colonna(7) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                Colonna(8) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                Colonna(9) = "AAA;"
                Colonna(10) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                Colonna(11) = "GG/MM/AAAA;"
                Colonna(12) = "GG/MM/AAAA;"
                Colonna(13) = "AAAAAAAAAAAAAAAA;"
                Colonna(14) = "A;"
                Colonna(15) = "999999999;"
                Colonna(16) = "999999999"

                w.WriteLine(strVId)

                strVal = ""

                x = 1
                Do While x <= 16
                    strVal = strVal & Colonna(x)
                    x = x + 1
                Loop

                w.WriteLine(strVal)
                w.Close()
            End Using
        ElseIf optModelloTU.Checked Then
            ' TU layout: 13 fields, matching the TU check in cmdImporta.
            Using w As StreamWriter = New StreamWriter(NomeFile, False, Encoding.UTF8)
                strVId = ""
                strVId = strVId & "1) Cognome;"
                strVId = strVId & "2) Nome;"
                strVId = strVId & "3) Data di nascita;"
                strVId = strVId & "4) Comune/Stato estero di nascita;"
                strVId = strVId & "5) Prov.;"
                strVId = strVId & "6) Città estera della residenza;"
                strVId = strVId & "7) Cod. Stato est.;"
                strVId = strVId & "8) Indirizzo estero della residenza;"
                strVId = strVId & "9) Data emissione doc/fatt.;"
                strVId = strVId & "10) Data reg.fatura;"
                strVId = strVId & "11) N.Fattura;"
                strVId = strVId & "12) Imponibile/Importo;"
                strVId = strVId & "13) Imposta"

                Colonna(1) = "AAAAAAAAAAAAAAAAAAAAAAAA;"
                Colonna(2) = "AAAAAAAAAAAAAAAAAAAA;"
                Colonna(3) = "GG/MM/AAAA;"
                Colonna(4) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                Colonna(5) = "AA;"
                Colonna(6) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                Colonna(7) = "AAA;"
                Colonna(8) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                Colonna(9) = "GG/MM/AAAA;"
                Colonna(10) = "GG/MM/AAAA;"
                Colonna(11) = "AAAAAAAAAAAAAAAA;"
                Colonna(12) = "999999999;"
                Colonna(13) = "999999999"

                w.WriteLine(strVId)

                strVal = ""

                x = 1
                Do While x <= 13
                    strVal = strVal & Colonna(x)
                    x = x + 1
                Loop

                w.WriteLine(strVal)
                w.Close()
            End Using
        ElseIf optModelloSE.Checked Then
            ' SE layout: 16 fields, matching the SE check in cmdImporta.
            Using w As StreamWriter = New StreamWriter(NomeFile, False, Encoding.UTF8)
                strVId = ""
                strVId = strVId & "1) Cognome;"
                strVId = strVId & "2) Nome;"
                strVId = strVId & "3) Data di nascita;"
                strVId = strVId & "4) Comune/Stato estero di nascita;"
                strVId = strVId & "5) Prov.;"
                strVId = strVId & "6) Cod. Stato Est.;"
                strVId = strVId & "7) Denominazione/Ragione sociale;"
                strVId = strVId & "8) Città estera della sede legale;"
                strVId = strVId & "9) Cod. Stato est. sede;"
                strVId = strVId & "10) Indirizzo estero della sede legale;"
                strVId = strVId & "11) Codice ident. IVA;"
                strVId = strVId & "12) Data emissione doc/fatt.;"
                strVId = strVId & "13) Data reg.fatura;"
                strVId = strVId & "14) N.Fattura;"
                strVId = strVId & "15) Importo;"
                strVId = strVId & "16) Imposta"

                Colonna(1) = "AAAAAAAAAAAAAAAAAAAAAAAA;"
                Colonna(2) = "AAAAAAAAAAAAAAAAAAAA;"
                Colonna(3) = "GG/MM/AAAA;"
                Colonna(4) = "AAAAAAAAAAAAAAAAAAAA;"
                Colonna(5) = "AA;"
                Colonna(6) = "AAA;"
                Colonna(7) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                Colonna(8) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                Colonna(9) = "AAA;"
                Colonna(10) = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                Colonna(11) = "AAAAAAAAAAAAAAAAA;"
                Colonna(12) = "GG/MM/AAAA;"
                Colonna(13) = "GG/MM/AAAA;"
                Colonna(14) = "AAAAAAAAAAAAAAAAA;"
                Colonna(15) = "999999999;"
                Colonna(16) = "999999999"

                w.WriteLine(strVId)

                strVal = ""

                x = 1
                Do While x <= 16
                    strVal = strVal & Colonna(x)
                    x = x + 1
                Loop

                w.WriteLine(strVal)
                w.Close()
            End Using
        End If

        ' Shown even if no layout branch ran, in which case only the old file, if any, was
        ' deleted.
        MsgBox("Creazione file ultimata.", MsgBoxStyle.Information, "Crea file")

        Finally
        ' Runs on success, on early exceptions and after the message box, so the form never stays
        ' disabled.
        Me.Enabled = True
        Me.UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' Imports a semicolon-delimited file into the grid of the selected layout. Steps: load with
    ''' Chilkat.Csv, check the column count, then per row clear Dato, read and clean each cell, call
    ''' AggiungiRiga; finally refetch the grid, recalculate totals and offer the formal check.
    ''' Errors jump to L0.
    ''' </summary>
    Private Sub cmdImporta_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdImporta.Click
        ' Any runtime error from here on, including conversions inside the row loop, is routed to
        ' the L0 handler instead of raising.
        On Error GoTo L0

        Dim NomeFile As String
        ' FA grid is the fallback; it stays selected if no radio button is checked.
        Dim rptcDetFT As Janus.Windows.GridEX.GridEX = frmModello.rptcFA
        Dim PercorsoApp As String = My.Application.Info.DirectoryPath & "\"

        Dim obj As Chilkat.Csv
        obj = New Chilkat.Csv
        ' When ticked, the first line is read as column names and does not count as a data row.
        obj.HasColumnNames = chkIntestazioneSuPrimaRigaCSV.Checked
        ' Matches the separator the sample writer uses.
        obj.Delimiter = ";"


        OpenFileDialogCSV.Title = "Seleziona file CSV"
        OpenFileDialogCSV.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

        ' Cancel exits before the form is disabled, so no state needs restoring.
        If OpenFileDialogCSV.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub
        NomeFile = OpenFileDialogCSV.FileName

        Dim success As Boolean
        success = obj.LoadFile(NomeFile)
        ' A load failure shows Chilkat's own error text and exits before any grid change.
        If success <> True Then
            MsgBox(obj.LastErrorText, MsgBoxStyle.Critical, Me.Text)
            Exit Sub
        End If

        ' The form stays disabled for the whole import; DoEvents calls in the loop repaint it
        ' without letting the user click again.
        Me.Enabled = False
        Me.UseWaitCursor = True
        Me.Cursor = Cursors.WaitCursor

        ' Counts rows already passed to AggiungiRiga, only for the status text.
        Dim y As Long
        y = 0

        UiStatusBar1.Panels(0).Text = "Importazioni dati modello... Attendere. " & y

        Dim NumRighe As Long
        ' Data row count; excludes the header row when HasColumnNames is on.
        NumRighe = obj.NumRows

        Dim rigaD As Long
        rigaD = 0

        Dim NumColonne As Long
        NumColonne = obj.NumColumns

        Dim NumColonneModello As Integer
        NumColonneModello = 0

        ' Pairs each layout with its required column count and target grid; these counts match the
        ' sample files written by cmdGeneraFileEsempio_Click.
        If optModelloFA.Checked Then
            NumColonneModello = 16
            rptcDetFT = frmModello.rptcFA
        ElseIf optModelloSA.Checked Then
            NumColonneModello = 4
            rptcDetFT = frmModello.rptcSA
        ElseIf optModelloBL.Checked Then
            NumColonneModello = 25
            rptcDetFT = frmModello.rptcBL
        ElseIf optModelloFE.Checked Then
            NumColonneModello = 11
            rptcDetFT = frmModello.rptcFE
        ElseIf optModelloNE.Checked Then
            NumColonneModello = 7
            rptcDetFT = frmModello.rptcNE
        ElseIf optModelloDF.Checked Then
            NumColonneModello = 4
            rptcDetFT = frmModello.rptcDF
        ElseIf optModelloFR.Checked Then
            NumColonneModello = 9
            rptcDetFT = frmModello.rptcFR
        ElseIf optModelloNR.Checked Then
            NumColonneModello = 5
            rptcDetFT = frmModello.rptcNR
        ElseIf optModelloFN.Checked Then
            NumColonneModello = 16
            rptcDetFT = frmModello.rptcFN
        ElseIf optModelloTU.Checked Then
            NumColonneModello = 13
            rptcDetFT = frmModello.rptcTU
        ElseIf optModelloSE.Checked Then
            NumColonneModello = 16
            rptcDetFT = frmModello.rptcSE
        End If

        ' The whole file is refused before any row is added, e.g. a 15-column file for FA (16
        ' required). With no layout checked the required count stays 0, so only a file with no
        ' columns would pass.
        If NumColonne <> NumColonneModello Then
            MsgBox("Nel file sono presenti " & NumColonne & " colonne invece che le " & NumColonneModello & " richieste. File non conforme.", MsgBoxStyle.Information, "Controllo")
            Me.UseWaitCursor = False
            Me.Enabled = True
            Me.Cursor = Cursors.Default
            Exit Sub
        End If

        ' Panel 1 is a progress bar sized to the row count and reset to 0; it is hidden again
        ' after the loop.
        UiStatusBar1.Panels(1).Visible = True
        UiStatusBar1.Panels(1).ProgressBarMaxValue = CInt(NumRighe)
        UiStatusBar1.Panels(1).ProgressBarMinValue = 0
        UiStatusBar1.Panels(1).ProgressBarValue = 0

        ' Rows are zero-based, so 0 to NumRighe - 1 covers every data row; with no data rows the
        ' body never runs.
        For rigaD = 0 To NumRighe - 1

            ' Clearing first stops values from the previous row leaking into fields this row
            ' leaves unset.
            Call SvuotaDato()
            ' Kept True for every AggiungiRiga call in the loop and reset after it and in the
            ' error handler.
            InsRigoDaImportazione = True
            ' Set on every row after clearing; it is not among the values passed to AggiungiRiga
            ' here.
            Dato(0) = "1"

            If optModelloFA.Checked Then

                ' Partita IVA wins over codice fiscale: if column 0 yields anything, Dato(2) is
                ' blanked; otherwise column 1 is uppercased and cut to 16 chars, and an all-digit
                ' value is padded like a partita IVA. Example with padding on: column 0 empty,
                ' column 1 "1234567890" gives Dato(2) = "01234567890".
                Dato(1) = FormattaPIVA(VBL(TogliSpazi(obj.GetCell(rigaD, 0)), 11))
                If Trim$(CStr(Dato(1))) = "" Then
                    Dato(2) = UCase(VBL(TogliSpazi(obj.GetCell(rigaD, 1)), 16))
                    If IsNumeric(Dato(2)) Then
                        Dato(2) = FormattaPIVA(CStr(Dato(2)))
                    End If
                Else
                    Dato(2) = ""
                End If

                ' Flags take the first character uppercased and keep it only if it is X: "x"
                ' becomes "X", "Xyz" is cut to "X", "S" becomes "".
                Dato(3) = UCase(VBL(TogliSpazi(obj.GetCell(rigaD, 2)), 1))
                If Dato(3) <> "X" Then Dato(3) = ""
                ' Counts are cut to 4 characters and converted with CInt, so the largest value is
                ' 9999; anything non-numeric, including an empty cell, becomes 0.
                Dato(4) = VBL(TogliSpazi(obj.GetCell(rigaD, 3)), 4)
                If Not IsNumeric(Dato(4)) Then
                    Dato(4) = 0
                Else
                    Dato(4) = CInt(Dato(4))
                End If
                Dato(5) = VBL(TogliSpazi(obj.GetCell(rigaD, 4)), 4)
                If Not IsNumeric(Dato(5)) Then
                    Dato(5) = 0
                Else
                    Dato(5) = CInt(Dato(5))
                End If
                ' Leasing code: first character uppercased, kept only if it is A to E; "b" becomes
                ' "B", "F" becomes "".
                Dato(6) = UCase(VBL(TogliSpazi(obj.GetCell(rigaD, 5)), 1))
                If Dato(6) <> "A" Then
                    If Dato(6) <> "B" Then
                        If Dato(6) <> "C" Then
                            If Dato(6) <> "D" Then
                                If Dato(6) <> "E" Then Dato(6) = ""
                            End If
                        End If
                    End If
                End If
                ' Amounts: TogliSpazi drops dots, commas, spaces and hyphens, then VBL keeps 9
                ' characters, e.g. "1.234,00" becomes "123400" and "-50" becomes "50".
                Dato(7) = VBL(TogliSpazi(obj.GetCell(rigaD, 6)), 9)
                Dato(8) = VBL(TogliSpazi(obj.GetCell(rigaD, 7)), 9)
                Dato(9) = VBL(TogliSpazi(obj.GetCell(rigaD, 8)), 9)
                Dato(10) = VBL(TogliSpazi(obj.GetCell(rigaD, 9)), 9)
                Dato(11) = VBL(TogliSpazi(obj.GetCell(rigaD, 10)), 9)
                Dato(12) = VBL(TogliSpazi(obj.GetCell(rigaD, 11)), 9)
                Dato(13) = VBL(TogliSpazi(obj.GetCell(rigaD, 12)), 9)
                Dato(14) = VBL(TogliSpazi(obj.GetCell(rigaD, 13)), 9)
                Dato(15) = VBL(TogliSpazi(obj.GetCell(rigaD, 14)), 9)
                Dato(16) = VBL(TogliSpazi(obj.GetCell(rigaD, 15)), 9)

                ' Any CR-LF pair inside the text fields is turned into a space so the grid
                ' receives single-line values.
                For x As Integer = 1 To 3
                    If Dato(x) <> "" Then Dato(x) = Replace(Dato(x), vbCrLf, " ")
                Next

                If Dato(6) <> "" Then Dato(6) = Replace(Dato(6), vbCrLf, " ")

                ' Non-numeric amounts become 0, numeric ones a Long; 9 digits at most always fit,
                ' e.g. "123456789" becomes 123456789.
                For x As Integer = 7 To 16
                    If Not IsNumeric(Dato(x)) Then
                        Dato(x) = 0
                    Else
                        Dato(x) = CLng(Dato(x))
                    End If
                Next

                ' Arguments follow the header order of the FA sample file, one per column.
                frmModello.AggiungiRiga(rptcDetFT, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), Dato(13), _
                Dato(14), Dato(15), Dato(16))
            ElseIf optModelloSA.Checked Then

                ' SA has no partita IVA column; the codice fiscale is uppercased and cut to 16
                ' characters without padding.
                Dato(1) = UCase(VBL(TogliSpazi(obj.GetCell(rigaD, 0)), 16))

                Dato(2) = VBL(TogliSpazi(obj.GetCell(rigaD, 1)), 4)
                If Not IsNumeric(Dato(2)) Then
                    Dato(2) = 0
                Else
                    Dato(2) = CInt(Dato(2))
                End If

                Dato(3) = VBL(TogliSpazi(obj.GetCell(rigaD, 2)), 9)
                If Not IsNumeric(Dato(3)) Then
                    Dato(3) = 0
                Else
                    Dato(3) = CInt(Dato(3))
                End If

                ' Same A to E rule as the FA leasing code.
                Dato(4) = UCase(VBL(TogliSpazi(obj.GetCell(rigaD, 3)), 1))
                If Dato(4) <> "A" Then
                    If Dato(4) <> "B" Then
                        If Dato(4) <> "C" Then
                            If Dato(4) <> "D" Then
                                If Dato(4) <> "E" Then Dato(4) = ""
                            End If
                        End If
                    End If
                End If

                ' Dato(2) and Dato(3) are already numbers here, so only the text fields get the
                ' line-break replacement.
                If Dato(1) <> "" Then Dato(1) = Replace(Dato(1), vbCrLf, " ")
                If Dato(4) <> "" Then Dato(4) = Replace(Dato(4), vbCrLf, " ")

                frmModello.AggiungiRiga(rptcDetFT, False, Dato(1), Dato(2), Dato(3), Dato(4))
            ElseIf optModelloBL.Checked Then

                ' Name, place and address fields skip TogliSpazi, keeping inner spaces and
                ' punctuation, and are only cut to the widths shown in the sample file.
                Dato(1) = VBL(obj.GetCell(rigaD, 0), 24)
                Dato(2) = VBL(obj.GetCell(rigaD, 1), 20)
                ' Dates keep their slashes through TogliSpazi and are cut to 10 characters
                ' (GG/MM/AAAA); a value IsDate accepts is rewritten in the system short-date
                ' format, anything else becomes "".
                Dato(3) = VBL(TogliSpazi(obj.GetCell(rigaD, 2)), 10)
                If Not IsDate(Dato(3)) Then
                    Dato(3) = ""
                Else
                    Dato(3) = FormatDateTime(Dato(3), DateFormat.ShortDate)
                End If
                Dato(4) = VBL(obj.GetCell(rigaD, 3), 40)
                ' Province and country codes are short codes, so spaces and punctuation are
                ' stripped before cutting to 2 or 3 characters.
                Dato(5) = VBL(TogliSpazi(obj.GetCell(rigaD, 4)), 2)
                Dato(6) = VBL(TogliSpazi(obj.GetCell(rigaD, 5)), 3)
                Dato(7) = VBL(obj.GetCell(rigaD, 6), 60)
                Dato(8) = VBL(obj.GetCell(rigaD, 7), 40)
                Dato(9) = VBL(TogliSpazi(obj.GetCell(rigaD, 8)), 3)
                Dato(10) = VBL(obj.GetCell(rigaD, 9), 40)
                Dato(11) = VBL(obj.GetCell(rigaD, 10), 16)
                ' Three tick flags, each kept only as "X".
                Dato(12) = UCase(VBL(TogliSpazi(obj.GetCell(rigaD, 11)), 1))
                If Dato(12) <> "X" Then Dato(12) = ""
                Dato(13) = UCase(VBL(TogliSpazi(obj.GetCell(rigaD, 12)), 1))
                If Dato(13) <> "X" Then Dato(13) = ""
                Dato(14) = UCase(VBL(TogliSpazi(obj.GetCell(rigaD, 13)), 1))
                If Dato(14) <> "X" Then Dato(14) = ""
                ' Eleven amount columns (Dato(15) to Dato(25)), all cut to 9 characters and
                ' converted below.
                Dato(15) = VBL(TogliSpazi(obj.GetCell(rigaD, 14)), 9)
                Dato(16) = VBL(TogliSpazi(obj.GetCell(rigaD, 15)), 9)
                Dato(17) = VBL(TogliSpazi(obj.GetCell(rigaD, 16)), 9)
                Dato(18) = VBL(TogliSpazi(obj.GetCell(rigaD, 17)), 9)
                Dato(19) = VBL(TogliSpazi(obj.GetCell(rigaD, 18)), 9)
                Dato(20) = VBL(TogliSpazi(obj.GetCell(rigaD, 19)), 9)
                Dato(21) = VBL(TogliSpazi(obj.GetCell(rigaD, 20)), 9)
                Dato(22) = VBL(TogliSpazi(obj.GetCell(rigaD, 21)), 9)
                Dato(23) = VBL(TogliSpazi(obj.GetCell(rigaD, 22)), 9)
                Dato(24) = VBL(TogliSpazi(obj.GetCell(rigaD, 23)), 9)
                Dato(25) = VBL(TogliSpazi(obj.GetCell(rigaD, 24)), 9)

                For x As Integer = 1 To 2
                    If Dato(x) <> "" Then Dato(x) = Replace(Dato(x), vbCrLf, " ")
                Next

                ' Slots 4 to 14 include the flags; slot 3, the date, is skipped.
                For x As Integer = 4 To 14
                    If Dato(x) <> "" Then Dato(x) = Replace(Dato(x), vbCrLf, " ")
                Next

                For x As Integer = 15 To 25
                    If Not IsNumeric(Dato(x)) Then
                        Dato(x) = 0
                    Else
                        Dato(x) = CLng(Dato(x))
                    End If
                Next

                ' An extra trailing argument for BL that is always 0; it has no CSV column.
                Dato(26) = 0

                frmModello.AggiungiRiga(rptcDetFT, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), Dato(13), _
                Dato(14), Dato(15), Dato(16), Dato(17), Dato(18), Dato(19), Dato(20), Dato(21), Dato(22), Dato(23), Dato(24), Dato(25), Dato(26))
            ElseIf optModelloFE.Checked Then

                ' Same partita IVA / codice fiscale precedence as FA.
                Dato(1) = FormattaPIVA(VBL(TogliSpazi(obj.GetCell(rigaD, 0)), 11))
                If Trim(CStr(Dato(1))) = "" Then
                    Dato(2) = UCase(VBL(TogliSpazi(obj.GetCell(rigaD, 1)), 16))
                    If IsNumeric(Dato(2)) Then
                        Dato(2) = FormattaPIVA(CStr(Dato(2)))
                    End If
                Else
                    Dato(2) = ""
                End If
                Dato(3) = UCase(VBL(TogliSpazi(obj.GetCell(rigaD, 2)), 1))
                If Dato(3) <> "X" Then Dato(3) = ""
                Dato(4) = UCase(VBL(TogliSpazi(obj.GetCell(rigaD, 3)), 1))
                If Dato(4) <> "X" Then Dato(4) = ""
                Dato(5) = UCase(VBL(TogliSpazi(obj.GetCell(rigaD, 4)), 1))
                If Dato(5) <> "A" Then
                    If Dato(5) <> "B" Then
                        If Dato(5) <> "C" Then
                            If Dato(5) <> "D" Then
                                If Dato(5) <> "E" Then Dato(5) = ""
                            End If
                        End If
                    End If
                End If
                Dato(6) = UCase(VBL(TogliSpazi(obj.GetCell(rigaD, 5)), 1))
                If Dato(6) <> "X" Then Dato(6) = ""
                ' Document and registration dates use the same IsDate/short-date rule as other
                ' date fields.
                Dato(7) = VBL(TogliSpazi(obj.GetCell(rigaD, 6)), 10)
                If Not IsDate(Dato(7)) Then
                    Dato(7) = ""
                Else
                    Dato(7) = FormatDateTime(Dato(7), DateFormat.ShortDate)
                End If
                Dato(8) = VBL(TogliSpazi(obj.GetCell(rigaD, 7)), 10)
                If Not IsDate(Dato(8)) Then
                    Dato(8) = ""
                Else
                    Dato(8) = FormatDateTime(Dato(8), DateFormat.ShortDate)
                End If
                ' Invoice number keeps its spaces and punctuation; it is only cut to 16
                ' characters.
                Dato(9) = VBL(obj.GetCell(rigaD, 8), 16)
                Dato(10) = VBL(TogliSpazi(obj.GetCell(rigaD, 9)), 9)
                If Not IsNumeric(Dato(10)) Then
                    Dato(10) = 0
                Else
                    Dato(10) = CLng(Dato(10))
                End If

                Dato(11) = VBL(TogliSpazi(obj.GetCell(rigaD, 10)), 9)
                If Not IsNumeric(Dato(11)) Then
                    Dato(11) = 0
                Else
                    Dato(11) = CLng(Dato(11))
                End If

                ' Slots 1 to 6 hold the identifiers and flags; dates and amounts are left out.
                For x As Integer = 1 To 6
                    If Dato(x) <> "" Then Dato(x) = Replace(Dato(x), vbCrLf, " ")
                Next

                frmModello.AggiungiRiga(rptcDetFT, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12))
            ElseIf optModelloNE.Checked Then

                ' Same partita IVA / codice fiscale precedence as FA.
                Dato(1) = FormattaPIVA(VBL(TogliSpazi(obj.GetCell(rigaD, 0)), 11))
                If Trim(CStr(Dato(1))) = "" Then
                    Dato(2) = UCase(VBL(TogliSpazi(obj.GetCell(rigaD, 1)), 16))
                    If IsNumeric(Dato(2)) Then
                        Dato(2) = FormattaPIVA(CStr(Dato(2)))
                    End If
                Else
                    Dato(2) = ""
                End If
                Dato(3) = VBL(TogliSpazi(obj.GetCell(rigaD, 2)), 10)
                If Not IsDate(Dato(3)) Then
                    Dato(3) = ""
                Else
                    Dato(3) = FormatDateTime(Dato(3), DateFormat.ShortDate)
                End If
                Dato(4) = VBL(TogliSpazi(obj.GetCell(rigaD, 3)), 10)
                If Not IsDate(Dato(4)) Then
                    Dato(4) = ""
                Else
                    Dato(4) = FormatDateTime(Dato(4), DateFormat.ShortDate)
                End If
                Dato(5) = VBL(obj.GetCell(rigaD, 4), 16)
                ' Passing True keeps hyphens, so a negative amount such as "-150" stays numeric
                ' and CLng gives -150; dots and commas are still removed.
                Dato(6) = VBL(TogliSpazi(obj.GetCell(rigaD, 5), True), 9)
                If Not IsNumeric(Dato(6)) Then
                    Dato(6) = 0
                Else
                    Dato(6) = CLng(Dato(6))
                End If

                Dato(7) = VBL(TogliSpazi(obj.GetCell(rigaD, 6), True), 9)
                If Not IsNumeric(Dato(7)) Then
                    Dato(7) = 0
                Else
                    Dato(7) = CLng(Dato(7))
                End If

                For x As Integer = 1 To 2
                    If Dato(x) <> "" Then Dato(x) = Replace(Dato(x), vbCrLf, " ")
                Next

                If Dato(5) <> "" Then Dato(5) = Replace(Dato(5), vbCrLf, " ")

                frmModello.AggiungiRiga(rptcDetFT, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7))
            ElseIf optModelloDF.Checked Then

                ' DF carries only a codice fiscale, uppercased and cut to 16 characters, never
                ' padded.
                Dato(1) = UCase(VBL(TogliSpazi(obj.GetCell(rigaD, 0)), 16))

                Dato(2) = VBL(TogliSpazi(obj.GetCell(rigaD, 1)), 10)
                If Not IsDate(Dato(2)) Then
                    Dato(2) = ""
                Else
                    Dato(2) = FormatDateTime(Dato(2), DateFormat.ShortDate)
                End If

                Dato(3) = VBL(TogliSpazi(obj.GetCell(rigaD, 2)), 9)
                If Not IsNumeric(Dato(3)) Then
                    Dato(3) = 0
                Else
                    Dato(3) = CLng(Dato(3))
                End If

                ' Same A to E rule as the FA leasing code.
                Dato(4) = UCase(VBL(TogliSpazi(obj.GetCell(rigaD, 3)), 1))
                If Dato(4) <> "A" Then
                    If Dato(4) <> "B" Then
                        If Dato(4) <> "C" Then
                            If Dato(4) <> "D" Then
                                If Dato(4) <> "E" Then Dato(4) = ""
                            End If
                        End If
                    End If
                End If

                If Dato(1) <> "" Then Dato(1) = Replace(Dato(1), vbCrLf, " ")
                If Dato(4) <> "" Then Dato(4) = Replace(Dato(4), vbCrLf, " ")

                frmModello.AggiungiRiga(rptcDetFT, False, Dato(1), Dato(2), Dato(3), Dato(4))
            ElseIf optModelloFR.Checked Then

                ' FR has only a partita IVA column, padded when the option is ticked; there is no
                ' codice fiscale fallback.
                Dato(1) = FormattaPIVA(VBL(TogliSpazi(obj.GetCell(rigaD, 0)), 11))
                Dato(2) = UCase(VBL(TogliSpazi(obj.GetCell(rigaD, 1)), 1))
                If Dato(2) <> "X" Then Dato(2) = ""
                Dato(3) = VBL(TogliSpazi(obj.GetCell(rigaD, 2)), 10)
                If Not IsDate(Dato(3)) Then
                    Dato(3) = ""
                Else
                    Dato(3) = FormatDateTime(Dato(3), DateFormat.ShortDate)
                End If
                Dato(4) = VBL(TogliSpazi(obj.GetCell(rigaD, 3)), 10)
                If Not IsDate(Dato(4)) Then
                    Dato(4) = ""
                Else
                    Dato(4) = FormatDateTime(Dato(4), DateFormat.ShortDate)
                End If
                ' Three tick flags, each kept only as "X".
                Dato(5) = UCase(VBL(TogliSpazi(obj.GetCell(rigaD, 4)), 1))
                If Dato(5) <> "X" Then Dato(5) = ""
                Dato(6) = UCase(VBL(TogliSpazi(obj.GetCell(rigaD, 5)), 1))
                If Dato(6) <> "X" Then Dato(6) = ""
                Dato(7) = UCase(VBL(TogliSpazi(obj.GetCell(rigaD, 6)), 1))
                If Dato(7) <> "X" Then Dato(7) = ""
                Dato(8) = VBL(TogliSpazi(obj.GetCell(rigaD, 7)), 9)
                If Not IsNumeric(Dato(8)) Then
                    Dato(8) = 0
                Else
                    Dato(8) = CLng(Dato(8))
                End If
                Dato(9) = VBL(TogliSpazi(obj.GetCell(rigaD, 8)), 9)
                If Not IsNumeric(Dato(9)) Then
                    Dato(9) = 0
                Else
                    Dato(9) = CLng(Dato(9))
                End If

                For x As Integer = 1 To 2
                    If Dato(x) <> "" Then Dato(x) = Replace(Dato(x), vbCrLf, " ")
                Next

                ' Slots 3 and 4 are dates and 8 and 9 numbers, so only 1, 2 and 5 to 7 get the
                ' line-break replacement.
                For x As Integer = 5 To 7
                    If Dato(x) <> "" Then Dato(x) = Replace(Dato(x), vbCrLf, " ")
                Next

                frmModello.AggiungiRiga(rptcDetFT, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9))
            ElseIf optModelloNR.Checked Then

                ' NR takes the partita IVA only, with optional padding.
                Dato(1) = FormattaPIVA(VBL(TogliSpazi(obj.GetCell(rigaD, 0)), 11))

                Dato(2) = VBL(TogliSpazi(obj.GetCell(rigaD, 1)), 10)
                If Not IsDate(Dato(2)) Then
                    Dato(2) = ""
                Else
                    Dato(2) = FormatDateTime(Dato(2), DateFormat.ShortDate)
                End If

                Dato(3) = VBL(TogliSpazi(obj.GetCell(rigaD, 2)), 10)
                If Not IsDate(Dato(3)) Then
                    Dato(3) = ""
                Else
                    Dato(3) = FormatDateTime(Dato(3), DateFormat.ShortDate)
                End If

                ' As in NE, hyphens are kept so negative amounts keep their sign.
                Dato(4) = VBL(TogliSpazi(obj.GetCell(rigaD, 3), True), 9)
                If Not IsNumeric(Dato(4)) Then
                    Dato(4) = 0
                Else
                    Dato(4) = CLng(Dato(4))
                End If

                Dato(5) = VBL(TogliSpazi(obj.GetCell(rigaD, 4), True), 9)
                If Not IsNumeric(Dato(5)) Then
                    Dato(5) = 0
                Else
                    Dato(5) = CLng(Dato(5))
                End If

                If Dato(1) <> "" Then Dato(1) = Replace(Dato(1), vbCrLf, " ")

                frmModello.AggiungiRiga(rptcDetFT, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5))
            ElseIf optModelloFN.Checked Then
                ' FN uses the same personal and company fields as the first ten BL columns, then
                ' document dates, number, leasing code and two amounts.
                Dato(1) = VBL(obj.GetCell(rigaD, 0), 24)    '"AAAAAAAAAAAAAAAAAAAAAAAA;"
                Dato(2) = VBL(obj.GetCell(rigaD, 1), 20)    '"AAAAAAAAAAAAAAAAAAAA;"
                Dato(3) = VBL(TogliSpazi(obj.GetCell(rigaD, 2)), 10)    '"GG/MM/AAAA;"
                If Not IsDate(Dato(3)) Then
                    Dato(3) = ""
                Else
                    Dato(3) = FormatDateTime(Dato(3), DateFormat.ShortDate)
                End If
                Dato(4) = VBL(obj.GetCell(rigaD, 3), 40)    '"AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                Dato(5) = VBL(TogliSpazi(obj.GetCell(rigaD, 4)), 2) '"AA;"
                Dato(6) = VBL(TogliSpazi(obj.GetCell(rigaD, 5)), 3) '"AAA;"
                Dato(7) = VBL(obj.GetCell(rigaD, 6), 60)    '"AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                Dato(8) = VBL(obj.GetCell(rigaD, 7), 40)    '"AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                Dato(9) = VBL(TogliSpazi(obj.GetCell(rigaD, 8)), 3) '"AAA;"
                Dato(10) = VBL(obj.GetCell(rigaD, 9), 40)    '"AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA;"
                Dato(11) = VBL(TogliSpazi(obj.GetCell(rigaD, 10)), 10)    '"GG/MM/AAAA;"
                If Not IsDate(Dato(11)) Then
                    Dato(11) = ""
                Else
                    Dato(11) = FormatDateTime(Dato(11), DateFormat.ShortDate)
                End If
                Dato(12) = VBL(TogliSpazi(obj.GetCell(rigaD, 11)), 10)    '"GG/MM/AAAA;"
                If Not IsDate(Dato(12)) Then
                    Dato(12) = ""
                Else
                    Dato(12) = FormatDateTime(Dato(12), DateFormat.ShortDate)
                End If
                Dato(13) = VBL(obj.GetCell(rigaD, 12), 16)    '"AAAAAAAAAAAAAAAA;"
                ' Same A to E rule as the FA leasing code.
                Dato(14) = UCase(VBL(TogliSpazi(obj.GetCell(rigaD, 13)), 1))
                If Dato(14) <> "A" Then
                    If Dato(14) <> "B" Then
                        If Dato(14) <> "C" Then
                            If Dato(14) <> "D" Then
                                If Dato(14) <> "E" Then Dato(14) = ""
                            End If
                        End If
                    End If
                End If
                Dato(15) = VBL(TogliSpazi(obj.GetCell(rigaD, 14)), 9)       '"999999999;"
                If Not IsNumeric(Dato(15)) Then
                    Dato(15) = 0
                Else
                    Dato(15) = CLng(Dato(15))
                End If
                Dato(16) = VBL(TogliSpazi(obj.GetCell(rigaD, 15)), 9)       '"999999999"
                If Not IsNumeric(Dato(16)) Then
                    Dato(16) = 0
                Else
                    Dato(16) = CLng(Dato(16))
                End If

                For x As Integer = 1 To 2
                    If Dato(x) <> "" Then Dato(x) = Replace(Dato(x), vbCrLf, " ")
                Next

                For x As Integer = 4 To 10
                    If Dato(x) <> "" Then Dato(x) = Replace(Dato(x), vbCrLf, " ")
                Next

                ' Covers the invoice number and the leasing code.
                For x As Integer = 13 To 14
                    If Dato(x) <> "" Then Dato(x) = Replace(Dato(x), vbCrLf, " ")
                Next

                frmModello.AggiungiRiga(rptcDetFT, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), Dato(13), _
                Dato(14), Dato(15), Dato(16))
            ElseIf optModelloTU.Checked Then
                ' TU has personal data and a foreign residence but no company name or VAT code,
                ' hence 13 columns.
                Dato(1) = VBL(obj.GetCell(rigaD, 0), 24)
                Dato(2) = VBL(obj.GetCell(rigaD, 1), 20)
                Dato(3) = VBL(TogliSpazi(obj.GetCell(rigaD, 2)), 10)
                If Not IsDate(Dato(3)) Then
                    Dato(3) = ""
                Else
                    Dato(3) = FormatDateTime(Dato(3), DateFormat.ShortDate)
                End If
                Dato(4) = VBL(obj.GetCell(rigaD, 3), 40)
                Dato(5) = VBL(TogliSpazi(obj.GetCell(rigaD, 4)), 2)
                ' Column 5 is the foreign residence city, kept at 40 characters with its spaces.
                Dato(6) = VBL(obj.GetCell(rigaD, 5), 40)
                Dato(7) = VBL(TogliSpazi(obj.GetCell(rigaD, 6)), 3)
                Dato(8) = VBL(obj.GetCell(rigaD, 7), 40)
                Dato(9) = VBL(TogliSpazi(obj.GetCell(rigaD, 8)), 10)
                If Not IsDate(Dato(9)) Then
                    Dato(9) = ""
                Else
                    Dato(9) = FormatDateTime(Dato(9), DateFormat.ShortDate)
                End If
                Dato(10) = VBL(TogliSpazi(obj.GetCell(rigaD, 9)), 10)
                If Not IsDate(Dato(10)) Then
                    Dato(10) = ""
                Else
                    Dato(10) = FormatDateTime(Dato(10), DateFormat.ShortDate)
                End If
                Dato(11) = VBL(obj.GetCell(rigaD, 10), 16)
                Dato(12) = VBL(TogliSpazi(obj.GetCell(rigaD, 11)), 9)
                If Not IsNumeric(Dato(12)) Then
                    Dato(12) = 0
                Else
                    Dato(12) = CLng(Dato(12))
                End If
                Dato(13) = VBL(TogliSpazi(obj.GetCell(rigaD, 12)), 9)
                If Not IsNumeric(Dato(13)) Then
                    Dato(13) = 0
                Else
                    Dato(13) = CLng(Dato(13))
                End If

                For x As Integer = 1 To 2
                    If Dato(x) <> "" Then Dato(x) = Replace(Dato(x), vbCrLf, " ")
                Next
                ' Slots 4 to 8 cover the birthplace, province, residence city, country code and
                ' address.
                For x As Integer = 4 To 8
                    If Dato(x) <> "" Then Dato(x) = Replace(Dato(x), vbCrLf, " ")
                Next

                frmModello.AggiungiRiga(rptcDetFT, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), Dato(13))

            ElseIf optModelloSE.Checked Then
                ' SE repeats the FN identity fields, then a 16-character VAT identifier in column
                ' 10.
                Dato(1) = VBL(obj.GetCell(rigaD, 0), 24)
                Dato(2) = VBL(obj.GetCell(rigaD, 1), 20)
                Dato(3) = VBL(TogliSpazi(obj.GetCell(rigaD, 2)), 10)
                If Not IsDate(Dato(3)) Then
                    Dato(3) = ""
                Else
                    Dato(3) = FormatDateTime(Dato(3), DateFormat.ShortDate)
                End If
                Dato(4) = VBL(obj.GetCell(rigaD, 3), 40)
                Dato(5) = VBL(TogliSpazi(obj.GetCell(rigaD, 4)), 2)
                Dato(6) = VBL(TogliSpazi(obj.GetCell(rigaD, 5)), 3)
                Dato(7) = VBL(obj.GetCell(rigaD, 6), 60)
                Dato(8) = VBL(obj.GetCell(rigaD, 7), 40)
                Dato(9) = VBL(TogliSpazi(obj.GetCell(rigaD, 8)), 3)
                Dato(10) = VBL(obj.GetCell(rigaD, 9), 40)
                Dato(11) = VBL(obj.GetCell(rigaD, 10), 16)
                Dato(12) = VBL(TogliSpazi(obj.GetCell(rigaD, 11)), 10)
                If Not IsDate(Dato(12)) Then
                    Dato(12) = ""
                Else
                    Dato(12) = FormatDateTime(Dato(12), DateFormat.ShortDate)
                End If
                Dato(13) = VBL(TogliSpazi(obj.GetCell(rigaD, 12)), 10)
                If Not IsDate(Dato(13)) Then
                    Dato(13) = ""
                Else
                    Dato(13) = FormatDateTime(Dato(13), DateFormat.ShortDate)
                End If
                Dato(14) = VBL(obj.GetCell(rigaD, 13), 16)
                Dato(15) = VBL(TogliSpazi(obj.GetCell(rigaD, 14)), 9)
                If Not IsNumeric(Dato(15)) Then
                    Dato(15) = 0
                Else
                    Dato(15) = CLng(Dato(15))
                End If
                Dato(16) = VBL(TogliSpazi(obj.GetCell(rigaD, 15)), 9)
                If Not IsNumeric(Dato(16)) Then
                    Dato(16) = 0
                Else
                    Dato(16) = CLng(Dato(16))
                End If
                ' An extra trailing argument for SE that is always 0; it has no CSV column.
                Dato(17) = 0
                For x As Integer = 1 To 2
                    If Dato(x) <> "" Then Dato(x) = Replace(Dato(x), vbCrLf, " ")
                Next

                ' Slots 4 to 11 cover the text fields between the birth date and the document
                ' dates.
                For x As Integer = 4 To 11
                    If Dato(x) <> "" Then Dato(x) = Replace(Dato(x), vbCrLf, " ")
                Next

                frmModello.AggiungiRiga(rptcDetFT, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), Dato(13), _
                Dato(14), Dato(15), Dato(16), Dato(17))
            End If


            ' Counts the row even if a cell conversion failed and the handler resumed.
            y = y + 1
            UiStatusBar1.Panels(0).Text = "Importazioni dati modello... Attendere. " & y & " righe importate."
            ' Lets the status text repaint between rows; the disabled form ignores input
            ' meanwhile.
            Application.DoEvents()

        Next rigaD

        ' Reset before totals so CalcolaTotali and later edits run with the flag off.
        InsRigoDaImportazione = False

        UiStatusBar1.Panels(1).ProgressBarValue = 0

        UiStatusBar1.Panels(0).Text = "Calcolo totali modello... Attendere."
        Application.DoEvents()

        ' Reloads the grid from its data source so every added row shows before totals are
        ' computed.
        rptcDetFT.Refetch()

        Application.DoEvents()
        ' Totals are recalculated once for the whole import rather than per row.
        frmModello.CalcolaTotali(rptcDetFT)

        Me.Enabled = True
        Me.UseWaitCursor = False
        Me.Cursor = Cursors.Default

        UiStatusBar1.Panels(1).Visible = False
        UiStatusBar1.Panels(0).Text = ""

        Application.DoEvents()
        ' The formal check on frmModello runs only on Yes; No ends the import with the rows
        ' already in place.
        If MsgBox("Importazione terminata. Vuoi eseguire il controllo formale dei quadri?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Controllo Formale") = MsgBoxResult.Yes Then
            frmModello.ControlloFormale()
        End If

        ' Keeps the normal path from falling into the error handler below.
        Exit Sub
' Any other reply from GestioneERRORE resumes at the statement after the one that failed, so the
' import goes on with the current row and later rows.
L0:
        ' A reply of "N" restores the form state and leaves the sub, skipping the totals that follow the loop.
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " cmdImporta_Click", False) <> "N" Then Resume Next
        ' Undoes the loop flag and the disabled, waiting form state set before the import began.
        InsRigoDaImportazione = False
        Me.Enabled = True
        Me.UseWaitCursor = False
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Strips spaces, dots, colons, semicolons and commas, and hyphens unless NU is True, then
    ''' trims. Example: "IT 01.234-5" gives "IT012345"; with NU True it gives "IT01234-5". Slashes
    ''' survive, which keeps GG/MM/AAAA dates readable by IsDate.
    ''' </summary>
    Private Function TogliSpazi(ByVal tsCampo As String, Optional ByVal NU As Boolean = False) As String

        Dim tsTrim As String

        tsTrim = Trim(Replace(tsCampo, " ", ""))
        tsTrim = Trim(Replace(tsTrim, ".", ""))
        ' NU True is used only for the NE and NR amounts, where a leading minus must survive.
        If Not NU Then tsTrim = Trim(Replace(tsTrim, "-", ""))
        tsTrim = Trim(Replace(tsTrim, ":", ""))
        tsTrim = Trim(Replace(tsTrim, ";", ""))
        tsTrim = Trim(Replace(tsTrim, ",", ""))

        Return tsTrim
    End Function

    ''' <summary>
    ''' Returns at most vblLen leading characters; shorter input comes back unchanged, e.g.
    ''' VBL("ABCDE", 3) gives "ABC" and VBL("AB", 3) gives "AB".
    ''' </summary>
    Private Function VBL(ByVal vblCampo As String, ByVal vblLen As Integer) As String
        Return Microsoft.VisualBasic.Left$(vblCampo, vblLen)
    End Function

    ''' <summary>
    ''' When the padding box is ticked and the value is numeric, pads it to 11 digits with leading
    ''' zeros, e.g. "1234567890" becomes "01234567890". Empty or non-numeric input, or an unticked
    ''' box, returns it unchanged; longer numbers keep their own length.
    ''' </summary>
    Private Function FormattaPIVA(ByVal PIVA As String) As String
        If chkFormattaPIVA.Checked Then
            If IsNumeric(PIVA) Then
                Return Format(CLng(PIVA), "00000000000")
            Else
                Return PIVA
            End If
        Else
            Return PIVA
        End If
    End Function

    ''' <summary>
    ''' Closing triggers FormClosed, which disposes the form.
    ''' </summary>
    Private Sub cmdEsci_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEsci.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Disposes the form on close, so a later use needs a new instance.
    ''' </summary>
    Private Sub frmImportaCSV_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Sets every Dato slot from 0 to its upper bound to Nothing. The import writes up to Dato(26),
    ''' so the array must reach index 26.
    ''' </summary>
    Private Sub SvuotaDato()
        Dim x As Integer
        For x = 0 To UBound(Dato)
            Dato(x) = Nothing
        Next

    End Sub

    ''' <summary>
    ''' Enables each layout option only when the tab page of the same code on frmModello is enabled,
    ''' so an import cannot target a disabled section.
    ''' </summary>
    Public Sub AbilitaOpt()
        optModelloFA.Enabled = frmModello.tabModello.TabPages.Item("UiTabPageFA").Enabled
        optModelloSA.Enabled = frmModello.tabModello.TabPages.Item("UiTabPageSA").Enabled
        optModelloBL.Enabled = frmModello.tabModello.TabPages.Item("UiTabPageBL").Enabled
        optModelloFE.Enabled = frmModello.tabModello.TabPages.Item("UiTabPageFE").Enabled
        optModelloNE.Enabled = frmModello.tabModello.TabPages.Item("UiTabPageNE").Enabled
        optModelloDF.Enabled = frmModello.tabModello.TabPages.Item("UiTabPageDF").Enabled
        optModelloFR.Enabled = frmModello.tabModello.TabPages.Item("UiTabPageFR").Enabled
        optModelloNR.Enabled = frmModello.tabModello.TabPages.Item("UiTabPageNR").Enabled
        optModelloFN.Enabled = frmModello.tabModello.TabPages.Item("UiTabPageFN").Enabled
        optModelloTU.Enabled = frmModello.tabModello.TabPages.Item("UiTabPageTU").Enabled
        optModelloSE.Enabled = frmModello.tabModello.TabPages.Item("UiTabPageSE").Enabled

        ' Picks the first enabled of FA, BL, FE and TU in that order; the other layouts are never
        ' chosen here, and if none of the four is enabled the current selection is left as it was.
        If optModelloFA.Enabled Then
            optModelloFA.Checked = True
        ElseIf optModelloBL.Enabled Then
            optModelloBL.Checked = True
        ElseIf optModelloFE.Enabled Then
            optModelloFE.Checked = True
        ElseIf optModelloTU.Enabled Then
            optModelloTU.Checked = True
        End If
    End Sub
End Class
