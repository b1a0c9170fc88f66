''' <summary>
''' Reads invoices and credit notes for the fixed year in anno from the accounting database behind
''' BaseMondoAbacoFatturazione and turns them into rows of the frmModello grids.
''' ImportaAbacoGestionale is the entry point. ImportaDettagliato fills one grid per document kind,
''' one row per document, while ImportaAggregati builds per-party totals for rptcFA and rptcBL. Both
''' importers need ApriDBMondoAbaco to succeed first, delete the desktop anomaly file, raise
''' basModulo.InsRigoDaImportazione while rows are added and close the connection when they finish.
''' Each row is staged in the shared Dato array, which SvuotaDato clears before a new row is built,
''' while the small lookup functions at the end classify parties as domestic or foreign, fetch tax
''' identifiers and filter VAT codes. CreaLog appends anomalies to the desktop file, and whether
''' that file exists after the run decides the closing message.
''' </summary>
Module basImportaMondoAbaco
    ''''''''''''''''''''''''''''''''''''''''''
    '' IMPORTA I DATI DEL PRECEDENTE MODELLO
    ''''''''''''''''''''''''''''''''''''''''''
    Public Sub ImportaAbacoGestionale(ByVal TipoDati_A_D_BL_SE As String)
        ' Only "D" starts an import. "A" shows a notice and leaves through Exit Sub, so it never
        ' reaches Messaggio. "BL" and "SE" only show a warning, and any other value matches no
        ' case. In every case except "A", control falls through to Messaggio afterwards.
        Select Case TipoDati_A_D_BL_SE
            Case "A"
                MsgBox("Il programma importa solo i dati dei quadri analitici (FE - FR -NE - DF - FN - TU - SE)", MsgBoxStyle.Information, "Controllo:")
                Exit Sub
            Case "BL"
                MsgBox("Casistica non gestita!", MsgBoxStyle.Exclamation, "Mondo Abaco Gestionale")
            Case "D"
                ImportaDettagliato()
            Case "SE"
                MsgBox("Casistica non gestita!", MsgBoxStyle.Exclamation, "Mondo Abaco Gestionale")
        End Select

        Messaggio()

    End Sub
    ''' <summary>
    ''' Builds per-party totals in four passes over the same database. First, each domestic client
    ''' grouped from TESTATEDOC gets its sales documents and its matching purchase documents summed
    ''' into an rptcFA row. Second, the same client list is walked again, and purchase-only totals
    ''' are added for identifier pairs not yet in rptcFA. Third, foreign clients whose state has
    ''' neither BL nor IntraUE set get an rptcBL row marked in Dato(13). Fourth, foreign suppliers
    ''' under the same state rule that are not already in rptcBL by name get a row marked in
    ''' Dato(14).
    ''' </summary>
    Private Sub ImportaAggregati()
        ' Any runtime error jumps to ERR_ImportaAggregati, where the answer of GestioneERRORE
        ' decides whether execution resumes after the failing statement or the import is
        ' abandoned.
        On Error GoTo ERR_ImportaAggregati

        Dim rsSorgente, rsFornAna, rsDett As ADODB.Recordset

        Dim FilePerAnomalie As String

        ' Without an open connection none of the queries below can run, so the method returns
        ' before it touches the form or the anomaly file.
        If Not ApriDBMondoAbaco() Then Exit Sub

        FilePerAnomalie = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        ' The anomaly file lives on the user's desktop. Deleting it here means that, at the end of
        ' the run, its presence can only come from CreaLog calls made during this import, because
        ' CreaLog creates the file on its first append.
        If System.IO.File.Exists(FilePerAnomalie & "\abacospesometro2017.txt") Then
            System.IO.File.Delete(FilePerAnomalie & "\abacospesometro2017.txt")
        End If

        rsSorgente = New ADODB.Recordset
        rsFornAna = New ADODB.Recordset
        rsDett = New ADODB.Recordset

        ' anno is a String built from a number and is concatenated unquoted into the YEAR(...)
        ' filters, so the SQL compares against a bare number. Changing the year processed means
        ' editing this value, and ImportaDettagliato keeps its own separate copy.
        Dim anno As String = 2016

        ' Reset for every party. It turns True as soon as any VAT slot of any of the party's
        ' documents passes CodiceIVADaconsiderare, and a grid row is added only when it is True.
        Dim FatturatoUnivoco2 As Boolean = False

        ' Stays True from here until one of the two exit paths resets it, so it marks exactly the
        ' time during which this import adds rows to the grids.
        basModulo.InsRigoDaImportazione = True

        ' ####### DATI AGGREGATI FA (FATTURE EMESSE IN FORMA AGGREGATA) PROVENIENTI DA VENDITE

        frmModello.Enabled = False
        frmModello.UseWaitCursor = True
        frmModello.Cursor = Cursors.WaitCursor
        frmModello.stbPanelLeftTempo.Visible = True
        frmModello.pgbTempo.Visible = True
        ' DoEvents lets the disabled form repaint with the wait cursor and the visible progress
        ' bar before the long queries start.
        Application.DoEvents()

        Dim Item As Janus.Windows.GridEX.GridEX
        ' Item is the target grid for the first two passes. It is switched to rptcBL before the
        ' third pass and kept there for the fourth.
        Item = frmModello.rptcFA

        ' Returns one row per distinct combination of CODICEANA, PARTITAIVA and CODICEFISCALE
        ' among this company's documents of the year. A client whose documents carry two different
        ' spellings of a tax code therefore appears twice and is processed twice.
        rsSorgente.Open("SELECT CODICEANA, PARTITAIVA, CODICEFISCALE FROM TESTATEDOC" _
                        & " WHERE CODICEAZ=" & CodAnaAzienda _
                        & " AND YEAR(DataFattura)=" & anno _
                        & " GROUP BY CODICEANA, PARTITAIVA, CODICEFISCALE" _
                        & " ORDER BY CODICEANA", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not rsSorgente.EOF Then
            ' Moving to the last record and back fills RecordCount before the progress bar's
            ' Maximum is set. The extra step keeps the final increment inside the range even if
            ' every record advances the bar.
            rsSorgente.MoveLast()
            rsSorgente.MoveFirst()
            frmModello.pgbTempo.Maximum = rsSorgente.RecordCount + 1
            frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
        End If

        Do While Not rsSorgente.EOF

            ' A grouped row that has neither a PARTITAIVA nor a CODICEFISCALE on the document is
            ' skipped entirely and does not advance the progress bar.
            If Len(rsSorgente.Fields("PARTITAIVA").Value) = 0 And Len(rsSorgente.Fields("CODICEFISCALE").Value) = 0 Then
                GoTo salta
            End If

            FatturatoUnivoco2 = False

            ' Only clients without a CODICESTERO, which AnaEstera treats as domestic, enter the FA
            ' totals. Foreign clients are handled in the rptcBL pass further down.
            If AnaEstera(rsSorgente.Fields("CODICEANA").Value, "C") = False Then

                SvuotaDato()

                Dim CFA_CLI As String
                Dim PIVA_CLI As String

                PIVA_CLI = PIVAAna(rsSorgente.Fields("CODICEANA").Value, "C")
                CFA_CLI = ""
                ' The partita IVA comes from the CLIENTI master, not from the grouped document
                ' row. The codice fiscale is fetched only when the partita IVA is blank, so at
                ' most one of Dato(1) and Dato(2) ends up filled.
                If Trim(PIVA_CLI) = "" Then
                    CFA_CLI = CFAAna(rsSorgente.Fields("CODICEANA").Value, "C")
                End If
                ' Spaces and punctuation are removed before truncating. For example, " 123
                ' 456.789-01" becomes "12345678901" and keeps its first 11 characters. The codice
                ' fiscale is cut to 16 characters and upper-cased.
                Dato(1) = VBL(TogliSpazi(PIVA_CLI), 11)
                Dato(2) = UCase(VBL(TogliSpazi(CFA_CLI), 16))
                Dato(3) = ""

                Dim NAttive As Long
                Dim NPassive As Long

                ' Running sums for the current party, kept in whole units. Imp_Fat and IVA_Fat
                ' collect sales documents. TOT_Not and TOT_IVA collect sales documents of TIPODOC
                ' '2'. TOT_Fat and TOT_Importo collect purchase documents of TIPODOC 'A', and
                ' Imp_Not and IVA_Not collect purchase documents of TIPODOC 'N'. NAttive and
                ' NPassive count documents.
                Dim Imp_Fat As Long
                Dim Imp_Not As Long
                Dim IVA_Fat As Long
                Dim IVA_Not As Long

                Dim TOT_Fat As Long
                Dim TOT_Not As Long

                Dim TOT_Importo As Long
                Dim TOT_IVA As Long

                ' These locals are declared inside the loop body without initializers, and VB
                ' keeps such a local's value from one iteration to the next. The explicit zeroing
                ' is what stops one client's totals from carrying into the next client's row.
                NAttive = 0
                NPassive = 0
                Imp_Fat = 0
                Imp_Not = 0
                IVA_Fat = 0
                IVA_Not = 0
                TOT_Fat = 0
                TOT_Not = 0

                TOT_Importo = 0
                TOT_IVA = 0

                rsFornAna = New ADODB.Recordset

                ' Reads all of this client's sales documents for the year with TIPODOC '1', '2' or
                ' '4'. The CODICEANA value is concatenated without quotes.
                rsFornAna.Open("SELECT * FROM TESTATEDOC" _
                            & " WHERE CODICEAZ=" & CodAnaAzienda _
                            & " AND YEAR(DataFattura)=" & anno _
                            & " AND CODICEANA=" & rsSorgente.Fields("CODICEANA").Value _
                            & " AND (TIPODOC='1' OR TIPODOC='2' OR TIPODOC='4')", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                Dim ConsideraOUT As Boolean = False ' Non ho niente da considerare se è fuori tabella.
                ' Each document carries up to five VAT slots (CodIVAn with ImponibileN and
                ' ImpostaN). Every slot whose code passes CodiceIVADaconsiderare is added on its
                ' own, so two accepted slots with bases 100 and 50 add 150. Each addition is
                ' stored back into a Long, so any fractional part is rounded at every step; for
                ' example, 0 plus 100.60 gives 101.
                Do While Not rsFornAna.EOF

                    ConsideraOUT = False

                    If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA1").Value) = True Then
                        ConsideraOUT = True
                    End If

                    ' A document is counted only through slot 1. NAttive or NPassive grows by one
                    ' when slot 1 is accepted, while slots 2 to 5 add amounts without counting. A
                    ' document whose slot 1 code is 'Escluso' but whose slot 2 is accepted
                    ' therefore adds its slot 2 amounts without raising either counter.
                    If ConsideraOUT = True Then
                        FatturatoUnivoco2 = True
                        ' TIPODOC '2' goes to TOT_Not and TOT_IVA, which later fill Dato(15) and
                        ' Dato(16). '1' and '4' go to Imp_Fat and IVA_Fat, which fill Dato(7) and
                        ' Dato(8). Example: a '1' with base 1000 and tax 220 plus a '2' with base
                        ' 200 and tax 44 give Imp_Fat 1000, IVA_Fat 220, TOT_Not 200, TOT_IVA 44,
                        ' NAttive 1 and NPassive 1.
                        If rsFornAna.Fields("tipodoc").Value = "2" Then
                            NPassive = NPassive + 1
                            TOT_Not = TOT_Not + rsFornAna.Fields("IMPONIBILE1").Value
                            TOT_IVA = TOT_IVA + rsFornAna.Fields("Imposta1").Value
                        Else
                            NAttive = NAttive + 1
                            Imp_Fat = Imp_Fat + rsFornAna.Fields("IMPONIBILE1").Value
                            IVA_Fat = IVA_Fat + rsFornAna.Fields("Imposta1").Value
                        End If
                    End If

                    ' ConsideraOUT is cleared before every slot, so a True left by the previous
                    ' slot never carries into the next test.
                    ConsideraOUT = False

                    ' An unused slot has NULL in its CodIVAn and is skipped before its amounts are
                    ' read.
                    If IsDBNull(rsFornAna.Fields("CodIVA2").Value) = False Then
                        If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA2").Value) = True Then
                            ConsideraOUT = True
                        End If
                    End If

                    If ConsideraOUT = True Then
                        FatturatoUnivoco2 = True
                        If rsFornAna.Fields("tipodoc").Value = "2" Then
                            TOT_Not = TOT_Not + rsFornAna.Fields("IMPONIBILE2").Value
                            TOT_IVA = TOT_IVA + rsFornAna.Fields("Imposta2").Value
                        Else
                            Imp_Fat = Imp_Fat + rsFornAna.Fields("IMPONIBILE2").Value
                            IVA_Fat = IVA_Fat + rsFornAna.Fields("Imposta2").Value
                        End If
                    End If

                    ConsideraOUT = False

                    If IsDBNull(rsFornAna.Fields("CodIVA3").Value) = False Then
                        If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA3").Value) = True Then
                            ConsideraOUT = True
                        End If
                    End If

                    If ConsideraOUT = True Then
                        FatturatoUnivoco2 = True
                        If rsFornAna.Fields("tipodoc").Value = "2" Then
                            TOT_Not = TOT_Not + rsFornAna.Fields("IMPONIBILE3").Value
                            TOT_IVA = TOT_IVA + rsFornAna.Fields("Imposta3").Value
                        Else
                            Imp_Fat = Imp_Fat + rsFornAna.Fields("IMPONIBILE3").Value
                            IVA_Fat = IVA_Fat + rsFornAna.Fields("Imposta3").Value
                        End If
                    End If
                    ConsideraOUT = False

                    If IsDBNull(rsFornAna.Fields("CodIVA4").Value) = False Then
                        If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA4").Value) = True Then
                            ConsideraOUT = True
                        End If
                    End If

                    If ConsideraOUT = True Then
                        FatturatoUnivoco2 = True
                        If rsFornAna.Fields("tipodoc").Value = "2" Then
                            TOT_Not = TOT_Not + rsFornAna.Fields("IMPONIBILE4").Value
                            TOT_IVA = TOT_IVA + rsFornAna.Fields("Imposta4").Value
                        Else
                            Imp_Fat = Imp_Fat + rsFornAna.Fields("IMPONIBILE4").Value
                            IVA_Fat = IVA_Fat + rsFornAna.Fields("Imposta4").Value
                        End If
                    End If
                    ConsideraOUT = False

                    If IsDBNull(rsFornAna.Fields("CodIVA5").Value) = False Then
                        If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA5").Value) = True Then
                            ConsideraOUT = True
                        End If
                    End If

                    If ConsideraOUT = True Then
                        FatturatoUnivoco2 = True
                        If rsFornAna.Fields("tipodoc").Value = "2" Then
                            TOT_Not = TOT_Not + rsFornAna.Fields("IMPONIBILE5").Value
                            TOT_IVA = TOT_IVA + rsFornAna.Fields("Imposta5").Value
                        Else
                            Imp_Fat = Imp_Fat + rsFornAna.Fields("IMPONIBILE5").Value
                            IVA_Fat = IVA_Fat + rsFornAna.Fields("Imposta5").Value
                        End If
                    End If

                    rsFornAna.MoveNext()
                Loop

                rsFornAna.Close()
                rsFornAna = Nothing

                ' ##############################################################################################################################
                '  ####### DATI AGGREGATI FA (FATTURE EMESSE IN FORMA AGGREGATA) PROVENIENTI DA ACQUISTI

                rsFornAna = New ADODB.Recordset

                ' Purchase documents are tied to the client by exact CODICEFISCALE and PARTITAIVA
                ' taken from the grouped sales row, not by CODICEANA, and are filtered on the year
                ' of DATAOPERAZIONE. A NULL on the sales row becomes '' through & "", so it
                ' matches only purchase rows that store an empty string there. Single quotes are
                ' doubled. Only TIPODOC 'A' and 'N' are read.
                rsFornAna.Open("SELECT * FROM TESTATEDOCACQ" _
                            & " WHERE CODICEAZ=" & CodAnaAzienda _
                            & " AND YEAR(DATAOPERAZIONE)=" & anno _
                            & " AND CODICEFISCALE='" & Replace(rsSorgente.Fields("CODICEFISCALE").Value & "", "'", "''") & "' " _
                            & " AND PARTITAIVA='" & Replace(rsSorgente.Fields("PARTITAIVA").Value & "", "'", "''") & "'" _
                            & " AND (TIPODOC='A' OR TIPODOC='N')", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                Do While Not rsFornAna.EOF
                    ConsideraOUT = False
                    If IsDBNull(rsFornAna.Fields("CodIVA1").Value) = False Then
                        If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA1").Value) = True Then
                            ConsideraOUT = True
                        End If
                    End If

                    If ConsideraOUT = True Then
                        FatturatoUnivoco2 = True
                        ' In the purchase loop, 'N' raises NAttive and adds to Imp_Not and IVA_Not
                        ' (Dato(12) and Dato(13)). 'A' raises NPassive and adds to TOT_Fat and
                        ' TOT_Importo (Dato(10) and Dato(11)). The counters are the same ones the
                        ' sales loop above has already been raising.
                        If rsFornAna.Fields("tipodoc").Value = "N" Then
                            NAttive = NAttive + 1
                            Imp_Not = Imp_Not + rsFornAna.Fields("Imponibile1").Value
                            IVA_Not = IVA_Not + rsFornAna.Fields("Imposta1").Value
                        Else
                            NPassive = NPassive + 1
                            TOT_Fat = TOT_Fat + rsFornAna.Fields("Imponibile1").Value
                            TOT_Importo = TOT_Importo + rsFornAna.Fields("Imposta1").Value
                        End If
                    End If

                    ConsideraOUT = False
                    If IsDBNull(rsFornAna.Fields("CodIVA2").Value) = False Then
                        If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA2").Value) = True Then
                            ConsideraOUT = True
                        End If
                    End If

                    If ConsideraOUT = True Then
                        FatturatoUnivoco2 = True
                        If rsFornAna.Fields("tipodoc").Value = "N" Then
                            Imp_Not = Imp_Not + rsFornAna.Fields("Imponibile2").Value
                            IVA_Not = IVA_Not + rsFornAna.Fields("Imposta2").Value
                        Else
                            TOT_Fat = TOT_Fat + rsFornAna.Fields("Imponibile2").Value
                            TOT_Importo = TOT_Importo + rsFornAna.Fields("Imposta2").Value
                        End If
                    End If

                    ConsideraOUT = False
                    If IsDBNull(rsFornAna.Fields("CodIVA3").Value) = False Then
                        If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA3").Value) = True Then
                            ConsideraOUT = True
                        End If
                    End If

                    If ConsideraOUT = True Then
                        FatturatoUnivoco2 = True
                        If rsFornAna.Fields("tipodoc").Value = "N" Then
                            Imp_Not = Imp_Not + rsFornAna.Fields("Imponibile3").Value
                            IVA_Not = IVA_Not + rsFornAna.Fields("Imposta3").Value
                        Else
                            TOT_Fat = TOT_Fat + rsFornAna.Fields("Imponibile3").Value
                            TOT_Importo = TOT_Importo + rsFornAna.Fields("Imposta3").Value
                        End If
                    End If
                    ConsideraOUT = False
                    If IsDBNull(rsFornAna.Fields("CodIVA4").Value) = False Then
                        If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA4").Value) = True Then
                            ConsideraOUT = True
                        End If
                    End If

                    If ConsideraOUT = True Then
                        FatturatoUnivoco2 = True
                        If rsFornAna.Fields("tipodoc").Value = "N" Then
                            Imp_Not = Imp_Not + rsFornAna.Fields("Imponibile4").Value
                            IVA_Not = IVA_Not + rsFornAna.Fields("Imposta4").Value
                        Else
                            TOT_Fat = TOT_Fat + rsFornAna.Fields("Imponibile4").Value
                            TOT_Importo = TOT_Importo + rsFornAna.Fields("Imposta4").Value
                        End If
                    End If
                    ConsideraOUT = False
                    If IsDBNull(rsFornAna.Fields("CodIVA5").Value) = False Then
                        If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA5").Value) = True Then
                            ConsideraOUT = True
                        End If
                    End If

                    If ConsideraOUT = True Then
                        FatturatoUnivoco2 = True
                        If rsFornAna.Fields("tipodoc").Value = "N" Then
                            Imp_Not = Imp_Not + rsFornAna.Fields("Imponibile5").Value
                            IVA_Not = IVA_Not + rsFornAna.Fields("Imposta5").Value
                        Else
                            TOT_Fat = TOT_Fat + rsFornAna.Fields("Imponibile5").Value
                            TOT_Importo = TOT_Importo + rsFornAna.Fields("Imposta5").Value
                        End If
                    End If

                    rsFornAna.MoveNext()

                Loop

                rsFornAna.Close()
                rsFornAna = Nothing

                ' ##############################################################################################################################

                If FatturatoUnivoco2 = True Then

                    ' Counts are passed through TogliSpazi and cut to 4 characters, and sums are
                    ' cut to 9. VBL keeps the leftmost characters, so a count of 12345 would
                    ' become "1234". Dato(9) and Dato(14) are fixed at "0", while Dato(3) and
                    ' Dato(6) stay empty.
                    Dato(4) = VBL(TogliSpazi(NAttive), 4)
                    Dato(5) = VBL(TogliSpazi(NPassive), 4)
                    Dato(6) = ""
                    Dato(7) = VBL(TogliSpazi(Imp_Fat), 9)
                    Dato(8) = VBL(TogliSpazi(IVA_Fat), 9)
                    Dato(9) = "0"
                    Dato(10) = VBL(TogliSpazi(TOT_Fat), 9)
                    Dato(11) = VBL(TogliSpazi(TOT_Importo), 9)
                    Dato(12) = VBL(TogliSpazi(Imp_Not), 9)
                    Dato(13) = VBL(TogliSpazi(IVA_Not), 9)
                    Dato(14) = "0"                ' (Prudenza)
                    Dato(15) = VBL(TogliSpazi(TOT_Not), 9)
                    Dato(16) = VBL(TogliSpazi(TOT_IVA), 9)

                    ' Columns 7 to 16 are forced to numbers before the row is added. An empty
                    ' string fails IsNumeric and becomes 0, while digit strings go through CLng,
                    ' so "1500" becomes 1500 and the fixed "0" becomes 0.
                    For i As Integer = 7 To 16
                        If IsNumeric(Dato(i)) = False Then
                            Dato(i) = 0
                        Else
                            Dato(i) = CLng(Dato(i))
                        End If
                    Next

                    ' Both identifiers here come from CLIENTI, so they can be blank even though
                    ' the grouped document row passed the earlier PARTITAIVA/CODICEFISCALE check.
                    ' The anomaly is logged and the row is still added.
                    If Trim(CFA_CLI & PIVA_CLI) = "" Then
                        CreaLog("FA - Operazioni documentate da fattura esposte in forma aggregata: Il codice anagrafico " _
                                & rsSorgente.Fields("codiceana").Value & " non ha né partita iva né codice fiscale")
                    End If

                    frmModello.AggiungiRiga(Item, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), _
                                            Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), _
                                            Dato(13), Dato(14), Dato(15), Dato(16))

                End If

                ' The bar advances only for domestic clients that reach this point. Skipped rows
                ' and foreign clients leave it unchanged.
                frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1
            End If

' Skipped rows and processed rows both reach the MoveNext below through this label.
salta:
            rsSorgente.MoveNext()
        Loop
        rsSorgente.Close()
        rsSorgente = Nothing

        '''''''''''''''''''''''''''''''
        ' LE NOTEEEEEEEEEEEEEEEE!!!!!!
        '''''''''''''''''''''''''''''''

        rsSorgente = New ADODB.Recordset

        ' The same grouped client list is read again. This pass adds only clients whose
        ' identifiers are not yet in rptcFA, and it uses their purchase documents alone.
        rsSorgente.Open("SELECT CODICEANA, PARTITAIVA, CODICEFISCALE FROM TESTATEDOC" _
                        & " WHERE CODICEAZ=" & CodAnaAzienda _
                        & " AND YEAR(DataFattura)=" & anno _
                        & " GROUP BY CODICEANA, PARTITAIVA, CODICEFISCALE" _
                        & " ORDER BY CODICEANA", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' The progress bar restarts from its minimum for this pass.
        If Not rsSorgente.EOF Then
            rsSorgente.MoveLast()
            rsSorgente.MoveFirst()
            frmModello.pgbTempo.Maximum = rsSorgente.RecordCount + 1
            frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
        End If

        Do While Not rsSorgente.EOF
            If Len(rsSorgente.Fields("PARTITAIVA").Value) = 0 And Len(rsSorgente.Fields("CODICEFISCALE").Value) = 0 Then
                GoTo salta2
            End If
            ' ##############################################################################################################################

            FatturatoUnivoco2 = False

            ' As in the first pass, only domestic clients are considered.
            If AnaEstera(rsSorgente.Fields("CODICEANA").Value, "C") = False Then

                SvuotaDato()

                ' ##############################################################################################################################
                Dim CFA_CLI As String
                Dim PIVA_CLI As String

                PIVA_CLI = PIVAAna(rsSorgente.Fields("CODICEANA").Value, "C")
                CFA_CLI = ""
                If Trim(PIVA_CLI) = "" Then
                    CFA_CLI = CFAAna(rsSorgente.Fields("CODICEANA").Value, "C")
                End If

                Dato(1) = VBL(TogliSpazi(PIVA_CLI), 11)
                Dato(2) = UCase(VBL(TogliSpazi(CFA_CLI), 16))
                Dato(3) = ""

                ' CercaCFPIVAInItem is asked for a row of Item that holds Dato(1) in column 1 and
                ' Dato(2) in column 2. Purchases are summed only when it returns Nothing, so a
                ' client already added by the first pass does not get a second rptcFA row.
                If CercaCFPIVAInItem(Item, 1, Dato(1), 2, Dato(2)) Is Nothing Then

                    Dim NAttive As Long
                    Dim NPassive As Long

                    Dim Imp_Fat As Long
                    Dim Imp_Not As Long
                    Dim IVA_Fat As Long
                    Dim IVA_Not As Long

                    Dim TOT_Fat As Long
                    Dim TOT_Not As Long

                    Dim TOT_Importo As Long
                    Dim TOT_IVA As Long

                    ' No sales documents are read in this pass, so Imp_Fat, IVA_Fat, TOT_Not and
                    ' TOT_IVA reach the row as 0.
                    NAttive = 0
                    NPassive = 0
                    Imp_Fat = 0
                    Imp_Not = 0
                    IVA_Fat = 0
                    IVA_Not = 0
                    TOT_Fat = 0
                    TOT_Not = 0

                    TOT_Importo = 0
                    TOT_IVA = 0
                    ' ##############################################################################################################################
                    rsFornAna = New ADODB.Recordset

                    ' Uses the same identifier-based purchase filter as the first pass: exact
                    ' CODICEFISCALE and PARTITAIVA from the grouped row, year of DATAOPERAZIONE,
                    ' and TIPODOC 'A' or 'N'.
                    rsFornAna.Open("SELECT * FROM TESTATEDOCACQ" _
                                & " WHERE CODICEAZ=" & CodAnaAzienda _
                                & " AND YEAR(DATAOPERAZIONE)=" & anno _
                                & " AND CODICEFISCALE='" & Replace(rsSorgente.Fields("CODICEFISCALE").Value & "", "'", "''") & "' " _
                                & " AND PARTITAIVA='" & Replace(rsSorgente.Fields("PARTITAIVA").Value & "", "'", "''") & "'" _
                                & " AND (TIPODOC='A' OR TIPODOC='N')", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                    Do While Not rsFornAna.EOF

                        ' ConsideraOUT2 is this pass's own flag. Its initializer runs on every
                        ' iteration, and it is reset again before each slot test.
                        Dim ConsideraOUT2 As Boolean = False ' Non ho niente da considerare se è fuori tabella.
                        ConsideraOUT2 = False
                        If IsDBNull(rsFornAna.Fields("CodIVA1").Value) = False Then
                            If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA1").Value) = True Then
                                ConsideraOUT2 = True
                            End If
                        End If

                        If ConsideraOUT2 = True Then
                            FatturatoUnivoco2 = True
                            ' Mapping as in the first pass: 'N' adds to Imp_Not and IVA_Not and
                            ' raises NAttive, while 'A' adds to TOT_Fat and TOT_Importo and raises
                            ' NPassive.
                            If rsFornAna.Fields("tipodoc").Value = "N" Then
                                NAttive = NAttive + 1
                                Imp_Not = Imp_Not + rsFornAna.Fields("Imponibile1").Value
                                IVA_Not = IVA_Not + rsFornAna.Fields("Imposta1").Value
                            Else
                                NPassive = NPassive + 1
                                TOT_Fat = TOT_Fat + rsFornAna.Fields("Imponibile1").Value
                                TOT_Importo = TOT_Importo + rsFornAna.Fields("Imposta1").Value
                            End If
                        End If

                        ConsideraOUT2 = False
                        If IsDBNull(rsFornAna.Fields("CodIVA2").Value) = False Then
                            If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA2").Value) = True Then
                                ConsideraOUT2 = True
                            End If
                        End If

                        If ConsideraOUT2 = True Then
                            FatturatoUnivoco2 = True
                            If rsFornAna.Fields("tipodoc").Value = "N" Then
                                Imp_Not = Imp_Not + rsFornAna.Fields("Imponibile2").Value
                                IVA_Not = IVA_Not + rsFornAna.Fields("Imposta2").Value
                            Else
                                TOT_Fat = TOT_Fat + rsFornAna.Fields("Imponibile2").Value
                                TOT_Importo = TOT_Importo + rsFornAna.Fields("Imposta2").Value
                            End If
                        End If

                        ConsideraOUT2 = False
                        If IsDBNull(rsFornAna.Fields("CodIVA3").Value) = False Then
                            If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA3").Value) = True Then
                                ConsideraOUT2 = True
                            End If
                        End If

                        If ConsideraOUT2 = True Then
                            FatturatoUnivoco2 = True
                            If rsFornAna.Fields("tipodoc").Value = "N" Then
                                Imp_Not = Imp_Not + rsFornAna.Fields("Imponibile3").Value
                                IVA_Not = IVA_Not + rsFornAna.Fields("Imposta3").Value
                            Else
                                TOT_Fat = TOT_Fat + rsFornAna.Fields("Imponibile3").Value
                                TOT_Importo = TOT_Importo + rsFornAna.Fields("Imposta3").Value
                            End If
                        End If

                        ConsideraOUT2 = False
                        If IsDBNull(rsFornAna.Fields("CodIVA4").Value) = False Then
                            If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA4").Value) = True Then
                                ConsideraOUT2 = True
                            End If
                        End If

                        If ConsideraOUT2 = True Then
                            FatturatoUnivoco2 = True
                            If rsFornAna.Fields("tipodoc").Value = "N" Then
                                Imp_Not = Imp_Not + rsFornAna.Fields("Imponibile4").Value
                                IVA_Not = IVA_Not + rsFornAna.Fields("Imposta4").Value
                            Else
                                TOT_Fat = TOT_Fat + rsFornAna.Fields("Imponibile4").Value
                                TOT_Importo = TOT_Importo + rsFornAna.Fields("Imposta4").Value
                            End If
                        End If
                        ConsideraOUT2 = False
                        If IsDBNull(rsFornAna.Fields("CodIVA5").Value) = False Then
                            If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA5").Value) = True Then
                                ConsideraOUT2 = True
                            End If
                        End If

                        If ConsideraOUT2 = True Then
                            FatturatoUnivoco2 = True
                            If rsFornAna.Fields("tipodoc").Value = "N" Then
                                Imp_Not = Imp_Not + rsFornAna.Fields("Imponibile5").Value
                                IVA_Not = IVA_Not + rsFornAna.Fields("Imposta5").Value
                            Else
                                TOT_Fat = TOT_Fat + rsFornAna.Fields("Imponibile5").Value
                                TOT_Importo = TOT_Importo + rsFornAna.Fields("Imposta5").Value
                            End If
                        End If

                        rsFornAna.MoveNext()

                    Loop

                    rsFornAna.Close()
                    rsFornAna = Nothing

                    ' ##########################

                    ' ##############################################################################################################################


                    If FatturatoUnivoco2 = True Then
                        ' ##############################################################################################################################
                        Dato(4) = VBL(TogliSpazi(NAttive), 4)
                        ' The layout matches the first pass: counts in Dato(4) and Dato(5),
                        ' purchase 'A' totals in Dato(10) and Dato(11), purchase 'N' totals in
                        ' Dato(12) and Dato(13), and zero in the sales columns.
                        Dato(5) = VBL(TogliSpazi(NPassive), 4)
                        Dato(6) = ""
                        Dato(7) = VBL(TogliSpazi(Imp_Fat), 9)
                        Dato(8) = VBL(TogliSpazi(IVA_Fat), 9)
                        Dato(9) = "0"
                        Dato(10) = VBL(TogliSpazi(TOT_Fat), 9)
                        Dato(11) = VBL(TogliSpazi(TOT_Importo), 9)
                        Dato(12) = VBL(TogliSpazi(Imp_Not), 9)
                        Dato(13) = VBL(TogliSpazi(IVA_Not), 9)
                        Dato(14) = "0"
                        Dato(15) = VBL(TogliSpazi(TOT_Not), 9)
                        Dato(16) = VBL(TogliSpazi(TOT_IVA), 9)
                        ' The same numeric conversion is applied to columns 7 to 16, with empty
                        ' values becoming 0.
                        For i As Integer = 7 To 16
                            If IsNumeric(Dato(i)) = False Then
                                Dato(i) = 0
                            Else
                                Dato(i) = CLng(Dato(i))
                            End If
                        Next

                        ' The identifiers checked here again come from CLIENTI; blanks are logged
                        ' but the row is still added.
                        If Trim(CFA_CLI & PIVA_CLI) = "" Then
                            CreaLog("FA - Operazioni documentate da fattura esposte in forma aggregata: Il codice anagrafico " _
                                    & rsSorgente.Fields("codiceana").Value & " non ha né partita iva né codice fiscale")
                        End If

                        frmModello.AggiungiRiga(Item, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), _
                                                Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), _
                                                Dato(13), Dato(14), Dato(15), Dato(16))

                    End If

                    ' The bar advances only for clients whose identifier pair was not found in the
                    ' grid.
                    frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1
                End If

            End If
' Target of the skip for rows that have no identifier on the document.
salta2:
            rsSorgente.MoveNext()

        Loop

        rsSorgente.Close()
        rsSorgente = Nothing

        Application.DoEvents()
        ' Totals for rptcFA are computed only after both passes have added their rows.
        frmModello.CalcolaTotali(Item)

        ' ##############################################################################################################################


        '########   DATI AGGREGATI RELATIVI A BENI LIMITROFI

        rsSorgente = New ADODB.Recordset

        ' From here on rows go to rptcBL. The fourth pass keeps this grid and also uses it for its
        ' duplicate check by name.
        Item = frmModello.rptcBL

        ' Reads the same grouped client list as the FA passes, this time for foreign clients.
        rsSorgente.Open("SELECT CODICEANA, PARTITAIVA, CODICEFISCALE FROM TESTATEDOC" _
                        & " WHERE CODICEAZ=" & CodAnaAzienda _
                        & " AND YEAR(DataFattura)=" & anno _
                        & " GROUP BY CODICEANA, PARTITAIVA, CODICEFISCALE" _
                        & " ORDER BY CODICEANA", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not rsSorgente.EOF Then
            rsSorgente.MoveLast()
            rsSorgente.MoveFirst()
            frmModello.pgbTempo.Maximum = rsSorgente.RecordCount + 1
            frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
        End If

        Do While Not rsSorgente.EOF
            If Len(rsSorgente.Fields("PARTITAIVA").Value) = 0 And Len(rsSorgente.Fields("CODICEFISCALE").Value) = 0 Then
                GoTo salta4
            End If

            FatturatoUnivoco2 = False

            ' This is the opposite filter to the FA passes. Only clients that have a CODICESTERO
            ' enter, and only when AnaEsteraNoBL_e_NoIntra returns False, which means their
            ' StatiEsteri row has neither BL nor IntraUE set or no such row exists.
            If AnaEstera(rsSorgente.Fields("CODICEANA").Value, "C") = True Then
                If AnaEsteraNoBL_e_NoIntra(rsSorgente.Fields("CODICEANA").Value, "C") = False Then
                    SvuotaDato()
                    ' Name, city, state code and address come from the CLIENTI record. If that
                    ' record is missing, columns 7 to 10 stay empty as SvuotaDato left them.
                    Dim rsAna As New ADODB.Recordset
                    rsAna.Open("SELECT * FROM CLIENTI WHERE CodiceAna=" _
                               & rsSorgente.Fields("codiceana").Value & "", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    If Not rsAna.EOF Then
                        If Not IsDBNull(rsAna.Fields("RagioneSociale").Value) Then
                            ' The name is cut to 60 characters, and the city and address to 40.
                            Dato(7) = VBL(rsAna.Fields("RagioneSociale").Value, 60)
                        End If
                        If Not IsDBNull(rsAna.Fields("Comune").Value) Then
                            Dato(8) = VBL(rsAna.Fields("Comune").Value, 40)
                        End If
                        ' CODICESTERO is converted to the Integer parameter of
                        ' CodiceStato_da_CODICESTERO. The returned CodiceStato, or "000" when no
                        ' StatiEsteri row matches, is stripped of punctuation and cut to 3
                        ' characters.
                        Dato(9) = VBL(TogliSpazi(CodiceStato_da_CODICESTERO(rsAna.Fields("CODICESTERO").Value)), 3)
                        If Not IsDBNull(rsAna.Fields("Indirizzo").Value) Then
                            Dato(10) = VBL(rsAna.Fields("Indirizzo").Value, 40)
                        End If
                        If Not IsDBNull(rsAna.Fields("NumeroCivico").Value) Then
                            ' NumeroCivico is appended after a space and the whole address is cut
                            ' to 40 again. A 38-character street plus civic number 12 gives 41
                            ' characters, so the final "2" is dropped. With a NULL Indirizzo, the
                            ' result starts with the space.
                            Dato(10) = VBL(Dato(10) & " " & rsAna.Fields("NumeroCivico").Value, 40)
                        End If
                    End If
                    Dato(11) = ""
                    rsAna.Close()
                    Dato(12) = ""
                    Dato(13) = ""
                    Dato(14) = ""

                    Dim NAttive As Long
                    Dim NPassive As Long

                    Dim Imp_Fat As Long
                    Dim Imp_Not As Long
                    Dim IVA_Fat As Long
                    Dim IVA_Not As Long

                    Dim TOT_Fat As Long
                    Dim TOT_Not As Long

                    Dim TOT_Importo As Long
                    Dim TOT_IVA As Long

                    NAttive = 0
                    NPassive = 0
                    Imp_Fat = 0
                    Imp_Not = 0
                    IVA_Fat = 0
                    IVA_Not = 0
                    TOT_Fat = 0
                    TOT_Not = 0

                    TOT_Importo = 0
                    TOT_IVA = 0

                    ' ##############################################################################################################################
                    rsFornAna = New ADODB.Recordset

                    ' Reads the sales documents of this foreign client with the same type filter
                    ' as the FA pass. They are summed into the same variables and follow the same
                    ' slot 1 counting rule.
                    rsFornAna.Open("SELECT * FROM TESTATEDOC" _
                                & " WHERE CODICEAZ=" & CodAnaAzienda _
                                & " AND YEAR(DataFattura)=" & anno _
                                & " AND CODICEANA=" & rsSorgente.Fields("CODICEANA").Value _
                                & " AND (TIPODOC='1' OR TIPODOC='2' OR TIPODOC='4')", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                    Dim ConsideraOUT As Boolean = False
                    Do While Not rsFornAna.EOF
                        ConsideraOUT = False
                        If IsDBNull(rsFornAna.Fields("CodIVA1").Value) = False Then
                            If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA1").Value) = True Then
                                ConsideraOUT = True
                            End If
                        End If
                        If ConsideraOUT = True Then
                            FatturatoUnivoco2 = True
                            ' TIPODOC '2' goes to TOT_Not and TOT_IVA, while the other types go to
                            ' Imp_Fat and IVA_Fat, exactly as in the FA pass.
                            If rsFornAna.Fields("tipodoc").Value = "2" Then
                                NPassive = NPassive + 1
                                TOT_Not = TOT_Not + rsFornAna.Fields("Imponibile1").Value
                                TOT_IVA = TOT_IVA + rsFornAna.Fields("Imposta1").Value
                            Else
                                NAttive = NAttive + 1
                                Imp_Fat = Imp_Fat + rsFornAna.Fields("Imponibile1").Value
                                IVA_Fat = IVA_Fat + rsFornAna.Fields("Imposta1").Value
                            End If
                        End If
                        ConsideraOUT = False
                        If IsDBNull(rsFornAna.Fields("CodIVA2").Value) = False Then
                            If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA2").Value) = True Then
                                ConsideraOUT = True
                            End If
                        End If
                        If ConsideraOUT = True Then
                            FatturatoUnivoco2 = True
                            If rsFornAna.Fields("tipodoc").Value = "2" Then
                                TOT_Not = TOT_Not + rsFornAna.Fields("Imponibile2").Value
                                TOT_IVA = TOT_IVA + rsFornAna.Fields("Imposta2").Value
                            Else
                                Imp_Fat = Imp_Fat + rsFornAna.Fields("Imponibile2").Value
                                IVA_Fat = IVA_Fat + rsFornAna.Fields("Imposta2").Value
                            End If
                        End If
                        ConsideraOUT = False
                        If IsDBNull(rsFornAna.Fields("CodIVA3").Value) = False Then
                            If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA3").Value) = True Then
                                ConsideraOUT = True
                            End If
                        End If
                        If ConsideraOUT = True Then
                            FatturatoUnivoco2 = True
                            If rsFornAna.Fields("tipodoc").Value = "2" Then
                                TOT_Not = TOT_Not + rsFornAna.Fields("Imponibile3").Value
                                TOT_IVA = TOT_IVA + rsFornAna.Fields("Imposta3").Value
                            Else
                                Imp_Fat = Imp_Fat + rsFornAna.Fields("Imponibile3").Value
                                IVA_Fat = IVA_Fat + rsFornAna.Fields("Imposta3").Value
                            End If
                        End If
                        ConsideraOUT = False
                        If IsDBNull(rsFornAna.Fields("CodIVA4").Value) = False Then
                            If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA4").Value) = True Then
                                ConsideraOUT = True
                            End If
                        End If
                        If ConsideraOUT = True Then
                            FatturatoUnivoco2 = True
                            If rsFornAna.Fields("tipodoc").Value = "2" Then
                                TOT_Not = TOT_Not + rsFornAna.Fields("Imponibile4").Value
                                TOT_IVA = TOT_IVA + rsFornAna.Fields("Imposta4").Value
                            Else
                                Imp_Fat = Imp_Fat + rsFornAna.Fields("Imponibile4").Value
                                IVA_Fat = IVA_Fat + rsFornAna.Fields("Imposta4").Value
                            End If
                        End If
                        ConsideraOUT = False
                        If IsDBNull(rsFornAna.Fields("CodIVA5").Value) = False Then
                            If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA5").Value) = True Then
                                ConsideraOUT = True
                            End If
                        End If
                        If ConsideraOUT = True Then
                            FatturatoUnivoco2 = True
                            If rsFornAna.Fields("tipodoc").Value = "2" Then
                                TOT_Not = TOT_Not + rsFornAna.Fields("Imponibile5").Value
                                TOT_IVA = TOT_IVA + rsFornAna.Fields("Imposta5").Value
                            Else
                                Imp_Fat = Imp_Fat + rsFornAna.Fields("Imponibile5").Value
                                IVA_Fat = IVA_Fat + rsFornAna.Fields("Imposta5").Value
                            End If
                        End If

                        rsFornAna.MoveNext()

                    Loop

                    rsFornAna.Close()
                    rsFornAna = Nothing
                    ' ##############################################################################################################################
                    '  ####### DATI AGGREGATI FA (FATTURE EMESSE IN FORMA AGGREGATA) PROVENIENTI DA ACQUISTI

                    rsFornAna = New ADODB.Recordset

                    ' Purchases are again matched by the exact PARTITAIVA and CODICEFISCALE of the
                    ' grouped client row.
                    rsFornAna.Open("SELECT * FROM TESTATEDOCACQ" _
                                & " WHERE CODICEAZ=" & CodAnaAzienda _
                                & " AND YEAR(DATAOPERAZIONE)=" & anno _
                                & " AND CODICEFISCALE='" & Replace(rsSorgente.Fields("CODICEFISCALE").Value & "", "'", "''") & "' " _
                                & " AND PARTITAIVA='" & Replace(rsSorgente.Fields("PARTITAIVA").Value & "", "'", "''") & "'" _
                                & " AND (TIPODOC='A' OR TIPODOC='N')", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                    Do While Not rsFornAna.EOF

                        ConsideraOUT = False

                        If IsDBNull(rsFornAna.Fields("CodIVA1").Value) = False Then
                            If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA1").Value) = True Then
                                ConsideraOUT = True
                            End If
                        End If

                        If ConsideraOUT = True Then
                            FatturatoUnivoco2 = True
                            ' 'N' amounts go to Imp_Not and IVA_Not, and 'A' amounts go to TOT_Fat
                            ' and TOT_Importo, the same destinations as in the FA passes.
                            If rsFornAna.Fields("tipodoc").Value = "N" Then
                                NPassive = NPassive + 1
                                Imp_Not = Imp_Not + rsFornAna.Fields("Imponibile1").Value
                                IVA_Not = IVA_Not + rsFornAna.Fields("Imposta1").Value
                            Else
                                NAttive = NAttive + 1
                                TOT_Fat = TOT_Fat + rsFornAna.Fields("Imponibile1").Value
                                TOT_Importo = TOT_Importo + rsFornAna.Fields("Imposta1").Value
                            End If
                        End If

                        ConsideraOUT = False

                        If IsDBNull(rsFornAna.Fields("CodIVA2").Value) = False Then
                            If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA2").Value) = True Then
                                ConsideraOUT = True
                            End If
                        End If

                        If ConsideraOUT = True Then
                            FatturatoUnivoco2 = True
                            If rsFornAna.Fields("tipodoc").Value = "N" Then
                                Imp_Not = Imp_Not + rsFornAna.Fields("Imponibile2").Value
                                IVA_Not = IVA_Not + rsFornAna.Fields("Imposta2").Value
                            Else
                                TOT_Fat = TOT_Fat + rsFornAna.Fields("Imponibile2").Value
                                TOT_Importo = TOT_Importo + rsFornAna.Fields("Imposta2").Value
                            End If
                        End If

                        ConsideraOUT = False

                        If IsDBNull(rsFornAna.Fields("CodIVA3").Value) = False Then
                            If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA3").Value) = True Then
                                ConsideraOUT = True
                            End If
                        End If

                        If ConsideraOUT = True Then
                            FatturatoUnivoco2 = True
                            If rsFornAna.Fields("tipodoc").Value = "N" Then
                                Imp_Not = Imp_Not + rsFornAna.Fields("Imponibile3").Value
                                IVA_Not = IVA_Not + rsFornAna.Fields("Imposta3").Value
                            Else
                                TOT_Fat = TOT_Fat + rsFornAna.Fields("Imponibile3").Value
                                TOT_Importo = TOT_Importo + rsFornAna.Fields("Imposta3").Value
                            End If
                        End If

                        ConsideraOUT = False

                        If IsDBNull(rsFornAna.Fields("CodIVA4").Value) = False Then
                            If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA4").Value) = True Then
                                ConsideraOUT = True
                            End If
                        End If

                        If ConsideraOUT = True Then
                            FatturatoUnivoco2 = True
                            If rsFornAna.Fields("tipodoc").Value = "N" Then
                                Imp_Not = Imp_Not + rsFornAna.Fields("Imponibile4").Value
                                IVA_Not = IVA_Not + rsFornAna.Fields("Imposta4").Value
                            Else
                                TOT_Fat = TOT_Fat + rsFornAna.Fields("Imponibile4").Value
                                TOT_Importo = TOT_Importo + rsFornAna.Fields("Imposta4").Value
                            End If
                        End If

                        ConsideraOUT = False

                        If IsDBNull(rsFornAna.Fields("CodIVA5").Value) = False Then
                            If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA5").Value) = True Then
                                ConsideraOUT = True
                            End If
                        End If

                        If ConsideraOUT = True Then
                            FatturatoUnivoco2 = True
                            If rsFornAna.Fields("tipodoc").Value = "N" Then
                                Imp_Not = Imp_Not + rsFornAna.Fields("Imponibile5").Value
                                IVA_Not = IVA_Not + rsFornAna.Fields("Imposta5").Value
                            Else
                                TOT_Fat = TOT_Fat + rsFornAna.Fields("Imponibile5").Value
                                TOT_Importo = TOT_Importo + rsFornAna.Fields("Imposta5").Value
                            End If
                        End If

                        rsFornAna.MoveNext()

                    Loop

                    rsFornAna.Close()
                    rsFornAna = Nothing

                    ' Dato(13) = "X" marks a row built from the client side. Amounts fill columns
                    ' 15 to 25, with 17, 18 and 23 fixed at "0", and columns 11, 12 and 14 stay
                    ' empty.
                    If FatturatoUnivoco2 = True Then
                        Dato(13) = "X"             ' CICLO ATTIVO
                        Dato(15) = VBL(TogliSpazi(Imp_Fat), 9)
                        Dato(16) = VBL(TogliSpazi(IVA_Fat), 9)
                        Dato(17) = "0"
                        Dato(18) = "0"
                        Dato(19) = VBL(TogliSpazi(TOT_Fat), 9)
                        Dato(20) = VBL(TogliSpazi(TOT_Importo), 9)
                        Dato(21) = VBL(TogliSpazi(Imp_Not), 9)
                        Dato(22) = VBL(TogliSpazi(IVA_Not), 9)
                        Dato(23) = "0"
                        Dato(24) = VBL(TogliSpazi(TOT_Not), 9)
                        Dato(25) = VBL(TogliSpazi(TOT_IVA), 9)

                        ' Columns 15 to 25 are converted to numbers the same way, with empty
                        ' values becoming 0.
                        For i As Integer = 15 To 25
                            If IsNumeric(Dato(i)) = False Then
                                Dato(i) = 0
                            Else
                                Dato(i) = CLng(Dato(i))
                            End If
                        Next

                        frmModello.AggiungiRiga(Item, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), _
                                               Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), _
                                               Dato(13), Dato(14), Dato(15), Dato(16), Dato(17), Dato(18), _
                                               Dato(19), Dato(20), Dato(21), Dato(22), Dato(23), Dato(24), Dato(25))
                    End If
                End If
            End If

            '###################


            frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1
' Skipped rows jump here past the progress increment. Domestic clients, and foreign clients
' excluded by the state rule, still advance the bar just above.
salta4:
            rsSorgente.MoveNext()
        Loop
        rsSorgente.Close()
        rsSorgente = Nothing
        '#########################################################################
        '######################### DATI AGGREGATI ACQUISTI!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!


        rsSorgente = New ADODB.Recordset

        ' Suppliers are grouped from TESTATEDOCACQ like the client list. This list is filtered on
        ' YEAR(DataFattura), while the per-supplier sums below filter on DATAOPERAZIONE.
        rsSorgente.Open("SELECT CODICEANA, PARTITAIVA, CODICEFISCALE FROM TESTATEDOCACQ" _
                        & " WHERE CODICEAZ=" & CodAnaAzienda _
                        & " AND YEAR(DataFattura)=" & anno _
                        & " GROUP BY CODICEANA, PARTITAIVA, CODICEFISCALE" _
                        & " ORDER BY CODICEANA", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not rsSorgente.EOF Then
            rsSorgente.MoveLast()
            rsSorgente.MoveFirst()
            frmModello.pgbTempo.Maximum = rsSorgente.RecordCount + 1
            frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
        End If

        Do While Not rsSorgente.EOF
            If Len(rsSorgente.Fields("PARTITAIVA").Value) = 0 And Len(rsSorgente.Fields("CODICEFISCALE").Value) = 0 Then
                GoTo salta6
            End If

            FatturatoUnivoco2 = False

            ' Applies the same state rule as the BL client pass, but looks the party up in
            ' FORNITORI.
            If AnaEstera(rsSorgente.Fields("CODICEANA").Value, "F") = True Then
                If AnaEsteraNoBL_e_NoIntra(rsSorgente.Fields("CODICEANA").Value, "F") = False Then
                    SvuotaDato()
                    Dim rsAna As New ADODB.Recordset
                    rsAna.Open("SELECT * FROM FORNITORI WHERE CodiceAna=" _
                               & rsSorgente.Fields("codiceana").Value & "", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    If Not rsAna.EOF Then
                        If Not IsDBNull(rsAna.Fields("RagioneSociale").Value) Then
                            Dato(7) = VBL(rsAna.Fields("RagioneSociale").Value, 60)
                        End If
                        If Not IsDBNull(rsAna.Fields("Comune").Value) Then
                            Dato(8) = VBL(rsAna.Fields("Comune").Value, 40)
                        End If
                        Dato(9) = VBL(TogliSpazi(CodiceStato_da_CODICESTERO(rsAna.Fields("CODICESTERO").Value)), 3)
                        If Not IsDBNull(rsAna.Fields("Indirizzo").Value) Then
                            Dato(10) = VBL(rsAna.Fields("Indirizzo").Value, 40)
                        End If
                        If Not IsDBNull(rsAna.Fields("NumeroCivico").Value) Then
                            Dato(10) = VBL(Dato(10) & " " & rsAna.Fields("NumeroCivico").Value, 40)
                        End If
                    End If
                    Dato(11) = ""
                    rsAna.Close()
                    Dato(12) = ""
                    Dato(13) = ""
                    Dato(14) = ""

                    Dim NAttive As Long
                    Dim NPassive As Long

                    Dim Imp_Fat As Long
                    Dim Imp_Not As Long
                    Dim IVA_Fat As Long
                    Dim IVA_Not As Long

                    Dim TOT_Fat As Long
                    Dim TOT_Not As Long

                    Dim TOT_Importo As Long
                    Dim TOT_IVA As Long

                    NAttive = 0
                    NPassive = 0
                    Imp_Fat = 0
                    Imp_Not = 0
                    IVA_Fat = 0
                    IVA_Not = 0
                    TOT_Fat = 0
                    TOT_Not = 0

                    TOT_Importo = 0
                    TOT_IVA = 0

                    Dim ConsideraOUT As Boolean = False

                    ' CercaRAGSOCInItem looks in column 7 of rptcBL for Dato(7), the supplier name
                    ' cut to 60 characters. When it finds a row, no documents are read,
                    ' FatturatoUnivoco2 stays False and no row is added. A supplier with no
                    ' FORNITORI record searches with an empty Dato(7).
                    If CercaRAGSOCInItem(Item, 7, Dato(7)) Is Nothing Then
                        rsFornAna = New ADODB.Recordset

                        rsFornAna.Open("SELECT * FROM TESTATEDOCACQ" _
                                    & " WHERE CODICEAZ=" & CodAnaAzienda _
                                    & " AND YEAR(DATAOPERAZIONE)=" & anno _
                                    & " AND CODICEFISCALE='" & Replace(rsSorgente.Fields("CODICEFISCALE").Value & "", "'", "''") & "' " _
                                    & " AND PARTITAIVA='" & Replace(rsSorgente.Fields("PARTITAIVA").Value & "", "'", "''") & "'" _
                                    & " AND (TIPODOC='A' OR TIPODOC='N')", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                        Do While Not rsFornAna.EOF
                            ConsideraOUT = False
                            If IsDBNull(rsFornAna.Fields("CodIVA1").Value) = False Then
                                If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA1").Value) = True Then
                                    ConsideraOUT = True
                                End If
                            End If
                            If ConsideraOUT = True Then
                                FatturatoUnivoco2 = True

                                ' 'N' amounts go to Imp_Not and IVA_Not, and 'A' amounts go to
                                ' TOT_Fat and TOT_Importo.
                                If rsFornAna.Fields("tipodoc").Value = "N" Then
                                    NPassive = NPassive + 1
                                    Imp_Not = Imp_Not + rsFornAna.Fields("Imponibile1").Value
                                    IVA_Not = IVA_Not + rsFornAna.Fields("Imposta1").Value
                                Else
                                    NAttive = NAttive + 1
                                    TOT_Fat = TOT_Fat + rsFornAna.Fields("Imponibile1").Value
                                    TOT_Importo = TOT_Importo + rsFornAna.Fields("Imposta1").Value
                                End If
                            End If

                            ConsideraOUT = False
                            If IsDBNull(rsFornAna.Fields("CodIVA2").Value) = False Then
                                If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA2").Value) = True Then
                                    ConsideraOUT = True
                                End If
                            End If
                            If ConsideraOUT = True Then
                                FatturatoUnivoco2 = True
                                If rsFornAna.Fields("tipodoc").Value = "N" Then
                                    Imp_Not = Imp_Not + rsFornAna.Fields("Imponibile2").Value
                                    IVA_Not = IVA_Not + rsFornAna.Fields("Imposta2").Value
                                Else
                                    TOT_Fat = TOT_Fat + rsFornAna.Fields("Imponibile2").Value
                                    TOT_Importo = TOT_Importo + rsFornAna.Fields("Imposta2").Value
                                End If
                            End If
                            ConsideraOUT = False
                            If IsDBNull(rsFornAna.Fields("CodIVA3").Value) = False Then
                                If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA3").Value) = True Then
                                    ConsideraOUT = True
                                End If
                            End If

                            If ConsideraOUT = True Then
                                FatturatoUnivoco2 = True
                                If rsFornAna.Fields("tipodoc").Value = "N" Then
                                    Imp_Not = Imp_Not + rsFornAna.Fields("Imponibile3").Value
                                    IVA_Not = IVA_Not + rsFornAna.Fields("Imposta3").Value
                                Else
                                    TOT_Fat = TOT_Fat + rsFornAna.Fields("Imponibile3").Value
                                    TOT_Importo = TOT_Importo + rsFornAna.Fields("Imposta3").Value
                                End If
                            End If
                            ConsideraOUT = False
                            If IsDBNull(rsFornAna.Fields("CodIVA4").Value) = False Then
                                If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA4").Value) = True Then
                                    ConsideraOUT = True
                                End If
                            End If

                            If ConsideraOUT = True Then
                                FatturatoUnivoco2 = True
                                If rsFornAna.Fields("tipodoc").Value = "N" Then
                                    Imp_Not = Imp_Not + rsFornAna.Fields("Imponibile4").Value
                                    IVA_Not = IVA_Not + rsFornAna.Fields("Imposta4").Value
                                Else
                                    TOT_Fat = TOT_Fat + rsFornAna.Fields("Imponibile4").Value
                                    TOT_Importo = TOT_Importo + rsFornAna.Fields("Imposta4").Value
                                End If
                            End If
                            ConsideraOUT = False
                            If IsDBNull(rsFornAna.Fields("CodIVA5").Value) = False Then
                                If CodiceIVADaconsiderare(rsFornAna.Fields("CodIVA5").Value) = True Then
                                    ConsideraOUT = True
                                End If
                            End If

                            If ConsideraOUT = True Then
                                FatturatoUnivoco2 = True
                                If rsFornAna.Fields("tipodoc").Value = "N" Then
                                    Imp_Not = Imp_Not + rsFornAna.Fields("Imponibile5").Value
                                    IVA_Not = IVA_Not + rsFornAna.Fields("Imposta5").Value
                                Else
                                    TOT_Fat = TOT_Fat + rsFornAna.Fields("Imponibile5").Value
                                    TOT_Importo = TOT_Importo + rsFornAna.Fields("Imposta5").Value
                                End If
                            End If
                            rsFornAna.MoveNext()

                        Loop

                        rsFornAna.Close()
                        rsFornAna = Nothing
                    End If

                    ' Dato(14) = "X" marks a row built from the supplier side. No sales documents
                    ' are read in this pass, so Dato(15), Dato(16), Dato(24) and Dato(25) end up
                    ' as 0.
                    If FatturatoUnivoco2 = True Then
                        Dato(14) = "X"             ' CICLO PASSIVO
                        Dato(15) = VBL(TogliSpazi(Imp_Fat), 9)
                        Dato(16) = VBL(TogliSpazi(IVA_Fat), 9)
                        Dato(17) = "0"
                        Dato(18) = "0"
                        Dato(19) = VBL(TogliSpazi(TOT_Fat), 9)
                        Dato(20) = VBL(TogliSpazi(TOT_Importo), 9)
                        Dato(21) = VBL(TogliSpazi(Imp_Not), 9)
                        Dato(22) = VBL(TogliSpazi(IVA_Not), 9)
                        Dato(23) = "0"
                        Dato(24) = VBL(TogliSpazi(TOT_Not), 9)
                        Dato(25) = VBL(TogliSpazi(TOT_IVA), 9)
                        For i As Integer = 15 To 25
                            If IsNumeric(Dato(i)) = False Then
                                Dato(i) = 0
                            Else
                                Dato(i) = CLng(Dato(i))
                            End If
                        Next

                        frmModello.AggiungiRiga(Item, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), _
                                               Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), _
                                               Dato(13), Dato(14), Dato(15), Dato(16), Dato(17), Dato(18), _
                                               Dato(19), Dato(20), Dato(21), Dato(22), Dato(23), Dato(24), Dato(25))
                    End If
                End If
            End If

            ''''''''''''''''''

            frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1
' Skipped rows jump here past the progress increment.
salta6:
            rsSorgente.MoveNext()
        Loop
        rsSorgente.Close()
        rsSorgente = Nothing

        Application.DoEvents()

        ' Totals for rptcBL are computed once both the client and the supplier passes have added
        ' their rows.
        frmModello.CalcolaTotali(Item)

        ' The form is restored the same way as on the error path, and it is re-enabled and
        ' repainted before the closing message box appears.
        basModulo.InsRigoDaImportazione = False
        frmModello.stbPanelLeftTempo.Visible = False
        frmModello.pgbTempo.Visible = False
        frmModello.Enabled = True
        frmModello.UseWaitCursor = False
        frmModello.Cursor = Cursors.Default
        Application.DoEvents()

        ' The file was deleted at the start, so finding it here means at least one CreaLog call
        ' happened during this run. The user can then open it through ApriLink; otherwise a plain
        ' completion message is shown.
        If System.IO.File.Exists(FilePerAnomalie & "\abacospesometro2017.txt") Then
            If MsgBox("Riscontrate anomalie nei quadri importati. Vuoi visualizzare il file con le anomalie?", MsgBoxStyle.Question + MsgBoxStyle.Critical + MsgBoxStyle.YesNo, "Controllo Import Abaco") = MsgBoxResult.Yes Then
                ApriLink(FilePerAnomalie & "\abacospesometro2017.txt")
            End If
        Else
            MsgBox("Importazione terminata.", MsgBoxStyle.Information, "Importazione dati dettaglio Abaco")
        End If

        ' The connection opened by ApriDBMondoAbaco is closed on both exits, so every import opens
        ' it again.
        BaseMondoAbacoFatturazione.Close()
        Exit Sub

ERR_ImportaAggregati:
        ' Any answer other than "N" resumes at the statement after the one that failed. "N" falls
        ' through to restore the form and close the connection.
        If GestioneERRORE(Err.Number, Err.Description, "Importazione dati dettaglio Abaco", False) <> "N" Then
            Resume Next
        End If
        basModulo.InsRigoDaImportazione = False
        frmModello.stbPanelLeftTempo.Visible = False
        frmModello.pgbTempo.Visible = False
        frmModello.Enabled = True
        frmModello.UseWaitCursor = False
        frmModello.Cursor = Cursors.Default
        BaseMondoAbacoFatturazione.Close()

    End Sub
    ''' <summary>
    ''' Fills six grids with one row per document. Each section opens rsSorgente on its own query,
    ''' walks it while advancing the progress bar, adds rows and calls CalcolaTotali for its grid
    ''' before the next section reuses rsSorgente. Domestic clients feed rptcFE and rptcNE, and
    ''' domestic suppliers feed rptcFR and rptcNR. Foreign parties whose state has neither BL nor
    ''' IntraUE set feed rptcFN (sales) and rptcSE (purchase 'N'), and rptcFR also takes such
    ''' foreign suppliers. Every amount column is the sum of the VAT slots that
    ''' CodiceIVADaconsiderare accepts.
    ''' </summary>
    Private Sub ImportaDettagliato()
        ' Errors are routed to ERR_ImportaDettagliato and resolved the same way as in
        ' ImportaAggregati.
        On Error GoTo ERR_ImportaDettagliato

        Dim rsSorgente, rsFornAna, rsDett As ADODB.Recordset

        Dim FilePerAnomalie As String

        ' A failed connection stops the import before the form or the anomaly file is touched.
        If Not ApriDBMondoAbaco() Then Exit Sub

        FilePerAnomalie = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        If System.IO.File.Exists(FilePerAnomalie & "\abacospesometro2017.txt") Then
            System.IO.File.Delete(FilePerAnomalie & "\abacospesometro2017.txt")
        End If

        rsSorgente = New ADODB.Recordset
        rsFornAna = New ADODB.Recordset
        rsDett = New ADODB.Recordset

        ' This is a separate copy of the year. It is concatenated unquoted into the TESTATEDOC
        ' filters and in quotes into the TESTATEDOCACQ filters.
        Dim anno As String = 2016

        basModulo.InsRigoDaImportazione = True

        frmModello.Enabled = False
        frmModello.UseWaitCursor = True
        frmModello.Cursor = Cursors.WaitCursor
        frmModello.stbPanelLeftTempo.Visible = True
        frmModello.pgbTempo.Visible = True
        Application.DoEvents()

        ''''''''''''''''''''''''''''''''''''''''

        Dim Item As Janus.Windows.GridEX.GridEX
        ' The first section targets rptcFE.
        Item = frmModello.rptcFE

        ' Selects sales documents of TIPODOC '1', '4', '7' and '8' by invoice year. Each one
        ' becomes at most one row.
        rsSorgente.Open("SELECT * FROM TESTATEDOC" _
                        & " WHERE CODICEAZ=" & CodAnaAzienda _
                        & " AND YEAR(DATAFATTURA)=" & anno _
                        & " AND (TIPODOC='1' OR TIPODOC='4'  OR TIPODOC='7'  OR TIPODOC='8')", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' RecordCount is filled by the move to the last record, and the bar is sized to one step
        ' more than the record count.
        If Not rsSorgente.EOF Then
            rsSorgente.MoveLast()
            rsSorgente.MoveFirst()
            frmModello.pgbTempo.Maximum = rsSorgente.RecordCount + 1
            frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
        End If

        Do While Not rsSorgente.EOF
            ' Only documents of domestic clients become rptcFE rows. Foreign ones are picked up
            ' again by the rptcFN section.
            If AnaEstera(rsSorgente.Fields("CODICEANA").Value, "C") = False Then
                SvuotaDato()
                Dim CFA_CLI As String
                Dim PIVA_CLI As String

                PIVA_CLI = PIVAAna(rsSorgente.Fields("CODICEANA").Value, "C")
                CFA_CLI = ""
                If Trim(PIVA_CLI) = "" Then
                    ' The codice fiscale is used only when the master record has no partita IVA.
                    CFA_CLI = CFAAna(rsSorgente.Fields("CODICEANA").Value, "C")
                End If

                Dim Impon As Long
                Dim Impos As Long

                ' Impon and Impos are declared inside the loop, so they must be zeroed here;
                ' otherwise VB would carry the previous document's totals forward.
                Impon = 0
                Impos = 0

                ' Example: slot 1 with base 1000 and tax 220, plus slot 2 with an 'Escluso' code
                ' and base 300, give Impon 1000 and Impos 220. A code that does not appear in
                ' CodiciIVA is still summed.
                If IsDBNull(rsSorgente.Fields("CodIVA1").Value) = False Then
                    If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA1").Value) = True Then
                        Impon = Impon + rsSorgente.Fields("Imponibile1").Value
                        Impos = Impos + rsSorgente.Fields("Imposta1").Value
                    End If
                End If

                If IsDBNull(rsSorgente.Fields("CodIVA2").Value) = False Then
                    If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA2").Value) = True Then
                        Impon = Impon + rsSorgente.Fields("Imponibile2").Value
                        Impos = Impos + rsSorgente.Fields("Imposta2").Value
                    End If
                End If

                If IsDBNull(rsSorgente.Fields("CodIVA3").Value) = False Then
                    If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA3").Value) = True Then
                        Impon = Impon + rsSorgente.Fields("Imponibile3").Value
                        Impos = Impos + rsSorgente.Fields("Imposta3").Value
                    End If
                End If

                If IsDBNull(rsSorgente.Fields("CodIVA4").Value) = False Then
                    If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA4").Value) = True Then
                        Impon = Impon + rsSorgente.Fields("Imponibile4").Value
                        Impos = Impos + rsSorgente.Fields("Imposta4").Value
                    End If
                End If

                If IsDBNull(rsSorgente.Fields("CodIVA5").Value) = False Then
                    If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA5").Value) = True Then
                        Impon = Impon + rsSorgente.Fields("Imponibile5").Value
                        Impos = Impos + rsSorgente.Fields("Imposta5").Value
                    End If
                End If

                Dato(1) = VBL(TogliSpazi(PIVA_CLI), 11)
                Dato(2) = UCase(VBL(TogliSpazi(CFA_CLI), 16))
                Dato(3) = ""

                Dato(4) = ""
                Dato(5) = ""

                Dato(6) = ""

                If Not IsDBNull(rsSorgente.Fields("DataFattura").Value) Then
                    ' Both date columns receive the same DataFattura. DateFormat.GeneralDate shows
                    ' only the date part when the stored time is midnight.
                    Dato(7) = FormatDateTime(rsSorgente.Fields("DataFattura").Value, DateFormat.GeneralDate)
                End If
                If Not IsDBNull(rsSorgente.Fields("DataFattura").Value) Then
                    Dato(8) = FormatDateTime(rsSorgente.Fields("DataFattura").Value, DateFormat.GeneralDate)
                End If

                If Not IsDBNull(rsSorgente.Fields("NumeroFattura").Value) Then
                    ' The document number is cut to 10 characters.
                    Dato(9) = VBL(rsSorgente.Fields("NumeroFattura").Value, 10)
                End If

                ' The totals become digit strings cut to 9 characters, so an Impon of 1234567890
                ' becomes "123456789".
                Dato(10) = VBL(TogliSpazi(Impon), 9)
                Dato(11) = VBL(TogliSpazi(Impos), 9)

                ' The message names the registration number, document number and date, so the row
                ' can be found in the source data. The row is added anyway.
                If Trim(CFA_CLI & PIVA_CLI) = "" Then
                    CreaLog("FE-Fatture emesse: La reg. N. " _
                            & rsSorgente.Fields("NTestata").Value & " doc. n." _
                            & Dato(9) & " del  " & Dato(7) & " con codice anagrafico " _
                            & rsSorgente.Fields("RAGIONESOCIALE").Value _
                            & " non ha né partita iva né codice fiscale")
                End If

                frmModello.AggiungiRiga(Item, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), _
                                        Dato(7), Dato(8), Dato(9), Dato(10), Dato(11))

                ' DoEvents after each row keeps the form repainting during long imports.
                Application.DoEvents()

            End If

            ' The increment sits outside the domestic check, so every sales document advances the
            ' bar, foreign ones included.
            frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1
            rsSorgente.MoveNext()
        Loop
        ' rsSorgente must be closed before the same object is opened again for the next query.
        rsSorgente.Close()

        Application.DoEvents()
        frmModello.CalcolaTotali(Item)
        ' ##############################################################################################################################
        Item = frmModello.rptcFR

        ' Selects purchase documents of TIPODOC 'A', chosen by the year of DATAOPERAZIONE, which
        ' is compared with the year written in quotes.
        rsSorgente.Open("SELECT * FROM TESTATEDOCACQ" _
                        & " WHERE CODICEAZ=" & CodAnaAzienda _
                        & " AND YEAR(DATAOPERAZIONE)='" & anno & "'" _
                        & " AND TIPODOC='A'", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not rsSorgente.EOF Then
            rsSorgente.MoveLast()
            rsSorgente.MoveFirst()
            frmModello.pgbTempo.Maximum = rsSorgente.RecordCount + 1
            frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
        End If

        Do While Not rsSorgente.EOF
            If AnaEstera(rsSorgente.Fields("codiceana").Value, "F") = False Then
                SvuotaDato()
                Dim PIVA_CLI As String
                ' Suppliers contribute only their partita IVA, so Dato(2) is always empty in
                ' rptcFR.
                PIVA_CLI = PIVAAna(rsSorgente.Fields("codiceana").Value, "F")
                Dim Impon As Long
                Dim Impos As Long

                Impon = 0
                Impos = 0
                If IsDBNull(rsSorgente.Fields("CodIVA1").Value) = False Then
                    If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA1").Value) = True Then
                        Impon = Impon + rsSorgente.Fields("Imponibile1").Value
                        Impos = Impos + rsSorgente.Fields("Imposta1").Value
                    End If
                End If
                If IsDBNull(rsSorgente.Fields("CodIVA2").Value) = False Then
                    If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA2").Value) = True Then
                        Impon = Impon + rsSorgente.Fields("Imponibile2").Value
                        Impos = Impos + rsSorgente.Fields("Imposta2").Value
                    End If
                End If
                If IsDBNull(rsSorgente.Fields("CodIVA3").Value) = False Then
                    If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA3").Value) = True Then
                        Impon = Impon + rsSorgente.Fields("Imponibile3").Value
                        Impos = Impos + rsSorgente.Fields("Imposta3").Value
                    End If
                End If
                If IsDBNull(rsSorgente.Fields("CodIVA4").Value) = False Then
                    If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA4").Value) = True Then
                        Impon = Impon + rsSorgente.Fields("Imponibile4").Value
                        Impos = Impos + rsSorgente.Fields("Imposta4").Value
                    End If
                End If
                If IsDBNull(rsSorgente.Fields("CodIVA5").Value) = False Then
                    If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA5").Value) = True Then
                        Impon = Impon + rsSorgente.Fields("Imponibile5").Value
                        Impos = Impos + rsSorgente.Fields("Imposta5").Value
                    End If
                End If

                Dato(1) = VBL(TogliSpazi(PIVA_CLI), 11)
                Dato(2) = ""

                If Not IsDBNull(rsSorgente.Fields("DataFattura").Value) Then
                    ' Dato(3) holds the invoice date and Dato(4) the operation date. The anomaly
                    ' log quotes the operation date.
                    Dato(3) = FormatDateTime(rsSorgente.Fields("DataFattura").Value, DateFormat.GeneralDate)
                End If

                If Not IsDBNull(rsSorgente.Fields("DataOperazione").Value) Then
                    Dato(4) = FormatDateTime(rsSorgente.Fields("DataOperazione").Value, DateFormat.GeneralDate)
                End If

                Dato(5) = ""
                Dato(6) = ""
                Dato(7) = ""
                Dato(8) = VBL(TogliSpazi(Impon), 9)
                Dato(9) = VBL(TogliSpazi(Impos), 9)

                ' A blank partita IVA is logged, and the row is still added with an empty first
                ' column.
                If Trim(PIVA_CLI) = "" Then
                    CreaLog("FR-Fatture ricevute: La reg. N. " _
                            & rsSorgente.Fields("NTestata").Value & "  del  " & Dato(4) _
                            & " con codice anagrafico " _
                            & rsSorgente.Fields("RAGIONESOCIALE").Value _
                            & " non ha partita iva.")
                End If

                frmModello.AggiungiRiga(Item, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), _
                                        Dato(7), Dato(8), Dato(9))

                Application.DoEvents()
            Else
                ' Foreign suppliers still reach rptcFR when their state has neither BL nor IntraUE
                ' set. Suppliers whose state has either flag get no row in this grid.
                If AnaEsteraNoBL_e_NoIntra(rsSorgente.Fields("CODICEANA").Value, "F") = False Then
                    SvuotaDato()
                    Dim PIVA_CLI As String
                    PIVA_CLI = PIVAAna(CodAnaAzienda, "F")
                    Dim Impon As Long
                    Dim Impos As Long
                    Impon = 0
                    Impos = 0
                    If IsDBNull(rsSorgente.Fields("CodIVA1").Value) = False Then
                        If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA1").Value) = True Then
                            Impon = Impon + rsSorgente.Fields("Imponibile1").Value
                            Impos = Impos + rsSorgente.Fields("Imposta1").Value
                        End If
                    End If
                    If IsDBNull(rsSorgente.Fields("CodIVA2").Value) = False Then
                        If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA2").Value) = True Then
                            Impon = Impon + rsSorgente.Fields("Imponibile2").Value
                            Impos = Impos + rsSorgente.Fields("Imposta2").Value
                        End If
                    End If
                    If IsDBNull(rsSorgente.Fields("CodIVA3").Value) = False Then
                        If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA3").Value) = True Then
                            Impon = Impon + rsSorgente.Fields("Imponibile3").Value
                            Impos = Impos + rsSorgente.Fields("Imposta3").Value
                        End If
                    End If
                    If IsDBNull(rsSorgente.Fields("CodIVA4").Value) = False Then
                        If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA4").Value) = True Then
                            Impon = Impon + rsSorgente.Fields("Imponibile4").Value
                            Impos = Impos + rsSorgente.Fields("Imposta4").Value
                        End If
                    End If
                    If IsDBNull(rsSorgente.Fields("CodIVA5").Value) = False Then
                        If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA5").Value) = True Then
                            Impon = Impon + rsSorgente.Fields("Imponibile5").Value
                            Impos = Impos + rsSorgente.Fields("Imposta5").Value
                        End If
                    End If

                    Dato(1) = VBL(TogliSpazi(PIVA_CLI), 11)
                    Dato(2) = ""

                    If Not IsDBNull(rsSorgente.Fields("datafattura").Value) Then
                        Dato(3) = FormatDateTime(rsSorgente.Fields("datafattura").Value, DateFormat.GeneralDate)
                    End If

                    If Not IsDBNull(rsSorgente.Fields("DataOperazione").Value) Then
                        Dato(4) = FormatDateTime(rsSorgente.Fields("DataOperazione").Value, DateFormat.GeneralDate)
                    End If

                    Dato(5) = ""
                    Dato(6) = ""
                    Dato(7) = ""
                    Dato(8) = VBL(TogliSpazi(Impon), 9)
                    Dato(9) = VBL(TogliSpazi(Impos), 9)

                    If Trim(PIVA_CLI) = "" Then
                        CreaLog("FR-Fatture ricevute: La reg. N. " _
                                & rsSorgente.Fields("NTestata").Value & "  del  " & Dato(4) _
                                & " con codice anagrafico " _
                                & rsSorgente.Fields("RAGIONESOCIALE").Value _
                                & " non ha partita iva.")
                    End If

                    frmModello.AggiungiRiga(Item, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), _
                                            Dato(7), Dato(8), Dato(9))

                    Application.DoEvents()
                End If
            End If

            ' The bar advances for every purchase document, whichever branch it took.
            frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1
            rsSorgente.MoveNext()
        Loop
        rsSorgente.Close()

        Application.DoEvents()
        frmModello.CalcolaTotali(Item)
        ' ##############################################################################################################################
        Item = frmModello.rptcNE

        ' Selects the TIPODOC '2' documents, the same type that the FA pass routes to TOT_Not and
        ' TOT_IVA.
        rsSorgente.Open("SELECT * FROM TESTATEDOC" _
                        & " WHERE CODICEAZ=" & CodAnaAzienda _
                        & " AND YEAR(DATAFATTURA)=" & anno _
                        & " AND TIPODOC='2'", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not rsSorgente.EOF Then
            rsSorgente.MoveLast()
            rsSorgente.MoveFirst()
            frmModello.pgbTempo.Maximum = rsSorgente.RecordCount + 1
            frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
        End If

        Do While Not rsSorgente.EOF
            If AnaEstera(rsSorgente.Fields("codiceana").Value, "C") = False Then
                SvuotaDato()
                Dim PIVA_CLI As String
                Dim CFA_CLI As String
                PIVA_CLI = PIVAAna(rsSorgente.Fields("codiceana").Value, "C")
                CFA_CLI = ""
                If PIVA_CLI = "" Then
                    CFA_CLI = CFAAna(rsSorgente.Fields("codiceana").Value, "C")
                End If
                Dim Impon As Long
                Dim Impos As Long
                Impon = 0
                Impos = 0
                If IsDBNull(rsSorgente.Fields("CodIVA1").Value) = False Then
                    If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA1").Value) = True Then
                        Impon = Impon + rsSorgente.Fields("Imponibile1").Value
                        Impos = Impos + rsSorgente.Fields("Imposta1").Value
                    End If
                End If
                If IsDBNull(rsSorgente.Fields("CodIVA2").Value) = False Then
                    If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA2").Value) = True Then
                        Impon = Impon + rsSorgente.Fields("Imponibile2").Value
                        Impos = Impos + rsSorgente.Fields("Imposta2").Value
                    End If
                End If
                If IsDBNull(rsSorgente.Fields("CodIVA3").Value) = False Then
                    If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA3").Value) = True Then
                        Impon = Impon + rsSorgente.Fields("Imponibile3").Value
                        Impos = Impos + rsSorgente.Fields("Imposta3").Value
                    End If
                End If
                If IsDBNull(rsSorgente.Fields("CodIVA4").Value) = False Then
                    If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA4").Value) = True Then
                        Impon = Impon + rsSorgente.Fields("Imponibile4").Value
                        Impos = Impos + rsSorgente.Fields("Imposta4").Value
                    End If
                End If
                If IsDBNull(rsSorgente.Fields("CodIVA5").Value) = False Then
                    If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA5").Value) = True Then
                        Impon = Impon + rsSorgente.Fields("Imponibile5").Value
                        Impos = Impos + rsSorgente.Fields("Imposta5").Value
                    End If
                End If
                ' NE rows have seven columns: partita IVA, codice fiscale, DataFattura twice,
                ' document number, base and tax.
                Dato(1) = VBL(TogliSpazi(PIVA_CLI), 11)
                Dato(2) = UCase(VBL(TogliSpazi(CFA_CLI), 16))
                If Not IsDBNull(rsSorgente.Fields("datafattura").Value) Then
                    Dato(3) = FormatDateTime(rsSorgente.Fields("datafattura").Value, DateFormat.GeneralDate)
                End If
                If Not IsDBNull(rsSorgente.Fields("datafattura").Value) Then
                    Dato(4) = FormatDateTime(rsSorgente.Fields("datafattura").Value, DateFormat.GeneralDate)
                End If
                If Not IsDBNull(rsSorgente.Fields("NUMEROFATTURA").Value) Then
                    Dato(5) = VBL(rsSorgente.Fields("NUMEROFATTURA").Value, 10)
                End If
                Dato(6) = VBL(TogliSpazi(Impon), 9)
                Dato(7) = VBL(TogliSpazi(Impos), 9)
                ' As for FE, missing identifiers are logged and the row is still added.
                If Trim(CFA_CLI & PIVA_CLI) = "" Then
                    CreaLog("NE-Note variazione emesse: La reg. N. " _
                            & rsSorgente.Fields("NTestata").Value & " doc. n." _
                            & Dato(5) & " del  " & Dato(3) _
                            & " con codice anagrafico " _
                            & rsSorgente.Fields("RAGIONESOCIALE").Value _
                            & " non ha ne partita iva ne codice fiscale")
                End If

                frmModello.AggiungiRiga(Item, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7))

                Application.DoEvents()
            End If
            frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1
            rsSorgente.MoveNext()
        Loop
        rsSorgente.Close()

        Application.DoEvents()
        frmModello.CalcolaTotali(Item)
        ' ##############################################################################################################################
        Item = frmModello.rptcNR

        ' Selects purchase documents of TIPODOC 'N' by the year of their operation date.
        rsSorgente.Open("SELECT * FROM TESTATEDOCACQ" _
                        & " WHERE CODICEAZ=" & CodAnaAzienda _
                        & " AND YEAR(DATAOPERAZIONE)='" & anno & "'" _
                        & " AND TIPODOC='N'", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not rsSorgente.EOF Then
            rsSorgente.MoveLast()
            rsSorgente.MoveFirst()
            frmModello.pgbTempo.Maximum = rsSorgente.RecordCount + 1
            frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
        End If

        Do While Not rsSorgente.EOF
            If AnaEstera(rsSorgente.Fields("codiceana").Value, "F") = False Then
                SvuotaDato()
                Dim PIVA_CLI As String
                PIVA_CLI = PIVAAna(rsSorgente.Fields("codiceana").Value, "F")
                Dim Impon As Long
                Dim Impos As Long
                Impon = 0
                Impos = 0
                If IsDBNull(rsSorgente.Fields("CodIVA1").Value) = False Then
                    If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA1").Value) = True Then
                        Impon = Impon + rsSorgente.Fields("Imponibile1").Value
                        Impos = Impos + rsSorgente.Fields("Imposta1").Value
                    End If
                End If
                If IsDBNull(rsSorgente.Fields("CodIVA2").Value) = False Then
                    If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA2").Value) = True Then
                        Impon = Impon + rsSorgente.Fields("Imponibile2").Value
                        Impos = Impos + rsSorgente.Fields("Imposta2").Value
                    End If
                End If
                If IsDBNull(rsSorgente.Fields("CodIVA3").Value) = False Then
                    If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA3").Value) = True Then
                        Impon = Impon + rsSorgente.Fields("Imponibile3").Value
                        Impos = Impos + rsSorgente.Fields("Imposta3").Value
                    End If
                End If
                If IsDBNull(rsSorgente.Fields("CodIVA4").Value) = False Then
                    If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA4").Value) = True Then
                        Impon = Impon + rsSorgente.Fields("Imponibile4").Value
                        Impos = Impos + rsSorgente.Fields("Imposta4").Value
                    End If
                End If
                If IsDBNull(rsSorgente.Fields("CodIVA5").Value) = False Then
                    If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA5").Value) = True Then
                        Impon = Impon + rsSorgente.Fields("Imponibile5").Value
                        Impos = Impos + rsSorgente.Fields("Imposta5").Value
                    End If
                End If
                ' NR rows have five columns: partita IVA, invoice date, operation date, base and
                ' tax.
                Dato(1) = VBL(TogliSpazi(PIVA_CLI), 11)
                If Not IsDBNull(rsSorgente.Fields("datafattura").Value) Then
                    Dato(2) = FormatDateTime(rsSorgente.Fields("datafattura").Value, DateFormat.GeneralDate)
                End If
                If Not IsDBNull(rsSorgente.Fields("DataOperazione").Value) Then
                    Dato(3) = FormatDateTime(rsSorgente.Fields("DataOperazione").Value, DateFormat.GeneralDate)
                End If
                Dato(4) = VBL(TogliSpazi(Impon), 9)
                Dato(5) = VBL(TogliSpazi(Impos), 9)
                If Trim(PIVA_CLI) = "" Then
                    CreaLog("NR-Note variazione ricevute: La reg. N. " _
                            & rsSorgente.Fields("NTestata").Value & "  del  " & Dato(2) _
                            & " con codice anagrafico " _
                            & rsSorgente.Fields("RAGIONESOCIALE").Value _
                            & " non ha partita iva.")
                End If

                frmModello.AggiungiRiga(Item, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5))

                Application.DoEvents()
                ' Here the increment sits inside the domestic branch, so only documents of
                ' domestic suppliers advance the bar.
                frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1
            End If
            rsSorgente.MoveNext()
        Loop
        rsSorgente.Close()

        Application.DoEvents()

        frmModello.CalcolaTotali(Item)
        '''''''''''''''''''

        ' ##############################################################################################################################
        Item = frmModello.rptcFN

        ' Uses the same document types as the FE section. This time only foreign clients outside
        ' BL and IntraUE states are kept.
        rsSorgente.Open("SELECT * FROM TESTATEDOC" _
                        & " WHERE CODICEAZ=" & CodAnaAzienda _
                        & " AND YEAR(DATAFATTURA)=" & anno _
                        & " AND (TIPODOC='1' OR TIPODOC='4'  OR TIPODOC='7'  OR TIPODOC='8')", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not rsSorgente.EOF Then
            rsSorgente.MoveLast()
            rsSorgente.MoveFirst()
            frmModello.pgbTempo.Maximum = rsSorgente.RecordCount + 1
            frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
        End If

        Do While Not rsSorgente.EOF
            If AnaEstera(rsSorgente.Fields("codiceana").Value, "C") = True Then
                If AnaEsteraNoBL_e_NoIntra(rsSorgente.Fields("codiceana").Value, "C") = False Then
                    SvuotaDato()
                    Dim rsAna As New ADODB.Recordset
                    Dim rsStatiEsteri As New ADODB.Recordset
                    rsAna.Open("SELECT * FROM CLIENTI WHERE CodiceAna=" _
                               & rsSorgente.Fields("codiceana").Value & "", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    ' The whole row, including the VAT sums, depends on finding the client in
                    ' CLIENTI. Without that record nothing is added for this document, but the bar
                    ' still advances.
                    If Not rsAna.EOF Then

                        Dim PIVA_CLI As String
                        Dim CFA_CLI As String
                        PIVA_CLI = PIVAAna(rsSorgente.Fields("codiceana").Value, "C")
                        CFA_CLI = ""
                        If PIVA_CLI = "" Then
                            CFA_CLI = CFAAna(rsSorgente.Fields("codiceana").Value, "C")
                        End If


                        Dim Impon As Long
                        Dim Impos As Long
                        Impon = 0
                        Impos = 0
                        If IsDBNull(rsSorgente.Fields("CodIVA1").Value) = False Then
                            If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA1").Value) = True Then
                                Impon = Impon + rsSorgente.Fields("Imponibile1").Value
                                Impos = Impos + rsSorgente.Fields("Imposta1").Value
                            End If
                        End If

                        If IsDBNull(rsSorgente.Fields("CodIVA2").Value) = False Then
                            If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA2").Value) = True Then
                                Impon = Impon + rsSorgente.Fields("Imponibile2").Value
                                Impos = Impos + rsSorgente.Fields("Imposta2").Value
                            End If
                        End If

                        If IsDBNull(rsSorgente.Fields("CodIVA3").Value) = False Then
                            If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA3").Value) = True Then
                                Impon = Impon + rsSorgente.Fields("Imponibile3").Value
                                Impos = Impos + rsSorgente.Fields("Imposta3").Value
                            End If
                        End If

                        If IsDBNull(rsSorgente.Fields("CodIVA4").Value) = False Then
                            If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA4").Value) = True Then
                                Impon = Impon + rsSorgente.Fields("Imponibile4").Value
                                Impos = Impos + rsSorgente.Fields("Imposta4").Value
                            End If
                        End If

                        If IsDBNull(rsSorgente.Fields("CodIVA5").Value) = False Then
                            If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA5").Value) = True Then
                                Impon = Impon + rsSorgente.Fields("Imponibile5").Value
                                Impos = Impos + rsSorgente.Fields("Imposta5").Value
                            End If
                        End If


                        ' The name, city, state code and address fill columns 7 to 10 under the
                        ' same limits as in the rptcBL pass.
                        If Not IsDBNull(rsAna.Fields("RagioneSociale").Value) Then
                            Dato(7) = VBL(rsAna.Fields("RagioneSociale").Value, 60)
                        End If
                        If Not IsDBNull(rsAna.Fields("Comune").Value) Then
                            Dato(8) = VBL(rsAna.Fields("Comune").Value, 40)
                        End If

                        Dato(9) = VBL(TogliSpazi(CodiceStato_da_CODICESTERO(rsAna.Fields("CODICESTERO").Value)), 3)

                        ''''''''''''''''''
                        If Not IsDBNull(rsAna.Fields("Indirizzo").Value) Then
                            Dato(10) = VBL(rsAna.Fields("Indirizzo").Value, 40)
                        End If

                        If Not IsDBNull(rsAna.Fields("NumeroCivico").Value) Then
                            Dato(10) = VBL(Dato(10) & " " & rsAna.Fields("NumeroCivico").Value, 40)
                        End If
                        ''''''''''''''''''

                        ''''''''''''''''''
                        If Not IsDBNull(rsSorgente.Fields("datafattura").Value) Then
                            ' Dato(11) and Dato(12) both receive DataFattura, and Dato(11) is then
                            ' blanked whenever Dato(12) is not blank. A dated document therefore
                            ' keeps its date only in column 12, and an undated one leaves both
                            ' columns empty.
                            Dato(11) = FormatDateTime(rsSorgente.Fields("datafattura").Value, DateFormat.GeneralDate)
                        End If
                        If Not IsDBNull(rsSorgente.Fields("datafattura").Value) Then
                            Dato(12) = FormatDateTime(rsSorgente.Fields("datafattura").Value, DateFormat.GeneralDate)
                        End If
                        If Trim(Dato(12)) <> "" Then
                            Dato(11) = ""
                        End If


                        If Not IsDBNull(rsSorgente.Fields("numerofattura").Value) Then
                            ' The document number is cut to 10 characters.
                            Dato(13) = VBL(rsSorgente.Fields("numerofattura").Value, 10)
                        End If

                        Dato(14) = ""             ' campi prima del 7 rimasti liberi
                        Dato(15) = VBL(TogliSpazi(Impon), 9)
                        Dato(16) = VBL(TogliSpazi(Impos), 9)

                        ' Dato(14) is left out of the call: the fifteen values passed are Dato(1)
                        ' to Dato(13) followed by Dato(15) and Dato(16). Dato(1) to Dato(6) are
                        ' still empty from SvuotaDato.
                        frmModello.AggiungiRiga(Item, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), _
                                                Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), _
                                                Dato(13), Dato(15), Dato(16))

                        Application.DoEvents()

                    End If
                    rsAna.Close()

                End If

            End If

            ' Every selected document advances the bar, whether or not it produced a row.
            frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1
            rsSorgente.MoveNext()
        Loop
        rsSorgente.Close()

        frmModello.CalcolaTotali(Item)

        ' ##############################################################################################################################
        Item = frmModello.rptcSE

        ' Uses the same selection as the NR section. This time only foreign suppliers outside BL
        ' and IntraUE states are kept.
        rsSorgente.Open("SELECT * FROM TESTATEDOCACQ" _
                        & " WHERE CODICEAZ=" & CodAnaAzienda _
                        & " AND YEAR(DATAOPERAZIONE)='" & anno & "'" _
                        & " AND TIPODOC='N'", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not rsSorgente.EOF Then
            rsSorgente.MoveLast()
            rsSorgente.MoveFirst()
            frmModello.pgbTempo.Maximum = rsSorgente.RecordCount + 1
            frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
        End If

        Do While Not rsSorgente.EOF
            If AnaEstera(rsSorgente.Fields("codiceana").Value, "F") = True Then
                If AnaEsteraNoBL_e_NoIntra(rsSorgente.Fields("codiceana").Value, "F") = False Then
                    SvuotaDato()
                    Dim rsAna As New ADODB.Recordset
                    Dim rsStatiEsteri As New ADODB.Recordset
                    rsAna.Open("SELECT * FROM FORNITORI WHERE CodiceAna=" _
                               & rsSorgente.Fields("codiceana").Value & "", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    ' Without a FORNITORI record, no row is added for this document.
                    If Not rsAna.EOF Then
                        Dim PIVA_CLI As String
                        Dim CFA_CLI As String
                        PIVA_CLI = PIVAAna(rsSorgente.Fields("codiceana").Value, "F")
                        CFA_CLI = ""
                        If PIVA_CLI = "" Then
                            CFA_CLI = CFAAna(rsSorgente.Fields("codiceana").Value, "F")
                        End If

                        Dim Impon As Long
                        Dim Impos As Long
                        Impon = 0
                        Impos = 0
                        If IsDBNull(rsSorgente.Fields("CodIVA1").Value) = False Then
                            If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA1").Value) = True Then
                                Impon = Impon + rsSorgente.Fields("Imponibile1").Value
                                Impos = Impos + rsSorgente.Fields("Imposta1").Value
                            End If
                        End If

                        If IsDBNull(rsSorgente.Fields("CodIVA2").Value) = False Then
                            If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA2").Value) = True Then
                                Impon = Impon + rsSorgente.Fields("Imponibile2").Value
                                Impos = Impos + rsSorgente.Fields("Imposta2").Value
                            End If
                        End If

                        If IsDBNull(rsSorgente.Fields("CodIVA3").Value) = False Then
                            If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA3").Value) = True Then
                                Impon = Impon + rsSorgente.Fields("Imponibile3").Value
                                Impos = Impos + rsSorgente.Fields("Imposta3").Value
                            End If
                        End If

                        If IsDBNull(rsSorgente.Fields("CodIVA4").Value) = False Then
                            If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA4").Value) = True Then
                                Impon = Impon + rsSorgente.Fields("Imponibile4").Value
                                Impos = Impos + rsSorgente.Fields("Imposta4").Value
                            End If
                        End If

                        If IsDBNull(rsSorgente.Fields("CodIVA5").Value) = False Then
                            If CodiceIVADaconsiderare(rsSorgente.Fields("CodIVA5").Value) = True Then
                                Impon = Impon + rsSorgente.Fields("Imponibile5").Value
                                Impos = Impos + rsSorgente.Fields("Imposta5").Value
                            End If
                        End If
                        ' The supplier's name, city, state code and address fill columns 7 to 10
                        ' as in the FN section.
                        If Not IsDBNull(rsAna.Fields("RagioneSociale").Value) Then
                            Dato(7) = VBL(rsAna.Fields("RagioneSociale").Value, 60)
                        End If
                        If Not IsDBNull(rsAna.Fields("Comune").Value) Then
                            Dato(8) = VBL(rsAna.Fields("Comune").Value, 40)
                        End If
                        Dato(9) = VBL(TogliSpazi(CodiceStato_da_CODICESTERO(rsAna.Fields("CODICESTERO").Value)), 3)
                        ''''''''''''''''''
                        If Not IsDBNull(rsAna.Fields("Indirizzo").Value) Then
                            Dato(10) = VBL(rsAna.Fields("Indirizzo").Value, 40)
                        End If
                        If Not IsDBNull(rsAna.Fields("NumeroCivico").Value) Then
                            Dato(10) = VBL(Dato(10) & " " & rsAna.Fields("NumeroCivico").Value, 40)
                        End If
                        ''''''''''''''''''

                        ''''''''''''''''''

                        Dato(11) = ""

                        If Dato(6) = "037" Then 'la Svizzera (che ha il ZIPCODE diverso
                            Dato(11) = VBL(rsAna.Fields("PartitaIVA").Value, 11)
                        End If

                        If Dato(9) = "037" Then 'la Svizzera (che ha il ZIPCODE diverso
                            Dato(11) = VBL(rsAna.Fields("PartitaIVA").Value, 11)
                        End If

                        If Not IsDBNull(rsSorgente.Fields("datafattura").Value) Then
                            ' Dato(12) carries the invoice date.
                            Dato(12) = FormatDateTime(rsSorgente.Fields("datafattura").Value, DateFormat.GeneralDate)
                        End If

                        '''''''''''''''''

                        If Not IsDBNull(rsSorgente.Fields("DataOperazione").Value) Then
                            ' Dato(13) carries the operation date into the row.
                            Dato(13) = FormatDateTime(rsSorgente.Fields("DataOperazione").Value, DateFormat.GeneralDate)
                        End If
                        If Not IsDBNull(rsSorgente.Fields("DataOperazione").Value) Then
                            Dato(14) = FormatDateTime(rsSorgente.Fields("DataOperazione").Value, DateFormat.GeneralDate)
                        End If

                        '''''''''''''''''
                        If Not IsDBNull(rsSorgente.Fields("numerofattura").Value) Then
                            Dato(14) = VBL(rsSorgente.Fields("numerofattura").Value, 10)
                        End If

                        '''''''''''''''''

                        Dato(15) = VBL(TogliSpazi(Impon), 9)
                        Dato(16) = VBL(TogliSpazi(Impos), 9)

                        ' As in FN, the call passes Dato(1) to Dato(13) and then Dato(15) and
                        ' Dato(16).
                        frmModello.AggiungiRiga(Item, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), _
                                           Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), _
                                          Dato(13), Dato(15), Dato(16))

                        Application.DoEvents()

                    End If
                    rsAna.Close()
                End If

            End If
            ' Every selected document advances the bar.
            frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1
            rsSorgente.MoveNext()
        Loop
        rsSorgente.Close()

        Application.DoEvents()

        frmModello.CalcolaTotali(Item)
        ' ##############################################################################################################################

        basModulo.InsRigoDaImportazione = False
        frmModello.stbPanelLeftTempo.Visible = False
        frmModello.pgbTempo.Visible = False
        frmModello.Enabled = True
        frmModello.UseWaitCursor = False
        frmModello.Cursor = Cursors.Default
        Application.DoEvents()
        ' Because the file was removed at the start, its presence here means this run logged at
        ' least one anomaly.
        If System.IO.File.Exists(FilePerAnomalie & "\abacospesometro2017.txt") Then
            If MsgBox("Riscontrate anomalie nei quadri importati. Vuoi visualizzare il file con le anomalie?", MsgBoxStyle.Question + MsgBoxStyle.Critical + MsgBoxStyle.YesNo, "Controllo Import Abaco") = MsgBoxResult.Yes Then
                ApriLink(FilePerAnomalie & "\abacospesometro2017.txt")
            End If
        Else
            MsgBox("Importazione terminata.", MsgBoxStyle.Information, "Importazione dati dettaglio Abaco")
        End If

        ' The connection is closed on both the normal and the error exit.
        BaseMondoAbacoFatturazione.Close()
        Exit Sub

