' Imports the selected company's VAT movements, receipts and registry data from the Abaco database
' into the grids of frmModello. The data goes in either as totals per counterpart
' (ImportaAggregati) or as one row per document (ImportaDettagliato), and ImportaAbaco picks the
' path from a code. Both paths open BaseAbaco through ApriDBAbaco and disable the form. They then
' fill one grid after another, call CalcolaTotali once each grid is complete, and close the
' connection at the end. Every grid row is assembled in the shared Dato array, which SvuotaDato
' blanks before most rows, and is passed by position to AggiungiRiga, so slot numbers must follow
' each grid's column order. Counterparts with missing identifiers are written by CreaLog to a text
' file on the desktop; each import deletes that file when it starts, and finding the file when it
' ends is what triggers the anomaly prompt.
#Region "Imports"

Imports System.IO

Imports ADODB

#End Region

''' <summary>
''' The procedures take no connection, company or form as parameters: they all work on BaseAbaco,
''' CodAnaAzienda, Dato, InsRigoDaImportazione and frmModello, so these must be ready before
''' ImportaAbaco is called.
''' </summary>
Module basImportaAbaco

#Region "Procedure pubbliche"

    ''' <summary>
    ''' Dispatches on the code it receives: "A" runs the aggregated import and "D" the detailed one,
    ''' "BL" and "SE" only show a not-handled warning, and any other value, an empty string
    ''' included, matches no case at all. Messaggio is called after the Select in every case, also
    ''' when an import left early because ApriDBAbaco failed.
    ''' </summary>
    Public Sub ImportaAbaco(ByVal TipoDati_A_D_BL_SE As String)

        Select Case TipoDati_A_D_BL_SE

            Case "A"
                ImportaAggregati()

            Case "BL"
                MsgBox("Casistica non gestita!", vbExclamation + vbOKOnly, "Abaco Enterprise")

            Case "D"
                ImportaDettagliato()

            Case "SE"
                MsgBox("Casistica non gestita!", vbExclamation + vbOKOnly, "Abaco Enterprise")

        End Select
        Messaggio()
    End Sub

#End Region

#Region "Procedure private"

    ''' <summary>
    ''' Fills three grids in sequence from BaseAbaco: FA with totals per domestic counterpart, SA
    ''' with receipts of 3600 or more grouped by fiscal code, and BL with registry data and totals
    ''' per foreign counterpart whose state is not flagged IntraUE. FA and BL read the same distinct
    ''' list of counterpart codes and apply the same two-pass scan of that counterpart's movements.
    ''' </summary>
    Private Sub ImportaAggregati()

        ' Any runtime error in this sub jumps to gest_error. Unless GestioneERRORE answers "N",
        ' processing goes on, so a failed field read inside a loop leaves that Dato slot as it was
        ' and the loop continues with the next statement.
        On Error GoTo gest_error

        ' ApriDBAbaco opens BaseAbaco. When it fails, nothing on the form has been changed yet, so
        ' leaving here needs no restore step.
        If ApriDBAbaco() = False Then
            Exit Sub
        End If

        Dim DeskTop As String
        DeskTop = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)

        ' The anomaly file is removed before anything can be logged, because only its existence at
        ' the end of the run decides between the anomaly prompt and the plain completion message.
        If File.Exists(DeskTop & "\abacospesometro2017.txt") Then
            File.Delete(DeskTop & "\abacospesometro2017.txt")
        End If

        ' RR walks the outer list, RR1 the movements of one counterpart, and RR2 only the rows
        ' with NRigo=1. Each is reopened on every pass, so every Open must be matched by a Close
        ' before the same object is opened again.
        Dim RR As New ADODB.Recordset
        Dim RR1 As New ADODB.Recordset
        Dim RR2 As New ADODB.Recordset

        Dim AnnoIVA As String

        ' The year is fixed: the integer 2016 is converted to the string "2016" and concatenated
        ' as a quoted value into every MovIVA and CorrispettiviGest3000 query below.
        AnnoIVA = 2016

        ' InsRigoDaImportazione stays True until the end of the run, or until the "N" branch of
        ' gest_error, sets it back to False. The form is disabled with a wait cursor and the
        ' progress bar shown, and DoEvents lets it repaint before the long queries start.
        InsRigoDaImportazione = True
        frmModello.Enabled = False
        frmModello.UseWaitCursor = True
        frmModello.Cursor = Cursors.WaitCursor
        frmModello.stbPanelLeftTempo.Visible = True
        frmModello.pgbTempo.Visible = True
        System.Windows.Forms.Application.DoEvents()

        'ELENCO FATTURE EMESSE
        Dim Filtro As String
        ' Filtro is empty but is concatenated into the FA and BL queries, so any extra condition
        ' placed here must begin with " AND " to keep the SQL valid.
        Filtro = ""

        Dim Griglia As Janus.Windows.GridEX.GridEX
        Griglia = frmModello.rptcFA

        ' One row per distinct counterpart code of the company for the year. Blank codes are left
        ' out, and ORDER BY gives a stable processing order.
        RR.Open("SELECT CodCF FROM MovIVA WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "' AND AnnoIVA='" & AnnoIVA & "'" & Filtro & " AND CodCF<>'' GROUP BY CodCF ORDER BY CodCF", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        If Not RR.EOF Then
            ' MoveLast followed by MoveFirst makes the keyset cursor report its full RecordCount.
            ' The bar maximum is the count plus one, so 40 codes give a maximum of 41. With an
            ' empty list, the bar keeps its previous maximum and value.
            RR.MoveLast()
            RR.MoveFirst()
            frmModello.pgbTempo.Maximum = RR.RecordCount + 1
            frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
        End If

        Dim PIVA As String
        Dim CFA As String

        Do While Not RR.EOF

            ' Only counterparts whose IDStato is null or 0, or whose registry row is missing, go
            ' into FA; foreign codes are left to the BL section. The progress bar is advanced only
            ' inside this branch.
            If AnaEstera(RR.Fields("CodCF").Value) = False Then

                ' Blanks every Dato slot so that no value from the previous counterpart can reach
                ' this row.
                SvuotaDato()

                'PartitaIVA
                PIVA = PIVAAna(RR.Fields("CodCF").Value)

                'Codice fiscale
                CFA = ""
                ' The fiscal code is read only when the VAT number is blank. A counterpart that
                ' has both therefore gets an empty Dato(2).
                If Trim(PIVA) = "" Then
                    CFA = CFAAna(RR.Fields("CodCF").Value)
                End If

                ' VBL only truncates. A VAT number stored as "IT 01234567890" becomes
                ' "IT01234567890" after TogliSpazi, then "IT012345678" after being cut to 11
                ' characters. The fiscal code is also uppercased after its cut to 16.
                Dato(1) = VBL(TogliSpazi(PIVA), 11)
                Dato(2) = UCase(VBL(TogliSpazi(CFA), 16))
                Dato(3) = ""

                ' In VB.NET a local declared inside a loop body without an initializer keeps its
                ' value from the previous iteration, so every counter and total is reset
                ' explicitly before use.
                Dim NVeIta As Long
                NVeIta = 0

                Dim NAqIta As Long
                NAqIta = 0

                Dim ImponVeIta As Double
                ImponVeIta = 0

                Dim ImponAQIta As Double
                ImponAQIta = 0

                Dim ImpostaVeIta As Double
                ImpostaVeIta = 0

                Dim ImpostaAQIta As Double
                ImpostaAQIta = 0

                Dim ImponAQSan As Double
                ImponAQSan = 0

                Dim ImponVeSan As Double
                ImponVeSan = 0

                Dim ImpostaAQSan As Double
                ImpostaAQSan = 0

                Dim ImpostaVeSan As Double
                ImpostaVeSan = 0

                ' All movement rows of this counterpart for the year outside IntraUE, of any
                ' register type. RR1 is read twice: first to decide whether anything counts, then
                ' to sum the amounts.
                RR1.Open("SELECT * FROM MovIVA WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "' AND AnnoIVA='" & AnnoIVA & "'" & Filtro & " AND CodCF='" & SqlTesto(RR.Fields("CodCF").Value) & "' AND IntraUE=0", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

                Dim Existe As Boolean
                Existe = False
                ' Existe becomes True as soon as one row carries a CodiceIVA not typed "Escluso".
                ' A counterpart whose rows are all excluded gets no FA row at all. MoveFirst
                ' rewinds RR1 for the summing loop.
                If RR1.EOF = False Then
                    Do While Not RR1.EOF
                        If CodiceIVADaconsiderare(RR1.Fields("CodiceIVA").Value) = True Then
                            Existe = True
                        End If
                        RR1.MoveNext()
                    Loop
                    RR1.MoveFirst()
                End If

                If Existe Then

                    If Not RR1.EOF Then
                        ' Counts the rows with NRigo=1. Notes (SNC true) count on the opposite
                        ' side: a VE note adds to NAqIta and an AQ note to NVeIta. These rows are
                        ' not filtered by CodiceIVA, so a document with only excluded lines is
                        ' still counted unless its side's totals later turn out to be zero.
                        RR2.Open("SELECT * FROM MovIVA WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "' AND AnnoIVA='" & AnnoIVA & "'" & Filtro & " AND CodCF='" & SqlTesto(RR.Fields("CodCF").Value) & "' AND IntraUE=0  AND NRigo=1", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                        Do While Not RR2.EOF
                            If RR2.Fields("TipoRegistro").Value = "VE" Then
                                If RR2.Fields("SNC").Value = False Then
                                    NVeIta = NVeIta + 1
                                Else
                                    NAqIta = NAqIta + 1
                                End If
                            Else
                                If RR2.Fields("TipoRegistro").Value = "AQ" Then
                                    If RR2.Fields("SNC").Value = False Then
                                        NAqIta = NAqIta + 1
                                    Else
                                        NVeIta = NVeIta + 1
                                    End If
                                End If
                            End If
                            RR2.MoveNext()
                        Loop
                        RR2.Close()
                    End If

                    Do While Not RR1.EOF

                        ' Amounts come only from lines with a considered CodiceIVA. The same
                        ' pairing as the counts applies: normal VE lines and AQ notes form one
                        ' side (ImponVeIta, ImponAQSan), and normal AQ lines and VE notes form the
                        ' other (ImponAQIta, ImponVeSan). A TipoRegistro other than VE or AQ adds
                        ' nothing.
                        If CodiceIVADaconsiderare(RR1.Fields("CodiceIVA").Value) Then

                            If RR1.Fields("TipoRegistro").Value = "VE" Then
                                'Fatture emesse
                                If RR1.Fields("SNC").Value = False Then
                                    ImponVeIta = ImponVeIta + CDbl(RR1.Fields("Imponibile").Value)
                                    ImpostaVeIta = ImpostaVeIta + CDbl(RR1.Fields("Imposta").Value)
                                Else
                                    ImponVeSan = ImponVeSan + CDbl(RR1.Fields("Imponibile").Value)
                                    ImpostaVeSan = ImpostaVeSan + CDbl(RR1.Fields("Imposta").Value)
                                End If
                            Else
                                If RR1.Fields("TipoRegistro").Value = "AQ" Then
                                    'Fatture Ricevute
                                    If RR1.Fields("SNC").Value = False Then
                                        ImponAQIta = ImponAQIta + CDbl(RR1.Fields("Imponibile").Value)
                                        ImpostaAQIta = ImpostaAQIta + CDbl(RR1.Fields("Imposta").Value)
                                    Else
                                        ImponAQSan = ImponAQSan + CDbl(RR1.Fields("Imponibile").Value)
                                        ImpostaAQSan = ImpostaAQSan + CDbl(RR1.Fields("Imposta").Value)
                                    End If
                                End If
                            End If

                        End If

                        RR1.MoveNext()

                    Loop

                    ' Totals are rounded once per counterpart, after summing the raw amounts. CLng
                    ' rounds halves to the even integer, so 1234.5 becomes 1234 and 1235.5 becomes
                    ' 1236.
                    ImponVeIta = CLng(ImponVeIta)
                    ImpostaVeIta = CLng(ImpostaVeIta)

                    ImponAQSan = CLng(ImponAQSan)
                    ImpostaAQSan = CLng(ImpostaAQSan)

                    ' A side whose rounded taxable amounts and taxes add up to zero reports no
                    ' documents. For example, three VE rows counted above whose lines were all
                    ' excluded leave all four totals at 0, so NVeIta drops from 3 to 0. A positive
                    ' and a negative total that cancel out also give 0.
                    If (ImponVeIta + ImpostaVeIta + ImponAQSan + ImpostaAQSan) = 0 Then
                        NVeIta = 0
                    End If

                    ImponAQIta = CLng(ImponAQIta)
                    ImpostaAQIta = CLng(ImpostaAQIta)

                    ImponVeSan = CLng(ImponVeSan)
                    ImpostaVeSan = CLng(ImpostaVeSan)

                    ' Same rule for the other side: NAqIta is cleared when the normal purchase
                    ' totals and the sales-note totals add up to zero.
                    If (ImponAQIta + ImpostaAQIta + ImponVeSan + ImpostaVeSan) = 0 Then
                        NAqIta = 0
                    End If

                    ' TogliSpazi removes characters such as '-' and ',', so a negative total loses
                    ' its sign: -150 is written as "150". Each amount is then cut to its leftmost
                    ' 9 characters, and each count to 4.
                    Dato(4) = VBL(TogliSpazi(NVeIta), 4)
                    Dato(5) = VBL(TogliSpazi(NAqIta), 4)
                    Dato(6) = ""
                    Dato(7) = VBL(TogliSpazi(ImponVeIta), 9)
                    Dato(8) = VBL(TogliSpazi(ImpostaVeIta), 9)
                    ' Dato(6), Dato(9) and Dato(14) are fixed placeholders. The "0" strings are
                    ' turned into numbers by the loop below together with the computed amounts.
                    Dato(9) = "0"
                    Dato(10) = VBL(TogliSpazi(ImponAQSan), 9)
                    Dato(11) = VBL(TogliSpazi(ImpostaAQSan), 9)
                    Dato(12) = VBL(TogliSpazi(ImponAQIta), 9)
                    Dato(13) = VBL(TogliSpazi(ImpostaAQIta), 9)
                    Dato(14) = "0"
                    Dato(15) = VBL(TogliSpazi(ImponVeSan), 9)
                    Dato(16) = VBL(TogliSpazi(ImpostaVeSan), 9)

                    ' Converts slots 7 to 16 to Long so that the grid receives numbers. Any text
                    ' that is not numeric, the empty string included, becomes 0.
                    For X As Integer = 7 To 16
                        If IsNumeric(Dato(X)) = False Then
                            Dato(X) = 0
                        Else
                            Dato(X) = CLng(Dato(X))
                        End If
                    Next

                    'se non c'è né partita iva, né codice fiscale invia il log e stampa lo stesso
                    If Trim(CFA & PIVA) = "" Then
                        ' The row is still added below. The log line only makes the anomaly prompt
                        ' appear at the end of the run.
                        CreaLog("FA - Operazioni documentate da fattura esposte in forma aggregata: Il codice anagrafico " & RR.Fields("CodCF").Value & " non ha né partita iva né codice fiscale")
                    End If

                    ' After the grid and the False flag, AggiungiRiga takes its values by
                    ' position, so the 16 Dato slots must stay in the column order of rptcFA.
                    frmModello.AggiungiRiga(Griglia, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), Dato(13), Dato(14), Dato(15), Dato(16))

                End If

                ' RR1 was opened for every domestic code, whether or not Existe turned True, so it
                ' is closed here in both cases before the next counterpart reopens it.
                RR1.Close()

                frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1

            End If

            RR.MoveNext()

        Loop

        RR.Close()

        System.Windows.Forms.Application.DoEvents()

        ' Totals are computed only once the whole grid has been filled; the preceding DoEvents
        ' lets the form handle pending messages first.
        frmModello.CalcolaTotali(Griglia)

        '###################################################################
        'ELENCO CORRISPETTIVI IVA DOCUMENTATI DAL CONTRIBUENTE

        Griglia = frmModello.rptcSA

        ' SA groups receipts by fiscal code. The condition CodiceFiscale<>'' also leaves out
        ' nulls, since an SQL comparison with NULL is never true.
        RR.Open("SELECT CodiceFiscale FROM CorrispettiviGest3000 WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "' AND AnnoIVA='" & AnnoIVA & "' AND CodiceFiscale<>'' GROUP BY CodiceFiscale ORDER BY CodiceFiscale", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        If Not RR.EOF Then
            RR.MoveLast()
            RR.MoveFirst()
            frmModello.pgbTempo.Maximum = RR.RecordCount + 1
            frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
        End If

        ' SvuotaDato is not called in this loop. Only slots 1 to 4 are passed to the grid, and all
        ' four are rewritten below; slot 1 is rewritten only when the code is not null.
        Do While Not RR.EOF

            Dim NVeCorr As Long
            NVeCorr = 0

            Dim ImponVeCorr As Double
            ImponVeCorr = 0

            ' Only receipts of 3600 or more are counted. A fiscal code whose receipts are all
            ' below the threshold still gets a row with count 0 and amount 0. Example: receipts of
            ' 5000, 4000.50 and 2000 give NVeCorr 2 and ImponVeCorr 9000.50, which CLng rounds to
            ' 9000.
            RR1.Open("SELECT * FROM CorrispettiviGest3000 WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "' AND AnnoIVA='" & AnnoIVA & "' AND CodiceFiscale='" & SqlTesto(RR.Fields("CodiceFiscale").Value) & "' AND Importo>=3600", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            Do While Not RR1.EOF
                NVeCorr = NVeCorr + 1
                ImponVeCorr = ImponVeCorr + CDbl(RR1.Fields("Importo").Value)
                RR1.MoveNext()
            Loop

            ' RR1 must be closed here because it is reopened for the next fiscal code in the same
            ' loop.
            RR1.Close()

            ImponVeCorr = CLng(ImponVeCorr)

            If IsDBNull(RR.Fields("CodiceFiscale").Value) = False Then
                Dato(1) = VBL(TogliSpazi(RR.Fields("CodiceFiscale").Value), 16)
            End If

            Dato(2) = VBL(TogliSpazi(NVeCorr), 4)
            Dato(3) = VBL(TogliSpazi(ImponVeCorr), 9)
            Dato(4) = ""

            ' Four values after the flag, in the column order of rptcSA.
            frmModello.AggiungiRiga(Griglia, False, Dato(1), Dato(2), Dato(3), Dato(4))

            frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1

            RR.MoveNext()

        Loop

        RR.Close()

        System.Windows.Forms.Application.DoEvents()

        frmModello.CalcolaTotali(Griglia)

        '###################################################################
        'ELENCO OPERAZIONI EFFETTUATE CON SOGGETTI RESIDENTI, DOMICILIATI O STABILITI IN PAESI BLACK LIST
        '(DL 40 MANOVRA CORRETTIVA BIS, ART 2-QUATER, COMMA 4, LETTERA B, 1 PERIODO)

        Griglia = frmModello.rptcBL

        ' Same distinct list of counterpart codes as FA; this time only the foreign ones are kept.
        RR.Open("SELECT CodCF FROM MovIVA WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "' AND AnnoIVA='" & AnnoIVA & "'" & Filtro & " AND CodCF<>'' GROUP BY CodCF ORDER BY CodCF", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        If Not RR.EOF Then
            RR.MoveLast()
            RR.MoveFirst()
            frmModello.pgbTempo.Maximum = RR.RecordCount + 1
            frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
        End If

        Do While Not RR.EOF

            ' A counterpart enters BL when its IDStato is nonzero and its state is not flagged
            ' IntraUE in StatiEsteri. A state id that has no StatiEsteri row passes this test too.
            If AnaEstera(RR.Fields("CodCF").Value) = True Then

                If AnaEsteraNoIntra(RR.Fields("CodCF").Value) = False Then

                    SvuotaDato()

                    Dim RR0 As New ADODB.Recordset
                    ' Dim with As New inside the loop body runs again on every pass, so RR0 is a
                    ' fresh Recordset for each counterpart and is closed further down, after its
                    ' fields have been copied.
                    RR0.Open("SELECT * FROM Anagrafiche WHERE CodiceAna='" & SqlTesto(RR.Fields("CodCF").Value) & "'", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

                    ' When no Anagrafiche row exists, slots 1 to 10 stay empty, but the movement
                    ' totals below are still computed and the row is still added. Persona = 1
                    ' selects the natural-person layout in slots 1 to 6, read from AnaPerFis
                    ' through CodicePF; any other value selects the company layout in slots 7 to
                    ' 10.
                    If RR0.EOF = False Then

                        'Cognome
                        'Nome
                        'Data nascita
                        'Comune nascita
                        'Provincia nascita
                        'Stato nascita

                        If RR0.Fields("Persona").Value = 1 Then
                            ' A null or blank CodicePF, or a missing AnaPerFis row, leaves slots 1
                            ' to 6 empty for a natural person.
                            If IsDBNull(RR0.Fields("CodicePF").Value) = False Then
                                If Trim(RR0.Fields("CodicePF").Value) <> "" Then

                                    Dim RR_A As New ADODB.Recordset
                                    RR_A.Open("SELECT * FROM AnaPerFis WHERE CodiceAna='" & SqlTesto(RR0.Fields("CodicePF").Value) & "'", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                                    If RR_A.EOF = False Then

                                        If IsDBNull(RR_A.Fields("Cognome").Value) = False Then
                                            Dato(1) = VBL(RR_A.Fields("Cognome").Value, 24)
                                        End If

                                        If IsDBNull(RR_A.Fields("Nome").Value) = False Then
                                            Dato(2) = VBL(RR_A.Fields("Nome").Value, 20)
                                        End If

                                        If IsDBNull(RR_A.Fields("DataNascita").Value) = False Then
                                            ' The short date keeps its slashes, but TogliSpazi
                                            ' would drop dots or dashes if the current culture
                                            ' used them as separators. The result is cut to 10
                                            ' characters.
                                            Dato(3) = VBL(TogliSpazi(FormatDateTime(RR_A.Fields("DataNascita").Value, vbShortDate)), 10) 'scheda tributi: DATA NASCITA
                                        End If

                                        If IsDBNull(RR_A.Fields("ComuneNascita").Value) = False Then
                                            Dato(4) = VBL(RR_A.Fields("ComuneNascita").Value, 40)
                                        End If

                                        If IsDBNull(RR_A.Fields("ProvinciaNascita").Value) = False Then
                                            Dato(5) = VBL(TogliSpazi(RR_A.Fields("ProvinciaNascita").Value), 2)
                                        End If

                                        ' CodiceStato_da_IDStato gives "000" when the id has no
                                        ' StatiEsteri row. The code is then stripped and cut to 3
                                        ' characters.
                                        Dato(6) = VBL(TogliSpazi(CodiceStato_da_IDStato(RR0.Fields("IDStato").Value)), 3)

                                    End If
                                    RR_A.Close()

                                End If
                            End If

                        Else

                            'RagioneSociale
                            'Sede Legale: stato
                            'Sede Legale: comune
                            'Sede Legale: indirizzo
                            'Sede Legale: NCIV

                            If IsDBNull(RR0.Fields("RagioneSociale").Value) = False Then
                                ' Company name, town and state go into slots 7 to 9;
                                ' natural-person slots 1 to 6 stay empty in this layout.
                                Dato(7) = VBL(RR0.Fields("RagioneSociale").Value, 60)
                            End If

                            If IsDBNull(RR0.Fields("Comune").Value) = False Then
                                Dato(8) = VBL(RR0.Fields("Comune").Value, 40)
                            End If

                            Dato(9) = VBL(TogliSpazi(CodiceStato_da_IDStato(RR0.Fields("IDStato").Value)), 3)

                            If IsDBNull(RR0.Fields("Indirizzo").Value) = False Then
                                Dato(10) = VBL(RR0.Fields("Indirizzo").Value, 40)
                            End If

                            If IsDBNull(RR0.Fields("NumeroCivico").Value) = False Then
                                ' Appends the street number after a space and cuts again to 40.
                                ' "Via Roma" and "12" give "Via Roma 12"; with a null address the
                                ' result starts with the space, as " 12".
                                Dato(10) = VBL(Dato(10) & " " & RR0.Fields("NumeroCivico").Value, 40)
                            End If

                        End If

                    End If

                    ' Line breaks inside text fields become single spaces. Truncation happened
                    ' first and a CR LF pair turns into one character, so no slot grows past its
                    ' limit.
                    For X As Integer = 1 To 10
                        If Dato(X) <> "" Then
                            Dato(X) = Replace(Dato(X), vbCrLf, " ")
                        End If
                    Next

                    ' Slots 11 to 14 are reset here because only the header scan below writes
                    ' slots 13 and 14.
                    Dato(11) = ""
                    RR0.Close()
                    Dato(12) = ""
                    Dato(13) = ""
                    Dato(14) = ""

                    Dim ImpVe As Double
                    ImpVe = 0
                    Dim ImpAq As Double
                    ImpAq = 0
                    Dim IvaVe As Double
                    IvaVe = 0
                    Dim IvaAq As Double
                    IvaAq = 0
                    Dim ImpAqNC As Double
                    ImpAqNC = 0
                    Dim ImpVeNC As Double
                    ImpVeNC = 0
                    Dim IvaAqNC As Double
                    IvaAqNC = 0
                    Dim IvaVeNC As Double
                    IvaVeNC = 0

                    ' Same two-pass scan of this counterpart's non-IntraUE movements as in FA;
                    ' Existe again decides whether a row is produced.
                    RR1.Open("SELECT * FROM MovIVA WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "' AND AnnoIVA='" & AnnoIVA & "'" & Filtro & " AND CodCF='" & SqlTesto(RR.Fields("CodCF").Value) & "' AND IntraUE=0", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

                    Dim Existe As Boolean
                    Existe = False
                    If RR1.EOF = False Then
                        Do While Not RR1.EOF
                            If CodiceIVADaconsiderare(RR1.Fields("CodiceIVA").Value) = True Then
                                Existe = True
                            End If
                            RR1.MoveNext()
                        Loop
                        RR1.MoveFirst()
                    End If

                    If Existe Then

                        If Not RR1.EOF Then
                            ' Sets the two nature flags from the rows with NRigo=1. Any AQ row
                            ' sets Dato(14) to "X", and it stays set. Each VE row first sets
                            ' Dato(13) to "X", then clears it when NTESTATAAF or NTestataUE is
                            ' nonzero, so the last VE row read decides. For example, VE rows with
                            ' NTESTATAAF 0 and then 5 leave Dato(13) empty.
                            RR2.Open("SELECT * FROM MovIVA WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "' AND AnnoIVA='" & AnnoIVA & "'" & Filtro & " AND CodCF='" & SqlTesto(RR.Fields("CodCF").Value) & "' AND IntraUE=0  AND NRigo=1", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                            Do While Not RR2.EOF
                                If RR2.Fields("TipoRegistro").Value = "VE" Then
                                    Dato(13) = "X" 'Natura operazione "Fatture emesse" X di default.
                                    If RR2.Fields("NTESTATAAF").Value <> 0 Then
                                        Dato(13) = ""
                                    End If
                                    If RR2.Fields("NTestataUE").Value <> 0 Then
                                        Dato(13) = ""
                                    End If
                                Else
                                    If RR2.Fields("TipoRegistro").Value = "AQ" Then
                                        'Fatture ricevute
                                        Dato(14) = "X" 'Natura operazione "Fatture ricevute" X di default.
                                    End If
                                End If

                                RR2.MoveNext()
                            Loop
                            RR2.Close()
                        End If

                        Do While Not RR1.EOF

                            If CodiceIVADaconsiderare(RR1.Fields("CodiceIVA").Value) Then

                                ' VE lines count only when both NTESTATAAF and NTestataUE are 0,
                                ' whereas AQ lines count whatever those fields hold. Both are
                                ' split by SNC into normal documents and notes.
                                If RR1.Fields("TipoRegistro").Value = "VE" Then
                                    If RR1.Fields("NTESTATAAF").Value = 0 Then
                                        If RR1.Fields("NTestataUE").Value = 0 Then
                                            'Fatture emesse
                                            If RR1.Fields("SNC").Value = False Then
                                                ImpVe = ImpVe + CDbl(RR1.Fields("Imponibile").Value)
                                                IvaVe = IvaVe + CDbl(RR1.Fields("Imposta").Value)
                                            Else
                                                ImpVeNC = ImpVeNC + CDbl(RR1.Fields("Imponibile").Value)
                                                IvaVeNC = IvaVeNC + CDbl(RR1.Fields("Imposta").Value)
                                            End If
                                        End If
                                    End If
                                Else
                                    If RR1.Fields("TipoRegistro").Value = "AQ" Then
                                        'Fatture ricevute
                                        If RR1.Fields("SNC").Value = False Then
                                            ImpAq = ImpAq + CDbl(RR1.Fields("Imponibile").Value)
                                            IvaAq = IvaAq + CDbl(RR1.Fields("Imposta").Value)
                                        Else
                                            ImpAqNC = ImpAqNC + CDbl(RR1.Fields("Imponibile").Value)
                                            IvaAqNC = IvaAqNC + CDbl(RR1.Fields("Imposta").Value)
                                        End If
                                    End If
                                End If

                            End If

                            RR1.MoveNext()

                        Loop

                        ' Each of the eight totals is rounded with CLng, halves to even, only
                        ' after all lines have been summed.
                        ImpVe = CLng(ImpVe)
                        IvaVe = CLng(IvaVe)

                        ImpAqNC = CLng(ImpAqNC)
                        IvaAqNC = CLng(IvaAqNC)

                        ImpAq = CLng(ImpAq)
                        IvaAq = CLng(IvaAq)

                        ImpVeNC = CLng(ImpVeNC)
                        IvaVeNC = CLng(IvaVeNC)

                        ' Column layout: 15 and 16 hold sales, 19 and 20 purchase notes, 21 and 22
                        ' purchases, 24 and 25 sales notes. Slots 17, 18 and 23 are fixed at "0"
                        ' and slot 26 at 0. The loop that follows turns slots 15 to 25 into Long;
                        ' slot 26 is already numeric.
                        Dato(15) = VBL(TogliSpazi(ImpVe), 9)
                        Dato(16) = VBL(TogliSpazi(IvaVe), 9)
                        Dato(17) = "0"
                        Dato(18) = "0"
                        Dato(19) = VBL(TogliSpazi(ImpAqNC), 9)
                        Dato(20) = VBL(TogliSpazi(IvaAqNC), 9)

                        Dato(21) = VBL(TogliSpazi(ImpAq), 9)
                        Dato(22) = VBL(TogliSpazi(IvaAq), 9)
                        Dato(23) = "0"
                        Dato(24) = VBL(TogliSpazi(ImpVeNC), 9)
                        Dato(25) = VBL(TogliSpazi(IvaVeNC), 9)

                        Dato(26) = 0

                        For X As Integer = 15 To 25
                            If IsNumeric(Dato(X)) = False Then
                                Dato(X) = 0
                            Else
                                Dato(X) = CLng(Dato(X))
                            End If
                        Next

                        ' Only counterparts with at least one considered CodiceIVA reach this
                        ' call, which passes 26 values after the flag in the column order of
                        ' rptcBL.
                        frmModello.AggiungiRiga(Griglia, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), Dato(13), Dato(14), Dato(15), Dato(16), Dato(17), Dato(18), Dato(19), Dato(20), Dato(21), Dato(22), Dato(23), Dato(24), Dato(25), Dato(26))

                    End If

                    ' RR1 is opened for every counterpart that passes both foreign tests, so it is
                    ' closed in all of those cases.
                    RR1.Close()

                End If

            End If

            ' Unlike FA, the bar advances for every code in the list, foreign or not.
            frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1

            RR.MoveNext()

        Loop

        RR.Close()

        System.Windows.Forms.Application.DoEvents()

        frmModello.CalcolaTotali(Griglia)

        ' Restores the form in the same way as the "N" branch of gest_error does.
        InsRigoDaImportazione = False
        frmModello.stbPanelLeftTempo.Visible = False
        frmModello.pgbTempo.Visible = False
        frmModello.Enabled = True
        frmModello.UseWaitCursor = False
        frmModello.Cursor = Cursors.Default
        System.Windows.Forms.Application.DoEvents()

        ' Any CreaLog call during this run recreated the deleted file, so its presence means at
        ' least one anomaly was logged. ApriLink is called only if the user answers Yes.
        If File.Exists(DeskTop & "\abacospesometro2017.txt") Then
            If MsgBox("Riscontrate anomalie nei quadri importati. Vuoi visualizzare il file con le anomalie?", vbExclamation + vbYesNo + vbDefaultButton1, "Controllo Import Abaco") = vbYes Then
                ApriLink(DeskTop & "\abacospesometro2017.txt")
            End If
        Else
            MsgBox("Importazione terminata.", vbInformation + vbOKOnly + vbDefaultButton1, "Importazione dati dettaglio Abaco")
        End If

        ' The connection is closed on normal completion; each import opens it again through
        ' ApriDBAbaco when it starts.
        BaseAbaco.Close()

        Exit Sub

' When GestioneERRORE returns "N", the sub ends here after the form is re-enabled, the wait
' cursor is removed, InsRigoDaImportazione is reset and BaseAbaco is closed. Any other answer
' resumes at the statement after the one that failed.
gest_error:

        If GestioneERRORE(Err.Number, Err.Description, "Importazione dati aggregati Abaco", False) <> "N" Then
            Resume Next
        Else
            InsRigoDaImportazione = False
            frmModello.stbPanelLeftTempo.Visible = False
            frmModello.pgbTempo.Visible = False
            frmModello.Enabled = True
            frmModello.UseWaitCursor = False
            frmModello.Cursor = Cursors.Default
            If BaseAbaco.State <> ObjectStateEnum.adStateClosed Then BaseAbaco.Close()
        End If

    End Sub

    ''' <summary>
    ''' Builds one grid row per document instead of one per counterpart, filling FE, FR, NE, NR, DF,
    ''' FN and SE in that order. Each document section loops over register numbers from 1 to the
    ''' count stored on the company's Aziende row, reads that register's rows with NRigo=1 in
    ''' protocol order, and totals each document by reading all its rows through Anno and NTestata.
    ''' Set-up, anomaly logging, the final prompt and error handling follow the same pattern as
    ''' ImportaAggregati.
    ''' </summary>
    Private Sub ImportaDettagliato()

        On Error GoTo gest_error

        If ApriDBAbaco() = False Then
            Exit Sub
        End If

        Dim DeskTop As String
        DeskTop = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)

        ' As in the aggregated import, the anomaly file is deleted first so that its presence at
        ' the end reflects only this run.
        If File.Exists(DeskTop & "\abacospesometro2017.txt") Then
            File.Delete(DeskTop & "\abacospesometro2017.txt")
        End If

        Dim RR As New ADODB.Recordset
        Dim RR1 As New ADODB.Recordset
        Dim RR2 As New ADODB.Recordset

        Dim AnnoIVA As String

        ' The year is fixed at 2016 and enters every register query as the quoted string "2016".
        AnnoIVA = 2016

        InsRigoDaImportazione = True
        frmModello.Enabled = False
        frmModello.UseWaitCursor = True
        frmModello.Cursor = Cursors.WaitCursor
        frmModello.stbPanelLeftTempo.Visible = True
        frmModello.pgbTempo.Visible = True
        System.Windows.Forms.Application.DoEvents()

        Dim NRegIVA As Integer
        NRegIVA = 0

        ' The number of sales registers decides how many NRegistro values are scanned. A null
        ' count leaves 0, so the FE loop does not run, though CalcolaTotali is still called on the
        ' empty grid.
        RR1.Open("SELECT NRegistriIVAVendite FROM Aziende WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "'", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        If Not IsDBNull(RR1.Fields("NRegistriIVAVendite").Value) Then
            NRegIVA = RR1.Fields("NRegistriIVAVendite").Value
        End If
        RR1.Close()

        '###################################################################
        'ELENCO FATTURE EMESSE

        Dim Griglia As Janus.Windows.GridEX.GridEX
        Griglia = frmModello.rptcFE

        Dim Riord As String
        Dim Filtro2 As String

        Riord = "VE"

        ' FE takes normal documents only (SNC=0) and never IntraUE ones.
        Filtro2 = " AND SNC=0 AND IntraUE=0"

        For x As Integer = 1 To NRegIVA

            ' Register x of type VE for the year, reading only the rows with NRigo=1, in
            ' NProtocollo order.
            RR.Open("SELECT * FROM MovIVA WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "' AND AnnoIVA='" & AnnoIVA & "' AND TipoRegistro='" & Riord & "' AND NRegistro=" & x & Filtro2 & " AND NRigo=1 ORDER BY NProtocollo", BaseAbaco,
            CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            ' The progress bar is restarted for each register, so it shows progress within the
            ' current register only.
            If Not RR.EOF Then
                RR.MoveLast()
                RR.MoveFirst()
                frmModello.pgbTempo.Maximum = RR.RecordCount + 1
                frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
            End If

            Dim PIVA As String
            Dim CFA As String

            Do While Not RR.EOF

                ' Foreign counterparts are skipped in FE; invoices to them are reported in the FN
                ' section.
                If AnaEstera(RR.Fields("CodCF").Value) = False Then

                    SvuotaDato()

                    'PartitaIVA
                    PIVA = PIVAAna(RR.Fields("CodCF").Value)
                    'Codice fiscale
                    CFA = ""
                    If Trim(PIVA) = "" Then
                        CFA = CFAAna(RR.Fields("CodCF").Value)
                    End If

                    Dim ImponRiga As Long
                    ImponRiga = 0

                    Dim ImpostaRiga As Long
                    ImpostaRiga = 0

                    ' All rows of the document are read by Anno and NTestata; this query does not
                    ' filter on AnnoIVA, TipoRegistro or NRigo.
                    RR1.Open("SELECT Imponibile, Imposta, CodiceIVA " & " FROM MovIVA WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "' AND Anno='" & SqlTesto(RR.Fields("Anno").Value) & "' AND NTestata=" & RR.Fields("Ntestata").Value & "", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                    Do While Not RR1.EOF
                        If CodiceIVADaconsiderare(RR1.Fields("CodiceIVA").Value) Then
                            ' Each line is rounded with CLng before it is added, so lines of 10.5
                            ' and 20.5 give 10 + 20 = 30, whereas summing first would give 31.
                            ' Lines typed "Escluso" are skipped, but the document row is still
                            ' added even when both totals end at 0.
                            ImponRiga = ImponRiga + CLng(RR1.Fields("Imponibile").Value)
                            ImpostaRiga = ImpostaRiga + CLng(RR1.Fields("Imposta").Value)
                        End If
                        RR1.MoveNext()
                    Loop
                    RR1.Close()

                    Dato(1) = VBL(TogliSpazi(PIVA), 11)
                    Dato(2) = UCase(VBL(TogliSpazi(CFA), 16))
                    Dato(3) = ""
                    Dato(4) = ""
                    Dato(5) = ""
                    ' Slots 3 to 5 stay blank. Dates use vbGeneralDate, which shows only the date
                    ' when the time part is midnight.
                    If IsDBNull(RR.Fields("Autofattura").Value) = False Then Dato(6) = DaBooleanAX(RR.Fields("Autofattura").Value)
                    If IsDBNull(RR.Fields("DataDoc").Value) = False Then Dato(7) = FormatDateTime(RR.Fields("DataDoc").Value, vbGeneralDate)
                    If IsDBNull(RR.Fields("DataOperazione").Value) = False Then Dato(8) = FormatDateTime(RR.Fields("DataOperazione").Value, vbGeneralDate)
                    If IsDBNull(RR.Fields("NDoc").Value) = False Then Dato(9) = VBL(RR.Fields("NDoc").Value, 10)
                    Dato(10) = VBL(TogliSpazi(ImponRiga), 9)
                    Dato(11) = VBL(TogliSpazi(ImpostaRiga), 9)

                    ' The log line names the registration number, the document number and its
                    ' date; the row is added regardless.
                    If Trim(CFA & PIVA) = "" Then
                        CreaLog("FE-Fatture emesse: La reg. N. " & RR.Fields("NTestata").Value & " doc. n." & Dato(9) & " del  " & Dato(7) & " con codice anagrafico " & RR.Fields("CodCF").Value & " non ha né partita iva né codice fiscale")
                    End If

                    ' Eleven values after the flag, in the column order of rptcFE. DoEvents after
                    ' each row keeps the form repainting during long registers.
                    frmModello.AggiungiRiga(Griglia, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11))
                    System.Windows.Forms.Application.DoEvents()

                End If

                frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1

                RR.MoveNext()

            Loop

            RR.Close()

        Next

        System.Windows.Forms.Application.DoEvents()

        frmModello.CalcolaTotali(Griglia)

        '###################################################################
        'ELENCO FATTURE RICEVUTE

        NRegIVA = 0
        ' Purchase registers drive FR, counted separately from the sales registers used by FE.
        RR1.Open("SELECT NRegistriIVAAcquisti FROM Aziende WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "'", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        If Not IsDBNull(RR1.Fields("NRegistriIVAAcquisti").Value) Then
            NRegIVA = RR1.Fields("NRegistriIVAAcquisti").Value
        End If
        RR1.Close()

        Griglia = frmModello.rptcFR

        Riord = "AQ"

        ' FR takes normal purchase documents only, never notes or IntraUE movements.
        Filtro2 = " AND SNC=0 AND IntraUE=0"

        For x As Integer = 1 To NRegIVA

            RR.Open("SELECT * FROM MovIVA WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "' AND AnnoIVA='" & AnnoIVA & "' AND TipoRegistro='" & Riord & "' AND NRegistro=" & x & Filtro2 & " AND NRigo=1 ORDER BY NProtocollo", BaseAbaco,
            CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            If Not RR.EOF Then
                RR.MoveLast()
                RR.MoveFirst()
                frmModello.pgbTempo.Maximum = RR.RecordCount + 1
                frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
            End If

            Dim PIVA As String

            Do While Not RR.EOF

                ' Domestic suppliers are reported by VAT number alone; FR never looks up a fiscal
                ' code.
                If AnaEstera(RR.Fields("CodCF").Value) = False Then

                    SvuotaDato()

                    'PartitaIVA
                    PIVA = PIVAAna(RR.Fields("CodCF").Value)

                    Dim ImponRiga As Long
                    ImponRiga = 0

                    Dim ImpostaRiga As Long
                    ImpostaRiga = 0

                    RR1.Open("SELECT Imponibile, Imposta, CodiceIVA " & " FROM MovIVA WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "' AND Anno='" & SqlTesto(RR.Fields("Anno").Value) & "' AND NTestata=" & RR.Fields("Ntestata").Value & "", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                    Do While Not RR1.EOF
                        If CodiceIVADaconsiderare(RR1.Fields("CodiceIVA").Value) Then
                            ImponRiga = ImponRiga + CLng(RR1.Fields("Imponibile").Value)
                            ImpostaRiga = ImpostaRiga + CLng(RR1.Fields("Imposta").Value)
                        End If
                        RR1.MoveNext()
                    Loop
                    RR1.Close()

                    Dato(1) = VBL(TogliSpazi(PIVA), 11)
                    Dato(2) = ""
                    If IsDBNull(RR.Fields("DataDoc").Value) = False Then Dato(3) = FormatDateTime(RR.Fields("DataDoc").Value, vbGeneralDate)
                    If IsDBNull(RR.Fields("DataOperazione").Value) = False Then Dato(4) = FormatDateTime(RR.Fields("DataOperazione").Value, vbGeneralDate)
                    Dato(5) = ""
                    ' Slots 2 and 5 stay blank. ReverseCharge and Autofattura are converted by
                    ' DaBooleanAX only when they are not null.
                    If IsDBNull(RR.Fields("ReverseCharge").Value) = False Then Dato(6) = DaBooleanAX(RR.Fields("ReverseCharge").Value) 'ReverseCharge
                    If IsDBNull(RR.Fields("Autofattura").Value) = False Then Dato(7) = DaBooleanAX(RR.Fields("Autofattura").Value)
                    Dato(8) = VBL(TogliSpazi(ImponRiga), 9)
                    Dato(9) = VBL(TogliSpazi(ImpostaRiga), 9)

                    ' The log message dates the registration by its operation date, held in
                    ' Dato(4).
                    If Trim(PIVA) = "" Then
                        CreaLog("FR-Fatture ricevute: La reg. N. " & RR.Fields("NTestata").Value & "  del  " & Dato(4) & " con codice anagrafico " & RR.Fields("CodCF").Value & " non ha partita iva.")
                    End If

                    frmModello.AggiungiRiga(Griglia, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9))
                    System.Windows.Forms.Application.DoEvents()

                Else

                    ' A foreign supplier not flagged IntraUE appears in FR only for a
                    ' self-invoice, and is reported under the company's own VAT number. Other
                    ' foreign documents add no row here.
                    If AnaEsteraNoIntra(RR.Fields("CodCF").Value) = False Then

                        If RR.Fields("Autofattura").Value Then

                            'Autofattura: partita IVA dell'azienda
                            Dim PIVAAzienda As String
                            ' PIVAAna is called with the company code, so the VAT number comes
                            ' from the Anagrafiche row whose CodiceAna equals CodAnaAzienda.
                            PIVAAzienda = PIVAAna(CodAnaAzienda)

                            Dim ImponRigaAF As Long
                            ImponRigaAF = 0

                            Dim ImpostaRigaAF As Long
                            ImpostaRigaAF = 0

                            ' The self-invoice is totalled exactly like a domestic document: each
                            ' considered line is rounded before being summed.
                            RR1.Open("SELECT Imponibile, Imposta, CodiceIVA FROM MovIVA WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "' AND Anno='" & SqlTesto(RR.Fields("Anno").Value) & "' AND NTestata=" & RR.Fields("Ntestata").Value & "", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                            Do While Not RR1.EOF
                                If CodiceIVADaconsiderare(RR1.Fields("CodiceIVA").Value) Then
                                    ImponRigaAF = ImponRigaAF + CLng(RR1.Fields("Imponibile").Value)
                                    ImpostaRigaAF = ImpostaRigaAF + CLng(RR1.Fields("Imposta").Value)
                                End If
                                RR1.MoveNext()
                            Loop
                            RR1.Close()

                            Dato(1) = VBL(TogliSpazi(PIVAAzienda), 11)
                            Dato(2) = ""
                            If IsDBNull(RR.Fields("DataDoc").Value) = False Then Dato(3) = FormatDateTime(RR.Fields("DataDoc").Value, vbGeneralDate)
                            If IsDBNull(RR.Fields("DataOperazione").Value) = False Then Dato(4) = FormatDateTime(RR.Fields("DataOperazione").Value, vbGeneralDate)
                            Dato(5) = ""
                            If IsDBNull(RR.Fields("ReverseCharge").Value) = False Then Dato(6) = DaBooleanAX(RR.Fields("ReverseCharge").Value)
                            If IsDBNull(RR.Fields("Autofattura").Value) = False Then Dato(7) = DaBooleanAX(RR.Fields("Autofattura").Value)
                            Dato(8) = VBL(TogliSpazi(ImponRigaAF), 9)
                            Dato(9) = VBL(TogliSpazi(ImpostaRigaAF), 9)

                            ' The log fires when the company's own VAT number is blank, yet the
                            ' message names the supplier's code.
                            If Trim(PIVAAzienda) = "" Then
                                CreaLog("FR-Fatture ricevute: La reg. N. " & RR.Fields("NTestata").Value & "  del  " & Dato(4) & " con codice anagrafico " & RR.Fields("CodCF").Value & " non ha partita iva.")
                            End If

                            frmModello.AggiungiRiga(Griglia, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9))
                            System.Windows.Forms.Application.DoEvents()

                        End If

                    End If

                End If

                frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1

                RR.MoveNext()

            Loop

            RR.Close()

        Next

        System.Windows.Forms.Application.DoEvents()

        frmModello.CalcolaTotali(Griglia)

        '###################################################################
        'ELENCO NOTE VARIAZIONE EMESSE

        NRegIVA = 0

        ' NE reads the sales register count again and uses the same register loop as FE.
        RR1.Open("SELECT NRegistriIVAVendite FROM Aziende WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "'", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        If Not IsDBNull(RR1.Fields("NRegistriIVAVendite").Value) Then
            NRegIVA = RR1.Fields("NRegistriIVAVendite").Value
        End If
        RR1.Close()

        Griglia = frmModello.rptcNE

        Riord = "VE"

        ' SNC<>0 selects notes only, the complement of the FE filter.
        Filtro2 = " AND SNC<>0 AND IntraUE=0"

        For x As Integer = 1 To NRegIVA

            RR.Open("SELECT * FROM MovIVA WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "' AND AnnoIVA='" & AnnoIVA & "' AND TipoRegistro='" & Riord & "' AND NRegistro=" & x & Filtro2 & " AND NRigo=1 ORDER BY NProtocollo", BaseAbaco,
            CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            If Not RR.EOF Then
                RR.MoveLast()
                RR.MoveFirst()
                frmModello.pgbTempo.Maximum = RR.RecordCount + 1
                frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
            End If

            Dim PIVA As String
            Dim CFA As String

            Do While Not RR.EOF

                If AnaEstera(RR.Fields("CodCF").Value) = False Then

                    SvuotaDato()

                    'PartitaIVA
                    PIVA = PIVAAna(RR.Fields("CodCF").Value)

                    'Codice fiscale
                    CFA = ""
                    ' This test is not trimmed, unlike the one in FE, so a VAT number made only of
                    ' spaces skips the fiscal-code lookup and still leaves Dato(1) empty after
                    ' TogliSpazi.
                    If PIVA = "" Then
                        CFA = CFAAna(RR.Fields("CodCF").Value)
                    End If

                    Dim ImponRiga As Long
                    ImponRiga = 0

                    Dim ImpostaRiga As Long
                    ImpostaRiga = 0

                    RR1.Open("SELECT Imponibile, Imposta, CodiceIVA " & " FROM MovIVA WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "' AND Anno='" & SqlTesto(RR.Fields("Anno").Value) & "' AND NTestata=" & RR.Fields("Ntestata").Value & "", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                    Do While Not RR1.EOF
                        If CodiceIVADaconsiderare(RR1.Fields("CodiceIVA").Value) Then
                            ImponRiga = ImponRiga + CLng(RR1.Fields("Imponibile").Value)
                            ImpostaRiga = ImpostaRiga + CLng(RR1.Fields("Imposta").Value)
                        End If
                        RR1.MoveNext()
                    Loop
                    RR1.Close()

                    ' Slots 1 to 7 carry VAT number, fiscal code, document date, operation date,
                    ' document number, taxable amount and tax, in the column order of rptcNE.
                    Dato(1) = VBL(TogliSpazi(PIVA), 11)
                    Dato(2) = UCase(VBL(TogliSpazi(CFA), 16))
                    If IsDBNull(RR.Fields("DataDoc").Value) = False Then Dato(3) = FormatDateTime(RR.Fields("DataDoc").Value, vbGeneralDate)
                    If IsDBNull(RR.Fields("DataOperazione").Value) = False Then Dato(4) = FormatDateTime(RR.Fields("DataOperazione").Value, vbGeneralDate)
                    If IsDBNull(RR.Fields("NDoc").Value) = False Then Dato(5) = VBL(RR.Fields("NDoc").Value, 10)
                    Dato(6) = VBL(TogliSpazi(ImponRiga), 9)
                    Dato(7) = VBL(TogliSpazi(ImpostaRiga), 9)

                    If Trim(CFA & PIVA) = "" Then
                        CreaLog("NE-Note variazione emesse: La reg. N. " & RR.Fields("NTestata").Value & " doc. n." & Dato(5) & " del  " & Dato(3) & " con codice anagrafico " & RR.Fields("CodCF").Value & " non ha ne partita iva ne codice fiscale")
                    End If

                    frmModello.AggiungiRiga(Griglia, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7))

                    System.Windows.Forms.Application.DoEvents()

                End If

                frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1

                RR.MoveNext()

            Loop

            RR.Close()

        Next

        System.Windows.Forms.Application.DoEvents()

        frmModello.CalcolaTotali(Griglia)

        '###################################################################
        'ELENCO NOTE VARIAZIONE RICEVUTE

        NRegIVA = 0

        ' NR uses the purchase register count, like FR.
        RR1.Open("SELECT NRegistriIVAAcquisti FROM Aziende WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "'", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        If Not IsDBNull(RR1.Fields("NRegistriIVAAcquisti").Value) Then
            NRegIVA = RR1.Fields("NRegistriIVAAcquisti").Value
        End If
        RR1.Close()

        Griglia = frmModello.rptcNR

        Riord = "AQ"

        ' Purchase notes only; foreign suppliers are not handled in this section at all.
        Filtro2 = " AND SNC<>0 AND IntraUE=0"

        For x As Integer = 1 To NRegIVA

            RR.Open("SELECT * FROM MovIVA WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "' AND AnnoIVA='" & AnnoIVA & "' AND TipoRegistro='" & Riord & "' AND NRegistro=" & x & Filtro2 & " AND NRigo=1 ORDER BY NProtocollo", BaseAbaco,
            CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            If Not RR.EOF Then
                RR.MoveLast()
                RR.MoveFirst()
                frmModello.pgbTempo.Maximum = RR.RecordCount + 1
                frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
            End If

            Dim PIVA As String

            Do While Not RR.EOF

                If AnaEstera(RR.Fields("CodCF").Value) = False Then

                    SvuotaDato()

                    'PartitaIVA
                    PIVA = PIVAAna(RR.Fields("CodCF").Value)

                    Dim ImponRiga As Long
                    ImponRiga = 0

                    Dim ImpostaRiga As Long
                    ImpostaRiga = 0

                    RR1.Open("SELECT Imponibile, Imposta, CodiceIVA " & " FROM MovIVA WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "' AND Anno='" & SqlTesto(RR.Fields("Anno").Value) & "' AND NTestata=" & RR.Fields("Ntestata").Value & "", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                    Do While Not RR1.EOF
                        If CodiceIVADaconsiderare(RR1.Fields("CodiceIVA").Value) Then
                            ImponRiga = ImponRiga + CLng(RR1.Fields("Imponibile").Value)
                            ImpostaRiga = ImpostaRiga + CLng(RR1.Fields("Imposta").Value)
                        End If
                        RR1.MoveNext()
                    Loop
                    RR1.Close()

                    ' Five values: VAT number, document date, operation date, taxable amount and
                    ' tax.
                    Dato(1) = VBL(TogliSpazi(PIVA), 11)
                    If IsDBNull(RR.Fields("DataDoc").Value) = False Then Dato(2) = FormatDateTime(RR.Fields("DataDoc").Value, vbGeneralDate)
                    If IsDBNull(RR.Fields("DataOperazione").Value) = False Then Dato(3) = FormatDateTime(RR.Fields("DataOperazione").Value, vbGeneralDate)
                    Dato(4) = VBL(TogliSpazi(ImponRiga), 9)
                    Dato(5) = VBL(TogliSpazi(ImpostaRiga), 9)

                    If Trim(PIVA) = "" Then
                        CreaLog("NR-Note variazione ricevute: La reg. N. " & RR.Fields("NTestata").Value & "  del  " & Dato(2) & " con codice anagrafico " & RR.Fields("CodCF").Value & " non ha partita iva.")
                    End If

                    frmModello.AggiungiRiga(Griglia, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5))
                    System.Windows.Forms.Application.DoEvents()

                    ' Here the bar advances only for domestic counterparts, so foreign rows in a
                    ' register do not move it.
                    frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1

                End If

                RR.MoveNext()

            Loop

            RR.Close()

        Next

        System.Windows.Forms.Application.DoEvents()

        frmModello.CalcolaTotali(Griglia)

        '###################################################################
        'ELENCO CORRISPETTIVI IVA
        'Elaborare le massime informazioni possibili

        'Il NUMERO CORRISPETTIVI IVA  NON VA NELLA TABELLA CONTRIBUENTE IN TESATA, MA NEL DETTAGLIO. LA TABELLA DEL DETTAGLIO CORRISPETTIVI.
        'NON VA RIEMPITO IL CAMPO UNICO "CORRISPETTIVO FINO A 3600 EURO LORDI", IN QUANTO DEVONO DICHIARARSI I SINGOLI DOCUNENTI > 3600 EURO E
        'RIEPILOGARE IN UNICA SOMMA QUELLI < 3600

        NRegIVA = 0
        ' The receipts register count is used only as a switch: any value above 0 enables the DF
        ' section.
        RR1.Open("SELECT NRegistriIVACorrispettivi FROM Aziende WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "'", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        If Not IsDBNull(RR1.Fields("NRegistriIVACorrispettivi").Value) Then
            NRegIVA = RR1.Fields("NRegistriIVACorrispettivi").Value
        End If
        RR1.Close()

        Griglia = frmModello.rptcDF

        Dim NOpe As Long
        Dim Importo As Long

        ' Each receipt of 3600 or more becomes its own row, in DataOp order; 3600.00 is included
        ' and 3599.99 left out. The query is not split by register.
        If NRegIVA > 0 Then

            'Gestita solo la tabella dell'archivio "Corrispettivi3000"

            RR.Open("SELECT * FROM CorrispettiviGest3000 WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "' AND AnnoIVA='" & AnnoIVA & "' AND Importo>=3600 ORDER BY DataOp", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            If Not RR.EOF Then
                RR.MoveLast()
                RR.MoveFirst()
                frmModello.pgbTempo.Maximum = RR.RecordCount + 1
                frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
            End If

            Do While Not RR.EOF

                SvuotaDato()

                NOpe = 0
                Importo = 0

                ' Ensures RR1 is closed; the state test avoids calling Close on a Recordset that
                ' is already closed, which ADO rejects with an error.
                If RR1.State <> ObjectStateEnum.adStateClosed Then RR1.Close()

                'CodiceFiscale
                If IsDBNull(RR.Fields("CodiceFiscale").Value) = False Then Dato(1) = VBL(TogliSpazi(RR.Fields("CodiceFiscale").Value), 16)

                'DataCorrispettiviIVA
                If IsDBNull(RR.Fields("DataOP").Value) = False Then Dato(2) = FormatDateTime(RR.Fields("DataOp").Value, vbGeneralDate)

                'Importo: ammontare corrispettivi iva
                If IsDBNull(RR.Fields("Importo").Value) = False Then Dato(3) = VBL(TogliSpazi(CLng(RR.Fields("Importo").Value)), 9)

                'Luogo dove è registrato il corrispettivo: lasciato vuoto
                Dato(4) = ""

                ' A receipt without a fiscal code is still added; only the log entry marks it.
                If Trim(Dato(1)) = "" Then
                    CreaLog("DF-Operazioni senza fattura: Il dettaglio scontrino del  " & Dato(2) & " non ha il codice fiscale")
                End If

                frmModello.AggiungiRiga(Griglia, False, Dato(1), Dato(2), Dato(3), Dato(4))

                System.Windows.Forms.Application.DoEvents()

                frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1

                RR.MoveNext()

            Loop

            RR.Close()

        End If

        ' Totals are recalculated even when DF was skipped and the grid received no rows.
        frmModello.CalcolaTotali(Griglia)

        '###################################################################
        'ELENCO FATTURE EMESSE A SOGGETTI ESTERI

        NRegIVA = 0
        RR1.Open("SELECT NRegistriIVAVendite FROM Aziende WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "'", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        If Not IsDBNull(RR1.Fields("NRegistriIVAVendite").Value) Then
            NRegIVA = RR1.Fields("NRegistriIVAVendite").Value
        End If
        RR1.Close()

        Griglia = frmModello.rptcFN

        Riord = "VE"

        ' FN applies its exclusions in the query itself: notes, IntraUE movements, and documents
        ' with a nonzero NTESTATAAF or NTESTATAUE are left out there, not row by row as in the BL
        ' section of the aggregated import.
        Filtro2 = " AND SNC=0 AND IntraUE=0 AND NTESTATAAF=0 AND NTESTATAUE=0"

        For x As Integer = 1 To NRegIVA

            RR.Open("SELECT * FROM MovIVA WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "' AND AnnoIVA='" & AnnoIVA & "' AND TipoRegistro='" & Riord & "' AND NRegistro=" & x & Filtro2 & " AND NRigo=1 ORDER BY NProtocollo", BaseAbaco,
            CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            If Not RR.EOF Then
                RR.MoveLast()
                RR.MoveFirst()
                frmModello.pgbTempo.Maximum = RR.RecordCount + 1
                frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
            End If

            Dim PIVA As String
            Dim CFA As String

            Do While Not RR.EOF

                ' Only foreign counterparts whose state is not flagged IntraUE are reported in FN;
                ' a state id missing from StatiEsteri also passes.
                If AnaEstera(RR.Fields("CodCF").Value) = True Then

                    If AnaEsteraNoIntra(RR.Fields("CodCF").Value) = False Then

                        SvuotaDato()

                        Dim RR0 As New ADODB.Recordset
                        Dim RR_A As New ADODB.Recordset

                        RR0.Open("SELECT * FROM Anagrafiche WHERE CodiceAna='" & SqlTesto(RR.Fields("CodCF").Value) & "'", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

                        ' Without an Anagrafiche row no FN row is added for the document. Identity
                        ' fields are built as in the BL section: Persona = 1 uses AnaPerFis, and
                        ' any other value the company fields.
                        If RR0.EOF = False Then

                            'PartitaIVA
                            PIVA = PIVAAna(RR.Fields("CodCF").Value)

                            'Codice fiscale
                            CFA = ""
                            If PIVA = "" Then
                                CFA = CFAAna(RR.Fields("CodCF").Value)
                            End If

                            Dim ImponRiga As Long
                            ImponRiga = 0

                            Dim ImpostaRiga As Long
                            ImpostaRiga = 0

                            ' Document totals: considered lines only, each rounded before being
                            ' added.
                            RR1.Open("SELECT Imponibile, Imposta, CodiceIVA FROM MovIVA WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "' AND Anno='" & SqlTesto(RR.Fields("Anno").Value) & "' AND NTestata=" & RR.Fields("Ntestata").Value & "", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                            Do While Not RR1.EOF
                                If CodiceIVADaconsiderare(RR1.Fields("CodiceIVA").Value) Then
                                    ImponRiga = ImponRiga + CLng(RR1.Fields("Imponibile").Value)
                                    ImpostaRiga = ImpostaRiga + CLng(RR1.Fields("Imposta").Value)
                                End If
                                RR1.MoveNext()
                            Loop
                            RR1.Close()

                            'Cognome
                            'Nome
                            'Data nascita
                            'Comune nascita
                            'Provincia nascita
                            'Stato nascita

                            If RR0.Fields("Persona").Value = 1 Then
                                If IsDBNull(RR0.Fields("CodicePF").Value) = False Then
                                    If Trim(RR0.Fields("CodicePF").Value) <> "" Then

                                        RR_A.Open("SELECT * FROM AnaPerFis WHERE CodiceAna='" & SqlTesto(RR0.Fields("CodicePF").Value) & "'", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                                        If RR_A.EOF = False Then

                                            If IsDBNull(RR_A.Fields("Cognome").Value) = False Then
                                                Dato(1) = VBL(RR_A.Fields("Cognome").Value, 24)
                                            End If

                                            If IsDBNull(RR_A.Fields("Nome").Value) = False Then
                                                Dato(2) = VBL(RR_A.Fields("Nome").Value, 20)
                                            End If

                                            If IsDBNull(RR_A.Fields("DataNascita").Value) = False Then
                                                Dato(3) = VBL(TogliSpazi(FormatDateTime(RR_A.Fields("DataNascita").Value, vbShortDate)), 10) 'scheda tributi: DATA NASCITA
                                            End If

                                            If IsDBNull(RR_A.Fields("ComuneNascita").Value) = False Then
                                                Dato(4) = VBL(RR_A.Fields("ComuneNascita").Value, 40)
                                            End If

                                            If IsDBNull(RR_A.Fields("ProvinciaNascita").Value) = False Then
                                                Dato(5) = VBL(TogliSpazi(RR_A.Fields("ProvinciaNascita").Value), 2)
                                            End If

                                            Dato(6) = VBL(TogliSpazi(CodiceStato_da_IDStato(RR0.Fields("IDStato").Value)), 3)

                                        End If
                                        RR_A.Close()

                                    End If
                                End If

                            Else

                                'RagioneSociale
                                'Sede Legale: stato
                                'Sede Legale: comune
                                'Sede Legale: indirizzo
                                'Sede Legale: NCIV

                                If IsDBNull(RR0.Fields("RagioneSociale").Value) = False Then
                                    Dato(7) = VBL(RR0.Fields("RagioneSociale").Value, 60)
                                End If

                                If IsDBNull(RR0.Fields("Comune").Value) = False Then
                                    Dato(8) = VBL(RR0.Fields("Comune").Value, 40)
                                End If

                                Dato(9) = VBL(TogliSpazi(CodiceStato_da_IDStato(RR0.Fields("IDStato").Value)), 3)

                                If IsDBNull(RR0.Fields("Indirizzo").Value) = False Then
                                    Dato(10) = VBL(RR0.Fields("Indirizzo").Value, 40)
                                End If

                                If IsDBNull(RR0.Fields("NumeroCivico").Value) = False Then
                                    ' Street number appended after a space and cut again to 40:
                                    ' "Via Roma" and "12" give "Via Roma 12".
                                    Dato(10) = VBL(Dato(10) & " " & RR0.Fields("NumeroCivico").Value, 40)
                                End If

                            End If

                            ' Line breaks in slots 1 to 10 become spaces after truncation, so the
                            ' limits still hold.
                            For y As Integer = 1 To 10
                                If Dato(y) <> "" Then
                                    Dato(y) = Replace(Dato(y), vbCrLf, " ")
                                End If
                            Next

                            If IsDBNull(RR.Fields("DataDoc").Value) = False Then Dato(11) = FormatDateTime(RR.Fields("DataDoc").Value, vbGeneralDate)
                            If IsDBNull(RR.Fields("DataOperazione").Value) = False Then Dato(12) = FormatDateTime(RR.Fields("DataOperazione").Value, vbGeneralDate)
                            ' Only one date is kept. When an operation date is present, the
                            ' document date is cleared, so DataDoc 10/03 with DataOperazione 05/03
                            ' leaves only 05/03, in Dato(12).
                            If Trim(Dato(12)) <> "" Then
                                Dato(11) = ""
                            End If
                            If IsDBNull(RR.Fields("NDoc").Value) = False Then Dato(13) = VBL(RR.Fields("NDoc").Value, 10)
                            Dato(14) = ""
                            Dato(15) = VBL(TogliSpazi(ImponRiga), 9)
                            Dato(16) = VBL(TogliSpazi(ImpostaRiga), 9)

                            ' Slot 14 is blanked but not passed: the call sends slots 1 to 13
                            ' followed by 15 and 16, fifteen values in all.
                            frmModello.AggiungiRiga(Griglia, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), Dato(13), Dato(15), Dato(16))

                            System.Windows.Forms.Application.DoEvents()

                        End If

                    End If

                End If

                frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1

                RR.MoveNext()

            Loop

            RR.Close()

        Next

        frmModello.CalcolaTotali(Griglia)

        '###################################################################
        'ELENCO FATTURE RICEVUTE DA SOGGETTI ESTERI

        NRegIVA = 0

        RR1.Open("SELECT NRegistriIVAAcquisti FROM Aziende WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "'", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        If Not IsDBNull(RR1.Fields("NRegistriIVAAcquisti").Value) Then
            NRegIVA = RR1.Fields("NRegistriIVAAcquisti").Value
        End If
        RR1.Close()

        Griglia = frmModello.rptcSE

        Riord = "AQ"

        ' SE filters only on SNC and IntraUE in the query, so unlike FN it does not exclude
        ' documents with a nonzero NTESTATAAF or NTESTATAUE.
        Filtro2 = " AND SNC=0 AND IntraUE=0"

        For x As Integer = 1 To NRegIVA

            RR.Open("SELECT * FROM MovIVA WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "' AND AnnoIVA='" & AnnoIVA & "' AND TipoRegistro='" & Riord & "' AND NRegistro=" & x & Filtro2 & " AND NRigo=1 ORDER BY NProtocollo", BaseAbaco,
            CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            If Not RR.EOF Then
                RR.MoveLast()
                RR.MoveFirst()
                frmModello.pgbTempo.Maximum = RR.RecordCount + 1
                frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
            End If

            Do While Not RR.EOF

                ' The same foreign, non-IntraUE test as FN, applied to purchase documents.
                If AnaEstera(RR.Fields("CodCF").Value) = True Then

                    If AnaEsteraNoIntra(RR.Fields("CodCF").Value) = False Then

                        SvuotaDato()

                        Dim RR_0 As New ADODB.Recordset
                        Dim RR_A As New ADODB.Recordset

                        RR_0.Open("SELECT * FROM Anagrafiche WHERE CodiceAna='" & SqlTesto(RR.Fields("CodCF").Value) & "'", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                        ' Without an Anagrafiche row no SE row is added; the totals and identity
                        ' slots below are filled only when the row exists.
                        If RR_0.EOF = False Then

                            'PartitaIVA
                            Dim PIVA As String
                            PIVA = PIVAAna(RR.Fields("CodCF").Value)
                            'Codice fiscale
                            Dim CFA As String
                            CFA = ""
                            If PIVA = "" Then
                                CFA = CFAAna(RR.Fields("CodCF").Value)
                            End If

                            Dim ImponRiga As Long
                            ImponRiga = 0

                            Dim ImpostaRiga As Long
                            ImpostaRiga = 0

                            ' Document totals computed the same way as in every other detailed
                            ' section.
                            RR1.Open("SELECT Imponibile, Imposta, CodiceIVA FROM MovIVA WHERE CODICEAZ='" & SqlTesto(CodAnaAzienda) & "' AND Anno='" & SqlTesto(RR.Fields("Anno").Value) & "' AND NTestata=" & RR.Fields("Ntestata").Value & "", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                            Do While Not RR1.EOF
                                If CodiceIVADaconsiderare(RR1.Fields("CodiceIVA").Value) Then
                                    ImponRiga = ImponRiga + CLng(RR1.Fields("Imponibile").Value)
                                    ImpostaRiga = ImpostaRiga + CLng(RR1.Fields("Imposta").Value)
                                End If
                                RR1.MoveNext()
                            Loop
                            RR1.Close()

                            If RR_0.Fields("Persona").Value = 1 Then
                                If IsDBNull(RR_0.Fields("CodicePF").Value) = False Then
                                    If Trim(RR_0.Fields("CodicePF").Value) <> "" Then

                                        RR_A.Open("SELECT * FROM AnaPerFis WHERE CodiceAna='" & SqlTesto(RR_0.Fields("CodicePF").Value) & "'", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

                                        If RR_A.EOF = False Then

                                            'Cognome
                                            If IsDBNull(RR_A.Fields("Cognome").Value) = False Then
                                                Dato(1) = VBL(RR_A.Fields("Cognome").Value, 24)
                                            End If

                                            'Nome
                                            If IsDBNull(RR_A.Fields("Nome").Value) = False Then
                                                Dato(2) = VBL(RR_A.Fields("Nome").Value, 20)
                                            End If

                                            'Data nascita
                                            If IsDBNull(RR_A.Fields("DataNascita").Value) = False Then
                                                Dato(3) = VBL(TogliSpazi(FormatDateTime(RR_A.Fields("DataNascita").Value, vbShortDate)), 10)
                                            End If

                                            'Comune nascita
                                            If IsDBNull(RR_A.Fields("ComuneNascita").Value) = False Then
                                                Dato(4) = VBL(RR_A.Fields("ComuneNascita").Value, 40)
                                            End If

                                            'Provincia nascita
                                            If IsDBNull(RR_A.Fields("ProvinciaNascita").Value) = False Then
                                                Dato(5) = VBL(TogliSpazi(RR_A.Fields("ProvinciaNascita").Value), 2)
                                            End If

                                            'Stato nascita
                                            Dato(6) = VBL(TogliSpazi(CodiceStato_da_IDStato(RR_0.Fields("IDStato").Value)), 3)

                                        End If
                                        RR_A.Close()

                                    End If
                                End If

                            Else

                                'RagioneSociale
                                'Sede Legale: stato
                                'Sede Legale: comune
                                'Sede Legale: indirizzo
                                'Sede Legale: NCIV

                                If IsDBNull(RR_0.Fields("RagioneSociale").Value) = False Then
                                    Dato(7) = VBL(RR_0.Fields("RagioneSociale").Value, 60)
                                End If

                                If IsDBNull(RR_0.Fields("Comune").Value) = False Then
                                    Dato(8) = VBL(RR_0.Fields("Comune").Value, 40)
                                End If

                                Dato(9) = VBL(TogliSpazi(CodiceStato_da_IDStato(RR_0.Fields("IDStato").Value)), 3)

                                If IsDBNull(RR_0.Fields("Indirizzo").Value) = False Then
                                    Dato(10) = VBL(RR_0.Fields("Indirizzo").Value, 40)
                                End If

                                If IsDBNull(RR_0.Fields("NumeroCivico").Value) = False Then
                                    ' Street number appended after a space and cut again to 40
                                    ' characters.
                                    Dato(10) = VBL(Dato(10) & " " & RR_0.Fields("NumeroCivico").Value, 40)
                                End If

                            End If

                            For Y As Integer = 1 To 10
                                If Dato(Y) <> "" Then
                                    Dato(Y) = Replace(Dato(Y), vbCrLf, " ") 'sostituisce vbCrLf con " "
                                End If
                            Next

                            ' Slot 11 defaults to empty and is filled only by the state-code
                            ' checks below.
                            Dato(11) = "" 'Partita IVA estera

                            'Partita IVA estera
                            If Dato(6) = "037" Then
                                ' When the state code written to Dato(6) or Dato(9) equals "037",
                                ' the registry's PartitaIVA is copied and cut to 11 characters.
                                ' Both checks copy the same value, so whichever layout was used,
                                ' the result is the same.
                                Dato(11) = VBL(RR_0.Fields("PartitaIVA").Value, 11) 'scheda tributi: PARTITA IVA
                            End If

                            If Dato(9) = "037" Then
                                Dato(11) = VBL(RR_0.Fields("PartitaIVA").Value, 11) 'scheda tributi: PARTITA IVA
                            End If

                            ' Unlike FN, both dates are kept: DataDoc in slot 12 and
                            ' DataOperazione in slot 13.
                            If IsDBNull(RR.Fields("DataDoc").Value) = False Then Dato(12) = FormatDateTime(RR.Fields("DataDoc").Value, vbGeneralDate)
                            If IsDBNull(RR.Fields("DataOperazione").Value) = False Then Dato(13) = FormatDateTime(RR.Fields("DataOperazione").Value, vbGeneralDate)
                            If IsDBNull(RR.Fields("NDoc").Value) = False Then Dato(14) = VBL(RR.Fields("NDoc").Value, 10)
                            Dato(15) = VBL(TogliSpazi(ImponRiga), 9)
                            Dato(16) = VBL(TogliSpazi(ImpostaRiga), 9)

                            ' Sixteen values after the flag, in the column order of rptcSE.
                            frmModello.AggiungiRiga(Griglia, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), Dato(13), Dato(14), Dato(15), Dato(16))

                            System.Windows.Forms.Application.DoEvents()

                        End If

                    End If

                End If

                frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1

                RR.MoveNext()

            Loop

            RR.Close()

        Next

        System.Windows.Forms.Application.DoEvents()

        frmModello.CalcolaTotali(Griglia)

        ' Restores the form in the same way as the "N" branch of gest_error.
        InsRigoDaImportazione = False
        frmModello.stbPanelLeftTempo.Visible = False
        frmModello.pgbTempo.Visible = False
        frmModello.Enabled = True
        frmModello.UseWaitCursor = False
        frmModello.Cursor = Cursors.Default
        System.Windows.Forms.Application.DoEvents()

        ' The file exists only if CreaLog ran during this import, since it was deleted at the
        ' start.
        If File.Exists(DeskTop & "\abacospesometro2017.txt") Then
            If MsgBox("Riscontrate anomalie nei quadri importati. Vuoi visualizzare il file con le anomalie?", vbExclamation + vbYesNo + vbDefaultButton1, "Controllo Import Abaco") = vbYes Then
                ApriLink(DeskTop & "\abacospesometro2017.txt")
            End If
        Else
            MsgBox("Importazione terminata.", vbInformation + vbOKOnly + vbDefaultButton1, "Importazione dati dettaglio Abaco")
        End If

        BaseAbaco.Close()

        Exit Sub

' When GestioneERRORE returns "N", the sub ends here after the form is re-enabled,
' InsRigoDaImportazione is reset and BaseAbaco is closed. Any other answer resumes after the
' failing statement.
gest_error:

        If GestioneERRORE(Err.Number, Err.Description, "Importazione dati dettaglio Abaco", False) <> "N" Then
            Resume Next
        Else
            InsRigoDaImportazione = False
            frmModello.stbPanelLeftTempo.Visible = False
            frmModello.pgbTempo.Visible = False
            frmModello.Enabled = True
            frmModello.UseWaitCursor = False
            frmModello.Cursor = Cursors.Default
            If BaseAbaco.State <> ObjectStateEnum.adStateClosed Then BaseAbaco.Close()
        End If

    End Sub

    ''' <summary>
    ''' Returns the PartitaIVA of the Anagrafiche row with this code exactly as stored, or an empty
    ''' string when the row is missing or the field is null. Callers strip and truncate it through
    ''' TogliSpazi and VBL.
    ''' </summary>
    Private Function PIVAAna(ByVal CodiceAna As String) As String

        'Partita IVA

        On Error GoTo gest_error

        Dim RR As New ADODB.Recordset

        ' The empty default is what a missing row, a null field or an error answered with "N"
        ' leaves as the result.
        PIVAAna = ""

        RR.Open("SELECT PartitaIVA FROM Anagrafiche WHERE CodiceAna='" & SqlTesto(CodiceAna) & "'",
        BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        If RR.EOF = False Then
            If IsDBNull(RR.Fields("PartitaIVA").Value) = False Then
                PIVAAna = RR.Fields("PartitaIVA").Value
            End If
        End If

        RR.Close()

        Exit Function
gest_error:

        ' Any answer other than "N" resumes after the failing statement, so RR.Close is still
        ' reached; with "N" the function returns the value assigned so far.
        If GestioneERRORE(Err.Number, Err.Description, "PIVAAna", False) <> "N" Then
            Resume Next
        End If

        Exit Function

    End Function

    ''' <summary>
    ''' Returns the CodiceFiscale of the Anagrafiche row with this code, or an empty string when the
    ''' row is missing or the field is null. Callers uppercase it after truncation.
    ''' </summary>
    Private Function CFAAna(ByVal CodiceAna As String) As String

        On Error GoTo gest_error

        Dim RR As New ADODB.Recordset

        CFAAna = ""

        RR.Open("SELECT CodiceFiscale FROM Anagrafiche WHERE CodiceAna='" & SqlTesto(CodiceAna) & "'",
        BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        If RR.EOF = False Then
            If IsDBNull(RR.Fields("CodiceFiscale").Value) = False Then
                CFAAna = RR.Fields("CodiceFiscale").Value
            End If
        End If

        RR.Close()

        Exit Function
gest_error:

        ' As in PIVAAna, any answer other than "N" resumes after the failing statement.
        If GestioneERRORE(Err.Number, Err.Description, "CFAAna", False) <> "N" Then
            Resume Next
        End If

        Exit Function

    End Function

    Private Function AnaEstera(ByVal CodiceAna As String) As Boolean

        'Verifica se una anagrafica ha uno stato diverso da quello italiano
        'Parametro: CodiceAna - codice dell'anagrafica da esaminare
        '       return True: se lo stato è estero
        '       return False: se lo stato non è estero

        On Error GoTo gest_error

        Dim RR0 As New ADODB.Recordset

        AnaEstera = False 'IsDBNull gestito

        RR0.Open("SELECT IDStato FROM Anagrafiche WHERE CodiceAna='" & SqlTesto(CodiceAna) & "'",
        BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        ' A missing registry row, a null IDStato and an IDStato of 0 all count as domestic. Any
        ' nonzero id counts as foreign without checking that StatiEsteri has a row for it.
        If RR0.EOF = False Then
            If IsDBNull(RR0.Fields("IDStato").Value) = False Then
                If RR0.Fields("IDStato").Value <> 0 Then
                    AnaEstera = True
                End If
            End If
        End If

        RR0.Close()

        Exit Function
gest_error:

        If GestioneERRORE(Err.Number, Err.Description, "AnaEstera", False) <> "N" Then
            Resume Next
        End If

        Exit Function

    End Function

    Private Function AnaEsteraNoBL_e_NoIntra(ByVal CodiceAna As String) As Boolean

        'Verifica se una anagrafica ha uno stato estero BL o IntraUE
        'Parametro: CodiceAna - codice dell'anagrafica da esaminare
        '       return True: se è un paese BL o IntraUE
        '       return False: se non è un paese BL né IntraUE

        On Error GoTo gest_error

        Dim RR0 As New ADODB.Recordset
        Dim RR1 As New ADODB.Recordset

        AnaEsteraNoBL_e_NoIntra = False 'IsDBNull gestito

        RR0.Open("SELECT IDStato FROM Anagrafiche WHERE CodiceAna='" & SqlTesto(CodiceAna) & "'",
        BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        ' An IDStato of 0 or null returns False without reading StatiEsteri. With a state row,
        ' either flag being true is enough; a missing state row also gives False.
        If RR0.EOF = False Then
            If IsDBNull(RR0.Fields("IDStato").Value) = False Then
                If RR0.Fields("IDStato").Value <> 0 Then
                    RR1.Open("SELECT * FROM StatiEsteri WHERE ID=" & RR0.Fields("IDStato").Value & "",
                    BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                    If RR1.EOF = False Then
                        If RR1.Fields("BL").Value Then
                            AnaEsteraNoBL_e_NoIntra = True
                        End If
                        If RR1.Fields("IntraUE").Value Then
                            AnaEsteraNoBL_e_NoIntra = True
                        End If
                    End If
                    ' RR1 is opened only for a nonzero id, so it is closed inside that branch.
                    RR1.Close()
                End If
            End If
        End If

        RR0.Close()

        Exit Function
gest_error:

        If GestioneERRORE(Err.Number, Err.Description, "AnaEsteraNoBL_e_NoIntra", False) <> "N" Then
            Resume Next
        End If

        Exit Function

    End Function

    Private Function AnaEsteraNoIntra(ByVal CodiceAna As String) As Boolean

        'Verifica se una anagrafica ha uno stato estero IntraUE
        'Parametro: CodiceAna - codice dell'anagrafica da esaminare
        '       return True: se è un paese IntraUE
        '       return False: se non è un paese IntraUE

        On Error GoTo gest_error

        Dim RR0 As New ADODB.Recordset
        Dim RR1 As New ADODB.Recordset

        AnaEsteraNoIntra = False 'IsDBNull gestito

        RR0.Open("SELECT IDStato FROM Anagrafiche WHERE CodiceAna='" & SqlTesto(CodiceAna) & "'",
        BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        ' Only the IntraUE flag is read. The imports treat False as a reason to include the
        ' counterpart, so a foreign code whose state id has no StatiEsteri row is included as
        ' well.
        If RR0.EOF = False Then
            If IsDBNull(RR0.Fields("IDStato").Value) = False Then
                If RR0.Fields("IDStato").Value <> 0 Then
                    RR1.Open("SELECT * FROM StatiEsteri WHERE ID=" & RR0.Fields("IDStato").Value & "",
                    BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                    If RR1.EOF = False Then
                        If RR1.Fields("IntraUE").Value Then
                            AnaEsteraNoIntra = True
                        End If
                    End If
                    RR1.Close()
                End If
            End If
        End If

        RR0.Close()

        Exit Function
gest_error:

        If GestioneERRORE(Err.Number, Err.Description, "AnaEsteraNoIntra", False) <> "N" Then
            Resume Next
        End If

        Exit Function

    End Function

    ''' <summary>
    ''' Returns the CodiceStato of the StatiEsteri row with this id, or "000" when no row exists.
    ''' Callers strip the result with TogliSpazi and cut it to 3 characters.
    ''' </summary>
    Private Function CodiceStato_da_IDStato(ByVal IDStato As Integer) As String

        On Error GoTo gest_error

        Dim RR As New ADODB.Recordset

        CodiceStato_da_IDStato = "000"

        RR.Open("SELECT CodiceStato FROM StatiEsteri WHERE ID=" & IDStato & "",
        BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        If RR.EOF = False Then
            CodiceStato_da_IDStato = RR.Fields("CodiceStato").Value
        End If

        RR.Close()

        Exit Function
gest_error:

        If GestioneERRORE(Err.Number, Err.Description, "CodiceStato_da_IDStato", False) <> "N" Then
            Resume Next
        End If

        Exit Function

    End Function

    ''' <summary>
    ''' Removes spaces, dots, dashes, colons, semicolons, commas and CR LF pairs: "IT 012.345-67"
    ''' becomes "IT01234567". A number is converted to text first, so a negative value loses its '-'
    ''' and a decimal separator disappears (12,5 becomes "125"); the imports round amounts with CLng
    ''' before passing them in. Slashes, apostrophes and a lone CR or LF are kept.
    ''' </summary>
    Private Function TogliSpazi(ByVal tsCampo As Object) As String

        'La funzione toglie gli spazi iniziali, finali e intermedi.
        'Successivamente anche il punto.

        TogliSpazi = Trim(Replace(tsCampo, " ", ""))
        TogliSpazi = Trim(Replace(TogliSpazi, ".", ""))

        'Toglie i caratteri indesiderati non alfanumerici.
        TogliSpazi = Trim(Replace(TogliSpazi, "-", ""))
        TogliSpazi = Trim(Replace(TogliSpazi, ":", ""))
        TogliSpazi = Trim(Replace(TogliSpazi, ";", ""))
        TogliSpazi = Trim(Replace(TogliSpazi, ",", ""))

        TogliSpazi = Trim(Replace(TogliSpazi, vbCrLf, ""))

    End Function

    ''' <summary>
    ''' Keeps the first vblLen characters. Shorter text comes back unchanged, so VBL("ABC", 11)
    ''' gives "ABC"; nothing is padded.
    ''' </summary>
    Private Function VBL(ByVal vblCampo As String, ByVal vblLen As Integer) As String

        VBL = Left(vblCampo, vblLen)

    End Function

    ''' <summary>
    ''' Sets every slot of the shared Dato array, index 0 included, to the empty string, so a row
    ''' built afterwards holds only values written for it.
    ''' </summary>
    Private Sub SvuotaDato()

        Dim x As Integer

        For x = 0 To UBound(Dato, 1)
            Dato(x) = ""
        Next

    End Sub

    ''' <summary>
    ''' Appends one line to the desktop anomaly file and creates the file when it does not exist.
    ''' The stream is flushed and closed on every call, so the file is not held open when the import
    ''' later checks whether it exists.
    ''' </summary>
    Private Sub CreaLog(ByVal Testo As String)

        Dim DeskTop As String
        DeskTop = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)

        Dim Stream As StreamWriter
        Stream = File.AppendText(DeskTop & "\abacospesometro2017.txt")

        Stream.WriteLine(Testo)
        Stream.Flush()
        Stream.Close()

    End Sub

    ''' <summary>
    ''' Returns False only when CodiciIVA has a row for this code whose Tipo equals "Escluso". An
    ''' unknown code or a null Tipo counts as a code to consider.
    ''' </summary>
    Private Function CodiceIVADaconsiderare(ByVal CIVA As String) As Boolean

        Dim RR As New ADODB.Recordset
        CodiceIVADaconsiderare = True

        RR.Open("SELECT Tipo From CodiciIVA WHERE CodiceIVA='" & SqlTesto(CIVA) & "'", BaseAbaco, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        If RR.EOF = False Then
            If IsDBNull(RR.Fields("Tipo").Value) = False Then
                If RR.Fields("Tipo").Value = "Escluso" Then
                    CodiceIVADaconsiderare = False
                End If
            End If
        End If

        RR.Close()

        Exit Function
gest_error:

        If GestioneERRORE(Err.Number, Err.Description, "CodiceIVADaconsiderare", False) <> "N" Then
            Resume Next
        End If

        Exit Function

    End Function

    ''' <summary>
    ''' Concatenating with "" turns the value into text, then every apostrophe is doubled:
    ''' "Sant'Anna" becomes "Sant''Anna", so the value can sit between single quotes in the SQL
    ''' strings built above. A number passed in is simply converted to text.
    ''' </summary>
    Private Function SqlTesto(ByVal Valore As Object) As String

        'Raddoppia gli apici per l'uso del valore in una stringa SQL
        SqlTesto = Replace("" & Valore, "'", "''")

    End Function

#End Region

End Module
