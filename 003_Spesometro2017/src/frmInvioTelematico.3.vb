' Turns the checked rows of rptcListaModelli into fixed-width ASCII text files, with each line
' laid out or padded to 1897 characters and then closed by an "A". cmdTelematico_Click writes an A
' header. For each checked row it writes a B record from AB_FRONTESPIZIO and AB_AZIENDE, C lines
' from the FA, SA and BL tables, D lines from FE, FR, NE, NR, DF, FN, SE and TU, and an E totals
' line, then marks the row INVIATO. A Z trailer ends each file. Counters kept outside the method
' (NRecordScritto, ProgrInvio, TotInvii, LimiteRecordXFile) split the output across files.
' ChiudiInvio closes the writer and recordsets and restores the form on the error path and on one
' overwrite refusal.
Imports ADODB
Imports System.IO
Imports Janus.Windows.GridEX

Partial Public Class frmInvioTelematico
	Inherits System.Windows.Forms.Form

	'*****************************************************************************************************************************
	'*****************  MODULO PER EFFETTUARE L'INVIO TELEMATICO *****************************************************************
	'*****************************************************************************************************************************

	Private Sub cmdTelematico_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTelematico.Click

		' Every runtime error jumps to ERR_cmdTelematico. There GestioneERRORE decides between
		' resuming at the next statement and closing everything through ChiudiInvio. When it
		' resumes, later steps run with whatever values the failed statement left behind, so any
		' step added here must cope with running after an earlier statement has failed.
		On Error GoTo ERR_cmdTelematico

		' The desktop is only the folder the dialog opens on. The folder actually used is the one
		' the user confirms.
		Dim sPercorsoFile As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
		Dim sNomeCompletoFile As String = ""

		' When VersioneDemo returns True, the export ends before any dialog appears or any file is
		' created.
		If VersioneDemo() = True Then
			Exit Sub
		End If

		' Controlladati gates the whole export. A False result ends the click with nothing written
		' and the form untouched.
		If Controlladati() = False Then
			Exit Sub
		End If

		' Seeding SelectedPath makes the dialog start on the desktop folder.
		FolderBrowserDialogFileTelematico.SelectedPath = sPercorsoFile

		' Cancel leaves with no side effects. Any other result makes the chosen folder the output
		' directory for every file of this run.
		If FolderBrowserDialogFileTelematico.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		Else
			sPercorsoFile = FolderBrowserDialogFileTelematico.SelectedPath
		End If

		'Determino quanti sono gli invii da effettuare in base al numero di record max da inviare ad invio
        ContaRecord()

		'Costruzione del nome file
		sNomeCompletoFile = sPercorsoFile & "\POLIV2017_" & FormattaDataFile(FormatDateTime(Now, DateFormat.ShortDate)) & "_" & ProgrInvio & "_" & TotInvii

		'Controllo preliminare sul file esportato
		If File.Exists(sNomeCompletoFile) = True Then
			' The question defaults to No, the second button. Answering No here exits before the
			' writer, the recordsets or the wait cursor exist, so nothing needs closing. Yes
			' deletes the old file, and the writer then creates it fresh. ContaRecord is called
			' before this name is composed from the date, ProgrInvio and TotInvii, and the name
			' has no extension.
			If MsgBox("File già esistente. Sovrascrivo?", vbQuestion Or vbYesNo Or vbDefaultButton2) = vbYes Then
				File.Delete(sNomeCompletoFile)
			Else
				Exit Sub
			End If
		End If

		' rst holds the AB_FRONTESPIZIO row of the current grid line. It is opened keyset with
		' optimistic locking because its INVIATO flag is updated at the end. rstAPPOGGIO holds the
		' matching AB_AZIENDE row for the whole company block. rstAPPOGGIO2 is reopened read-only
		' for each module table in turn. The same three objects serve every selected row, so each
		' must be closed before its next Open.
		Dim rst As New Recordset
		Dim rstAPPOGGIO As New Recordset
		Dim rstAPPOGGIO2 As New Recordset


		' rig receives each grid row in turn. It is read through SelectedItems(0) right after the
		' grid's current row has been moved.
		Dim rig As GridEXRow
		' sCampiRecordA serves two purposes. For B records it holds positional fields 1 to 60. For
		' C, D and E lines it holds the seven shared prefix fields in 1 to 7, the padding in 8 and
		' the closing "A" in 9. Index 0 is never used.
		Dim sCampiRecordA(0 To 60) As String
		' sCampiRecordB holds the non-positional fields of one module slot, or the E totals. The
		' largest block used is 1 to 25, in the BL record.
		Dim sCampiRecordB(0 To 75) As String
		' ff is the shared index for clearing and joining the field arrays. sTempRecord
		' accumulates the line being built. SistemaSpaziTXT is the writer of the file currently
		' open and is replaced at every rollover.
		Dim ff As Integer, sTempRecord As String = "", SistemaSpaziTXT As StreamWriter
		Dim NumeroProgr_A As UInt64

		' totAziende counts companies that produced a B record. It is passed to RecordZdiCoda,
		' together with the three record counters below, for every trailer.
		Dim totAziende As Integer = 0

		' The counter names are offset from the record letters. totRecordB counts C lines,
		' totRecordC counts D lines and totRecordD counts E lines, in the order of the
		' RecordZdiCoda arguments. None of them is reset at a file rollover, so each trailer
		' carries totals since the run began.
		Dim totRecordB As Integer = 0
		Dim totRecordC As Integer = 0
		Dim totRecordD As Integer = 0
		Dim totRecordE As Integer = 0

		Dim SQL As String

		'Attivazione della wait cursor
		UseWaitCursor = True
		' The wait cursor is set both through UseWaitCursor and on the form's Cursor. The normal
		' end and ChiudiInvio clear both settings.
		Cursor = Cursors.WaitCursor
		' lblAttesa stays visible for the whole export as a waiting notice. It is hidden again on
		' the same paths that restore the cursor.
		Me.lblAttesa.Visible = True
		' Disabling the whole form blocks a second click on the button, and any other input, while
		' the export runs. It also makes the DoEvents call inside the FE loop harmless.
		Me.Enabled = False


		'Creazione del file di testo
		SistemaSpaziTXT = My.Computer.FileSystem.OpenTextFileWriter(sNomeCompletoFile, False, System.Text.ASCIIEncoding.ASCII)

		'generazione RECORD di TESTA INTERMEDIARIO
		Dim CodiceFiscaDlInvio As String
		' The header's tax code defaults to the value selected in cmbCF. SelectedValue is an
		' Object, so it is converted to String on assignment.
		CodiceFiscaDlInvio = cmbCF.SelectedValue

		' With the second intermediary option, the header takes column 7 of the checked rows
		' instead of the combo value. Every checked row with a non-empty column 7 overwrites the
		' previous choice, so the last such row wins. For example, with rows 2 and 5 checked and
		' both filled, row 5 supplies the code. If no checked row has column 7 filled, the combo
		' value stays.
		If optIntermediario2.Checked = True Then
			Dim i As Integer
			' This pre-scan moves the grid's current row exactly like the main loop below. Each
			' row is read through SelectedItems(0) after Row is set.
			For i = 0 To rptcListaModelli.RowCount - 1
				rptcListaModelli.Row = i
				rig = rptcListaModelli.SelectedItems(0).GetRow
				' Column 0 is the check box that marks a row for export. Column 1 holds the ID
				' used in every query, and column 7 holds an alternative tax code.
				If rig.Cells(0).Value = True Then
					If rig.Cells(7).Value <> "" Then
						CodiceFiscaDlInvio = rig.Cells(7).Value
					End If
				End If
			Next
		End If


		' The writer was opened with ASCII encoding, so any character outside 7-bit ASCII, such as
		' an accented letter in a name, reaches the file as "?". The A header is written once per
		' file before any company data. Every rollover writes a fresh one, built from the same
		' CodiceFiscaDlInvio.
		SistemaSpaziTXT.WriteLine(RecordAdiTesta(CodiceFiscaDlInvio))

		' NRecordScritto counts the lines of the current file, including this header. The rollover
		' test compares it with LimiteRecordXFile.
		NRecordScritto = NRecordScritto + 1
		' These totals are reset once per run, not once per file.
		totRecordB = 0
		totRecordC = 0
		totRecordD = 0
		totRecordE = 0

		' Main loop. Each checked row becomes one company block of B, C, D and E lines, in that
		' order. Unchecked rows are skipped without opening anything.
		For i As Integer = 0 To rptcListaModelli.RowCount - 1

			' Moving Row and then reading SelectedItems(0) is how each row is fetched. The code
			' relies on the selection following the current row.
			rptcListaModelli.Row = i
			rig = rptcListaModelli.SelectedItems(0).GetRow

			'Verifica che la riga sia selezionata
			If rig.Cells(0).Value = True Then
				'Recupero dell'ID invio dalla tabella principale
				rst.Open("SELECT * FROM AB_FRONTESPIZIO WHERE ID=" & Val(rig.Cells(1).Value & "") & "", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

				'generazione RECORD B AZIENDA SOGGETTO RIEPILOGATIVO
				If rst.EOF = False Then
					' Quotes in CodiceAna are doubled so the value stays a single SQL literal.
					' This company row supplies the transmitter tax code used in every prefix, and
					' most positional data of the B record. Val in the previous query reads the
					' leading number of column 1, giving 0 for text that does not start with
					' digits.
					rstAPPOGGIO.Open("SELECT * FROM AB_AZIENDE WHERE CodiceAna='" & Replace(rst.Fields("CodiceAna").Value & "", "'", "''") & "'", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

					' The count is raised as soon as the front-page row is found, before any line
					' of the company is written. A rollover trailer inside this block therefore
					' already counts the current company.
					totAziende = totAziende + 1
					'azzeramento variabili
					For ff = 1 To 54
						sCampiRecordA(ff) = ""
					Next

					'valorizzazione campi del record B
					sCampiRecordA(1) = "B" 'Tipo record fisso "B"
					' FormattaStringaCPosizionali receives the target width and a type code. The
					' widths requested across fields 1 to 59 add up to 1897, so with the closing
					' "A" the B line has the same length that C, D and E lines reach by padding.
					sCampiRecordA(2) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("CF").Value, 16, "AN") 'Codice Fiscale Soggetto Trasmittente
					' A B record always carries progressive 1. C and D lines number themselves
					' with their own per-company counters.
					sCampiRecordA(3) = FormattaStringaCPosizionali(1, 8, "NU") 'Progressivo Invio soggetto Riepilogativo

					'Spazio per la riservatezza dei dati
					sCampiRecordA(4) = Space(3)
					' Fields 4 to 6 are 3, 25 and 20 spaces in every record type. With the
					' 16-character field 7, the shared prefix is 1 + 16 + 8 + 3 + 25 + 20 + 16 =
					' 89 characters.
					sCampiRecordA(5) = Space(25)
					sCampiRecordA(6) = Space(20)

					' The same fixed literal fills this 16-position field in the B, C, D and E
					' prefixes alike.
					sCampiRecordA(7) = FormattaStringaCPosizionali("01234567890", 16, "AN") 'Codice Fiscale Intermediario

					' Indicators 8 to 10 get their defaults first. A TIPOINVIO other than "0", "1"
					' or "2" therefore still produces the 1-0-0 combination.
					sCampiRecordA(8) = "1"  'Indicatore AZIENDA
					sCampiRecordA(9) = "0" 'Indicatore DATI INTEGRATIVI
					sCampiRecordA(10) = "0" 'Indicatore SOSTITUTIVO


					' Exactly one of the three indicators ends up "1". "0" gives 1-0-0, "1" gives
					' 0-1-0 and "2" gives 0-0-1. Case "0" repeats the defaults.
					Select Case rst.Fields("TIPOINVIO").Value
						Case "0"					'Trasmissione di nuovi dati
							sCampiRecordA(8) = "1"  'Indicatore AZIENDA
							sCampiRecordA(9) = "0" 'Indicatore DATI INTEGRATIVI
							sCampiRecordA(10) = "0" 'Indicatore SOSTITUTIVO

						Case "1"      'Trasmissione di dati integrativi
							sCampiRecordA(8) = "0"  'Indicatore AZIENDA
							sCampiRecordA(9) = "1" 'Indicatore DATI INTEGRATIVI
							sCampiRecordA(10) = "0" 'Indicatore SOSTITUTIVO

						Case "2"						'Trasmissione di dati sostitutivi
							sCampiRecordA(8) = "0"  'Indicatore AZIENDA
							sCampiRecordA(9) = "0" 'Indicatore DATI INTEGRATIVI
							sCampiRecordA(10) = "1" 'Indicatore SOSTITUTIVO

					End Select


					' The protocol numbers take 17 and 6 numeric positions. They are written for
					' every sending type, not only for integrative or substitutive sends.
					sCampiRecordA(11) = FormattaStringaCPosizionali(rst.Fields("PROTOCOLLO_SOST_ANN").Value, 17, "NU") 'Protocollo invio telematico (ANNULLAMENTO E SOSTITUZIONE)
					sCampiRecordA(12) = FormattaStringaCPosizionali(rst.Fields("PROTOCOLLO").Value, 6, "NU")			  ''Protocollo invio telematico (SOSTITUZIONE)

					' Fields 13 to 26 default to "0". A substitutive send, where field 10 is "1",
					' keeps all of them, because the block below is skipped for it.
					For ff = 13 To 26
						sCampiRecordA(ff) = "0"
					Next

					' Only non-substitutive sends declare the data type and which modules are
					' present.
					If sCampiRecordA(10) <> "1" Then

						' TIPO_DATI "A" or "BL" sets field 13, and "D" or "SE" sets field 14. Any
						' other value leaves both at "0".
						Select Case rst.Fields("TIPO_DATI").Value
							Case "A", "BL"
								sCampiRecordA(13) = "1"
								sCampiRecordA(14) = "0"
							Case "D", "SE"
								sCampiRecordA(13) = "0"
								sCampiRecordA(14) = "1"
						End Select


						' Each module flag is a boolean on the front-page row. True sets its
						' position, from 15 to 25, to "1", and False keeps the "0". These flags
						' are written on their own and are not checked against whether the module
						' tables below actually hold rows.
						If rst.Fields("FA").Value = True Then
							sCampiRecordA(15) = "1" 'Presenza modello FA
						End If
						If rst.Fields("SA").Value = True Then
							sCampiRecordA(16) = "1" 'Presenza modello SA (corrispettivi)
						End If
						If rst.Fields("BL").Value = True Then
							sCampiRecordA(17) = "1" 'Presenza modello BL (acquisti da paesi black list)
						End If
						If rst.Fields("FE").Value = True Then
							sCampiRecordA(18) = "1" 'Presenza modello FE (Fatture Emesse)
						End If
						If rst.Fields("FR").Value = True Then
							sCampiRecordA(19) = "1" 'Presenza modello FR (fatture ricevute)
						End If
						If rst.Fields("NE").Value = True Then
							sCampiRecordA(20) = "1" 'Presenza modello NE (Note di variazione emesse)
						End If
						If rst.Fields("NR").Value = True Then
							sCampiRecordA(21) = "1" 'Presenza modello NR (Note di variazione ricevute)
						End If
						If rst.Fields("DF").Value = True Then
							sCampiRecordA(22) = "1" 'Presenza modello DF
						End If
						If rst.Fields("FN").Value = True Then
							sCampiRecordA(23) = "1" 'Presenza modello FN
						End If
						If rst.Fields("SE").Value = True Then
							sCampiRecordA(24) = "1" 'Presenza modello SE
						End If
						If rst.Fields("TU").Value = True Then
							sCampiRecordA(25) = "1" 'Presenza modello TU
						End If

						' Inside this branch field 10 is never "1", so field 26 is always set to
						' "1" here. A substitutive send keeps the "0" given to field 26 by the
						' defaults.
						If sCampiRecordA(10) = "1" Then
							'è collegato alla sostituzione dei dati
							sCampiRecordA(26) = "0"
						Else
							sCampiRecordA(26) = "1"
						End If

					End If

					' Company VAT number, activity code, phone, fax and e-mail take fixed widths
					' of 11, 6, 12, 12 and 50 positions. Padding or truncation to those widths is
					' left to the formatter.
					sCampiRecordA(27) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("PARTITAIVA").Value, 11, "PI") 'Partita Iva soggetto Riepilogativo
					sCampiRecordA(28) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("CODATTIVITA").Value, 6, "AN") 'Codice Attività
					sCampiRecordA(29) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("TELEFONO").Value, 12, "AN") 'Numero di telefono soggetto riepilogativo
					sCampiRecordA(30) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("FAX").Value, 12, "AN") 'Numero di fax
					sCampiRecordA(31) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("EMAIL").Value, 50, "AN") 'Indirizzo di posta elettronica

					' PERSONA decides which identity block is filled. A natural person gets
					' surname, name, sex, birth date and birth place, with a blank 60-position
					' company name. A company gets blanks in those positions, "00000000" as the
					' birth date, and its name in field 38. Both paths produce widths 24, 20, 1,
					' 8, 40, 2 and 60, so the line length does not change.
					If rstAPPOGGIO.Fields("PERSONA").Value = True Then 'Se è una persona fisica riempie i dati successivi
						sCampiRecordA(32) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("COGNOME").Value, 24, "AN") 'Cognome
						sCampiRecordA(33) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("NOME").Value, 20, "AN") 'Nome
						' Sex takes a single position, and dates use the "DT" type with 8
						' positions.
						sCampiRecordA(34) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("SESSO").Value, 1, "AN") 'SESSO
						sCampiRecordA(35) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("DATANASCITA").Value, 8, "DT") 'Data di nascita
						sCampiRecordA(36) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("COMUNENASCITA").Value, 40, "AN") 'Comune di nascita
						sCampiRecordA(37) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("PROVINCIANASCITA").Value, 2, "PN") 'Provincia di nascita
						sCampiRecordA(38) = Space(60) 'Spazio riservato alla Ragione Sociale

					Else 'Se è una società fissa il campo ragione sociale e "svuota" gli altri campi 

						sCampiRecordA(32) = Space(24) 'Cognome
						sCampiRecordA(33) = Space(20) 'Nome
						sCampiRecordA(34) = Space(1) 'SESSO
						sCampiRecordA(35) = "00000000" 'Data di nascita
						sCampiRecordA(36) = Space(40) 'Comune di nascita
						sCampiRecordA(37) = Space(2) 'Provincia di nascita
						sCampiRecordA(38) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("RS").Value, 60, "AN") 'Spazio riservato alla Ragione Sociale
					End If

					' Year and month come from the front-page row and are formatted as
					' alphanumeric, in 4 and 2 positions.
					sCampiRecordA(39) = FormattaStringaCPosizionali(rst.Fields("ANNO").Value, 4, "AN") 'Anno
					sCampiRecordA(40) = FormattaStringaCPosizionali(rst.Fields("MESE").Value, 2, "AN") 'Mese
					' Fields 41 to 51 describe the signatory. They are taken from the DD-prefixed
					' company columns and written whether or not the company is a person.
					sCampiRecordA(41) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("DDCodiceFiscale").Value, 16, "CF") 'Codice fiscale firmatario

					' The office code is numeric in 2 positions. Start and end dates of the office
					' follow as 8-position dates.
					sCampiRecordA(42) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("DDCodiceCarica").Value, 2, "NU") 'Codice carica
					sCampiRecordA(43) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("DDDataInizio").Value, 8, "DT") 'Data inizio carica
					sCampiRecordA(44) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("DDDataFine").Value, 8, "DT") 'Data fine carica
					sCampiRecordA(45) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("DDCOGNOME").Value, 24, "AN") 'Cognome
					sCampiRecordA(46) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("DDNOME").Value, 20, "AN") 'Nome
					sCampiRecordA(47) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("DDSesso").Value, 1, "AN") 'Sesso
					sCampiRecordA(48) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("DDDATANASCITA").Value, 8, "DT") 'Data di nascita
					sCampiRecordA(49) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("DDCOMUNENASCITA").Value, 40, "AN") 'Comune di nascita
					sCampiRecordA(50) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("DDPROVINCIANASCITA").Value, 2, "PN") 'Provincia di nascita
					sCampiRecordA(51) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("DDRS").Value, 60, "AN") 'Spazio riservato alla Ragione Sociale del firmatario

					' INTERMEDIARIOCF is padded to 16 positions here, before the test below. That
					' is why the test trims it to find out whether anything besides padding is
					' present.
					sCampiRecordA(52) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("INTERMEDIARIOCF").Value, 16, "AN") 'Codice Fiscale Intermediario
					sCampiRecordA(53) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("INTERMEDIARIONCAF").Value, 5, "NU") 'Numero CAF intermediario

					' With an intermediary tax code present, the one-digit commitment type comes
					' from TIPO_IMPEGNO. Without one, field 54 is "0".
					If Trim(sCampiRecordA(52)) <> "" Then 'Valorizza il campo (1=Soggetto diverso dall'intermediairo, 2=coincidente con l'int)
						sCampiRecordA(54) = FormattaStringaCPosizionali(rst.Fields("TIPO_IMPEGNO").Value, 1, "NU") 'Indicatore impegno a trasmissione telematica
					Else
						sCampiRecordA(54) = "0"
					End If

					sCampiRecordA(55) = Space(1) 'impegno alla presentazione e conservazione..
					' The commitment date is written in both cases, even when field 54 is "0".
					sCampiRecordA(56) = FormattaStringaCPosizionali(rst.Fields("DATAIMPEGNO").Value, 8, "DT") 'Data dell'impegno dell'intermediario alla trasmissione
					' The 1258-space filler brings the positional widths up to 1897. Changing any
					' width above must be matched by the same change here, or the B line no longer
					' lines up with the other records.
					sCampiRecordA(57) = Space(1258) 'Filler

					sCampiRecordA(58) = Space(20) 'Codice fiscale del responsabile dell'elaborazione
					sCampiRecordA(59) = Space(18) 'Documentazione rilasciata
					' The closing "A" ends every record type this method builds. The C, D and E
					' lines put it in index 9 instead of 60.
					sCampiRecordA(60) = "A"

					sTempRecord = ""
					' Joining indexes 1 to 60 in order gives the column order of the B line. Index
					' 0 is left out.
					For ff = 1 To 60
						sTempRecord = sTempRecord & sCampiRecordA(ff)
					Next
					SistemaSpaziTXT.WriteLine(sTempRecord)

					' The B line counts toward the per-file limit like any other line.
					NRecordScritto = NRecordScritto + 1

					' Rollover. Once the current file holds LimiteRecordXFile lines and more than
					' one file was planned, a Z trailer with the running totals closes the file,
					' ProgrInvio advances, and the next file starts with its own A header. With
					' TotInvii at 1 the limit is ignored and everything goes into one file. The
					' same block follows each module line below. The E line has none.
					If NRecordScritto >= LimiteRecordXFile And TotInvii > 1 Then
						'Scrittura di un record di CODA e chiusura del file
						SistemaSpaziTXT.WriteLine(RecordZdiCoda(totAziende, totRecordB, totRecordC, totRecordD))
						' ProgrInvio is advanced before the new name is composed, so the name
						' carries the next file's number. With three files planned, for example,
						' the name moves from "_1_3" to "_2_3".
						ProgrInvio = ProgrInvio + 1
						FileClose(1)
						' Closing the writer flushes the trailer to disk before the next name is
						' built. It also releases the file handle.
						SistemaSpaziTXT.Close()

						'Costruzione del nome file
						sNomeCompletoFile = sPercorsoFile & "\POLIV2017_" & FormattaDataFile(FormatDateTime(Now, DateFormat.ShortDate)) & "_" & ProgrInvio & "_" & TotInvii

						'Controllo preliminare sul file esportato
						If File.Exists(sNomeCompletoFile) = True Then
							' Refusing to overwrite at this point goes through ChiudiInvio. It
							' closes the writer, which is still on the previous file, and the
							' three recordsets, and it restores the form. Files already finished
							' stay on disk.
							If MsgBox("File già esistente. Sovrascrivo?", vbQuestion Or vbYesNo Or vbDefaultButton2) = vbYes Then
								File.Delete(sNomeCompletoFile)
							Else
								ChiudiInvio(SistemaSpaziTXT, rst, rstAPPOGGIO, rstAPPOGGIO2)
								Exit Sub
							End If
						End If

						'Creazione del file di testo
						SistemaSpaziTXT = My.Computer.FileSystem.OpenTextFileWriter(sNomeCompletoFile, False, System.Text.ASCIIEncoding.ASCII)

						' Zeroing the counter and then counting the new header keeps
						' NRecordScritto per file. The trailer just written to the old file is not
						' counted anywhere.
						NRecordScritto = 0

						'scrittura record di testa filetizzato
						SistemaSpaziTXT.WriteLine(RecordAdiTesta(CodiceFiscaDlInvio))
						NRecordScritto = NRecordScritto + 1
					End If


					'Quadro FA
					Dim ProgrRecordC As Long
					Dim i1 As Long
					Dim y1 As Integer
					' ProgrRecordC restarts at 1 for each company and keeps counting across FA, SA
					' and BL lines. A company with two FA lines therefore starts SA at number 3.
					ProgrRecordC = 1
					i1 = 0

					' Module rows are read in PROGRESSIVO order for the grid row's ID. The
					' recordset is read-only because nothing is written back to the module tables.
					rstAPPOGGIO2.Open("SELECT * FROM FA WHERE ID=" & Val(rig.Cells(1).Value & "") & " ORDER BY PROGRESSIVO", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

					' Each pass writes one C line, and the For below consumes up to three rows.
					' Seven FA rows give lines holding 3, 3 and 1 rows. The loop ends once the For
					' has advanced the recordset to EOF.
					Do While rstAPPOGGIO2.EOF <> True

						' i1 is both the slot number and the digit inside each field code. The
						' first field of slot 2 is coded "FA002001".
						For i1 = 1 To 3

							' The seven-field prefix is built only in the first slot. sTempRecord
							' therefore restarts once per line, and later slots append to it.
							If i1 = 1 Then
								sTempRecord = ""
								For ff = 1 To 7
									sCampiRecordA(ff) = ""
								Next

								' "C" marks the FA, SA and BL lines. The FE to TU modules use "D"
								' instead.
								sCampiRecordA(1) = "C"
								sCampiRecordA(2) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("CF").Value, 16, "AN") 'Codice Fiscale Soggetto Trasmittente
								' The prefix carries ProgrRecordC, not the fixed 1 of the B
								' record, so the C lines of a company are numbered 1, 2, 3 and so
								' on.
								sCampiRecordA(3) = FormattaStringaCPosizionali(ProgrRecordC, 8, "NU") 'Progressivo Invio soggetto Riepilogativo
								sCampiRecordA(4) = Space(3)
								sCampiRecordA(5) = Space(25)
								sCampiRecordA(6) = Space(20)
								sCampiRecordA(7) = FormattaStringaCPosizionali("01234567890", 16, "AN") 'Codice Fiscale Intermediario
								For ff = 1 To 7
									sTempRecord = sTempRecord & sCampiRecordA(ff)
								Next
							End If

							' Clearing the 16 FA fields before each slot makes an absent value, or
							' an exhausted recordset, add nothing instead of repeating the
							' previous slot's data.
							For ff = 1 To 16
								sCampiRecordB(ff) = ""
							Next

							' When rows run out mid-line, the remaining slots stay empty. The line
							' is just shorter before padding, and no placeholder is written.
							If rstAPPOGGIO2.EOF <> True Then
								' Non-positional fields are written only when they hold a value;
								' empty text and zero amounts are omitted entirely. Each present
								' field is an 8-character code (two letters of module, three
								' digits of slot, three of field) followed by the value formatted
								' by FormattaStringaCNonPosizionali for its type code.
								If rstAPPOGGIO2.Fields("PIVA").Value <> "" Then
									sCampiRecordB(1) = "FA00" & i1 & "001" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("PIVA").Value, "AN") 'Partita IVA cessionario
								End If
								If rstAPPOGGIO2.Fields("CF").Value <> "" Then
									sCampiRecordB(2) = "FA00" & i1 & "002" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("CF").Value, "CF") 'Codice Fiscale cessionario
								End If

								If rstAPPOGGIO2.Fields("DOC_RIEPILOGATIVO").Value <> "" Then
									sCampiRecordB(3) = "FA00" & i1 & "003" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DOC_RIEPILOGATIVO").Value, "CB") 'Indicatore documenti riepilogativi
								End If
								' Counts and amounts are tested against 0 rather than against an
								' empty string. They use the "NP" type when written.
								If rstAPPOGGIO2.Fields("N_ATTIVE").Value <> 0 Then
									sCampiRecordB(4) = "FA00" & i1 & "004" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("N_ATTIVE").Value, "NP") 'Numero fatture emesse
								End If
								If rstAPPOGGIO2.Fields("N_PASSIVE").Value <> 0 Then
									sCampiRecordB(5) = "FA00" & i1 & "005" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("N_PASSIVE").Value, "NP") 'Numero fatture ricevute
								End If
								If rstAPPOGGIO2.Fields("NOLEGGIO_LEASING").Value <> "" Then
									sCampiRecordB(6) = "FA00" & i1 & "006" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("NOLEGGIO_LEASING").Value, "AN")
								End If
								If rstAPPOGGIO2.Fields("ATTIVE_IMPONIBILE").Value <> 0 Then
									sCampiRecordB(7) = "FA00" & i1 & "007" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("ATTIVE_IMPONIBILE").Value, "NP") 'Fatture emesse - Imponibile
								End If

								If rstAPPOGGIO2.Fields("ATTIVE_IMPOSTA").Value <> 0 Then
									sCampiRecordB(8) = "FA00" & i1 & "008" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("ATTIVE_IMPOSTA").Value, "NP") 'Fatture emesse - IVA
								End If
								If rstAPPOGGIO2.Fields("ATTIVE_IVA_NO_ESPOSTA").Value <> 0 Then
									sCampiRecordB(9) = "FA00" & i1 & "009" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("ATTIVE_IVA_NO_ESPOSTA").Value, "NP") 'Fatture emesse - IVA non esposta
								End If
								If rstAPPOGGIO2.Fields("ATTIVE_NC").Value <> 0 Then
									sCampiRecordB(10) = "FA00" & i1 & "010" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("ATTIVE_NC").Value, "NP") 'Note di variazione emesse - Imponibile
								End If

								If rstAPPOGGIO2.Fields("ATTIVE_IMPOSTA_NC").Value <> 0 Then
									sCampiRecordB(11) = "FA00" & i1 & "011" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("ATTIVE_IMPOSTA_NC").Value, "NP") 'Note di variazione emesse - IVA
								End If
								If rstAPPOGGIO2.Fields("PASSIVE_IMPONIBILE").Value <> 0 Then
									sCampiRecordB(12) = "FA00" & i1 & "012" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("PASSIVE_IMPONIBILE").Value, "NP") 'Fatture ricevute - Imponibile
								End If
								If rstAPPOGGIO2.Fields("PASSIVE_IMPOSTA").Value <> 0 Then
									sCampiRecordB(13) = "FA00" & i1 & "013" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("PASSIVE_IMPOSTA").Value, "NP") 'Fatture ricevute - IVA
								End If
								If rstAPPOGGIO2.Fields("PASSIVE_IVA_NO_ESPOSTA").Value <> 0 Then
									sCampiRecordB(14) = "FA00" & i1 & "014" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("PASSIVE_IVA_NO_ESPOSTA").Value, "NP") 'Fatture ricevute - IVA non esposta
								End If
								If rstAPPOGGIO2.Fields("PASSIVE_NC").Value <> 0 Then
									sCampiRecordB(15) = "FA00" & i1 & "015" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("PASSIVE_NC").Value, "NP") 'Note di variazione ricevute - Imponibile
								End If

								If rstAPPOGGIO2.Fields("PASSIVE_IMPOSTA_NC").Value <> 0 Then
									sCampiRecordB(16) = "FA00" & i1 & "016" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("PASSIVE_IMPOSTA_NC").Value, "NP") 'Note di variazione ricevute - IVA
								End If
								' MoveNext happens only inside a slot that consumed a row, so each
								' row lands in exactly one slot.
								rstAPPOGGIO2.MoveNext()

							End If

							' Slot fields are appended in field-number order, and empty strings
							' add nothing to the line.
							For ff = 1 To 16
								sTempRecord = sTempRecord & sCampiRecordB(ff)
							Next

						Next

						' Padding brings every C, D and E line to 1897 characters before the final
						' "A". For example, a line whose content is 400 characters gets 1497
						' spaces. If the content ever exceeded 1897 characters, Space would
						' receive a negative length and raise an error, which goes to the error
						' handler.
						sCampiRecordA(8) = Space(1897 - Len(sTempRecord))
						sCampiRecordA(9) = "A"
						For ff = 8 To 9
							sTempRecord = sTempRecord & sCampiRecordA(ff)
						Next
						SistemaSpaziTXT.WriteLine(sTempRecord)
						' The line is counted before the rollover test, so the test sees the file
						' including this line.
						NRecordScritto = NRecordScritto + 1

						' ProgrRecordC and totRecordB move once per C line, not once per FA row.
						ProgrRecordC = ProgrRecordC + 1
						totRecordB = totRecordB + 1

						' This is the same rollover as after the B line. Its trailer now counts
						' this C line in totRecordB.
						If NRecordScritto >= LimiteRecordXFile And TotInvii > 1 Then
							'Scrittura di un record di CODA e chiusura del file
							SistemaSpaziTXT.WriteLine(RecordZdiCoda(totAziende, totRecordB, totRecordC, totRecordD))
							ProgrInvio = ProgrInvio + 1
							FileClose(1)
							SistemaSpaziTXT.Close()

							'Costruzione del nome file
							sNomeCompletoFile = sPercorsoFile & "\POLIV2017_" & FormattaDataFile(FormatDateTime(Now, DateFormat.ShortDate)) & "_" & ProgrInvio & "_" & TotInvii

							'Controllo preliminare sul file esportato
							If File.Exists(sNomeCompletoFile) = True Then
								If MsgBox("File già esistente. Sovrascrivo?", vbQuestion Or vbYesNo Or vbDefaultButton2) = vbYes Then
									File.Delete(sNomeCompletoFile)
								Else
									Exit Sub
								End If
							End If

							'Creazione del file di testo
							SistemaSpaziTXT = My.Computer.FileSystem.OpenTextFileWriter(sNomeCompletoFile, False, System.Text.ASCIIEncoding.ASCII)

							' The counter restarts for the new file and then counts the header
							' written next.
							NRecordScritto = 0

							'scrittura record di testa filetizzato
							SistemaSpaziTXT.WriteLine(RecordAdiTesta(CodiceFiscaDlInvio))
							NRecordScritto = NRecordScritto + 1
						End If

					Loop
					' Closing before the next Open is required because rstAPPOGGIO2 is reused for
					' every module table.
					rstAPPOGGIO2.Close()

					'Quadro SA
					rstAPPOGGIO2.Open("SELECT * FROM SA WHERE ID=" & Val(rig.Cells(1).Value & "") & " ORDER BY PROGRESSIVO", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
					' SA lines hold up to ten rows each, with four fields per slot. Their
					' numbering continues from ProgrRecordC where FA stopped.
					Do While rstAPPOGGIO2.EOF <> True

						For i1 = 1 To 10

							If i1 = 1 Then
								sTempRecord = ""
								For ff = 1 To 7
									sCampiRecordA(ff) = ""
								Next

								sCampiRecordA(1) = "C"
								sCampiRecordA(2) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("CF").Value, 16, "AN") 'Codice Fiscale Soggetto Trasmittente
								' The same C prefix as FA is used, with the running ProgrRecordC
								' as progressive.
								sCampiRecordA(3) = FormattaStringaCPosizionali(ProgrRecordC, 8, "NU") 'Progressivo Invio soggetto Riepilogativo
								sCampiRecordA(4) = Space(3)
								sCampiRecordA(5) = Space(25)
								sCampiRecordA(6) = Space(20)
								sCampiRecordA(7) = FormattaStringaCPosizionali("01234567890", 16, "AN") 'Codice Fiscale Intermediario
								For ff = 1 To 7
									sTempRecord = sTempRecord & sCampiRecordA(ff)
								Next
							End If

							' Only four fields are cleared and joined per SA slot, so the higher
							' indexes of sCampiRecordB are ignored here.
							For ff = 1 To 4
								sCampiRecordB(ff) = ""
							Next
							Dim testo1 As String

							testo1 = "SA00"

							' Slots 1 to 9 use "SA00" and slot 10 uses "SA0", so both give five
							' characters before the field number. "SA00" & 9 gives "SA009", and
							' "SA0" & 10 gives "SA010".
							If i1 > 9 Then
								testo1 = "SA0"
							End If


							If rstAPPOGGIO2.EOF <> True Then

								' CF, N_OPERAZIONI, IMPORTO and NOLEGGIO_LEASING map to fields 001
								' to 004 of the slot. Each is omitted when it is empty or zero.
								If rstAPPOGGIO2.Fields("CF").Value <> "" Then
									sCampiRecordB(1) = testo1 & i1 & "001" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("CF").Value, "CF")
								End If
								If rstAPPOGGIO2.Fields("N_OPERAZIONI").Value <> 0 Then
									sCampiRecordB(2) = testo1 & i1 & "002" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("N_OPERAZIONI").Value, "NP")
								End If
								If rstAPPOGGIO2.Fields("IMPORTO").Value <> 0 Then
									sCampiRecordB(3) = testo1 & i1 & "003" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("IMPORTO").Value, "NP")
								End If
								If rstAPPOGGIO2.Fields("NOLEGGIO_LEASING").Value <> "" Then
									sCampiRecordB(4) = testo1 & i1 & "004" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("NOLEGGIO_LEASING").Value, "AN")
								End If


								rstAPPOGGIO2.MoveNext()

							End If

							For ff = 1 To 4
								sTempRecord = sTempRecord & sCampiRecordB(ff)
							Next

						Next

						' The SA line is padded to 1897 characters exactly as FA is.
						sCampiRecordA(8) = Space(1897 - Len(sTempRecord))
						sCampiRecordA(9) = "A"
						For ff = 8 To 9
							sTempRecord = sTempRecord & sCampiRecordA(ff)
						Next
						SistemaSpaziTXT.WriteLine(sTempRecord)
						NRecordScritto = NRecordScritto + 1


						' The C counters keep increasing across modules. SA lines continue the FA
						' numbering and add to totRecordB.
						ProgrRecordC = ProgrRecordC + 1
						totRecordB = totRecordB + 1


						' The file limit is checked after each SA line, with the same effects as
						' after FA lines.
						If NRecordScritto >= LimiteRecordXFile And TotInvii > 1 Then
							'Scrittura di un record di CODA e chiusura del file
							SistemaSpaziTXT.WriteLine(RecordZdiCoda(totAziende, totRecordB, totRecordC, totRecordD))
							ProgrInvio = ProgrInvio + 1
							FileClose(1)
							SistemaSpaziTXT.Close()

							'Costruzione del nome file
							sNomeCompletoFile = sPercorsoFile & "\POLIV2017_" & FormattaDataFile(FormatDateTime(Now, DateFormat.ShortDate)) & "_" & ProgrInvio & "_" & TotInvii

							'Controllo preliminare sul file esportato
							If File.Exists(sNomeCompletoFile) = True Then
								If MsgBox("File già esistente. Sovrascrivo?", vbQuestion Or vbYesNo Or vbDefaultButton2) = vbYes Then
									File.Delete(sNomeCompletoFile)
								Else
									Exit Sub
								End If
							End If

							'Creazione del file di testo
							SistemaSpaziTXT = My.Computer.FileSystem.OpenTextFileWriter(sNomeCompletoFile, False, System.Text.ASCIIEncoding.ASCII)

							NRecordScritto = 0

							'scrittura record di testa filetizzato
							SistemaSpaziTXT.WriteLine(RecordAdiTesta(CodiceFiscaDlInvio))
							NRecordScritto = NRecordScritto + 1
						End If

					Loop
					' The SA recordset is closed here so the same object can be reopened on BL.
					rstAPPOGGIO2.Close()


					'Quadro BL
					rstAPPOGGIO2.Open("SELECT * FROM BL WHERE ID=" & Val(rig.Cells(1).Value & "") & " ORDER BY PROGRESSIVO", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
					' BL writes one row per C line. Each pass reads exactly one row and advances
					' with MoveNext only at the end of the pass, after the rollover check.
					Do While rstAPPOGGIO2.EOF <> True

						sTempRecord = ""

						For ff = 1 To 7
							sCampiRecordA(ff) = ""
						Next

						sCampiRecordA(1) = "C"
						sCampiRecordA(2) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("CF").Value, 16, "AN") 'Codice Fiscale Soggetto Trasmittente
						' The prefix is rebuilt on every pass because each BL row starts its own
						' line numbered by ProgrRecordC.
						sCampiRecordA(3) = FormattaStringaCPosizionali(ProgrRecordC, 8, "NU") 'Progressivo Invio soggetto Riepilogativo
						sCampiRecordA(4) = Space(3)
						sCampiRecordA(5) = Space(25)
						sCampiRecordA(6) = Space(20)
						sCampiRecordA(7) = FormattaStringaCPosizionali("01234567890", 16, "AN") 'Codice Fiscale Intermediario

						For ff = 1 To 7
							sTempRecord = sTempRecord & sCampiRecordA(ff)
						Next
						' BL uses 25 fields whose codes are grouped in blocks BL001 to BL008. The
						' three digits after "BL" are the block number, not a row slot.
						For ff = 1 To 25
							sCampiRecordB(ff) = ""
						Next

						Dim sTesto3 As String

						' Text longer than 16 characters is split. The first 16 characters go
						' under the field code. Each run of 15 characters starting at positions
						' 17, 32, 47 and so on up to 137 becomes another copy of the same code,
						' followed by "+" and the chunk. A 40-character surname gives chunks 1-16,
						' "+"17-31 and "+"32-40. Characters past position 151 are not written,
						' because no chunk starts after 137.
						If rstAPPOGGIO2.Fields("COGNOME").Value <> "" Then
							If Len(rstAPPOGGIO2.Fields("COGNOME").Value) > 16 Then

								' y1 visits every character, but only position 1 and the listed
								' chunk starts add text. The last chunk can be shorter than 15
								' characters.
								For y1 = 1 To Len(rstAPPOGGIO2.Fields("COGNOME").Value)
									If y1 = 1 Then
										sCampiRecordB(1) = "BL001001" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("COGNOME").Value, y1, 16), "AN")
									End If
									If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
										sCampiRecordB(1) = sCampiRecordB(1) & "BL001001" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("COGNOME").Value, y1, 15), "AN")
									End If

								Next


							Else
								' Text of 16 characters or fewer is written whole, under a single
								' code.
								sCampiRecordB(1) = "BL001001" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("COGNOME").Value, "AN")
							End If


						End If

						' NOME follows the same 16-then-15 splitting, under code BL001002.
						If rstAPPOGGIO2.Fields("NOME").Value <> "" Then
							If Len(rstAPPOGGIO2.Fields("NOME").Value) > 16 Then

								For y1 = 1 To Len(rstAPPOGGIO2.Fields("NOME").Value)
									If y1 = 1 Then
										sCampiRecordB(2) = "BL001002" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("NOME").Value, y1, 16), "AN")
									End If
									If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
										sCampiRecordB(2) = sCampiRecordB(2) & "BL001002" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("NOME").Value, y1, 15), "AN")
									End If

								Next


							Else
								sCampiRecordB(2) = "BL001002" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("NOME").Value, "AN")
							End If
						End If

						' Birth date, province and the foreign state codes are written whole,
						' without splitting, using their "DT", "PN" and "NU" types.
						If rstAPPOGGIO2.Fields("DATA_NASCITA").Value <> "" Then
							sCampiRecordB(3) = "BL001003" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DATA_NASCITA").Value, "DT")
						End If
						If rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value <> "" Then
							If Len(rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value) > 16 Then

								For y1 = 1 To Len(rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value)
									If y1 = 1 Then
										sCampiRecordB(4) = "BL001004" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value, y1, 16), "AN")
									End If
									If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
										sCampiRecordB(4) = sCampiRecordB(4) & "BL001004" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value, y1, 15), "AN")
									End If

								Next


							Else
								sCampiRecordB(4) = "BL001004" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value, "AN")
							End If

						End If

						If rstAPPOGGIO2.Fields("PROVINCIA_NASCITA").Value <> "" Then
							sCampiRecordB(5) = "BL001005" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("PROVINCIA_NASCITA").Value, "PN")
						End If
						If rstAPPOGGIO2.Fields("STATO_ESTERO_DOMICILIO").Value <> "" Then
							sCampiRecordB(6) = "BL001006" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("STATO_ESTERO_DOMICILIO").Value, "NU")
						End If

						' DENOMINAZIONE, CITTA_SEDE_LEGALE and INDIRIZZO_SEDE_LEGALE repeat the
						' same splitting under codes 007, 008 and 010.
						If rstAPPOGGIO2.Fields("DENOMINAZIONE").Value <> "" Then
							If Len(rstAPPOGGIO2.Fields("DENOMINAZIONE").Value) > 16 Then

								For y1 = 1 To Len(rstAPPOGGIO2.Fields("DENOMINAZIONE").Value)
									If y1 = 1 Then
										sCampiRecordB(7) = "BL001007" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("DENOMINAZIONE").Value, y1, 16), "AN")
									End If
									If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
										sCampiRecordB(7) = sCampiRecordB(7) & "BL001007" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("DENOMINAZIONE").Value, y1, 15), "AN")
									End If

								Next


							Else
								sCampiRecordB(7) = "BL001007" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DENOMINAZIONE").Value, "AN")
							End If
						End If

						If rstAPPOGGIO2.Fields("CITTA_SEDE_LEGALE").Value <> "" Then
							If Len(rstAPPOGGIO2.Fields("CITTA_SEDE_LEGALE").Value) > 16 Then

								For y1 = 1 To Len(rstAPPOGGIO2.Fields("CITTA_SEDE_LEGALE").Value)
									If y1 = 1 Then
										sCampiRecordB(8) = "BL001008" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("CITTA_SEDE_LEGALE").Value, y1, 16), "AN")
									End If
									If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
										sCampiRecordB(8) = sCampiRecordB(8) & "BL001008" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("CITTA_SEDE_LEGALE").Value, y1, 15), "AN")
									End If

								Next


							Else
								sCampiRecordB(8) = "BL001008" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("CITTA_SEDE_LEGALE").Value, "AN")
							End If
						End If

						If rstAPPOGGIO2.Fields("STATO_ESTERO_SEDE_LEGALE").Value <> "" Then
							sCampiRecordB(9) = "BL001009" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("STATO_ESTERO_SEDE_LEGALE").Value, "NU")
						End If
						If rstAPPOGGIO2.Fields("INDIRIZZO_SEDE_LEGALE").Value <> "" Then
							If Len(rstAPPOGGIO2.Fields("INDIRIZZO_SEDE_LEGALE").Value) > 16 Then

								For y1 = 1 To Len(rstAPPOGGIO2.Fields("INDIRIZZO_SEDE_LEGALE").Value)
									If y1 = 1 Then
										sCampiRecordB(10) = "BL001010" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("INDIRIZZO_SEDE_LEGALE").Value, y1, 16), "AN")
									End If
									If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
										sCampiRecordB(10) = sCampiRecordB(10) & "BL001010" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("INDIRIZZO_SEDE_LEGALE").Value, y1, 15), "AN")
									End If

								Next


							Else
								sCampiRecordB(10) = "BL001010" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("INDIRIZZO_SEDE_LEGALE").Value, "AN")
							End If
						End If

						' Block BL002 holds the VAT code and three flag fields. The flags are
						' formatted with the "CB" type.
						If rstAPPOGGIO2.Fields("CODICE_IVA").Value <> "" Then
							sCampiRecordB(11) = "BL002001" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("CODICE_IVA").Value, "AN")
						End If

						If rstAPPOGGIO2.Fields("OP_BL").Value <> "" Then
							sCampiRecordB(12) = "BL002002" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("OP_BL").Value, "CB") ' Indicatore operazioni imponibili
						End If
						If rstAPPOGGIO2.Fields("OP_NO_RESIDENTI").Value <> "" Then
							sCampiRecordB(13) = "BL002003" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("OP_NO_RESIDENTI").Value, "CB") ' Indicatore operazioni rese a soggetti non residenti
						End If
						If rstAPPOGGIO2.Fields("ACQ_SERVIZI_NO_RESIDENTI").Value <> "" Then
							sCampiRecordB(14) = "BL002004" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("ACQ_SERVIZI_NO_RESIDENTI").Value, "CB") ' Indicatore servizi acquistati da soggetti non residenti
						End If

						' Blocks BL003 to BL008 hold amounts, each written only when it is
						' non-zero. A row with only passive amounts therefore produces codes from
						' BL006 onward and none from BL003 to BL005.
						If rstAPPOGGIO2.Fields("A_IMPONIBILE").Value <> 0 Then
							sCampiRecordB(15) = "BL003001" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("A_IMPONIBILE").Value, "NP") 'Corrispettivi dovuti - Imponibile
						End If
						If rstAPPOGGIO2.Fields("A_IMPOSTA").Value <> 0 Then
							sCampiRecordB(16) = "BL003002" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("A_IMPOSTA").Value, "NP") 'Corrispettivi dovuti - IVA
						End If
						If rstAPPOGGIO2.Fields("A_IMPORTO_BENI").Value <> 0 Then
							sCampiRecordB(17) = "BL004001" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("A_IMPORTO_BENI").Value, "NP") 'Corrispettivi pagati dovuti - imponibile operazioni con beni
						End If
						If rstAPPOGGIO2.Fields("A_IMPORTO_SERVIZI").Value <> 0 Then
							sCampiRecordB(18) = "BL004002" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("A_IMPORTO_SERVIZI").Value, "NP") 'Corrispettivi pagati dovuti - imponibile operazioni con servizi
						End If
						If rstAPPOGGIO2.Fields("A_NC_IMPONIBILE").Value <> 0 Then
							sCampiRecordB(19) = "BL005001" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("A_NC_IMPONIBILE").Value, "NP") 'Note di variazione delle operazioni attive rilevanti ai fini dell'imposta - Imponibile
						End If
						If rstAPPOGGIO2.Fields("A_NC_IMPOSTA").Value <> 0 Then
							sCampiRecordB(20) = "BL005002" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("A_NC_IMPOSTA").Value, "NP") 'Note di variazione delle operazioni attive rilevanti ai fini dell'imposta - IVA
						End If

						If rstAPPOGGIO2.Fields("P_IMPONIBILE").Value <> 0 Then
							sCampiRecordB(21) = "BL006001" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("P_IMPONIBILE").Value, "NP") ' Operazioni Passive - Imponibile
						End If
						If rstAPPOGGIO2.Fields("P_IMPOSTA").Value <> 0 Then
							sCampiRecordB(22) = "BL006002" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("P_IMPOSTA").Value, "NP") 'Operazioni Passive - iva
						End If
						If rstAPPOGGIO2.Fields("P_IMPORTO_NO_IVA").Value <> 0 Then
							sCampiRecordB(23) = "BL007001" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("P_IMPORTO_NO_IVA").Value, "NP") 'Corrispettivi annotati senza addebito di IVA - imponibile
						End If
						If rstAPPOGGIO2.Fields("P_NC_IMPONIBILE").Value <> 0 Then
							sCampiRecordB(24) = "BL008001" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("P_NC_IMPONIBILE").Value, "NP") 'Note di variazione Passive - Imponibile
						End If
						If rstAPPOGGIO2.Fields("P_NC_IMPOSTA").Value <> 0 Then
							sCampiRecordB(25) = "BL008002" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("P_NC_IMPOSTA").Value, "NP") 'Note di variazione Passive - IVA
						End If

						For ff = 1 To 25
							sTempRecord = sTempRecord & sCampiRecordB(ff)
						Next
						' All 25 fields of one row must fit in the 1897 characters together with
						' the 89-character prefix, or Space fails on a negative length.
						sCampiRecordA(8) = Space(1897 - Len(sTempRecord))
						sCampiRecordA(9) = "A"
						For ff = 8 To 9
							sTempRecord = sTempRecord & sCampiRecordA(ff)
						Next
						SistemaSpaziTXT.WriteLine(sTempRecord)
						NRecordScritto = NRecordScritto + 1


						ProgrRecordC = ProgrRecordC + 1
						' One BL row makes one C line, so ProgrRecordC and totRecordB advance once
						' per row here.
						totRecordB = totRecordB + 1

						' MoveNext comes after this check, so a rollover here does not change
						' which row is read next.
						If NRecordScritto >= LimiteRecordXFile And TotInvii > 1 Then
							'Scrittura di un record di CODA e chiusura del file
							SistemaSpaziTXT.WriteLine(RecordZdiCoda(totAziende, totRecordB, totRecordC, totRecordD))
							ProgrInvio = ProgrInvio + 1
							FileClose(1)
							SistemaSpaziTXT.Close()

							'Costruzione del nome file
							sNomeCompletoFile = sPercorsoFile & "\POLIV2017_" & FormattaDataFile(FormatDateTime(Now, DateFormat.ShortDate)) & "_" & ProgrInvio & "_" & TotInvii

							'Controllo preliminare sul file esportato
							If File.Exists(sNomeCompletoFile) = True Then
								If MsgBox("File già esistente. Sovrascrivo?", vbQuestion Or vbYesNo Or vbDefaultButton2) = vbYes Then
									File.Delete(sNomeCompletoFile)
								Else
									Exit Sub
								End If
							End If

							'Creazione del file di testo
							SistemaSpaziTXT = My.Computer.FileSystem.OpenTextFileWriter(sNomeCompletoFile, False, System.Text.ASCIIEncoding.ASCII)

							NRecordScritto = 0

							'scrittura record di testa filetizzato
							SistemaSpaziTXT.WriteLine(RecordAdiTesta(CodiceFiscaDlInvio))
							NRecordScritto = NRecordScritto + 1
						End If

						' The next BL row is fetched only after the line has been written and the
						' file possibly switched.
						rstAPPOGGIO2.MoveNext()

					Loop
					rstAPPOGGIO2.Close()

					'Quadro FE
					Dim y2 As Long
					' y2 numbers the D lines within a company. It restarts at 1 and continues
					' through FE, FR, NE, NR, DF, FN, SE and TU, independently of ProgrRecordC.
					y2 = 1
					rstAPPOGGIO2.Open("SELECT * FROM FE WHERE ID=" & Val(rig.Cells(1).Value & "") & " ORDER BY PROGRESSIVO", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
					' FE lines hold up to six rows, with twelve fields per slot.
					Do While rstAPPOGGIO2.EOF <> True

						For i1 = 1 To 6

							If i1 = 1 Then
								sTempRecord = ""
								For ff = 1 To 7
									sCampiRecordA(ff) = ""
								Next

								' "D" marks the lines of the FE to TU modules. Their progressive
								' is y2.
								sCampiRecordA(1) = "D"
								sCampiRecordA(2) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("CF").Value, 16, "AN") 'Codice Fiscale Soggetto Trasmittente
								sCampiRecordA(3) = FormattaStringaCPosizionali(y2, 8, "NU") 'Progressivo Invio soggetto Riepilogativo
								sCampiRecordA(4) = Space(3)
								sCampiRecordA(5) = Space(25)
								sCampiRecordA(6) = Space(20)
								sCampiRecordA(7) = FormattaStringaCPosizionali("01234567890", 16, "AN") 'Codice Fiscale Intermediario
								For ff = 1 To 7
									sTempRecord = sTempRecord & sCampiRecordA(ff)
								Next
							End If

							' Twelve fields are cleared per FE slot so an empty slot after EOF
							' appends nothing.
							For ff = 1 To 12
								sCampiRecordB(ff) = ""
							Next

							If rstAPPOGGIO2.EOF <> True Then
								If rstAPPOGGIO2.Fields("PARTITA_IVA").Value <> "" Then
									' In FE the VAT number uses the "PI" type, and the document
									' flags use "CB".
									sCampiRecordB(1) = "FE00" & i1 & "001" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("PARTITA_IVA").Value, "PI") 'Partita IVA cessionario
								End If
								If rstAPPOGGIO2.Fields("CODICE_FISCALE").Value <> "" Then
									sCampiRecordB(2) = "FE00" & i1 & "002" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("CODICE_FISCALE").Value, "CF") 'Codice Fiscale cessionario
								End If

								If rstAPPOGGIO2.Fields("DOC_RIEPILOGATIVO").Value <> "" Then
									sCampiRecordB(3) = "FE00" & i1 & "003" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DOC_RIEPILOGATIVO").Value, "CB") 'Indicatore documenti riepilogativi
								End If
								If rstAPPOGGIO2.Fields("IVA_NON_ESPOSTA").Value <> "" Then
									sCampiRecordB(4) = "FE00" & i1 & "004" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("IVA_NON_ESPOSTA").Value, "CB")
								End If
								If rstAPPOGGIO2.Fields("NOLEGGIO_LEASING").Value <> "" Then
									sCampiRecordB(5) = "FE00" & i1 & "005" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("NOLEGGIO_LEASING").Value, "AN")
								End If
								If rstAPPOGGIO2.Fields("AUTOFATTURA").Value <> "" Then
									sCampiRecordB(6) = "FE00" & i1 & "006" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("AUTOFATTURA").Value, "CB")
								End If
								If rstAPPOGGIO2.Fields("DATA_DOC").Value <> "" Then
									sCampiRecordB(7) = "FE00" & i1 & "007" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DATA_DOC").Value, "DT")
								End If

								If rstAPPOGGIO2.Fields("DATA_REG").Value <> "" Then
									sCampiRecordB(8) = "FE00" & i1 & "008" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DATA_REG").Value, "DT")
								End If
								If rstAPPOGGIO2.Fields("N_DOC").Value <> "" Then
									sCampiRecordB(9) = "FE00" & i1 & "009" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("N_DOC").Value, "AN")
								End If
								' FE amounts are tested against 0, while text and dates are tested
								' against an empty string.
								If rstAPPOGGIO2.Fields("IMPORTO").Value <> 0 Then
									sCampiRecordB(10) = "FE00" & i1 & "010" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("IMPORTO").Value, "NP")
								End If
								If rstAPPOGGIO2.Fields("IMPOSTA").Value <> 0 Then
									sCampiRecordB(11) = "FE00" & i1 & "011" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("IMPOSTA").Value, "NP")
								End If
								If rstAPPOGGIO2.Fields("CONFERMA_IMPORTO").Value <> "" Then
									sCampiRecordB(12) = "FE00" & i1 & "012" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("CONFERMA_IMPORTO").Value, "CB")
								End If

								rstAPPOGGIO2.MoveNext()
								' DoEvents after each FE row lets the window repaint during long
								' exports. The disabled form keeps user input from starting
								' another run meanwhile.
								System.Windows.Forms.Application.DoEvents()

							End If

							For ff = 1 To 12
								sTempRecord = sTempRecord & sCampiRecordB(ff)
							Next

						Next

						' The FE line is padded to the same 1897 characters before its "A".
						sCampiRecordA(8) = Space(1897 - Len(sTempRecord))
						sCampiRecordA(9) = "A"
						For ff = 8 To 9
							sTempRecord = sTempRecord & sCampiRecordA(ff)
						Next
						SistemaSpaziTXT.WriteLine(sTempRecord)
						NRecordScritto = NRecordScritto + 1

						' y2 and totRecordC advance once per D line, whatever the number of rows
						' it holds.
						y2 = y2 + 1
						totRecordC = totRecordC + 1

						' The file limit is tested after each FE line, with D lines now counted in
						' totRecordC for the trailer.
						If NRecordScritto >= LimiteRecordXFile And TotInvii > 1 Then
							'Scrittura di un record di CODA e chiusura del file
							SistemaSpaziTXT.WriteLine(RecordZdiCoda(totAziende, totRecordB, totRecordC, totRecordD))
							ProgrInvio = ProgrInvio + 1
							FileClose(1)
							SistemaSpaziTXT.Close()

							'Costruzione del nome file
							sNomeCompletoFile = sPercorsoFile & "\POLIV2017_" & FormattaDataFile(FormatDateTime(Now, DateFormat.ShortDate)) & "_" & ProgrInvio & "_" & TotInvii

							'Controllo preliminare sul file esportato
							If File.Exists(sNomeCompletoFile) = True Then
								If MsgBox("File già esistente. Sovrascrivo?", vbQuestion Or vbYesNo Or vbDefaultButton2) = vbYes Then
									File.Delete(sNomeCompletoFile)
								Else
									Exit Sub
								End If
							End If

							'Creazione del file di testo
							SistemaSpaziTXT = My.Computer.FileSystem.OpenTextFileWriter(sNomeCompletoFile, False, System.Text.ASCIIEncoding.ASCII)

							NRecordScritto = 0

							'scrittura record di testa filetizzato
							SistemaSpaziTXT.WriteLine(RecordAdiTesta(CodiceFiscaDlInvio))
							NRecordScritto = NRecordScritto + 1
						End If

					Loop
					rstAPPOGGIO2.Close()


					'Quadro FR
					rstAPPOGGIO2.Open("SELECT * FROM FR WHERE ID=" & Val(rig.Cells(1).Value & "") & " ORDER BY PROGRESSIVO", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
					' FR lines hold six rows of ten fields. There is no tax code field, and
					' OP_REV_CHARGE takes field 006.
					Do While rstAPPOGGIO2.EOF <> True

						For i1 = 1 To 6

							If i1 = 1 Then
								sTempRecord = ""
								For ff = 1 To 7
									sCampiRecordA(ff) = ""
								Next

								sCampiRecordA(1) = "D"
								sCampiRecordA(2) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("CF").Value, 16, "AN") 'Codice Fiscale Soggetto Trasmittente
								' FR continues the y2 numbering where FE stopped.
								sCampiRecordA(3) = FormattaStringaCPosizionali(y2, 8, "NU") 'Progressivo Invio soggetto Riepilogativo
								sCampiRecordA(4) = Space(3)
								sCampiRecordA(5) = Space(25)
								sCampiRecordA(6) = Space(20)
								sCampiRecordA(7) = FormattaStringaCPosizionali("01234567890", 16, "AN") 'Codice Fiscale Intermediario
								For ff = 1 To 7
									sTempRecord = sTempRecord & sCampiRecordA(ff)
								Next
							End If

							For ff = 1 To 10
								sCampiRecordB(ff) = ""
							Next

							If rstAPPOGGIO2.EOF <> True Then
								If rstAPPOGGIO2.Fields("PARTITA_IVA").Value <> "" Then
									sCampiRecordB(1) = "FR00" & i1 & "001" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("PARTITA_IVA").Value, "PI") 'Partita IVA cessionario
								End If

								If rstAPPOGGIO2.Fields("DOC_RIEPILOGATIVO").Value <> "" Then
									sCampiRecordB(2) = "FR00" & i1 & "002" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DOC_RIEPILOGATIVO").Value, "CB") 'Indicatore documenti riepilogativi
								End If
								If rstAPPOGGIO2.Fields("DATA_DOC").Value <> "" Then
									sCampiRecordB(3) = "FR00" & i1 & "003" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DATA_DOC").Value, "DT")
								End If

								If rstAPPOGGIO2.Fields("DATA_REG").Value <> "" Then
									sCampiRecordB(4) = "FR00" & i1 & "004" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DATA_REG").Value, "DT")
								End If
								If rstAPPOGGIO2.Fields("IVA_NON_ESPOSTA").Value <> "" Then
									sCampiRecordB(5) = "FR00" & i1 & "005" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("IVA_NON_ESPOSTA").Value, "CB")
								End If
								If rstAPPOGGIO2.Fields("OP_REV_CHARGE").Value <> "" Then
									sCampiRecordB(6) = "FR00" & i1 & "006" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("OP_REV_CHARGE").Value, "CB")
								End If
								If rstAPPOGGIO2.Fields("AUTOFATTURA").Value <> "" Then
									sCampiRecordB(7) = "FR00" & i1 & "007" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("AUTOFATTURA").Value, "CB")
								End If
								If rstAPPOGGIO2.Fields("IMPORTO").Value <> 0 Then
									sCampiRecordB(8) = "FR00" & i1 & "008" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("IMPORTO").Value, "NP")
								End If
								If rstAPPOGGIO2.Fields("IMPOSTA").Value <> 0 Then
									sCampiRecordB(9) = "FR00" & i1 & "009" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("IMPOSTA").Value, "NP")
								End If
								If rstAPPOGGIO2.Fields("CONFERMA_IMPORTO").Value <> "" Then
									sCampiRecordB(10) = "FR00" & i1 & "010" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("CONFERMA_IMPORTO").Value, "CB")
								End If

								' The row is consumed only in a slot that found one, so no FR row
								' is skipped or written twice.
								rstAPPOGGIO2.MoveNext()


							End If

							For ff = 1 To 10
								sTempRecord = sTempRecord & sCampiRecordB(ff)
							Next

						Next

						sCampiRecordA(8) = Space(1897 - Len(sTempRecord))
						sCampiRecordA(9) = "A"
						For ff = 8 To 9
							sTempRecord = sTempRecord & sCampiRecordA(ff)
						Next
						SistemaSpaziTXT.WriteLine(sTempRecord)

						NRecordScritto = NRecordScritto + 1

						y2 = y2 + 1
						' totRecordC keeps growing across FE and FR, so the trailer sees all D
						' lines of the run.
						totRecordC = totRecordC + 1


						If NRecordScritto >= LimiteRecordXFile And TotInvii > 1 Then
							'Scrittura di un record di CODA e chiusura del file
							SistemaSpaziTXT.WriteLine(RecordZdiCoda(totAziende, totRecordB, totRecordC, totRecordD))
							ProgrInvio = ProgrInvio + 1
							FileClose(1)
							SistemaSpaziTXT.Close()

							'Costruzione del nome file
							sNomeCompletoFile = sPercorsoFile & "\POLIV2017_" & FormattaDataFile(FormatDateTime(Now, DateFormat.ShortDate)) & "_" & ProgrInvio & "_" & TotInvii

							'Controllo preliminare sul file esportato
							If File.Exists(sNomeCompletoFile) = True Then
								If MsgBox("File già esistente. Sovrascrivo?", vbQuestion Or vbYesNo Or vbDefaultButton2) = vbYes Then
									File.Delete(sNomeCompletoFile)
								Else
									Exit Sub
								End If
							End If

							'Creazione del file di testo
							SistemaSpaziTXT = My.Computer.FileSystem.OpenTextFileWriter(sNomeCompletoFile, False, System.Text.ASCIIEncoding.ASCII)

							NRecordScritto = 0

							'scrittura record di testa filetizzato
							SistemaSpaziTXT.WriteLine(RecordAdiTesta(CodiceFiscaDlInvio))
							NRecordScritto = NRecordScritto + 1
						End If

					Loop
					rstAPPOGGIO2.Close()

					'Quadro NE
					rstAPPOGGIO2.Open("SELECT * FROM NE WHERE ID=" & Val(rig.Cells(1).Value & "") & " ORDER BY PROGRESSIVO", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
					' NE lines take nine rows of eight fields in the loop below.
					Do While rstAPPOGGIO2.EOF <> True

						For i1 = 1 To 9

							If i1 = 1 Then
								sTempRecord = ""
								For ff = 1 To 7
									sCampiRecordA(ff) = ""
								Next

								sCampiRecordA(1) = "D"
								sCampiRecordA(2) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("CF").Value, 16, "AN") 'Codice Fiscale Soggetto Trasmittente
								sCampiRecordA(3) = FormattaStringaCPosizionali(y2, 8, "NU") 'Progressivo Invio soggetto Riepilogativo
								sCampiRecordA(4) = Space(3)
								sCampiRecordA(5) = Space(25)
								sCampiRecordA(6) = Space(20)
								sCampiRecordA(7) = FormattaStringaCPosizionali("01234567890", 16, "AN") 'Codice Fiscale Intermediario
								For ff = 1 To 7
									sTempRecord = sTempRecord & sCampiRecordA(ff)
								Next
							End If

							For ff = 1 To 8
								sCampiRecordB(ff) = ""
							Next

							Dim nome1 As String
							' i1 stops at 9 in this loop, so nome1 always stays "NE00". The tenth
							' slot's codes are spelled out in full further down.
							nome1 = "NE00"
							If i1 > 9 Then
								nome1 = "NE0"
							End If


							If rstAPPOGGIO2.EOF <> True Then

								If rstAPPOGGIO2.Fields("PARTITA_IVA").Value <> "" Then
									sCampiRecordB(1) = nome1 & i1 & "001" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("PARTITA_IVA").Value, "PI") 'Partita IVA cessionario
								End If
								If rstAPPOGGIO2.Fields("CODICE_FISCALE").Value <> "" Then
									sCampiRecordB(2) = nome1 & i1 & "002" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("CODICE_FISCALE").Value, "CF") 'Codice Fiscale cessionario
								End If
								If rstAPPOGGIO2.Fields("DATA_DOC").Value <> "" Then
									sCampiRecordB(3) = nome1 & i1 & "003" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DATA_DOC").Value, "DT")
								End If
								If rstAPPOGGIO2.Fields("DATA_REG").Value <> "" Then
									sCampiRecordB(4) = nome1 & i1 & "004" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DATA_REG").Value, "DT")
								End If
								If rstAPPOGGIO2.Fields("N_DOC").Value <> "" Then
									sCampiRecordB(5) = nome1 & i1 & "005" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("N_DOC").Value, "AN")
								End If
								If rstAPPOGGIO2.Fields("IMPORTO").Value <> 0 Then
									' NE amounts are formatted with the "NU" type, whereas FE and
									' FR amounts use "NP".
									sCampiRecordB(6) = nome1 & i1 & "006" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("IMPORTO").Value, "NU")
								End If
								If rstAPPOGGIO2.Fields("IMPOSTA").Value <> 0 Then
									sCampiRecordB(7) = nome1 & i1 & "007" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("IMPOSTA").Value, "NU")
								End If
								If rstAPPOGGIO2.Fields("CONFERMA_IMPORTO").Value <> "" Then
									sCampiRecordB(8) = nome1 & i1 & "008" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("CONFERMA_IMPORTO").Value, "CB")
								End If

								rstAPPOGGIO2.MoveNext()

							End If

							For ff = 1 To 8
								sTempRecord = sTempRecord & sCampiRecordB(ff)
							Next

						Next

						sCampiRecordA(8) = Space(1897 - Len(sTempRecord))
						sCampiRecordA(9) = "A"
						For ff = 8 To 9
							sTempRecord = sTempRecord & sCampiRecordA(ff)
						Next
						SistemaSpaziTXT.WriteLine(sTempRecord)
						NRecordScritto = NRecordScritto + 1

						' When rows remain after nine NE slots, a second D record is written. It
						' holds a single tenth slot coded NE010 and reuses the seven prefix fields
						' still held in sCampiRecordA, so it carries the same module number. Ten NE
						' rows thus take two lines. y2 advances once for the pair, while
						' totRecordC and NRecordScritto count both lines.
						If rstAPPOGGIO2.EOF <> True Then
							sTempRecord = ""
							totRecordC = totRecordC + 1

							For ff = 1 To 7
								sTempRecord = sTempRecord & sCampiRecordA(ff)
							Next
							For ff = 1 To 8
								sCampiRecordB(ff) = ""
							Next

							If rstAPPOGGIO2.Fields("PARTITA_IVA").Value <> "" Then
								sCampiRecordB(1) = "NE010001" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("PARTITA_IVA").Value, "PI") 'Partita IVA cessionario
							End If
							If rstAPPOGGIO2.Fields("CODICE_FISCALE").Value <> "" Then
								sCampiRecordB(2) = "NE010002" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("CODICE_FISCALE").Value, "CF") 'Codice Fiscale cessionario
							End If
							If rstAPPOGGIO2.Fields("DATA_DOC").Value <> "" Then
								sCampiRecordB(3) = "NE010003" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DATA_DOC").Value, "DT")
							End If
							If rstAPPOGGIO2.Fields("DATA_REG").Value <> "" Then
								sCampiRecordB(4) = "NE010004" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DATA_REG").Value, "DT")
							End If
							If rstAPPOGGIO2.Fields("N_DOC").Value <> "" Then
								sCampiRecordB(5) = "NE010005" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("N_DOC").Value, "AN")
							End If
							If rstAPPOGGIO2.Fields("IMPORTO").Value <> 0 Then
								sCampiRecordB(6) = "NE010006" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("IMPORTO").Value, "NU")
							End If
							If rstAPPOGGIO2.Fields("IMPOSTA").Value <> 0 Then
								sCampiRecordB(7) = "NE010007" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("IMPOSTA").Value, "NU")
							End If
							If rstAPPOGGIO2.Fields("CONFERMA_IMPORTO").Value <> "" Then
								sCampiRecordB(8) = "NE010008" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("CONFERMA_IMPORTO").Value, "CB")
							End If

							rstAPPOGGIO2.MoveNext()

							For ff = 1 To 8
								sTempRecord = sTempRecord & sCampiRecordB(ff)
							Next
							sCampiRecordA(8) = Space(1897 - Len(sTempRecord))
							sCampiRecordA(9) = "A"
							For ff = 8 To 9
								sTempRecord = sTempRecord & sCampiRecordA(ff)
							Next
							SistemaSpaziTXT.WriteLine(sTempRecord)
							NRecordScritto = NRecordScritto + 1

						End If

						y2 = y2 + 1

						totRecordC = totRecordC + 1

						' The limit is tested only after both lines. A file can therefore end one
						' line past LimiteRecordXFile when the follow-up line was written.
						If NRecordScritto >= LimiteRecordXFile And TotInvii > 1 Then
							'Scrittura di un record di CODA e chiusura del file
							SistemaSpaziTXT.WriteLine(RecordZdiCoda(totAziende, totRecordB, totRecordC, totRecordD))
							ProgrInvio = ProgrInvio + 1
							FileClose(1)
							SistemaSpaziTXT.Close()

							'Costruzione del nome file
							sNomeCompletoFile = sPercorsoFile & "\POLIV2017_" & FormattaDataFile(FormatDateTime(Now, DateFormat.ShortDate)) & "_" & ProgrInvio & "_" & TotInvii

							'Controllo preliminare sul file esportato
							If File.Exists(sNomeCompletoFile) = True Then
								If MsgBox("File già esistente. Sovrascrivo?", vbQuestion Or vbYesNo Or vbDefaultButton2) = vbYes Then
									File.Delete(sNomeCompletoFile)
								Else
									Exit Sub
								End If
							End If

							'Creazione del file di testo
							SistemaSpaziTXT = My.Computer.FileSystem.OpenTextFileWriter(sNomeCompletoFile, False, System.Text.ASCIIEncoding.ASCII)

							NRecordScritto = 0

							'scrittura record di testa filetizzato
							SistemaSpaziTXT.WriteLine(RecordAdiTesta(CodiceFiscaDlInvio))
							NRecordScritto = NRecordScritto + 1

						End If


					Loop
					' NE is closed before NR reuses the same recordset object.
					rstAPPOGGIO2.Close()

					'Quadro NR
					rstAPPOGGIO2.Open("SELECT * FROM NR WHERE ID=" & Val(rig.Cells(1).Value & "") & " ORDER BY PROGRESSIVO", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
					' NR lines take ten rows of six fields. Slot 10 uses "NR0", so its codes read
					' NR010001 to NR010006.
					Do While rstAPPOGGIO2.EOF <> True

						For i1 = 1 To 10

							If i1 = 1 Then
								sTempRecord = ""
								For ff = 1 To 7
									sCampiRecordA(ff) = ""
								Next

								sCampiRecordA(1) = "D"
								sCampiRecordA(2) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("CF").Value, 16, "AN") 'Codice Fiscale Soggetto Trasmittente
								' The D progressive continues from the NE lines through y2.
								sCampiRecordA(3) = FormattaStringaCPosizionali(y2, 8, "NU") 'Progressivo Invio soggetto Riepilogativo
								sCampiRecordA(4) = Space(3)
								sCampiRecordA(5) = Space(25)
								sCampiRecordA(6) = Space(20)
								sCampiRecordA(7) = FormattaStringaCPosizionali("01234567890", 16, "AN") 'Codice Fiscale Intermediario
								For ff = 1 To 7
									sTempRecord = sTempRecord & sCampiRecordA(ff)
								Next
							End If

							For ff = 1 To 6
								sCampiRecordB(ff) = ""
							Next

							Dim nome2 As String
							nome2 = "NR00"
							If i1 > 9 Then
								nome2 = "NR0"
							End If


							If rstAPPOGGIO2.EOF <> True Then

								If rstAPPOGGIO2.Fields("PARTITA_IVA").Value <> "" Then
									sCampiRecordB(1) = nome2 & i1 & "001" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("PARTITA_IVA").Value, "PI") 'Partita IVA cessionario
								End If
								If rstAPPOGGIO2.Fields("DATA_DOC").Value <> "" Then
									sCampiRecordB(2) = nome2 & i1 & "002" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DATA_DOC").Value, "DT")
								End If
								If rstAPPOGGIO2.Fields("DATA_REG").Value <> "" Then
									sCampiRecordB(3) = nome2 & i1 & "003" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DATA_REG").Value, "DT")
								End If
								If rstAPPOGGIO2.Fields("IMPORTO").Value <> 0 Then
									' NR amounts are also formatted with "NU", and empty or zero
									' values are omitted.
									sCampiRecordB(4) = nome2 & i1 & "004" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("IMPORTO").Value, "NU")
								End If
								If rstAPPOGGIO2.Fields("IMPOSTA").Value <> 0 Then
									sCampiRecordB(5) = nome2 & i1 & "005" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("IMPOSTA").Value, "NU")
								End If
								If rstAPPOGGIO2.Fields("CONFERMA_IMPORTO").Value <> "" Then
									sCampiRecordB(6) = nome2 & i1 & "006" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("CONFERMA_IMPORTO").Value, "CB")
								End If

								rstAPPOGGIO2.MoveNext()

							End If

							For ff = 1 To 6
								sTempRecord = sTempRecord & sCampiRecordB(ff)
							Next

						Next

						sCampiRecordA(8) = Space(1897 - Len(sTempRecord))
						sCampiRecordA(9) = "A"
						For ff = 8 To 9
							sTempRecord = sTempRecord & sCampiRecordA(ff)
						Next
						SistemaSpaziTXT.WriteLine(sTempRecord)

						NRecordScritto = NRecordScritto + 1

						' The y2 and totRecordC counters move once per NR line.
						y2 = y2 + 1
						totRecordC = totRecordC + 1


						If NRecordScritto >= LimiteRecordXFile And TotInvii > 1 Then
							'Scrittura di un record di CODA e chiusura del file
							SistemaSpaziTXT.WriteLine(RecordZdiCoda(totAziende, totRecordB, totRecordC, totRecordD))
							ProgrInvio = ProgrInvio + 1
							FileClose(1)
							SistemaSpaziTXT.Close()

							'Costruzione del nome file
							sNomeCompletoFile = sPercorsoFile & "\POLIV2017_" & FormattaDataFile(FormatDateTime(Now, DateFormat.ShortDate)) & "_" & ProgrInvio & "_" & TotInvii

							'Controllo preliminare sul file esportato
							If File.Exists(sNomeCompletoFile) = True Then
								If MsgBox("File già esistente. Sovrascrivo?", vbQuestion Or vbYesNo Or vbDefaultButton2) = vbYes Then
									File.Delete(sNomeCompletoFile)
								Else
									Exit Sub
								End If
							End If

							'Creazione del file di testo
							SistemaSpaziTXT = My.Computer.FileSystem.OpenTextFileWriter(sNomeCompletoFile, False, System.Text.ASCIIEncoding.ASCII)

							NRecordScritto = 0

							'scrittura record di testa filetizzato
							SistemaSpaziTXT.WriteLine(RecordAdiTesta(CodiceFiscaDlInvio))
							NRecordScritto = NRecordScritto + 1
						End If

					Loop
					rstAPPOGGIO2.Close()


					'Quadro DF
					rstAPPOGGIO2.Open("SELECT * FROM DF WHERE ID=" & Val(rig.Cells(1).Value & "") & " ORDER BY PROGRESSIVO", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
					' DF lines also take ten rows, with five fields each.
					Do While rstAPPOGGIO2.EOF <> True

						For i1 = 1 To 10

							If i1 = 1 Then
								sTempRecord = ""
								For ff = 1 To 7
									sCampiRecordA(ff) = ""
								Next

								sCampiRecordA(1) = "D"
								sCampiRecordA(2) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("CF").Value, 16, "AN") 'Codice Fiscale Soggetto Trasmittente
								sCampiRecordA(3) = FormattaStringaCPosizionali(y2, 8, "NU") 'Progressivo Invio soggetto Riepilogativo
								sCampiRecordA(4) = Space(3)
								sCampiRecordA(5) = Space(25)
								sCampiRecordA(6) = Space(20)
								sCampiRecordA(7) = FormattaStringaCPosizionali("01234567890", 16, "AN") 'Codice Fiscale Intermediario
								For ff = 1 To 7
									sTempRecord = sTempRecord & sCampiRecordA(ff)
								Next
							End If

							For ff = 1 To 5
								sCampiRecordB(ff) = ""
							Next

							Dim nome3 As String
							nome3 = "DF00"
							' The tenth slot switches to "DF0", producing codes DF010001 to
							' DF010005.
							If i1 > 9 Then
								nome3 = "DF0"
							End If


							If rstAPPOGGIO2.EOF <> True Then

								If rstAPPOGGIO2.Fields("CF").Value <> "" Then
									sCampiRecordB(1) = nome3 & i1 & "001" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("CF").Value, "CF")
								End If
								If rstAPPOGGIO2.Fields("DATA_OP").Value <> "" Then
									sCampiRecordB(2) = nome3 & i1 & "002" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DATA_OP").Value, "DT")
								End If
								If rstAPPOGGIO2.Fields("IMPORTO").Value <> 0 Then
									' The DF amount uses "NP", and the operation date is an
									' 8-position "DT" value.
									sCampiRecordB(3) = nome3 & i1 & "003" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("IMPORTO").Value, "NP")
								End If
								If rstAPPOGGIO2.Fields("NOLEGGIO_LEASING").Value <> "" Then
									sCampiRecordB(4) = nome3 & i1 & "004" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("NOLEGGIO_LEASING").Value, "AN")
								End If
								If rstAPPOGGIO2.Fields("CONFERMA_IMPORTO").Value <> "" Then
									sCampiRecordB(5) = nome3 & i1 & "005" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("CONFERMA_IMPORTO").Value, "CB")
								End If

								rstAPPOGGIO2.MoveNext()

							End If

							For ff = 1 To 5
								sTempRecord = sTempRecord & sCampiRecordB(ff)
							Next

						Next

						sCampiRecordA(8) = Space(1897 - Len(sTempRecord))
						sCampiRecordA(9) = "A"
						For ff = 8 To 9
							sTempRecord = sTempRecord & sCampiRecordA(ff)
						Next
						SistemaSpaziTXT.WriteLine(sTempRecord)

						NRecordScritto = NRecordScritto + 1

						' The D counters continue across DF as in the earlier D modules.
						y2 = y2 + 1
						totRecordC = totRecordC + 1


						If NRecordScritto >= LimiteRecordXFile And TotInvii > 1 Then
							'Scrittura di un record di CODA e chiusura del file
							SistemaSpaziTXT.WriteLine(RecordZdiCoda(totAziende, totRecordB, totRecordC, totRecordD))
							ProgrInvio = ProgrInvio + 1
							FileClose(1)
							SistemaSpaziTXT.Close()

							'Costruzione del nome file
							sNomeCompletoFile = sPercorsoFile & "\POLIV2017_" & FormattaDataFile(FormatDateTime(Now, DateFormat.ShortDate)) & "_" & ProgrInvio & "_" & TotInvii

							'Controllo preliminare sul file esportato
							If File.Exists(sNomeCompletoFile) = True Then
								If MsgBox("File già esistente. Sovrascrivo?", vbQuestion Or vbYesNo Or vbDefaultButton2) = vbYes Then
									File.Delete(sNomeCompletoFile)
								Else
									Exit Sub
								End If
							End If

							'Creazione del file di testo
							SistemaSpaziTXT = My.Computer.FileSystem.OpenTextFileWriter(sNomeCompletoFile, False, System.Text.ASCIIEncoding.ASCII)

							NRecordScritto = 0

							'scrittura record di testa filetizzato
							SistemaSpaziTXT.WriteLine(RecordAdiTesta(CodiceFiscaDlInvio))
							NRecordScritto = NRecordScritto + 1
						End If

					Loop
					rstAPPOGGIO2.Close()

					'Quadro FN
					rstAPPOGGIO2.Open("SELECT * FROM FN WHERE ID=" & Val(rig.Cells(1).Value & "") & " ORDER BY PROGRESSIVO", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

					' FN lines take three rows of seventeen fields each.
					Do While rstAPPOGGIO2.EOF <> True

						For i1 = 1 To 3

							If i1 = 1 Then
								sTempRecord = ""
								For ff = 1 To 7
									sCampiRecordA(ff) = ""
								Next

								sCampiRecordA(1) = "D"
								sCampiRecordA(2) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("CF").Value, 16, "AN") 'Codice Fiscale Soggetto Trasmittente
								' The FN prefix numbers lines with y2, continuing from DF.
								sCampiRecordA(3) = FormattaStringaCPosizionali(y2, 8, "NU") 'Progressivo Invio soggetto Riepilogativo
								sCampiRecordA(4) = Space(3)
								sCampiRecordA(5) = Space(25)
								sCampiRecordA(6) = Space(20)
								sCampiRecordA(7) = FormattaStringaCPosizionali("01234567890", 16, "AN") 'Codice Fiscale Intermediario
								For ff = 1 To 7
									sTempRecord = sTempRecord & sCampiRecordA(ff)
								Next
							End If

							' All seventeen fields are cleared per slot, because the text fields
							' below are built by appending.
							For ff = 1 To 17
								sCampiRecordB(ff) = ""
							Next

							Dim nome4 As String
							nome4 = "FN00"
							If i1 > 9 Then
								nome4 = "FN0"
							End If

							If rstAPPOGGIO2.EOF <> True Then

								' Long texts are split as in BL, but the codes carry the slot
								' number. For example, a surname in slot 2 is coded FN002001, and
								' every 15-character continuation chunk repeats that code.
								If rstAPPOGGIO2.Fields("COGNOME").Value <> "" Then
									If Len(rstAPPOGGIO2.Fields("COGNOME").Value) > 16 Then

										For y1 = 1 To Len(rstAPPOGGIO2.Fields("COGNOME").Value)
											If y1 = 1 Then
												sCampiRecordB(1) = nome4 & i1 & "001" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("COGNOME").Value, y1, 16), "AN")
											End If
											If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
												sCampiRecordB(1) = sCampiRecordB(1) & nome4 & i1 & "001" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("COGNOME").Value, y1, 15), "AN")
											End If

										Next


									Else
										sCampiRecordB(1) = nome4 & i1 & "001" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("COGNOME").Value, "AN")
									End If


								End If

								If rstAPPOGGIO2.Fields("NOME").Value <> "" Then
									If Len(rstAPPOGGIO2.Fields("NOME").Value) > 16 Then

										For y1 = 1 To Len(rstAPPOGGIO2.Fields("NOME").Value)
											If y1 = 1 Then
												sCampiRecordB(2) = nome4 & i1 & "002" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("NOME").Value, y1, 16), "AN")
											End If
											If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
												sCampiRecordB(2) = sCampiRecordB(2) & nome4 & i1 & "002" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("NOME").Value, y1, 15), "AN")
											End If

										Next


									Else
										sCampiRecordB(2) = nome4 & i1 & "002" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("NOME").Value, "AN")
									End If
								End If

								If rstAPPOGGIO2.Fields("DATA_NASCITA").Value <> "" Then
									sCampiRecordB(3) = nome4 & i1 & "003" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DATA_NASCITA").Value, "DT")
								End If
								If rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value <> "" Then
									If Len(rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value) > 16 Then

										For y1 = 1 To Len(rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value)
											If y1 = 1 Then
												sCampiRecordB(4) = nome4 & i1 & "004" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value, y1, 16), "AN")
											End If
											If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
												sCampiRecordB(4) = sCampiRecordB(4) & nome4 & i1 & "004" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value, y1, 15), "AN")
											End If

										Next


									Else
										sCampiRecordB(4) = nome4 & i1 & "004" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value, "AN")
									End If

								End If
								' Province, state codes, dates and amounts are written whole. Only
								' the name and address texts are split.
								If rstAPPOGGIO2.Fields("PROVINCIA_NASCITA").Value <> "" Then
									sCampiRecordB(5) = nome4 & i1 & "005" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("PROVINCIA_NASCITA").Value, "PN")
								End If
								If rstAPPOGGIO2.Fields("STATO_ESTERO_DOMICILIO").Value <> "" Then
									sCampiRecordB(6) = nome4 & i1 & "006" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("STATO_ESTERO_DOMICILIO").Value, "NU")
								End If

								If rstAPPOGGIO2.Fields("DENOMINAZIONE").Value <> "" Then
									If Len(rstAPPOGGIO2.Fields("DENOMINAZIONE").Value) > 16 Then

										For y1 = 1 To Len(rstAPPOGGIO2.Fields("DENOMINAZIONE").Value)
											If y1 = 1 Then
												sCampiRecordB(7) = nome4 & i1 & "007" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("DENOMINAZIONE").Value, y1, 16), "AN")
											End If
											If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
												sCampiRecordB(7) = sCampiRecordB(7) & nome4 & i1 & "007" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("DENOMINAZIONE").Value, y1, 15), "AN")
											End If

										Next


									Else
										sCampiRecordB(7) = nome4 & i1 & "007" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DENOMINAZIONE").Value, "AN")
									End If
								End If

								If rstAPPOGGIO2.Fields("CITTA_SEDE_LEGALE").Value <> "" Then
									If Len(rstAPPOGGIO2.Fields("CITTA_SEDE_LEGALE").Value) > 16 Then

										For y1 = 1 To Len(rstAPPOGGIO2.Fields("CITTA_SEDE_LEGALE").Value)
											If y1 = 1 Then
												sCampiRecordB(8) = nome4 & i1 & "008" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("CITTA_SEDE_LEGALE").Value, y1, 16), "AN")
											End If
											If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
												sCampiRecordB(8) = sCampiRecordB(8) & nome4 & i1 & "008" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("CITTA_SEDE_LEGALE").Value, y1, 15), "AN")
											End If

										Next


									Else
										sCampiRecordB(8) = nome4 & i1 & "008" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("CITTA_SEDE_LEGALE").Value, "AN")
									End If
								End If
								If rstAPPOGGIO2.Fields("STATO_ESTERO_SEDE_LEGALE").Value <> "" Then
									sCampiRecordB(9) = nome4 & i1 & "009" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("STATO_ESTERO_SEDE_LEGALE").Value, "NU")
								End If
								If rstAPPOGGIO2.Fields("INDIRIZZO_SEDE_LEGALE").Value <> "" Then
									If Len(rstAPPOGGIO2.Fields("INDIRIZZO_SEDE_LEGALE").Value) > 16 Then

										For y1 = 1 To Len(rstAPPOGGIO2.Fields("INDIRIZZO_SEDE_LEGALE").Value)
											If y1 = 1 Then
												sCampiRecordB(10) = nome4 & i1 & "010" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("INDIRIZZO_SEDE_LEGALE").Value, y1, 16), "AN")
											End If
											If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
												sCampiRecordB(10) = sCampiRecordB(10) & nome4 & i1 & "010" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("INDIRIZZO_SEDE_LEGALE").Value, y1, 15), "AN")
											End If

										Next


									Else
										sCampiRecordB(10) = nome4 & i1 & "010" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("INDIRIZZO_SEDE_LEGALE").Value, "AN")
									End If
								End If

								If rstAPPOGGIO2.Fields("DATA_DOC").Value <> "" Then
									sCampiRecordB(11) = nome4 & i1 & "011" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DATA_DOC").Value, "DT")
								End If

								If rstAPPOGGIO2.Fields("DATA_REG").Value <> "" Then
									sCampiRecordB(12) = nome4 & i1 & "012" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DATA_REG").Value, "DT")
								End If
								If rstAPPOGGIO2.Fields("N_DOC").Value <> "" Then
									sCampiRecordB(13) = nome4 & i1 & "013" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("N_DOC").Value, "AN")
								End If
								If rstAPPOGGIO2.Fields("NOLEGGIO_LEASING").Value <> "" Then
									sCampiRecordB(14) = nome4 & i1 & "014" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("NOLEGGIO_LEASING").Value, "AN")
								End If
								If rstAPPOGGIO2.Fields("IMPORTO").Value <> 0 Then
									sCampiRecordB(15) = nome4 & i1 & "015" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("IMPORTO").Value, "NP")
								End If
								If rstAPPOGGIO2.Fields("IMPOSTA").Value <> 0 Then
									sCampiRecordB(16) = nome4 & i1 & "016" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("IMPOSTA").Value, "NP")
								End If
								If rstAPPOGGIO2.Fields("CONFERMA_IMPORTO").Value <> "" Then
									sCampiRecordB(17) = nome4 & i1 & "017" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("CONFERMA_IMPORTO").Value, "CB")
								End If

								' One FN row is consumed per slot, so a line holds at most three
								' rows.
								rstAPPOGGIO2.MoveNext()

							End If

							For ff = 1 To 17
								sTempRecord = sTempRecord & sCampiRecordB(ff)
							Next

						Next

						sCampiRecordA(8) = Space(1897 - Len(sTempRecord))
						sCampiRecordA(9) = "A"
						For ff = 8 To 9
							sTempRecord = sTempRecord & sCampiRecordA(ff)
						Next
						SistemaSpaziTXT.WriteLine(sTempRecord)

						NRecordScritto = NRecordScritto + 1

						' y2 and totRecordC advance after each FN line is written.
						y2 = y2 + 1

						totRecordC = totRecordC + 1


						If NRecordScritto >= LimiteRecordXFile And TotInvii > 1 Then
							'Scrittura di un record di CODA e chiusura del file
							SistemaSpaziTXT.WriteLine(RecordZdiCoda(totAziende, totRecordB, totRecordC, totRecordD))
							ProgrInvio = ProgrInvio + 1
							FileClose(1)
							SistemaSpaziTXT.Close()

							'Costruzione del nome file
							sNomeCompletoFile = sPercorsoFile & "\POLIV2017_" & FormattaDataFile(FormatDateTime(Now, DateFormat.ShortDate)) & "_" & ProgrInvio & "_" & TotInvii

							'Controllo preliminare sul file esportato
							If File.Exists(sNomeCompletoFile) = True Then
								If MsgBox("File già esistente. Sovrascrivo?", vbQuestion Or vbYesNo Or vbDefaultButton2) = vbYes Then
									File.Delete(sNomeCompletoFile)
								Else
									Exit Sub
								End If
							End If

							'Creazione del file di testo
							SistemaSpaziTXT = My.Computer.FileSystem.OpenTextFileWriter(sNomeCompletoFile, False, System.Text.ASCIIEncoding.ASCII)

							NRecordScritto = 0

							'scrittura record di testa filetizzato
							SistemaSpaziTXT.WriteLine(RecordAdiTesta(CodiceFiscaDlInvio))
							NRecordScritto = NRecordScritto + 1
						End If

					Loop
					rstAPPOGGIO2.Close()

					'Quadro SE
					rstAPPOGGIO2.Open("SELECT * FROM SE WHERE ID=" & Val(rig.Cells(1).Value & "") & " ORDER BY PROGRESSIVO", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

					' SE has FN's three-slot, seventeen-field shape. CODICE_IVA is field 011, and
					' the document data starts at 012.
					Do While rstAPPOGGIO2.EOF <> True

						For i1 = 1 To 3

							If i1 = 1 Then
								sTempRecord = ""
								For ff = 1 To 7
									sCampiRecordA(ff) = ""
								Next

								sCampiRecordA(1) = "D"
								sCampiRecordA(2) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("CF").Value, 16, "AN") 'Codice Fiscale Soggetto Trasmittente
								' The SE lines keep the D numbering from FN through y2.
								sCampiRecordA(3) = FormattaStringaCPosizionali(y2, 8, "NU") 'Progressivo Invio soggetto Riepilogativo
								sCampiRecordA(4) = Space(3)
								sCampiRecordA(5) = Space(25)
								sCampiRecordA(6) = Space(20)
								sCampiRecordA(7) = FormattaStringaCPosizionali("01234567890", 16, "AN") 'Codice Fiscale Intermediario
								For ff = 1 To 7
									sTempRecord = sTempRecord & sCampiRecordA(ff)
								Next
							End If

							For ff = 1 To 17
								sCampiRecordB(ff) = ""
							Next

							Dim nome5 As String
							nome5 = "SE00"
							If i1 > 9 Then
								nome5 = "SE0"
							End If

							If rstAPPOGGIO2.EOF <> True Then

								' The same 16-then-15 splitting applies to the SE surname, name,
								' birth place, company name, city and address.
								If rstAPPOGGIO2.Fields("COGNOME").Value <> "" Then
									If Len(rstAPPOGGIO2.Fields("COGNOME").Value) > 16 Then

										For y1 = 1 To Len(rstAPPOGGIO2.Fields("COGNOME").Value)
											If y1 = 1 Then
												sCampiRecordB(1) = nome5 & i1 & "001" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("COGNOME").Value, y1, 16), "AN")
											End If
											If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
												sCampiRecordB(1) = sCampiRecordB(1) & nome5 & i1 & "001" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("COGNOME").Value, y1, 15), "AN")
											End If

										Next


									Else
										sCampiRecordB(1) = nome5 & i1 & "001" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("COGNOME").Value, "AN")
									End If


								End If

								If rstAPPOGGIO2.Fields("NOME").Value <> "" Then
									If Len(rstAPPOGGIO2.Fields("NOME").Value) > 16 Then

										For y1 = 1 To Len(rstAPPOGGIO2.Fields("NOME").Value)
											If y1 = 1 Then
												sCampiRecordB(2) = nome5 & i1 & "002" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("NOME").Value, y1, 16), "AN")
											End If
											If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
												sCampiRecordB(2) = sCampiRecordB(2) & nome5 & i1 & "002" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("NOME").Value, y1, 15), "AN")
											End If

										Next


									Else
										sCampiRecordB(2) = nome5 & i1 & "002" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("NOME").Value, "AN")
									End If
								End If

								If rstAPPOGGIO2.Fields("DATA_NASCITA").Value <> "" Then
									sCampiRecordB(3) = nome5 & i1 & "003" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DATA_NASCITA").Value, "DT")
								End If
								If rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value <> "" Then
									If Len(rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value) > 16 Then

										For y1 = 1 To Len(rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value)
											If y1 = 1 Then
												sCampiRecordB(4) = nome5 & i1 & "004" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value, y1, 16), "AN")
											End If
											If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
												sCampiRecordB(4) = sCampiRecordB(4) & nome5 & i1 & "004" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value, y1, 15), "AN")
											End If

										Next


									Else
										sCampiRecordB(4) = nome5 & i1 & "004" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value, "AN")
									End If
								End If
								If rstAPPOGGIO2.Fields("PROVINCIA_NASCITA").Value <> "" Then
									sCampiRecordB(5) = nome5 & i1 & "005" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("PROVINCIA_NASCITA").Value, "PN")
								End If
								If rstAPPOGGIO2.Fields("STATO_ESTERO_DOMICILIO").Value <> "" Then
									sCampiRecordB(6) = nome5 & i1 & "006" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("STATO_ESTERO_DOMICILIO").Value, "NU")
								End If

								If rstAPPOGGIO2.Fields("DENOMINAZIONE").Value <> "" Then
									If Len(rstAPPOGGIO2.Fields("DENOMINAZIONE").Value) > 16 Then

										For y1 = 1 To Len(rstAPPOGGIO2.Fields("DENOMINAZIONE").Value)
											If y1 = 1 Then
												sCampiRecordB(7) = nome5 & i1 & "007" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("DENOMINAZIONE").Value, y1, 16), "AN")
											End If
											If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
												sCampiRecordB(7) = sCampiRecordB(7) & nome5 & i1 & "007" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("DENOMINAZIONE").Value, y1, 15), "AN")
											End If

										Next


									Else
										sCampiRecordB(7) = nome5 & i1 & "007" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DENOMINAZIONE").Value, "AN")
									End If
								End If

								If rstAPPOGGIO2.Fields("CITTA_SEDE_LEGALE").Value <> "" Then
									If Len(rstAPPOGGIO2.Fields("CITTA_SEDE_LEGALE").Value) > 16 Then

										For y1 = 1 To Len(rstAPPOGGIO2.Fields("CITTA_SEDE_LEGALE").Value)
											If y1 = 1 Then
												sCampiRecordB(8) = nome5 & i1 & "008" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("CITTA_SEDE_LEGALE").Value, y1, 16), "AN")
											End If
											If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
												sCampiRecordB(8) = sCampiRecordB(8) & nome5 & i1 & "008" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("CITTA_SEDE_LEGALE").Value, y1, 15), "AN")
											End If

										Next


									Else
										sCampiRecordB(8) = nome5 & i1 & "008" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("CITTA_SEDE_LEGALE").Value, "AN")
									End If
								End If
								If rstAPPOGGIO2.Fields("STATO_ESTERO_SEDE_LEGALE").Value <> "" Then
									sCampiRecordB(9) = nome5 & i1 & "009" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("STATO_ESTERO_SEDE_LEGALE").Value, "NU")
								End If
								If rstAPPOGGIO2.Fields("INDIRIZZO_SEDE_LEGALE").Value <> "" Then
									If Len(rstAPPOGGIO2.Fields("INDIRIZZO_SEDE_LEGALE").Value) > 16 Then

										For y1 = 1 To Len(rstAPPOGGIO2.Fields("INDIRIZZO_SEDE_LEGALE").Value)
											If y1 = 1 Then
												sCampiRecordB(10) = nome5 & i1 & "010" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("INDIRIZZO_SEDE_LEGALE").Value, y1, 16), "AN")
											End If
											If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
												sCampiRecordB(10) = sCampiRecordB(10) & nome5 & i1 & "010" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("INDIRIZZO_SEDE_LEGALE").Value, y1, 15), "AN")
											End If

										Next


									Else
										sCampiRecordB(10) = nome5 & i1 & "010" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("INDIRIZZO_SEDE_LEGALE").Value, "AN")
									End If
								End If

								' CODICE_IVA is written whole as alphanumeric text.
								If rstAPPOGGIO2.Fields("CODICE_IVA").Value <> "" Then
									sCampiRecordB(11) = nome5 & i1 & "011" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("CODICE_IVA").Value, "AN")
								End If

								If rstAPPOGGIO2.Fields("DATA_DOC").Value <> "" Then
									sCampiRecordB(12) = nome5 & i1 & "012" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DATA_DOC").Value, "DT")
								End If
								If rstAPPOGGIO2.Fields("DATA_REG").Value <> "" Then
									sCampiRecordB(13) = nome5 & i1 & "013" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DATA_REG").Value, "DT")
								End If
								If rstAPPOGGIO2.Fields("N_DOC").Value <> "" Then
									sCampiRecordB(14) = nome5 & i1 & "014" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("N_DOC").Value, "AN")
								End If
								If rstAPPOGGIO2.Fields("IMPORTO").Value <> 0 Then
									sCampiRecordB(15) = nome5 & i1 & "015" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("IMPORTO").Value, "NP")
								End If
								If rstAPPOGGIO2.Fields("IMPOSTA").Value <> 0 Then
									sCampiRecordB(16) = nome5 & i1 & "016" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("IMPOSTA").Value, "NP")
								End If
								If rstAPPOGGIO2.Fields("CONFERMA_IMPORTO").Value <> "" Then
									sCampiRecordB(17) = nome5 & i1 & "017" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("CONFERMA_IMPORTO").Value, "CB")
								End If

								rstAPPOGGIO2.MoveNext()

							End If

							For ff = 1 To 17
								sTempRecord = sTempRecord & sCampiRecordB(ff)
							Next

						Next

						sCampiRecordA(8) = Space(1897 - Len(sTempRecord))
						sCampiRecordA(9) = "A"
						For ff = 8 To 9
							sTempRecord = sTempRecord & sCampiRecordA(ff)
						Next
						SistemaSpaziTXT.WriteLine(sTempRecord)

						NRecordScritto = NRecordScritto + 1

						' The D counters move once per SE line.
						y2 = y2 + 1

						totRecordC = totRecordC + 1


						If NRecordScritto >= LimiteRecordXFile And TotInvii > 1 Then
							'Scrittura di un record di CODA e chiusura del file
							SistemaSpaziTXT.WriteLine(RecordZdiCoda(totAziende, totRecordB, totRecordC, totRecordD))
							ProgrInvio = ProgrInvio + 1
							FileClose(1)
							SistemaSpaziTXT.Close()

							'Costruzione del nome file
							sNomeCompletoFile = sPercorsoFile & "\POLIV2017_" & FormattaDataFile(FormatDateTime(Now, DateFormat.ShortDate)) & "_" & ProgrInvio & "_" & TotInvii

							'Controllo preliminare sul file esportato
							If File.Exists(sNomeCompletoFile) = True Then
								If MsgBox("File già esistente. Sovrascrivo?", vbQuestion Or vbYesNo Or vbDefaultButton2) = vbYes Then
									File.Delete(sNomeCompletoFile)
								Else
									Exit Sub
								End If
							End If

							'Creazione del file di testo
							SistemaSpaziTXT = My.Computer.FileSystem.OpenTextFileWriter(sNomeCompletoFile, False, System.Text.ASCIIEncoding.ASCII)

							NRecordScritto = 0

							'scrittura record di testa filetizzato
							SistemaSpaziTXT.WriteLine(RecordAdiTesta(CodiceFiscaDlInvio))
							NRecordScritto = NRecordScritto + 1
						End If

					Loop
					rstAPPOGGIO2.Close()


					'Quadro TU
					rstAPPOGGIO2.Open("SELECT * FROM TU WHERE ID=" & Val(rig.Cells(1).Value & "") & " ORDER BY PROGRESSIVO", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
					' TU lines take three rows of fourteen fields. The foreign residence city and
					' the residence address are split like the other long texts.
					Do While rstAPPOGGIO2.EOF <> True

						For i1 = 1 To 3

							If i1 = 1 Then
								sTempRecord = ""
								For ff = 1 To 7
									sCampiRecordA(ff) = ""
								Next

								sCampiRecordA(1) = "D"
								sCampiRecordA(2) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("CF").Value, 16, "AN") 'Codice Fiscale Soggetto Trasmittente
								sCampiRecordA(3) = FormattaStringaCPosizionali(y2, 8, "NU") 'Progressivo Invio soggetto Riepilogativo
								sCampiRecordA(4) = Space(3)
								sCampiRecordA(5) = Space(25)
								sCampiRecordA(6) = Space(20)
								sCampiRecordA(7) = FormattaStringaCPosizionali("01234567890", 16, "AN") 'Codice Fiscale Intermediario
								For ff = 1 To 7
									sTempRecord = sTempRecord & sCampiRecordA(ff)
								Next

							End If

							' Fourteen fields are cleared and joined per TU slot.
							For ff = 1 To 14
								sCampiRecordB(ff) = ""
							Next

							Dim nome6 As String
							nome6 = "TU00"
							If i1 > 9 Then
								nome6 = "TU0"
							End If


							If rstAPPOGGIO2.EOF <> True Then

								If rstAPPOGGIO2.Fields("COGNOME").Value <> "" Then
									If Len(rstAPPOGGIO2.Fields("COGNOME").Value) > 16 Then

										For y1 = 1 To Len(rstAPPOGGIO2.Fields("COGNOME").Value)
											If y1 = 1 Then
												sCampiRecordB(1) = nome6 & i1 & "001" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("COGNOME").Value, y1, 16), "AN")
											End If
											If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
												sCampiRecordB(1) = sCampiRecordB(1) & nome6 & i1 & "001" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("COGNOME").Value, y1, 15), "AN")
											End If

										Next


									Else
										sCampiRecordB(1) = nome6 & i1 & "001" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("COGNOME").Value, "AN")
									End If


								End If

								If rstAPPOGGIO2.Fields("NOME").Value <> "" Then
									If Len(rstAPPOGGIO2.Fields("NOME").Value) > 16 Then

										For y1 = 1 To Len(rstAPPOGGIO2.Fields("NOME").Value)
											If y1 = 1 Then
												sCampiRecordB(2) = nome6 & i1 & "002" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("NOME").Value, y1, 16), "AN")
											End If
											If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
												sCampiRecordB(2) = sCampiRecordB(2) & nome6 & i1 & "002" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("NOME").Value, y1, 15), "AN")
											End If

										Next


									Else
										sCampiRecordB(2) = nome6 & i1 & "002" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("NOME").Value, "AN")
									End If
								End If

								If rstAPPOGGIO2.Fields("DATA_NASCITA").Value <> "" Then
									sCampiRecordB(3) = nome6 & i1 & "003" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DATA_NASCITA").Value, "DT")
								End If
								' COMUNE_NASCITA is assigned twice to field 004. First the whole
								' value is assigned; then the block below rewrites it, split when
								' longer than 16 characters. The second assignment is the one
								' written.
								If rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value <> "" Then
									sCampiRecordB(4) = nome6 & i1 & "004" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value, "AN")
								End If
								If rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value <> "" Then
									If Len(rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value) > 16 Then

										For y1 = 1 To Len(rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value)
											If y1 = 1 Then
												sCampiRecordB(4) = nome6 & i1 & "004" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value, y1, 16), "AN")
											End If
											If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
												sCampiRecordB(4) = sCampiRecordB(4) & nome6 & i1 & "004" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value, y1, 15), "AN")
											End If

										Next


									Else
										sCampiRecordB(4) = nome6 & i1 & "004" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("COMUNE_NASCITA").Value, "AN")
									End If
								End If
								If rstAPPOGGIO2.Fields("PROVINCIA_NASCITA").Value <> "" Then
									sCampiRecordB(5) = nome6 & i1 & "005" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("PROVINCIA_NASCITA").Value, "PN")
								End If
								' CITTA_ESTERO_RESIDENZA and INDIRIZZO_RESIDENZA use the same
								' splitting. STATO_ESTERO_RESIDENZA is written whole with the "NU"
								' type.
								If rstAPPOGGIO2.Fields("CITTA_ESTERO_RESIDENZA").Value <> "" Then
									If Len(rstAPPOGGIO2.Fields("CITTA_ESTERO_RESIDENZA").Value) > 16 Then

										For y1 = 1 To Len(rstAPPOGGIO2.Fields("CITTA_ESTERO_RESIDENZA").Value)
											If y1 = 1 Then
												sCampiRecordB(6) = nome6 & i1 & "006" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("CITTA_ESTERO_RESIDENZA").Value, y1, 16), "AN")
											End If
											If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
												sCampiRecordB(6) = sCampiRecordB(6) & nome6 & i1 & "006" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("CITTA_ESTERO_RESIDENZA").Value, y1, 15), "AN")
											End If

										Next


									Else
										sCampiRecordB(6) = nome6 & i1 & "006" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("CITTA_ESTERO_RESIDENZA").Value, "AN")
									End If
								End If
								If rstAPPOGGIO2.Fields("STATO_ESTERO_RESIDENZA").Value <> "" Then
									sCampiRecordB(7) = nome6 & i1 & "007" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("STATO_ESTERO_RESIDENZA").Value, "NU")
								End If

								If rstAPPOGGIO2.Fields("INDIRIZZO_RESIDENZA").Value <> "" Then
									If Len(rstAPPOGGIO2.Fields("INDIRIZZO_RESIDENZA").Value) > 16 Then

										For y1 = 1 To Len(rstAPPOGGIO2.Fields("INDIRIZZO_RESIDENZA").Value)
											If y1 = 1 Then
												sCampiRecordB(8) = nome6 & i1 & "008" & FormattaStringaCNonPosizionali(Mid(rstAPPOGGIO2.Fields("INDIRIZZO_RESIDENZA").Value, y1, 16), "AN")
											End If
											If y1 = 17 Or y1 = 32 Or y1 = 47 Or y1 = 62 Or y1 = 77 Or y1 = 92 Or y1 = 107 Or y1 = 122 Or y1 = 137 Then
												sCampiRecordB(8) = sCampiRecordB(8) & nome6 & i1 & "008" & FormattaStringaCNonPosizionali("+" & Mid(rstAPPOGGIO2.Fields("INDIRIZZO_RESIDENZA").Value, y1, 15), "AN")
											End If

										Next


									Else
										sCampiRecordB(8) = nome6 & i1 & "008" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("INDIRIZZO_RESIDENZA").Value, "AN")
									End If
								End If

								If rstAPPOGGIO2.Fields("DATA_DOC").Value <> "" Then
									sCampiRecordB(9) = nome6 & i1 & "009" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DATA_DOC").Value, "DT")
								End If
								If rstAPPOGGIO2.Fields("DATA_REG").Value <> "" Then
									sCampiRecordB(10) = nome6 & i1 & "010" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("DATA_REG").Value, "DT")
								End If
								If rstAPPOGGIO2.Fields("N_DOC").Value <> "" Then
									sCampiRecordB(11) = nome6 & i1 & "011" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("N_DOC").Value, "AN")
								End If
								If rstAPPOGGIO2.Fields("IMPORTO").Value <> 0 Then
									sCampiRecordB(12) = nome6 & i1 & "012" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("IMPORTO").Value, "NP")
								End If
								If rstAPPOGGIO2.Fields("IMPOSTA").Value <> 0 Then
									sCampiRecordB(13) = nome6 & i1 & "013" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("IMPOSTA").Value, "NP")
								End If
								If rstAPPOGGIO2.Fields("CONFERMA_IMPORTO").Value <> "" Then
									sCampiRecordB(14) = nome6 & i1 & "014" & FormattaStringaCNonPosizionali(rstAPPOGGIO2.Fields("CONFERMA_IMPORTO").Value, "CB")
								End If

								' One TU row is consumed per slot.
								rstAPPOGGIO2.MoveNext()

							End If

							For ff = 1 To 14
								sTempRecord = sTempRecord & sCampiRecordB(ff)
							Next

						Next

						sCampiRecordA(8) = Space(1897 - Len(sTempRecord))
						sCampiRecordA(9) = "A"
						For ff = 8 To 9
							sTempRecord = sTempRecord & sCampiRecordA(ff)
						Next
						SistemaSpaziTXT.WriteLine(sTempRecord)

						NRecordScritto = NRecordScritto + 1

						' y2 advances for the TU line. The counter is reset to 1 for the next
						' company.
						y2 = y2 + 1

						totRecordC = totRecordC + 1


						' This is the last rollover check of the company block. No check follows
						' the E line.
						If NRecordScritto >= LimiteRecordXFile And TotInvii > 1 Then
							'Scrittura di un record di CODA e chiusura del file
							SistemaSpaziTXT.WriteLine(RecordZdiCoda(totAziende, totRecordB, totRecordC, totRecordD))
							ProgrInvio = ProgrInvio + 1
							FileClose(1)
							SistemaSpaziTXT.Close()

							'Costruzione del nome file
							sNomeCompletoFile = sPercorsoFile & "\POLIV2017_" & FormattaDataFile(FormatDateTime(Now, DateFormat.ShortDate)) & "_" & ProgrInvio & "_" & TotInvii

							'Controllo preliminare sul file esportato
							If File.Exists(sNomeCompletoFile) = True Then
								If MsgBox("File già esistente. Sovrascrivo?", vbQuestion Or vbYesNo Or vbDefaultButton2) = vbYes Then
									File.Delete(sNomeCompletoFile)
								Else
									Exit Sub
								End If
							End If

							'Creazione del file di testo
							SistemaSpaziTXT = My.Computer.FileSystem.OpenTextFileWriter(sNomeCompletoFile, False, System.Text.ASCIIEncoding.ASCII)

							NRecordScritto = 0

							'scrittura record di testa filetizzato
							SistemaSpaziTXT.WriteLine(RecordAdiTesta(CodiceFiscaDlInvio))
							NRecordScritto = NRecordScritto + 1
						End If

					Loop
					rstAPPOGGIO2.Close()

					'Aziende - Totale operazioni ()
					'********************************************************************************************************************************************
					'CONTABILITA' - generazione RECORD di TOTALE DEI DIVERSI MODELLI        
					'********************************************************************************************************************************************
					totRecordD = totRecordD + 1
					'azzeramento variabili
					sTempRecord = ""
					' One E line closes each company's block. totRecordD counts these lines for
					' the trailer.
					For ff = 1 To 7
						sCampiRecordA(ff) = ""
					Next

					'valorizzazione campi del record E
					sCampiRecordA(1) = "E" 'Tipo record fisso 
					sCampiRecordA(2) = FormattaStringaCPosizionali(rstAPPOGGIO.Fields("CF").Value, 16, "AN") 'Codice Fiscale Soggetto Trasmittente
					' Like the B record, the E line carries progressive 1 rather than a running
					' counter.
					sCampiRecordA(3) = FormattaStringaCPosizionali("1", 8, "NU") 'Progressivo Invio soggetto Riepilogativo

					'Spazio per la riservatezza dei dati
					sCampiRecordA(4) = Space(3)
					sCampiRecordA(5) = Space(25)
					sCampiRecordA(6) = Space(20)
					sCampiRecordA(7) = FormattaStringaCPosizionali("01234567890", 16, "AN") 'Codice Fiscale Intermediario

					For ff = 1 To 7
						sTempRecord = sTempRecord & sCampiRecordA(ff)
					Next
					For ff = 1 To 15
						sCampiRecordB(ff) = ""
					Next

					' The E totals come from columns of the front-page row, not from the module
					' rows just exported. Each total is written under its TA code only when it is
					' non-zero.
					If rst.Fields("FA001").Value <> 0 Then
						sCampiRecordB(1) = "TA001001" & FormattaStringaCNonPosizionali(rst.Fields("FA001").Value, "NP")
					End If
					If rst.Fields("SA002").Value <> 0 Then
						sCampiRecordB(2) = "TA002001" & FormattaStringaCNonPosizionali(rst.Fields("SA002").Value, "NP")
					End If

					' BL contributes three totals, TA003001 to TA003003, and FE and FR two each.
					' The other modules contribute one each.
					If rst.Fields("BL003_1").Value <> 0 Then
						sCampiRecordB(3) = "TA003001" & FormattaStringaCNonPosizionali(rst.Fields("BL003_1").Value, "NP")
					End If
					If rst.Fields("BL003_2").Value <> 0 Then
						sCampiRecordB(4) = "TA003002" & FormattaStringaCNonPosizionali(rst.Fields("BL003_2").Value, "NP")
					End If
					If rst.Fields("BL003_3").Value <> 0 Then
						sCampiRecordB(5) = "TA003003" & FormattaStringaCNonPosizionali(rst.Fields("BL003_3").Value, "NP")
					End If

					If rst.Fields("FE004_1").Value <> 0 Then
						sCampiRecordB(6) = "TA004001" & FormattaStringaCNonPosizionali(rst.Fields("FE004_1").Value, "NP")
					End If
					If rst.Fields("FE004_2").Value <> 0 Then
						sCampiRecordB(7) = "TA004002" & FormattaStringaCNonPosizionali(rst.Fields("FE004_2").Value, "NP")
					End If

					If rst.Fields("FR005_1").Value <> 0 Then
						sCampiRecordB(8) = "TA005001" & FormattaStringaCNonPosizionali(rst.Fields("FR005_1").Value, "NP")
					End If
					If rst.Fields("FR005_2").Value <> 0 Then
						sCampiRecordB(9) = "TA005002" & FormattaStringaCNonPosizionali(rst.Fields("FR005_2").Value, "NP")
					End If

					If rst.Fields("NE006").Value <> 0 Then
						sCampiRecordB(10) = "TA006001" & FormattaStringaCNonPosizionali(rst.Fields("NE006").Value, "NP")
					End If
					If rst.Fields("NR007").Value <> 0 Then
						sCampiRecordB(11) = "TA007001" & FormattaStringaCNonPosizionali(rst.Fields("NR007").Value, "NP")
					End If
					If rst.Fields("DF008").Value <> 0 Then
						sCampiRecordB(12) = "TA008001" & FormattaStringaCNonPosizionali(rst.Fields("DF008").Value, "NP")
					End If

					If rst.Fields("FN009").Value <> 0 Then
						sCampiRecordB(13) = "TA009001" & FormattaStringaCNonPosizionali(rst.Fields("FN009").Value, "NP")
					End If
					If rst.Fields("SE010").Value <> 0 Then
						sCampiRecordB(14) = "TA010001" & FormattaStringaCNonPosizionali(rst.Fields("SE010").Value, "NP")
					End If

					If rst.Fields("TU011").Value <> 0 Then
						sCampiRecordB(15) = "TA011001" & FormattaStringaCNonPosizionali(rst.Fields("TU011").Value, "NP")
					End If

					' Up to fifteen total fields follow the 89-character prefix.
					For ff = 1 To 15
						sTempRecord = sTempRecord & sCampiRecordB(ff)
					Next

					'completa il record
					sCampiRecordA(8) = Space(1897 - Len(sTempRecord))
					sCampiRecordA(9) = "A"
					For ff = 8 To 9
						sTempRecord = sTempRecord & sCampiRecordA(ff)
					Next
					' No rollover check follows the E line. The limit is tested again after the
					' next company's B line, or not at all if this was the last company.
					SistemaSpaziTXT.WriteLine(sTempRecord)

					NRecordScritto = NRecordScritto + 1

					'aggiorna record INVIATO
					rst.Fields("INVIATO").Value = True
					' INVIATO is set only after the E line is written, so a row is marked sent
					' once its whole block is in the file. The keyset, optimistic open of rst is
					' what allows the Update.
					rst.Update()
					' The company recordset is closed per row, inside the EOF test where it was
					' opened.
					rstAPPOGGIO.Close()

				End If
				' rst is closed outside the EOF test, so it is released even when no front-page
				' row matched the ID.
				rst.Close()
			End If

		Next

		' The final trailer carries the totals of the whole run. It is written even when no row
		' was checked, which leaves a file holding only the A and Z lines.
		SistemaSpaziTXT.WriteLine(RecordZdiCoda(totAziende, totRecordB, totRecordC, totRecordD))
		NRecordScritto = NRecordScritto + 1

		FileClose(1)
		SistemaSpaziTXT.Close()

		' The UI is restored before the closing message so the form is usable again once the
		' message is dismissed.
		UseWaitCursor = False
		Cursor = Cursors.Default
		Me.lblAttesa.Visible = False
		Me.Enabled = True

		' With one file, the message gives the full name. With several, it shows "_X_" in place of
		' the file number. The date part is recomputed from Now, not taken from the names actually
		' written.
		If TotInvii <= 1 Then
			MsgBox("Creazione file terminata. Nome file creato: POLIV2017_" & FormattaDataFile(FormatDateTime(Now, DateFormat.ShortDate)) & "_" & ProgrInvio & "_" & TotInvii & ".", vbInformation, Me.Text)
		Else
			MsgBox("Creazione file terminata. Creati " & TotInvii & " file con nome: POLIV2017_" & FormattaDataFile(FormatDateTime(Now, DateFormat.ShortDate)) & "_X_" & TotInvii & ".", vbInformation, Me.Text)
		End If

		' Resetting the shared counters makes the next click start again from file 1 with an empty
		' line count.
		TotInvii = 1
		ProgrInvio = 1
		NRecordScritto = 0
		' RichiamaModelli runs only when the combo holds a non-blank value.
		If Trim(cmbCF.SelectedValue) <> "" Then
			RichiamaModelli()
		End If
		' Exit Sub keeps the normal path from falling into the error label.
		Exit Sub