ERR_ImportaDettagliato:
        ' Any answer other than "N" resumes after the failing statement. "N" restores the form and
        ' closes the connection.
        If GestioneERRORE(Err.Number, Err.Description, "Importazione dati dettaglio Abaco", False) <> "N" Then
            Resume Next
        End If
        basModulo.InsRigoDaImportazione = False
        frmModello.stbPanelLeftTempo.Visible = False
        frmModello.pgbTempo.Visible = False
        frmModello.Enabled = True
        frmModello.UseWaitCursor = False
        frmModello.Cursor = Cursors.Default
        BaseMondoAbacoFatturazione.Close()

    End Sub
    ''' <summary>
    ''' Returns the PartitaIVA of the CLIENTI record ("C") or FORNITORI record ("F") with the given
    ''' CodiceAna. The result is empty when no record matches or the field is NULL. CodiceAna is
    ''' concatenated without quotes.
    ''' </summary>
    Private Function PIVAAna(CodiceAna As String, Tipo As String) As String
        ' When the error handler resumes, the function returns whatever it had assigned before the
        ' failure, which is the empty string if the failure came before the read.
        On Error GoTo ERR_PIVAAna
        Dim rsProfAna As New ADODB.Recordset
        PIVAAna = ""
        Select Case Tipo
            Case "C"
                rsProfAna.Open("SELECT PartitaIVA FROM CLIENTI WHERE CodiceAna=" & CodiceAna & "", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Case "F"
                rsProfAna.Open("SELECT PartitaIVA FROM FORNITORI WHERE CodiceAna=" & CodiceAna & "", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        End Select

        If Not rsProfAna.EOF Then
            If Not IsDBNull(rsProfAna.Fields("PartitaIVA").Value) Then
                PIVAAna = rsProfAna.Fields("PartitaIVA").Value
            End If
        End If
        rsProfAna.Close()

        Exit Function

ERR_PIVAAna:
        If GestioneERRORE(Err.Number, Err.Description, "PIVAAna", False) <> "N" Then
            Resume Next
        End If
    End Function
    ''' <summary>
    ''' Works like PIVAAna but reads CodiceFiscale, returning an empty string when no record matches
    ''' or the field is NULL.
    ''' </summary>
    Private Function CFAAna(CodiceAna As String, Tipo As String) As String
        On Error GoTo ERR_CFAAna
        Dim rsProfAna As New ADODB.Recordset
        CFAAna = ""
        Select Case Tipo
            Case "C"
                rsProfAna.Open("SELECT CodiceFiscale FROM CLIENTI WHERE CodiceAna=" & CodiceAna & "", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Case "F"
                rsProfAna.Open("SELECT CodiceFiscale FROM FORNITORI WHERE CodiceAna=" & CodiceAna & "", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        End Select

        If Not rsProfAna.EOF Then
            If Not IsDBNull(rsProfAna.Fields("CodiceFiscale").Value) Then
                CFAAna = rsProfAna.Fields("CodiceFiscale").Value
            End If
        End If

        rsProfAna.Close()
        Exit Function

ERR_CFAAna:
        If GestioneERRORE(Err.Number, Err.Description, "CFAAna", False) <> "N" Then
            Resume Next
        End If
    End Function
    ''' <summary>
    ''' Returns True when the party's CODICESTERO is neither NULL nor empty. A missing master
    ''' record, a NULL code or an empty code all count as domestic (False). The importers use False
    ''' for the domestic grids and the FA passes, and True as the gate to the foreign checks.
    ''' </summary>
    Private Function AnaEstera(CodiceAna As String, Tipo As String) As Boolean
        On Error GoTo ERR_AnaEstera
        Dim rsProfAna As New ADODB.Recordset
        AnaEstera = False
        Select Case Tipo
            Case "C"
                rsProfAna.Open("SELECT CODICESTERO FROM CLIENTI WHERE CodiceAna=" & CodiceAna & "", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Case "F"
                rsProfAna.Open("SELECT CODICESTERO FROM FORNITORI WHERE CodiceAna=" & CodiceAna & "", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        End Select
        If Not rsProfAna.EOF Then

            If Not IsDBNull(rsProfAna.Fields("CODICESTERO").Value) Then

                ' Any non-empty value counts as foreign, whatever state it points to.
                If Len(rsProfAna.Fields("CODICESTERO").Value) > 0 Then
                    AnaEstera = True
                End If
            End If
        End If
        rsProfAna.Close()
        Exit Function

ERR_AnaEstera:
        If GestioneERRORE(Err.Number, Err.Description, "AnaEstera", False) <> "N" Then
            Resume Next
        End If
    End Function
    ''' <summary>
    ''' Returns True when the party's CODICESTERO points to a StatiEsteri row with BL or IntraUE
    ''' set. It returns False for domestic parties, for parties without a master record and for
    ''' codes that match no StatiEsteri ID. The importers process foreign parties only when it
    ''' returns False.
    ''' </summary>
    Private Function AnaEsteraNoBL_e_NoIntra(CodiceAna As String, Tipo As String) As Boolean
        On Error GoTo ERR_AnaEsteraNoBL_e_NoIntra
        Dim rsProfAna As New ADODB.Recordset
        Dim rsStatiEsteri As New ADODB.Recordset
        AnaEsteraNoBL_e_NoIntra = False
        Select Case Tipo
            Case "C"
                rsProfAna.Open("SELECT CODICESTERO FROM CLIENTI WHERE CodiceAna=" & CodiceAna & "", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Case "F"
                rsProfAna.Open("SELECT CODICESTERO FROM FORNITORI WHERE CodiceAna=" & CodiceAna & "", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        End Select
        If Not rsProfAna.EOF Then

            If Not IsDBNull(rsProfAna.Fields("CODICESTERO").Value) Then

                If Len(rsProfAna.Fields("CODICESTERO").Value) > 0 Then
                    ' StatiEsteri is looked up by ID equal to CODICESTERO, which is concatenated
                    ' without quotes.
                    rsStatiEsteri.Open("SELECT * FROM StatiEsteri WHERE ID=" & rsProfAna.Fields("CODICESTERO").Value & "", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    If Not rsStatiEsteri.EOF Then
                        ' Either flag alone is enough to return True. The result stays False only
                        ' when both flags are false or no row is found.
                        If rsStatiEsteri.Fields("BL").Value Then
                            AnaEsteraNoBL_e_NoIntra = True
                        End If
                        If rsStatiEsteri.Fields("IntraUE").Value Then
                            AnaEsteraNoBL_e_NoIntra = True
                        End If
                    End If
                    ' rsStatiEsteri is opened and closed only inside the branch with a non-empty
                    ' CODICESTERO.
                    rsStatiEsteri.Close()
                End If
            End If
        End If
        rsProfAna.Close()
        Exit Function

ERR_AnaEsteraNoBL_e_NoIntra:
        If GestioneERRORE(Err.Number, Err.Description, "AnaEsteraNoBL_e_NoIntra", False) <> "N" Then
            Resume Next
        End If
    End Function
    ''' <summary>
    ''' Returns StatiEsteri.CodiceStato for the given ID, or "000" when no row matches. Because the
    ''' parameter is Integer, callers' field values are converted at the call.
    ''' </summary>
    Private Function CodiceStato_da_CODICESTERO(CODICESTERO As Integer) As String
        On Error GoTo ERR_CodiceStato_da_CODICESTERO
        Dim rs As New ADODB.Recordset
        CodiceStato_da_CODICESTERO = "000"
        rs.Open("SELECT CodiceStato FROM StatiEsteri WHERE ID=" & CODICESTERO & "", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not rs.EOF Then
            CodiceStato_da_CODICESTERO = rs.Fields("CodiceStato").Value
        End If
        rs.Close()
        Exit Function

ERR_CodiceStato_da_CODICESTERO:
        If GestioneERRORE(Err.Number, Err.Description, "CodiceStato_da_CODICESTERO", False) <> "N" Then
            Resume Next
        End If
    End Function
    ''' <summary>
    ''' Returns the text of tsCampo with spaces, dots, hyphens, colons, semicolons and commas
    ''' removed and the ends trimmed. It is applied both to tax identifiers and to Long totals. For
    ''' example, "AB 12.3-4;5" becomes "AB12345", and a Long 1500 becomes "1500".
    ''' </summary>
    Private Function TogliSpazi(tsCampo As Object) As String
        TogliSpazi = Trim(Replace(tsCampo, " ", ""))
        TogliSpazi = Trim(Replace(TogliSpazi, ".", ""))
        TogliSpazi = Trim(Replace(TogliSpazi, "-", ""))
        TogliSpazi = Trim(Replace(TogliSpazi, ":", ""))
        TogliSpazi = Trim(Replace(TogliSpazi, ";", ""))
        TogliSpazi = Trim(Replace(TogliSpazi, ",", ""))
    End Function
    ''' <summary>
    ''' Keeps the first vblLen characters of vblCampo and returns shorter strings unchanged. For
    ''' example, "12345" with length 4 yields "1234", and "12" stays "12".
    ''' </summary>
    Private Function VBL(vblCampo As String, vblLen As Integer) As String
        VBL = Left(vblCampo, vblLen)
    End Function
    ''' <summary>
    ''' Sets every element of the shared Dato array, from index 0 through UBound, to an empty
    ''' string. This stops values of the previous row from reaching the next one, and the importers
    ''' call it before staging each new row.
    ''' </summary>
    Private Sub SvuotaDato()
        Dim i As Integer
        For i = 0 To UBound(Dato)
            Dato(i) = ""
        Next
    End Sub
    ''' <summary>
    ''' Appends one line to abacospesometro2017.txt on the desktop and creates the file if it does
    ''' not exist. The stream is flushed and closed on every call, so each message is written out
    ''' before the import continues. Any I/O error goes to the calling importer's handler.
    ''' </summary>
    Private Sub CreaLog(Testo As String)
        Dim F As String
        F = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        Dim sw As IO.StreamWriter = IO.File.AppendText(F & "\abacospesometro2017.txt")
        sw.WriteLine(Testo)
        sw.Flush()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Returns True unless CodiciIVA holds this code with Tipo equal to "Escluso". Unknown codes
    ''' and a NULL Tipo both count as considered. Single quotes in the code are doubled before it is
    ''' placed in the filter.
    ''' </summary>
    Private Function CodiceIVADaconsiderare(CIVA As String) As Boolean
        On Error GoTo ERR_CodiceIVADaconsiderare
        Dim rs As New ADODB.Recordset
        ' Because the result starts at True, a lookup that fails and is resumed by the error
        ' handler still lets the slot's amounts be summed.
        CodiceIVADaconsiderare = True
        rs.Open("SELECT Tipo From CodiciIVA WHERE CodiceIVA='" & Replace(CIVA, "'", "''") & "'", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not rs.EOF Then
            If Not IsDBNull(rs.Fields("Tipo").Value) Then
                If rs.Fields("Tipo").Value = "Escluso" Then CodiceIVADaconsiderare = False
            End If
        End If
        rs.Close()
        Exit Function

ERR_CodiceIVADaconsiderare:
        If GestioneERRORE(Err.Number, Err.Description, "CodiceIVADaconsiderare", False) <> "N" Then
            Resume Next
        End If
    End Function
 End Module