ERR_cmdTelematico:
		' Resume Next continues with the statement after the one that failed. When GestioneERRORE
		' returns "N", the writer and recordsets are closed and the form re-enabled before the sub ends.
		If GestioneERRORE(Err.Number, Err.Description, Me.Text & " cmdTelematico_Click", False) <> "N" Then
			Resume Next
		End If
		ChiudiInvio(SistemaSpaziTXT, rst, rstAPPOGGIO, rstAPPOGGIO2)

	End Sub

	'Chiude il file e i recordset aperti e riattiva la form
	Private Sub ChiudiInvio(ByVal sw As StreamWriter, ByVal ParamArray rs() As Recordset)
		' Nothing entries and recordsets that are no longer open are skipped, since ADO raises an
		' error when Close is called on a closed recordset. ParamArray lets each caller pass
		' whatever recordsets it holds. The cursor, label and form are then restored exactly as at
		' the normal end of the export.
		If sw IsNot Nothing Then sw.Close()
		For Each r As Recordset In rs
			If r IsNot Nothing AndAlso r.State <> ObjectStateEnum.adStateClosed Then r.Close()
		Next
		UseWaitCursor = False
		Cursor = Cursors.Default
		Me.lblAttesa.Visible = False
		Me.Enabled = True
	End Sub

End Class
