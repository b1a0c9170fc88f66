' Builds the rows of the report grids on frmModello from the sales table TESTATEDOC and the
' purchase table TESTATEDOCACQ of the database behind BaseMondoAbacoParcellazione, limited to
' company CodAnaAzienda and the year 2016. ImportaAbacoParcellazione dispatches on a type code,
' and the detailed path opens the connection and fills one grid per document kind. Each row sums
' only the VAT slots that CodiceIVADaconsiderare accepts and reaches frmModello.AggiungiRiga
' through the shared Dato array, which SvuotaDato must clear before every row. Registry lookups
' (PIVAAna, CFAAna, AnaEstera, AnaEsteraNoBL_e_NoIntra) decide whether a counterparty is domestic
' or foreign and so which grid it lands in. Anomalies go through CreaLog to a text file on the
' desktop, deleted at the start of a run so that its presence at the end means CreaLog wrote to it
' during that run, and every grid is totalled with CalcolaTotali after its last row.
Imports ADODB
Imports Janus.Windows.GridEX

Module basImportaMondoAbacoParc

  ''' <summary>
  ''' Entry point: the argument picks the kind of import. "D" runs the detailed import, while "BL"
  ''' and "SE" only warn that the case is not handled. A value that matches no Case falls straight
  ''' through to the final Messaggio call.
  ''' </summary>
  Public Sub ImportaAbacoParcellazione(ByVal TipoDati_A_D_BL_SE As String)
    Select Case TipoDati_A_D_BL_SE
      Case "A"
        MsgBox("Il programma importa solo i dati dei quadri analitici (FE - FR -NE - DF - FN - TU - SE)", vbInformation, "Controllo:")
        ' This Exit Sub is the only path that returns without reaching the Messaggio call at the
        ' end.
        Exit Sub
      Case "BL"
        MsgBox("Casistica non gestita!", vbExclamation, "Mondo Abaco Parcellazione")
      Case "D"
        ' ImportaDettagliato opens and closes the connection itself, so nothing has to be open
        ' before this call.
        ImportaDettagliato()
      Case "SE"
        MsgBox("Casistica non gestita!", vbExclamation, "Mondo Abaco Parcellazione")
    End Select

    ' Runs after "D", "BL", "SE" or any unmatched value, and also after ImportaDettagliato has
    ' returned from its error handler without resuming.
    Messaggio()
  End Sub

  ''' <summary>
  ''' Builds the aggregated grids: rptcFA for domestic counterparties and rptcBL for foreign ones
  ''' whose country is flagged neither BL nor IntraUE. It makes four passes: domestic clients with
  ''' their sales and purchase totals, domestic counterparties still missing from rptcFA with
  ''' purchase totals only, foreign clients, and foreign suppliers grouped from TESTATEDOCACQ. Each
  ''' pass sums the qualifying VAT slots of every matching document into Long accumulators and adds
  ''' one row per counterparty only when at least one slot qualified.
  ''' </summary>
  Private Sub ImportaAggregati()

    ' Any runtime error jumps to Errore, where the answer from GestioneERRORE decides between
    ' resuming at the next statement and leaving the routine.
    On Error GoTo Errore


    ' Every query and every helper below uses BaseMondoAbacoParcellazione, so the routine stops
    ' here, before touching the form, when the connection cannot be opened.
    If Not ApriDBMondoAbacoParcellazione() Then
      Exit Sub
    End If

    ' The log path is built from the current user's desktop folder, the same folder CreaLog
    ' appends to.
    Dim DesktopPath = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)

    ' Removing a leftover log first lets the File.Exists check at the end tell whether CreaLog
    ' wrote anything during this run. Without it, a file from an earlier run would always trigger
    ' the anomaly prompt.
    If System.IO.File.Exists(DesktopPath & "\abacospesometro2017.txt") Then
      System.IO.File.Delete(DesktopPath & "\abacospesometro2017.txt")
    End If

    Dim rs As New ADODB.Recordset
    Dim rsClienti2 As New ADODB.Recordset
    Dim rsDocIn As New ADODB.Recordset
    ' Anno is a String holding "2016" and is concatenated into YEAR(...)= comparisons, so every
    ' query in this routine is limited to that year.
    Dim Anno As String = 2016
    ' HaTrovato is reset for each counterparty and set by any qualifying VAT slot in the sales or
    ' the purchase query. It alone decides whether a grid row is added.
    Dim HaTrovato As Boolean = False

    ' Kept True for the whole run, from before the first AggiungiRiga call until after the last
    ' CalcolaTotali.
    InsRigoDaImportazione = True

    ' The form is disabled and shows a wait cursor because Application.DoEvents runs during the
    ' loops. While the form is disabled, user input is not acted on in the middle of the import.
    frmModello.Enabled = False
    frmModello.UseWaitCursor = True
    frmModello.Cursor = Cursors.WaitCursor
    frmModello.stbPanelLeftTempo.Visible = True
    frmModello.pgbTempo.Visible = True

    ' Lets the form repaint in its disabled state and show the progress bar before the first long
    ' query blocks the UI thread.
    Application.DoEvents()

    ' RPT and rpt are the same variable, because VB names are case-insensitive. It points at the
    ' FA grid for the first two passes and is switched to rptcBL later.
    Dim RPT As GridEX = frmModello.rptcFA
    ' Returns one row per distinct combination of CODICEANA, PARTITAIVA and CODICEFISCALE found on
    ' the year's sales documents. A client code that appears with two different tax id pairs
    ' therefore yields two group rows, and each one is processed.
    rs.Open("SELECT CODICEANA, PARTITAIVA, CODICEFISCALE FROM TESTATEDOC WHERE CODICEAZ=" & CodAnaAzienda & " AND YEAR(DataFattura)=" & Anno & " GROUP BY CODICEANA, PARTITAIVA, CODICEFISCALE ORDER BY CODICEANA", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
    If Not rs.EOF Then
      ' Moving to the last row and back makes ADO fetch the whole result, so RecordCount gives the
      ' real count. Maximum is count + 1: with three rows and a Minimum of 0, the value climbs to
      ' at most 3 and stays under the maximum of 4, which a ProgressBar requires.
      rs.MoveLast()
      rs.MoveFirst()
      frmModello.pgbTempo.Maximum = rs.RecordCount + 1
      ' Restarts the bar for this pass, so a previous pass does not leave it partly filled.
      frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
    End If
    Do While Not rs.EOF
      ' A group row with neither tax id is skipped through the label before any registry lookup,
      ' and the bar is not advanced for it.
      If Len(rs.Fields("PARTITAIVA").Value) = 0 And Len(rs.Fields("CODICEFISCALE").Value) = 0 Then
        GoTo SaltaADelaPartita
      End If

      ' Cleared for every group row, foreign ones included, before the domestic check.
      HaTrovato = False

      ' Only domestic clients go to the FA grid. AnaEstera is True when the client's CODICESTERO
      ' is non-empty, and such clients are handled in the third pass.
      If Not AnaEstera(rs.Fields("CODICEANA").Value, "C") Then
        ' Dato is shared by every row built in this module. Clearing it first stops values of the
        ' previous counterparty from reaching columns this row does not set.
        SvuotaDato()
        ' The tax ids come from the CLIENTI registry, not from the group row. The codice fiscale
        ' is fetched only when the registry PartitaIVA is blank, so at most one of Dato(1) and
        ' Dato(2) is filled.
        Dim PIVAAnag As String = PIVAAna(rs.Fields("CODICEANA").Value, "C")
        Dim CFAnag As String = ""
        If Trim(PIVAAnag) = "" Then
          CFAnag = CFAAna(rs.Fields("CODICEANA").Value, "C")
        End If
        ' TogliSpazi strips spaces and separators before VBL cuts the value to 11 characters, so
        ' "12.345.678-901" becomes "12345678901". The codice fiscale is upper-cased and cut to 16.
        Dato(1) = VBL(TogliSpazi(PIVAAnag), 11)
        Dato(2) = UCase(VBL(TogliSpazi(CFAnag), 16))
        ' Dato(3) stays empty on FA rows.
        Dato(3) = ""

        ' Ten Long accumulators start at zero for each counterparty. Sales documents feed the
        ' vend_ totals and purchase documents the acq_ totals. Documents of TIPODOC "2" on the
        ' sales side or "N" on the purchase side go into the _note_ totals instead of the
        ' _fatture_ ones.
        Dim nr_vend_fatture As Long = 0
        Dim nr_acq_fatture As Long = 0
        Dim vend_fatture_imp As Long = 0
        Dim acq_note_imp As Long = 0
        Dim vend_fatture_iva As Long = 0
        Dim acq_note_iva As Long = 0
        Dim acq_fatture_imp As Long = 0
        Dim vend_note_imp As Long = 0
        Dim acq_fatture_iva As Long = 0
        Dim vend_note_iva As Long = 0

        rsDocIn = New ADODB.Recordset

        ' Reads this client code's sales documents for the year with TIPODOC 1, 2 or 4. Each row
        ' carries five VAT slots, and each slot is a CodIVAn code with its Imponibilen and
        ' Impostan amounts.
        rsDocIn.Open("SELECT * FROM TESTATEDOC WHERE CODICEAZ=" & CodAnaAzienda & " AND YEAR(DataFattura)=" & Anno & " AND CODICEANA=" & rs.Fields("CODICEANA").Value & " AND (TIPODOC='1' OR TIPODOC='2' OR TIPODOC='4')", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim Conta_IvaTrovata As Boolean = False
        Do While Not rsDocIn.EOF

          Conta_IvaTrovata = False
          ' Only slot 1 increments a document counter. A document is therefore counted at most
          ' once, and only when its first code qualifies, while slots 2 to 5 add amounts only.
          If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA1").Value) Then
            Conta_IvaTrovata = True
          End If
          If Conta_IvaTrovata Then
            HaTrovato = True
            ' Sales TIPODOC "2" is summed into the note totals, and types 1 and 4 into the invoice
            ' totals.
            If rsDocIn.Fields("tipodoc").Value = "2" Then
              nr_acq_fatture = nr_acq_fatture + 1
              ' CLng rounds each amount to a whole number before it is summed, using banker's
              ' rounding, so 12.5 becomes 12 and 13.5 becomes 14. All totals are therefore in
              ' whole units.
              vend_note_imp = vend_note_imp + CLng(rsDocIn.Fields("IMPONIBILE1").Value)
              vend_note_iva = vend_note_iva + CLng(rsDocIn.Fields("Imposta1").Value)
            Else
              nr_vend_fatture = nr_vend_fatture + 1
              vend_fatture_imp = vend_fatture_imp + CLng(rsDocIn.Fields("IMPONIBILE1").Value)
              vend_fatture_iva = vend_fatture_iva + CLng(rsDocIn.Fields("Imposta1").Value)
            End If
          End If

          Conta_IvaTrovata = False
          ' Slots 2 to 5 may be empty. The DBNull test keeps a null code away from
          ' CodiceIVADaconsiderare, which takes a String.
          If Not IsDBNull(rsDocIn.Fields("CodIVA2").Value) Then
            If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA2").Value) Then
              Conta_IvaTrovata = True
            End If
          End If
          If Conta_IvaTrovata Then
            HaTrovato = True
            If rsDocIn.Fields("tipodoc").Value = "2" Then
              vend_note_imp = vend_note_imp + CLng(rsDocIn.Fields("IMPONIBILE2").Value)
              vend_note_iva = vend_note_iva + CLng(rsDocIn.Fields("Imposta2").Value)
            Else
              vend_fatture_imp = vend_fatture_imp + CLng(rsDocIn.Fields("IMPONIBILE2").Value)
              vend_fatture_iva = vend_fatture_iva + CLng(rsDocIn.Fields("Imposta2").Value)
            End If
          End If

          Conta_IvaTrovata = False
          If Not IsDBNull(rsDocIn.Fields("CodIVA3").Value) Then
            If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA3").Value) Then
              Conta_IvaTrovata = True
            End If
          End If
          If Conta_IvaTrovata Then
            HaTrovato = True
            If rsDocIn.Fields("tipodoc").Value = "2" Then
              vend_note_imp = vend_note_imp + CLng(rsDocIn.Fields("IMPONIBILE3").Value)
              vend_note_iva = vend_note_iva + CLng(rsDocIn.Fields("Imposta3").Value)
            Else
              vend_fatture_imp = vend_fatture_imp + CLng(rsDocIn.Fields("IMPONIBILE3").Value)
              vend_fatture_iva = vend_fatture_iva + CLng(rsDocIn.Fields("Imposta3").Value)
            End If
          End If

          Conta_IvaTrovata = False
          If Not IsDBNull(rsDocIn.Fields("CodIVA4").Value) Then
            If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA4").Value) Then
              Conta_IvaTrovata = True
            End If
          End If
          If Conta_IvaTrovata Then
            HaTrovato = True
            If rsDocIn.Fields("tipodoc").Value = "2" Then
              vend_note_imp = vend_note_imp + CLng(rsDocIn.Fields("IMPONIBILE4").Value)
              vend_note_iva = vend_note_iva + CLng(rsDocIn.Fields("Imposta4").Value)
            Else
              vend_fatture_imp = vend_fatture_imp + CLng(rsDocIn.Fields("IMPONIBILE4").Value)
              vend_fatture_iva = vend_fatture_iva + CLng(rsDocIn.Fields("Imposta4").Value)
            End If
          End If

          Conta_IvaTrovata = False
          If Not IsDBNull(rsDocIn.Fields("CodIVA5").Value) Then
            If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA5").Value) Then
              Conta_IvaTrovata = True
            End If
          End If
          If Conta_IvaTrovata Then
            HaTrovato = True
            If rsDocIn.Fields("tipodoc").Value = "2" Then
              vend_note_imp = vend_note_imp + CLng(rsDocIn.Fields("IMPONIBILE5").Value)
              vend_note_iva = vend_note_iva + CLng(rsDocIn.Fields("Imposta5").Value)
            Else
              vend_fatture_imp = vend_fatture_imp + CLng(rsDocIn.Fields("IMPONIBILE5").Value)
              vend_fatture_iva = vend_fatture_iva + CLng(rsDocIn.Fields("Imposta5").Value)
            End If
          End If

          ' MoveNext comes after all five slots, so every slot of the current document is read
          ' before the cursor moves.
          rsDocIn.MoveNext()
        Loop
        ' The recordset is closed and dropped before the purchase query, and a new one is created
        ' for that result set.
        rsDocIn.Close()
        rsDocIn = Nothing

        rsDocIn = New ADODB.Recordset
        ' Purchase documents are matched on the codice fiscale and partita IVA of the group row
        ' rather than on the client code, and the year comes from DATAOPERAZIONE. Appending ""
        ' turns a null field into an empty string, and single quotes are doubled to keep the value
        ' inside the SQL literal.
        rsDocIn.Open("SELECT * FROM TESTATEDOCACQ WHERE CODICEAZ=" & CodAnaAzienda & " AND YEAR(DATAOPERAZIONE)=" & Anno & " AND CODICEFISCALE='" & Replace(rs.Fields("CODICEFISCALE").Value & "", "'", "''") & "'  AND PARTITAIVA='" & Replace(rs.Fields("PARTITAIVA").Value & "", "'", "''") & "' AND (TIPODOC='A' OR TIPODOC='N')", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Do While Not rsDocIn.EOF
          Conta_IvaTrovata = False
          If Not IsDBNull(rsDocIn.Fields("CodIVA1").Value) Then
            If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA1").Value) Then
              Conta_IvaTrovata = True
            End If
          End If
          If Conta_IvaTrovata Then
            HaTrovato = True
            ' TIPODOC "N" feeds the acq_note totals and "A" feeds the acq_fatture totals.
            If rsDocIn.Fields("tipodoc").Value = "N" Then
              nr_vend_fatture = nr_vend_fatture + 1
              acq_note_imp = acq_note_imp + CLng(rsDocIn.Fields("Imponibile1").Value)
              acq_note_iva = acq_note_iva + CLng(rsDocIn.Fields("Imposta1").Value)
            Else
              nr_acq_fatture = nr_acq_fatture + 1
              acq_fatture_imp = acq_fatture_imp + CLng(rsDocIn.Fields("Imponibile1").Value)
              acq_fatture_iva = acq_fatture_iva + CLng(rsDocIn.Fields("Imposta1").Value)
            End If

          End If

          Conta_IvaTrovata = False
          If Not IsDBNull(rsDocIn.Fields("CodIVA2").Value) Then
            If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA2").Value) Then
              Conta_IvaTrovata = True
            End If
          End If
          If Conta_IvaTrovata Then
            HaTrovato = True
            If rsDocIn.Fields("tipodoc").Value = "N" Then
              acq_note_imp = acq_note_imp + CLng(rsDocIn.Fields("Imponibile2").Value)
              acq_note_iva = acq_note_iva + CLng(rsDocIn.Fields("Imposta2").Value)
            Else
              acq_fatture_imp = acq_fatture_imp + CLng(rsDocIn.Fields("Imponibile2").Value)
              acq_fatture_iva = acq_fatture_iva + CLng(rsDocIn.Fields("Imposta2").Value)
            End If

          End If

          Conta_IvaTrovata = False
          If Not IsDBNull(rsDocIn.Fields("CodIVA3").Value) Then
            If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA3").Value) Then
              Conta_IvaTrovata = True
            End If
          End If
          If Conta_IvaTrovata Then
            HaTrovato = True
            If rsDocIn.Fields("tipodoc").Value = "N" Then
              acq_note_imp = acq_note_imp + CLng(rsDocIn.Fields("Imponibile3").Value)
              acq_note_iva = acq_note_iva + CLng(rsDocIn.Fields("Imposta3").Value)
            Else
              acq_fatture_imp = acq_fatture_imp + CLng(rsDocIn.Fields("Imponibile3").Value)
              acq_fatture_iva = acq_fatture_iva + CLng(rsDocIn.Fields("Imposta3").Value)
            End If

          End If

          Conta_IvaTrovata = False
          If Not IsDBNull(rsDocIn.Fields("CodIVA4").Value) Then
            If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA4").Value) Then
              Conta_IvaTrovata = True
            End If
          End If
          If Conta_IvaTrovata Then
            HaTrovato = True
            If rsDocIn.Fields("tipodoc").Value = "N" Then
              acq_note_imp = acq_note_imp + CLng(rsDocIn.Fields("Imponibile4").Value)
              acq_note_iva = acq_note_iva + CLng(rsDocIn.Fields("Imposta4").Value)
            Else
              acq_fatture_imp = acq_fatture_imp + CLng(rsDocIn.Fields("Imponibile4").Value)
              acq_fatture_iva = acq_fatture_iva + CLng(rsDocIn.Fields("Imposta4").Value)
            End If

          End If

          Conta_IvaTrovata = False
          If Not IsDBNull(rsDocIn.Fields("CodIVA5").Value) Then
            If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA5").Value) Then
              Conta_IvaTrovata = True
            End If
          End If
          If Conta_IvaTrovata Then
            HaTrovato = True
            If rsDocIn.Fields("tipodoc").Value = "N" Then
              acq_note_imp = acq_note_imp + CLng(rsDocIn.Fields("Imponibile5").Value)
              acq_note_iva = acq_note_iva + CLng(rsDocIn.Fields("Imposta5").Value)
            Else
              acq_fatture_imp = acq_fatture_imp + CLng(rsDocIn.Fields("Imponibile5").Value)
              acq_fatture_iva = acq_fatture_iva + CLng(rsDocIn.Fields("Imposta5").Value)
            End If

          End If

          rsDocIn.MoveNext()
        Loop
        rsDocIn.Close()
        rsDocIn = Nothing

        ' When no slot qualified in either query, no row is added even if documents exist. A
        ' client whose documents all carry "Escluso" codes is therefore left out of the grid.
        If HaTrovato Then
          ' VBL cuts counts to 4 characters and amounts to 9. TogliSpazi also drops a minus sign,
          ' so a total of -150 is written as "150".
          Dato(4) = VBL(TogliSpazi(nr_vend_fatture), 4)
          Dato(5) = VBL(TogliSpazi(nr_acq_fatture), 4)
          Dato(6) = ""
          Dato(7) = VBL(TogliSpazi(vend_fatture_imp), 9)
          Dato(8) = VBL(TogliSpazi(vend_fatture_iva), 9)
          ' Dato(6) stays empty, and Dato(9) and Dato(14) hold the constant "0". The grid still
          ' receives all sixteen values in order.
          Dato(9) = "0"
          Dato(10) = VBL(TogliSpazi(acq_fatture_imp), 9)
          Dato(11) = VBL(TogliSpazi(acq_fatture_iva), 9)
          Dato(12) = VBL(TogliSpazi(acq_note_imp), 9)
          Dato(13) = VBL(TogliSpazi(acq_note_iva), 9)
          Dato(14) = "0"
          Dato(15) = VBL(TogliSpazi(vend_note_imp), 9)
          Dato(16) = VBL(TogliSpazi(vend_note_iva), 9)

          ' Turns the amount strings for indices 7 to 16 back into Long values before they reach
          ' the grid. A string that IsNumeric rejects becomes 0, and the "0" placeholders become 0
          ' as well.
          For Indice As Integer = 7 To 16
            If Not IsNumeric(Dato(Indice)) Then
              Dato(Indice) = 0
            Else
              Dato(Indice) = CLng(Dato(Indice))
            End If
          Next

          ' Both ids are empty when the registry holds neither, even though the group row had at
          ' least one. The row is still added, and the anomaly is logged to the desktop file.
          If Trim(CFAnag & PIVAAnag) = "" Then
            CreaLog("FA - Operazioni documentate da fattura esposte in forma aggregata: Il codice anagrafico " & rs.Fields("codiceana").Value & " non ha né partita iva né codice fiscale")
          End If

          ' AggiungiRiga receives the target grid, False, and Dato(1) to Dato(16) in grid column
          ' order.
          frmModello.AggiungiRiga(rpt, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), Dato(13), Dato(14), Dato(15), Dato(16))
        End If
        ' The bar advances only for domestic clients. Foreign ones are left to the third pass and
        ' do not move it here.
        frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1
      End If

' Target of the skip above. MoveNext must run on every path, or the loop would never end.
SaltaADelaPartita:
      rs.MoveNext()
    Loop
    rs.Close()
    rs = Nothing

    ' The second pass reruns the same grouping query to pick up domestic counterparties that
    ' received no FA row in the first pass. This time it reads purchase documents only.
    rs = New ADODB.Recordset
    rs.Open("SELECT CODICEANA, PARTITAIVA, CODICEFISCALE FROM TESTATEDOC WHERE CODICEAZ=" & CodAnaAzienda & " AND YEAR(DataFattura)=" & Anno & " GROUP BY CODICEANA, PARTITAIVA, CODICEFISCALE ORDER BY CODICEANA", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
    If Not rs.EOF Then
      rs.MoveLast()
      rs.MoveFirst()
      frmModello.pgbTempo.Maximum = rs.RecordCount + 1
      frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
    End If
    Do While Not rs.EOF
      If Len(rs.Fields("PARTITAIVA").Value) = 0 And Len(rs.Fields("CODICEFISCALE").Value) = 0 Then
        GoTo SaltaADelaPartita2
      End If

      HaTrovato = False

      ' Again only domestic client codes qualify, because AnaEstera is asked with "C".
      If Not AnaEstera(rs.Fields("CODICEANA").Value, "C") Then
        SvuotaDato()
        Dim PIVAAnag As String = PIVAAna(rs.Fields("CODICEANA").Value, "C")
        Dim CFAnag As String = ""
        If Trim(PIVAAnag) = "" Then
          CFAnag = CFAAna(rs.Fields("CODICEANA").Value, "C")
        End If
        ' The ids are rebuilt exactly as in the first pass, so the lookup against existing FA rows
        ' compares values in the same form.
        Dato(1) = VBL(TogliSpazi(PIVAAnag), 11)
        Dato(2) = UCase(VBL(TogliSpazi(CFAnag), 16))
        Dato(3) = ""

        ' Looks up the FA grid, matching column 1 against Dato(1) and column 2 against Dato(2).
        ' Only when that lookup returns Nothing is the counterparty queried and possibly added,
        ' which keeps a tax id pair from getting a second FA row.
        If CercaCFPIVAInItem(frmModello.rptcFA, 1, Dato(1), 2, Dato(2)) Is Nothing Then
          Dim nr_vend_fatture As Long = 0
          Dim nr_acq_fatture As Long = 0
          Dim vend_fatture_imp As Long = 0
          Dim acq_note_imp As Long = 0
          Dim vend_fatture_iva As Long = 0
          Dim acq_note_iva As Long = 0
          Dim acq_fatture_imp As Long = 0
          Dim vend_note_imp As Long = 0
          Dim acq_fatture_iva As Long = 0
          Dim vend_note_iva As Long = 0

          rsDocIn = New ADODB.Recordset
          ' The same purchase query as in the first pass, keyed on the group row's tax ids.
          rsDocIn.Open("SELECT * FROM TESTATEDOCACQ WHERE CODICEAZ=" & CodAnaAzienda & " AND YEAR(DATAOPERAZIONE)=" & Anno & " AND CODICEFISCALE='" & Replace(rs.Fields("CODICEFISCALE").Value & "", "'", "''") & "'  AND PARTITAIVA='" & Replace(rs.Fields("PARTITAIVA").Value & "", "'", "''") & "' AND (TIPODOC='A' OR TIPODOC='N')", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
          Do While Not rsDocIn.EOF
            Dim Conta_IvaTrovata As Boolean = False
            Conta_IvaTrovata = False
            If Not IsDBNull(rsDocIn.Fields("CodIVA1").Value) Then
              If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA1").Value) Then
                Conta_IvaTrovata = True
              End If
            End If
            If Conta_IvaTrovata Then
              HaTrovato = True
              If rsDocIn.Fields("tipodoc").Value = "N" Then
                nr_acq_fatture = nr_acq_fatture + 1
                acq_note_imp = acq_note_imp + CLng(rsDocIn.Fields("Imponibile1").Value)
                acq_note_iva = acq_note_iva + CLng(rsDocIn.Fields("Imposta1").Value)
              Else
                nr_vend_fatture = nr_vend_fatture + 1
                acq_fatture_imp = acq_fatture_imp + CLng(rsDocIn.Fields("Imponibile1").Value)
                acq_fatture_iva = acq_fatture_iva + CLng(rsDocIn.Fields("Imposta1").Value)
              End If

            End If

            Conta_IvaTrovata = False
            If Not IsDBNull(rsDocIn.Fields("CodIVA2").Value) Then
              If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA2").Value) Then
                Conta_IvaTrovata = True
              End If
            End If
            If Conta_IvaTrovata Then
              HaTrovato = True
              If rsDocIn.Fields("tipodoc").Value = "N" Then
                acq_note_imp = acq_note_imp + CLng(rsDocIn.Fields("Imponibile2").Value)
                acq_note_iva = acq_note_iva + CLng(rsDocIn.Fields("Imposta2").Value)
              Else
                acq_fatture_imp = acq_fatture_imp + CLng(rsDocIn.Fields("Imponibile2").Value)
                acq_fatture_iva = acq_fatture_iva + CLng(rsDocIn.Fields("Imposta2").Value)
              End If

            End If

            Conta_IvaTrovata = False
            If Not IsDBNull(rsDocIn.Fields("CodIVA3").Value) Then
              If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA3").Value) Then
                Conta_IvaTrovata = True
              End If
            End If
            If Conta_IvaTrovata Then
              HaTrovato = True
              If rsDocIn.Fields("tipodoc").Value = "N" Then
                acq_note_imp = acq_note_imp + CLng(rsDocIn.Fields("Imponibile3").Value)
                acq_note_iva = acq_note_iva + CLng(rsDocIn.Fields("Imposta3").Value)
              Else
                acq_fatture_imp = acq_fatture_imp + CLng(rsDocIn.Fields("Imponibile3").Value)
                acq_fatture_iva = acq_fatture_iva + CLng(rsDocIn.Fields("Imposta3").Value)
              End If

            End If

            Conta_IvaTrovata = False
            If Not IsDBNull(rsDocIn.Fields("CodIVA4").Value) Then
              If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA4").Value) Then
                Conta_IvaTrovata = True
              End If
            End If
            If Conta_IvaTrovata Then
              HaTrovato = True
              If rsDocIn.Fields("tipodoc").Value = "N" Then
                acq_note_imp = acq_note_imp + CLng(rsDocIn.Fields("Imponibile4").Value)
                acq_note_iva = acq_note_iva + CLng(rsDocIn.Fields("Imposta4").Value)
              Else
                acq_fatture_imp = acq_fatture_imp + CLng(rsDocIn.Fields("Imponibile4").Value)
                acq_fatture_iva = acq_fatture_iva + CLng(rsDocIn.Fields("Imposta4").Value)
              End If

            End If

            Conta_IvaTrovata = False
            If Not IsDBNull(rsDocIn.Fields("CodIVA5").Value) Then
              If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA5").Value) Then
                Conta_IvaTrovata = True
              End If
            End If
            If Conta_IvaTrovata Then
              HaTrovato = True
              If rsDocIn.Fields("tipodoc").Value = "N" Then
                acq_note_imp = acq_note_imp + CLng(rsDocIn.Fields("Imponibile5").Value)
                acq_note_iva = acq_note_iva + CLng(rsDocIn.Fields("Imposta5").Value)
              Else
                acq_fatture_imp = acq_fatture_imp + CLng(rsDocIn.Fields("Imponibile5").Value)
                acq_fatture_iva = acq_fatture_iva + CLng(rsDocIn.Fields("Imposta5").Value)
              End If

            End If

            rsDocIn.MoveNext()
          Loop
          rsDocIn.Close()
          rsDocIn = Nothing

          ' Uses the same sixteen-column layout as the first pass. No sales query runs here, so
          ' the vend_ columns are written as 0.
          If HaTrovato Then
            Dato(4) = VBL(TogliSpazi(nr_vend_fatture), 4)
            Dato(5) = VBL(TogliSpazi(nr_acq_fatture), 4)
            Dato(6) = ""
            Dato(7) = VBL(TogliSpazi(vend_fatture_imp), 9)
            Dato(8) = VBL(TogliSpazi(vend_fatture_iva), 9)
            Dato(9) = "0"
            Dato(10) = VBL(TogliSpazi(acq_fatture_imp), 9)
            Dato(11) = VBL(TogliSpazi(acq_fatture_iva), 9)
            Dato(12) = VBL(TogliSpazi(acq_note_imp), 9)
            Dato(13) = VBL(TogliSpazi(acq_note_iva), 9)
            Dato(14) = "0"
            Dato(15) = VBL(TogliSpazi(vend_note_imp), 9)
            Dato(16) = VBL(TogliSpazi(vend_note_iva), 9)

            For Indice As Integer = 7 To 16
              If Not IsNumeric(Dato(Indice)) Then
                Dato(Indice) = 0
              Else
                Dato(Indice) = CLng(Dato(Indice))
              End If
            Next

            If Trim(CFAnag & PIVAAnag) = "" Then
              CreaLog("FA - Operazioni documentate da fattura esposte in forma aggregata: Il codice anagrafico " & rs.Fields("codiceana").Value & " non ha né partita iva né codice fiscale")
            End If

            frmModello.AggiungiRiga(rpt, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), Dato(13), Dato(14), Dato(15), Dato(16))
          End If

          ' Advanced once per domestic counterparty, whether or not a row was added.
          frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1
        End If
      End If


SaltaADelaPartita2:
      rs.MoveNext()
    Loop
    rs.Close()
    rs = Nothing

    ' Lets pending UI work run before the totals are computed.
    Application.DoEvents()

    ' FA totals are computed once, after both passes, so rows from the second pass are included.
    frmModello.CalcolaTotali(rpt)

    rs = New ADODB.Recordset
    ' From here rows go to the BL grid, which takes 25 values instead of 16.
    rpt = frmModello.rptcBL
    rs.Open("SELECT CODICEANA, PARTITAIVA, CODICEFISCALE FROM TESTATEDOC WHERE CODICEAZ=" & CodAnaAzienda & " AND YEAR(DataFattura)=" & Anno & " GROUP BY CODICEANA, PARTITAIVA, CODICEFISCALE ORDER BY CODICEANA", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
    If Not rs.EOF Then
      rs.MoveLast()
      rs.MoveFirst()
      frmModello.pgbTempo.Maximum = rs.RecordCount + 1
      frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
    End If
    Do While Not rs.EOF
      If Len(rs.Fields("PARTITAIVA").Value) = 0 And Len(rs.Fields("CODICEFISCALE").Value) = 0 Then
        GoTo SaltaADelaPartita3
      End If

      HaTrovato = False

      ' Third pass: only foreign clients whose country carries neither flag.
      ' AnaEsteraNoBL_e_NoIntra returns True for a flagged country, so the Not selects the rest.
      If AnaEstera(rs.Fields("CODICEANA").Value, "C") Then
        If Not AnaEsteraNoBL_e_NoIntra(rs.Fields("CODICEANA").Value, "C") Then
          SvuotaDato()
          Dim rsClienti As New ADODB.Recordset
          ' Reads name, town, country and address from CLIENTI into Dato(7) to Dato(10). A null
          ' registry value leaves its column empty, because SvuotaDato ran first.
          rsClienti.Open("SELECT * FROM CLIENTI WHERE CodiceAna=" & rs.Fields("codiceana").Value, BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
          If Not rsClienti.EOF Then
            If Not IsDBNull(rsClienti.Fields("RagioneSociale").Value) Then
              Dato(7) = VBL(rsClienti.Fields("RagioneSociale").Value, 60)
            End If
            If Not IsDBNull(rsClienti.Fields("Comune").Value) Then
              Dato(8) = VBL(rsClienti.Fields("Comune").Value, 40)
            End If
            ' Maps the country id to a state code of at most 3 characters. An id with no
            ' StatiEsteri row yields "000".
            Dato(9) = VBL(TogliSpazi(CodiceStato_da_CODICESTERO(rsClienti.Fields("CODICESTERO").Value)), 3)
            If Not IsDBNull(rsClienti.Fields("Indirizzo").Value) Then
              Dato(10) = VBL(rsClienti.Fields("Indirizzo").Value, 40)
            End If
            If Not IsDBNull(rsClienti.Fields("NumeroCivico").Value) Then
              ' Appends the street number after a space and cuts the result again to 40
              ' characters. With a null Indirizzo, the text starts with that space.
              Dato(10) = VBL(Dato(10) & " " & rsClienti.Fields("NumeroCivico").Value, 40)
            End If

          End If
          ' Dato(11), Dato(12) and Dato(14) stay empty on client rows. Dato(13) receives "X" only
          ' if a row is added.
          Dato(11) = ""

          rsClienti.Close()
          Dato(12) = ""
          Dato(13) = ""
          Dato(14) = ""

          Dim nr_vend_fatture As Long = 0
          Dim nr_acq_fatture As Long = 0
          Dim vend_fatture_imp As Long = 0
          Dim acq_note_imp As Long = 0
          Dim vend_fatture_iva As Long = 0
          Dim acq_note_iva As Long = 0
          Dim acq_fatture_imp As Long = 0
          Dim vend_note_imp As Long = 0
          Dim acq_fatture_iva As Long = 0
          Dim vend_note_iva As Long = 0

          rsDocIn = New ADODB.Recordset

          ' The same sales query as in the first pass, so both sales and purchase amounts of the
          ' foreign client end up on its single BL row.
          rsDocIn.Open("SELECT * FROM TESTATEDOC WHERE CODICEAZ=" & CodAnaAzienda & " AND YEAR(DataFattura)=" & Anno & " AND CODICEANA=" & rs.Fields("CODICEANA").Value & " AND (TIPODOC='1' OR TIPODOC='2' OR TIPODOC='4')", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
          Dim Conta_IvaTrovata As Boolean = False
          Do While Not rsDocIn.EOF

            Conta_IvaTrovata = False
            If Not IsDBNull(rsDocIn.Fields("CodIVA1").Value) Then
              If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA1").Value) Then
                Conta_IvaTrovata = True
              End If
            End If
            If Conta_IvaTrovata Then
              HaTrovato = True
              If rsDocIn.Fields("tipodoc").Value = "2" Then
                nr_acq_fatture = nr_acq_fatture + 1
                vend_note_imp = vend_note_imp + CLng(rsDocIn.Fields("Imponibile1").Value)
                vend_note_iva = vend_note_iva + CLng(rsDocIn.Fields("Imposta1").Value)
              Else
                nr_vend_fatture = nr_vend_fatture + 1
                vend_fatture_imp = vend_fatture_imp + CLng(rsDocIn.Fields("Imponibile1").Value)
                vend_fatture_iva = vend_fatture_iva + CLng(rsDocIn.Fields("Imposta1").Value)
              End If
            End If

            Conta_IvaTrovata = False
            If Not IsDBNull(rsDocIn.Fields("CodIVA2").Value) Then
              If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA2").Value) Then
                Conta_IvaTrovata = True
              End If
            End If
            If Conta_IvaTrovata Then
              HaTrovato = True
              If rsDocIn.Fields("tipodoc").Value = "2" Then
                vend_note_imp = vend_note_imp + CLng(rsDocIn.Fields("Imponibile2").Value)
                vend_note_iva = vend_note_iva + CLng(rsDocIn.Fields("Imposta2").Value)
              Else
                vend_fatture_imp = vend_fatture_imp + CLng(rsDocIn.Fields("Imponibile2").Value)
                vend_fatture_iva = vend_fatture_iva + CLng(rsDocIn.Fields("Imposta2").Value)
              End If
            End If

            Conta_IvaTrovata = False
            If Not IsDBNull(rsDocIn.Fields("CodIVA3").Value) Then
              If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA3").Value) Then
                Conta_IvaTrovata = True
              End If
            End If
            If Conta_IvaTrovata Then
              HaTrovato = True
              If rsDocIn.Fields("tipodoc").Value = "2" Then
                vend_note_imp = vend_note_imp + CLng(rsDocIn.Fields("Imponibile3").Value)
                vend_note_iva = vend_note_iva + CLng(rsDocIn.Fields("Imposta3").Value)
              Else
                vend_fatture_imp = vend_fatture_imp + CLng(rsDocIn.Fields("Imponibile3").Value)
                vend_fatture_iva = vend_fatture_iva + CLng(rsDocIn.Fields("Imposta3").Value)
              End If
            End If

            Conta_IvaTrovata = False
            If Not IsDBNull(rsDocIn.Fields("CodIVA4").Value) Then
              If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA4").Value) Then
                Conta_IvaTrovata = True
              End If
            End If
            If Conta_IvaTrovata Then
              HaTrovato = True
              If rsDocIn.Fields("tipodoc").Value = "2" Then
                vend_note_imp = vend_note_imp + CLng(rsDocIn.Fields("Imponibile4").Value)
                vend_note_iva = vend_note_iva + CLng(rsDocIn.Fields("Imposta4").Value)
              Else
                vend_fatture_imp = vend_fatture_imp + CLng(rsDocIn.Fields("Imponibile4").Value)
                vend_fatture_iva = vend_fatture_iva + CLng(rsDocIn.Fields("Imposta4").Value)
              End If
            End If

            Conta_IvaTrovata = False
            If Not IsDBNull(rsDocIn.Fields("CodIVA5").Value) Then
              If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA5").Value) Then
                Conta_IvaTrovata = True
              End If
            End If
            If Conta_IvaTrovata Then
              HaTrovato = True
              If rsDocIn.Fields("tipodoc").Value = "2" Then
                vend_note_imp = vend_note_imp + CLng(rsDocIn.Fields("Imponibile5").Value)
                vend_note_iva = vend_note_iva + CLng(rsDocIn.Fields("Imposta5").Value)
              Else
                vend_fatture_imp = vend_fatture_imp + CLng(rsDocIn.Fields("Imponibile5").Value)
                vend_fatture_iva = vend_fatture_iva + CLng(rsDocIn.Fields("Imposta5").Value)
              End If
            End If
            rsDocIn.MoveNext()
          Loop
          rsDocIn.Close()
          rsDocIn = Nothing

          rsDocIn = New ADODB.Recordset
          ' Purchase documents are matched on the group row's codice fiscale and partita IVA, with
          ' quotes doubled as before.
          rsDocIn.Open("SELECT * FROM TESTATEDOCACQ WHERE CODICEAZ=" & CodAnaAzienda & " AND YEAR(DATAOPERAZIONE)=" & Anno & " AND CODICEFISCALE='" & Replace(rs.Fields("CODICEFISCALE").Value & "", "'", "''") & "'  AND PARTITAIVA='" & Replace(rs.Fields("PARTITAIVA").Value & "", "'", "''") & "' AND (TIPODOC='A' OR TIPODOC='N')", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
          Do While Not rsDocIn.EOF
            Conta_IvaTrovata = False
            If Not IsDBNull(rsDocIn.Fields("CodIVA1").Value) Then
              If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA1").Value) Then
                Conta_IvaTrovata = True
              End If
            End If
            If Conta_IvaTrovata Then
              HaTrovato = True
              If rsDocIn.Fields("tipodoc").Value = "N" Then
                nr_acq_fatture = nr_acq_fatture + 1
                acq_note_imp = acq_note_imp + CLng(rsDocIn.Fields("Imponibile1").Value)
                acq_note_iva = acq_note_iva + CLng(rsDocIn.Fields("Imposta1").Value)
              Else
                nr_vend_fatture = nr_vend_fatture + 1
                acq_fatture_imp = acq_fatture_imp + CLng(rsDocIn.Fields("Imponibile1").Value)
                acq_fatture_iva = acq_fatture_iva + CLng(rsDocIn.Fields("Imposta1").Value)
              End If
            End If

            Conta_IvaTrovata = False
            If Not IsDBNull(rsDocIn.Fields("CodIVA2").Value) Then
              If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA2").Value) Then
                Conta_IvaTrovata = True
              End If
            End If
            If Conta_IvaTrovata Then
              HaTrovato = True
              If rsDocIn.Fields("tipodoc").Value = "N" Then
                acq_note_imp = acq_note_imp + CLng(rsDocIn.Fields("Imponibile2").Value)
                acq_note_iva = acq_note_iva + CLng(rsDocIn.Fields("Imposta2").Value)
              Else
                acq_fatture_imp = acq_fatture_imp + CLng(rsDocIn.Fields("Imponibile2").Value)
                acq_fatture_iva = acq_fatture_iva + CLng(rsDocIn.Fields("Imposta2").Value)
              End If
            End If

            Conta_IvaTrovata = False
            If Not IsDBNull(rsDocIn.Fields("CodIVA3").Value) Then
              If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA3").Value) Then
                Conta_IvaTrovata = True
              End If
            End If
            If Conta_IvaTrovata Then
              HaTrovato = True
              If rsDocIn.Fields("tipodoc").Value = "N" Then
                acq_note_imp = acq_note_imp + CLng(rsDocIn.Fields("Imponibile3").Value)
                acq_note_iva = acq_note_iva + CLng(rsDocIn.Fields("Imposta3").Value)
              Else
                acq_fatture_imp = acq_fatture_imp + CLng(rsDocIn.Fields("Imponibile3").Value)
                acq_fatture_iva = acq_fatture_iva + CLng(rsDocIn.Fields("Imposta3").Value)
              End If
            End If

            Conta_IvaTrovata = False
            If Not IsDBNull(rsDocIn.Fields("CodIVA4").Value) Then
              If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA4").Value) Then
                Conta_IvaTrovata = True
              End If
            End If
            If Conta_IvaTrovata Then
              HaTrovato = True
              If rsDocIn.Fields("tipodoc").Value = "N" Then
                acq_note_imp = acq_note_imp + CLng(rsDocIn.Fields("Imponibile4").Value)
                acq_note_iva = acq_note_iva + CLng(rsDocIn.Fields("Imposta4").Value)
              Else
                acq_fatture_imp = acq_fatture_imp + CLng(rsDocIn.Fields("Imponibile4").Value)
                acq_fatture_iva = acq_fatture_iva + CLng(rsDocIn.Fields("Imposta4").Value)
              End If
            End If

            Conta_IvaTrovata = False
            If Not IsDBNull(rsDocIn.Fields("CodIVA5").Value) Then
              If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA5").Value) Then
                Conta_IvaTrovata = True
              End If
            End If
            If Conta_IvaTrovata Then
              HaTrovato = True
              If rsDocIn.Fields("tipodoc").Value = "N" Then
                acq_note_imp = acq_note_imp + CLng(rsDocIn.Fields("Imponibile5").Value)
                acq_note_iva = acq_note_iva + CLng(rsDocIn.Fields("Imposta5").Value)
              Else
                acq_fatture_imp = acq_fatture_imp + CLng(rsDocIn.Fields("Imponibile5").Value)
                acq_fatture_iva = acq_fatture_iva + CLng(rsDocIn.Fields("Imposta5").Value)
              End If
            End If

            rsDocIn.MoveNext()
          Loop
          rsDocIn.Close()
          rsDocIn = Nothing

          If HaTrovato Then
            ' Dato(13) = "X" marks a client row, while the supplier pass marks Dato(14) instead.
            ' The amounts move to columns 15 to 25, with Dato(17), Dato(18) and Dato(23) fixed at
            ' "0".
            Dato(13) = "X"
            Dato(15) = VBL(TogliSpazi(vend_fatture_imp), 9)
            Dato(16) = VBL(TogliSpazi(vend_fatture_iva), 9)
            Dato(17) = "0"
            Dato(18) = "0"
            Dato(19) = VBL(TogliSpazi(acq_fatture_imp), 9)
            Dato(20) = VBL(TogliSpazi(acq_fatture_iva), 9)
            Dato(21) = VBL(TogliSpazi(acq_note_imp), 9)
            Dato(22) = VBL(TogliSpazi(acq_note_iva), 9)
            Dato(23) = "0"
            Dato(24) = VBL(TogliSpazi(vend_note_imp), 9)
            Dato(25) = VBL(TogliSpazi(vend_note_iva), 9)

            ' Converts indices 15 to 25 to Long. The "X" marker and the text columns below 15 stay
            ' strings.
            For Indice As Integer = 15 To 25
              If Not IsNumeric(Dato(Indice)) Then
                Dato(Indice) = 0
              Else
                Dato(Indice) = CLng(Dato(Indice))
              End If
            Next

            ' Twenty-five values in column order for the BL grid.
            frmModello.AggiungiRiga(rpt, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), Dato(13), Dato(14), Dato(15), Dato(16), Dato(17), Dato(18), Dato(19), Dato(20), Dato(21), Dato(22), Dato(23), Dato(24), Dato(25))
          End If

        End If
      End If

      ' Unlike the FA passes, the bar advances for every group row that was not skipped, domestic
      ' or foreign.
      frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1
SaltaADelaPartita3:
      rs.MoveNext()
    Loop
    rs.Close()
    rs = Nothing

    rs = New ADODB.Recordset
    ' The fourth pass groups the purchase table instead. Its year filter uses DataFattura, while
    ' the document query below filters on DATAOPERAZIONE.
    rs.Open("SELECT CODICEANA, PARTITAIVA, CODICEFISCALE FROM TESTATEDOCACQ WHERE CODICEAZ=" & CodAnaAzienda & " AND YEAR(DataFattura)=" & Anno & " GROUP BY CODICEANA, PARTITAIVA, CODICEFISCALE ORDER BY CODICEANA", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
    If Not rs.EOF Then
      rs.MoveLast()
      rs.MoveFirst()
      frmModello.pgbTempo.Maximum = rs.RecordCount + 1
      frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
    End If
    Do While Not rs.EOF
      If Len(rs.Fields("PARTITAIVA").Value) = 0 And Len(rs.Fields("CODICEFISCALE").Value) = 0 Then
        GoTo SaltaADelaPartita4
      End If

      HaTrovato = False

      ' Only foreign suppliers whose country has neither the BL nor the IntraUE flag are
      ' processed.
      If AnaEstera(rs.Fields("CODICEANA").Value, "F") Then
        If Not AnaEsteraNoBL_e_NoIntra(rs.Fields("CODICEANA").Value, "F") Then
          SvuotaDato()
          Dim rsFornitori As New ADODB.Recordset
          ' Supplier name, town, state code and address come from FORNITORI into Dato(7) to
          ' Dato(10), with the same length limits as for clients.
          rsFornitori.Open("SELECT * FROM FORNITORI WHERE CodiceAna=" & rs.Fields("codiceana").Value, BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
          If Not rsFornitori.EOF Then
            If Not IsDBNull(rsFornitori.Fields("RagioneSociale").Value) Then
              Dato(7) = VBL(rsFornitori.Fields("RagioneSociale").Value, 60)
            End If
            If Not IsDBNull(rsFornitori.Fields("Comune").Value) Then
              Dato(8) = VBL(rsFornitori.Fields("Comune").Value, 40)
            End If
            Dato(9) = VBL(TogliSpazi(CodiceStato_da_CODICESTERO(rsFornitori.Fields("CODICESTERO").Value)), 3)
            If Not IsDBNull(rsFornitori.Fields("Indirizzo").Value) Then
              Dato(10) = VBL(rsFornitori.Fields("Indirizzo").Value, 40)
            End If
            If Not IsDBNull(rsFornitori.Fields("NumeroCivico").Value) Then
              Dato(10) = VBL(Dato(10) & " " & rsFornitori.Fields("NumeroCivico").Value, 40)
            End If

          End If
          Dato(11) = ""
          rsFornitori.Close()
          Dato(12) = ""
          Dato(13) = ""
          Dato(14) = ""

          Dim nr_vend_fatture As Long = 0
          Dim nr_acq_fatture As Long = 0
          Dim vend_fatture_imp As Long = 0
          Dim acq_note_imp As Long = 0
          Dim vend_fatture_iva As Long = 0
          Dim acq_note_iva As Long = 0
          Dim acq_fatture_imp As Long = 0
          Dim vend_note_imp As Long = 0
          Dim acq_fatture_iva As Long = 0
          Dim vend_note_iva As Long = 0

          Dim Conta_IvaTrovata As Boolean = False
          ' When the supplier name in Dato(7) already appears in column 7 of the BL grid, for
          ' example from a client row with the same name, the documents are not read. HaTrovato
          ' then stays False and no second row is added.
          If CercaRAGSOCInItem(rpt, 7, Dato(7)) Is Nothing Then

            rsDocIn = New ADODB.Recordset
            ' Purchase documents for the group row's tax ids, filtered on DATAOPERAZIONE as in the
            ' other passes.
            rsDocIn.Open("SELECT * FROM TESTATEDOCACQ WHERE CODICEAZ=" & CodAnaAzienda & " AND YEAR(DATAOPERAZIONE)=" & Anno & " AND CODICEFISCALE='" & Replace(rs.Fields("CODICEFISCALE").Value & "", "'", "''") & "'  AND PARTITAIVA='" & Replace(rs.Fields("PARTITAIVA").Value & "", "'", "''") & "' AND (TIPODOC='A' OR TIPODOC='N')", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Do While Not rsDocIn.EOF
              Conta_IvaTrovata = False
              If Not IsDBNull(rsDocIn.Fields("CodIVA1").Value) Then
                If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA1").Value) Then
                  Conta_IvaTrovata = True
                End If
              End If
              If Conta_IvaTrovata Then
                HaTrovato = True
                If rsDocIn.Fields("tipodoc").Value = "N" Then
                  nr_acq_fatture = nr_acq_fatture + 1
                  acq_note_imp = acq_note_imp + CLng(rsDocIn.Fields("Imponibile1").Value)
                  acq_note_iva = acq_note_iva + CLng(rsDocIn.Fields("Imposta1").Value)
                Else
                  nr_vend_fatture = nr_vend_fatture + 1
                  acq_fatture_imp = acq_fatture_imp + CLng(rsDocIn.Fields("Imponibile1").Value)
                  acq_fatture_iva = acq_fatture_iva + CLng(rsDocIn.Fields("Imposta1").Value)
                End If
              End If

              Conta_IvaTrovata = False
              If Not IsDBNull(rsDocIn.Fields("CodIVA2").Value) Then
                If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA2").Value) Then
                  Conta_IvaTrovata = True
                End If
              End If
              If Conta_IvaTrovata Then
                HaTrovato = True
                If rsDocIn.Fields("tipodoc").Value = "N" Then
                  acq_note_imp = acq_note_imp + CLng(rsDocIn.Fields("Imponibile2").Value)
                  acq_note_iva = acq_note_iva + CLng(rsDocIn.Fields("Imposta2").Value)
                Else
                  acq_fatture_imp = acq_fatture_imp + CLng(rsDocIn.Fields("Imponibile2").Value)
                  acq_fatture_iva = acq_fatture_iva + CLng(rsDocIn.Fields("Imposta2").Value)
                End If
              End If

              Conta_IvaTrovata = False
              If Not IsDBNull(rsDocIn.Fields("CodIVA3").Value) Then
                If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA3").Value) Then
                  Conta_IvaTrovata = True
                End If
              End If
              If Conta_IvaTrovata Then
                HaTrovato = True
                If rsDocIn.Fields("tipodoc").Value = "N" Then
                  acq_note_imp = acq_note_imp + CLng(rsDocIn.Fields("Imponibile3").Value)
                  acq_note_iva = acq_note_iva + CLng(rsDocIn.Fields("Imposta3").Value)
                Else
                  acq_fatture_imp = acq_fatture_imp + CLng(rsDocIn.Fields("Imponibile3").Value)
                  acq_fatture_iva = acq_fatture_iva + CLng(rsDocIn.Fields("Imposta3").Value)
                End If
              End If

              Conta_IvaTrovata = False
              If Not IsDBNull(rsDocIn.Fields("CodIVA4").Value) Then
                If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA4").Value) Then
                  Conta_IvaTrovata = True
                End If
              End If
              If Conta_IvaTrovata Then
                HaTrovato = True
                If rsDocIn.Fields("tipodoc").Value = "N" Then
                  acq_note_imp = acq_note_imp + CLng(rsDocIn.Fields("Imponibile4").Value)
                  acq_note_iva = acq_note_iva + CLng(rsDocIn.Fields("Imposta4").Value)
                Else
                  acq_fatture_imp = acq_fatture_imp + CLng(rsDocIn.Fields("Imponibile4").Value)
                  acq_fatture_iva = acq_fatture_iva + CLng(rsDocIn.Fields("Imposta4").Value)
                End If
              End If

              Conta_IvaTrovata = False
              If Not IsDBNull(rsDocIn.Fields("CodIVA5").Value) Then
                If CodiceIVADaconsiderare(rsDocIn.Fields("CodIVA5").Value) Then
                  Conta_IvaTrovata = True
                End If
              End If
              If Conta_IvaTrovata Then
                HaTrovato = True
                If rsDocIn.Fields("tipodoc").Value = "N" Then
                  acq_note_imp = acq_note_imp + CLng(rsDocIn.Fields("Imponibile5").Value)
                  acq_note_iva = acq_note_iva + CLng(rsDocIn.Fields("Imposta5").Value)
                Else
                  acq_fatture_imp = acq_fatture_imp + CLng(rsDocIn.Fields("Imponibile5").Value)
                  acq_fatture_iva = acq_fatture_iva + CLng(rsDocIn.Fields("Imposta5").Value)
                End If
              End If
              rsDocIn.MoveNext()
            Loop
            rsDocIn.Close()
            rsDocIn = Nothing
          End If

          If HaTrovato Then
            ' Dato(14) = "X" marks a supplier row. The sales accumulators stay zero in this pass,
            ' so columns 15, 16, 24 and 25 are written as 0.
            Dato(14) = "X"
            Dato(15) = VBL(TogliSpazi(vend_fatture_imp), 9)
            Dato(16) = VBL(TogliSpazi(vend_fatture_iva), 9)
            Dato(17) = "0"
            Dato(18) = "0"
            Dato(19) = VBL(TogliSpazi(acq_fatture_imp), 9)
            Dato(20) = VBL(TogliSpazi(acq_fatture_iva), 9)
            Dato(21) = VBL(TogliSpazi(acq_note_imp), 9)
            Dato(22) = VBL(TogliSpazi(acq_note_iva), 9)
            Dato(23) = "0"
            Dato(24) = VBL(TogliSpazi(vend_note_imp), 9)
            Dato(25) = VBL(TogliSpazi(vend_note_iva), 9)

            For Indice As Integer = 15 To 25
              If Not IsNumeric(Dato(Indice)) Then
                Dato(Indice) = 0
              Else
                Dato(Indice) = CLng(Dato(Indice))
              End If
            Next

            frmModello.AggiungiRiga(rpt, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), Dato(13), Dato(14), Dato(15), Dato(16), Dato(17), Dato(18), Dato(19), Dato(20), Dato(21), Dato(22), Dato(23), Dato(24), Dato(25))
          End If
        End If
      End If

      frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1
SaltaADelaPartita4:
      rs.MoveNext()
    Loop
    rs.Close()
    rs = Nothing

    Application.DoEvents()

    ' BL totals cover rows from both the client pass and the supplier pass.
    frmModello.CalcolaTotali(rpt)


    ' Puts the form back to its interactive state once every grid has been filled and totalled.
    InsRigoDaImportazione = False
    frmModello.stbPanelLeftTempo.Visible = False
    frmModello.pgbTempo.Visible = False
    frmModello.Enabled = True
    frmModello.UseWaitCursor = False
    frmModello.Cursor = Cursors.Default

    Application.DoEvents()

    ' The log exists only if CreaLog wrote to it after the deletion at the start. The user can
    ' then open it through ApriLink.
    If System.IO.File.Exists(DesktopPath & "\abacospesometro2017.txt") Then
      If MsgBox("Riscontrate anomalie nei quadri importati. Vuoi visualizzare il file con le anomalie?", vbCritical + vbQuestion + vbYesNo, "Controllo Import Abaco") = vbYes Then
        ApriLink(DesktopPath & "\abacospesometro2017.txt")
      End If
    Else
      ' Shown only when no anomaly was logged during this run.
      MsgBox("Importazione terminata.", vbInformation, "Importazione dati dettaglio Abaco")
    End If

    ' This closes the shared connection opened by ApriDBMondoAbacoParcellazione. Every import opens it again at
    ' the start.
    BaseMondoAbacoParcellazione.Close()

    Exit Sub

Errore:
    ' When GestioneERRORE returns anything other than "N", execution resumes at the statement
    ' after the failing one, so one bad record does not stop the loop. An "N" leaves the routine.
    If GestioneERRORE(Err.Number, Err.Description, "Importazione dati aggregati MondoAbaco Parc", False) <> "N" Then
      Resume Next
    End If


  End Sub

  ''' <summary>
  ''' Fills the detail grids one after another, each from its own query: FE and FN from sales
  ''' documents, FR from purchase invoices, NE from sales TIPODOC "2", and NR and SE from purchase
  ''' TIPODOC "N". Unlike the aggregated import, it adds one row per document carrying the sum of
  ''' its qualifying VAT slots, and it totals each grid right after its loop. A single recordset,
  ''' rs, is closed and reopened for every grid.
  ''' </summary>
  Private Sub ImportaDettagliato()

    On Error GoTo Errore

    ' Every query below relies on this connection, which is closed again at the end or in the
    ' error handler.
    If Not ApriDBMondoAbacoParcellazione() Then
      Exit Sub
    End If

    Dim DesktopPath = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)

    ' A log left over from an earlier run is removed so the check at the end reflects only
    ' anomalies found now.
    If System.IO.File.Exists(DesktopPath & "\abacospesometro2017.txt") Then
      System.IO.File.Delete(DesktopPath & "\abacospesometro2017.txt")
    End If

    Dim rs As New ADODB.Recordset
    Dim rsClienti2 As New ADODB.Recordset
    Dim rsDocIn As New ADODB.Recordset
    ' Anno holds the text "2016" and limits every query in this routine to that year.
    Dim Anno As String = 2016

    ' Set before the first row is added and cleared on both the normal path and the error path.
    InsRigoDaImportazione = True

    ' Disabling the form keeps user input from being processed while DoEvents runs inside the
    ' loops.
    frmModello.Enabled = False
    frmModello.UseWaitCursor = True
    frmModello.Cursor = Cursors.WaitCursor
    frmModello.stbPanelLeftTempo.Visible = True
    frmModello.pgbTempo.Visible = True

    Application.DoEvents()

    ' rpt points at one grid at a time. AggiungiRiga and CalcolaTotali act on whichever grid it
    ' holds when they are called.
    Dim rpt As GridEX = frmModello.rptcFE
    ' FE reads sales documents of TIPODOC 1, 4, 7 or 8. Type 2 is left for the NE grid.
    rs.Open("SELECT * FROM TESTATEDOC WHERE CODICEAZ=" & CodAnaAzienda & " AND YEAR(DATAFATTURA)=" & Anno & " AND (TIPODOC='1' OR TIPODOC='4'  OR TIPODOC='7'  OR TIPODOC='8')", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
    If Not rs.EOF Then
      rs.MoveLast()
      rs.MoveFirst()
      ' Sizing the bar to the row count plus one keeps the per-record increments below the
      ' maximum.
      frmModello.pgbTempo.Maximum = rs.RecordCount + 1
      frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
    End If
    Do While Not rs.EOF
      ' Foreign clients are skipped here. The FN section picks them up again from the same query.
      If Not AnaEstera(rs.Fields("CODICEANA").Value, "C") Then
        SvuotaDato()
        Dim PIVAAnag As String = PIVAAna(rs.Fields("CODICEANA").Value, "C")
        Dim CFAnag As String = ""
        If Trim(PIVAAnag) = "" Then
          CFAnag = CFAAna(rs.Fields("CODICEANA").Value, "C")
        End If

        ' Per-document totals: each document yields its own row, so both accumulators restart at
        ' zero for every record.
        Dim IMPONIBILE As Long = 0
        Dim IVA As Long = 0

        ' A slot is summed when its code is not null and CodiceIVADaconsiderare accepts it. For
        ' example, slot 1 with 100 taxable and 22 tax, plus slot 2 with an "Escluso" code and 50
        ' taxable, gives IMPONIBILE 100 and IVA 22.
        If Not IsDBNull(rs.Fields("CodIVA1").Value) Then
          If CodiceIVADaconsiderare(rs.Fields("CodIVA1").Value) Then
            IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile1").Value)
            IVA = IVA + CLng(rs.Fields("Imposta1").Value)
          End If
        End If
        If Not IsDBNull(rs.Fields("CodIVA2").Value) Then
          If CodiceIVADaconsiderare(rs.Fields("CodIVA2").Value) Then
            IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile2").Value)
            IVA = IVA + CLng(rs.Fields("Imposta2").Value)
          End If
        End If
        If Not IsDBNull(rs.Fields("CodIVA3").Value) Then
          If CodiceIVADaconsiderare(rs.Fields("CodIVA3").Value) Then
            IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile3").Value)
            IVA = IVA + CLng(rs.Fields("Imposta3").Value)
          End If
        End If
        If Not IsDBNull(rs.Fields("CodIVA4").Value) Then
          If CodiceIVADaconsiderare(rs.Fields("CodIVA4").Value) Then
            IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile4").Value)
            IVA = IVA + CLng(rs.Fields("Imposta4").Value)
          End If
        End If
        If Not IsDBNull(rs.Fields("CodIVA5").Value) Then
          If CodiceIVADaconsiderare(rs.Fields("CodIVA5").Value) Then
            IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile5").Value)
            IVA = IVA + CLng(rs.Fields("Imposta5").Value)
          End If
        End If

        ' As in the aggregated import, either the partita IVA or, when that is blank, the
        ' upper-cased codice fiscale is filled. Dato(3) to Dato(6) stay empty.
        Dato(1) = VBL(TogliSpazi(PIVAAnag), 11)
        Dato(2) = UCase(VBL(TogliSpazi(CFAnag), 16))
        Dato(3) = ""
        Dato(4) = ""
        Dato(5) = ""
        Dato(6) = ""
        If Not IsDBNull(rs.Fields("DataFattura").Value) Then
          ' Dato(7) and Dato(8) both receive DataFattura, formatted with the current culture's
          ' general date format. A null date leaves both empty.
          Dato(7) = FormatDateTime(rs.Fields("DataFattura").Value, DateFormat.GeneralDate)
        End If
        If Not IsDBNull(rs.Fields("DataFattura").Value) Then
          Dato(8) = FormatDateTime(rs.Fields("DataFattura").Value, DateFormat.GeneralDate)
        End If

        If Not IsDBNull(rs.Fields("NumeroFattura").Value) Then
          ' The invoice number is cut to 10 characters.
          Dato(9) = VBL(rs.Fields("NumeroFattura").Value, 10)
        End If
        ' The amounts stay strings of at most 9 characters. There is no IsNumeric conversion pass
        ' here, unlike the aggregated import.
        Dato(10) = VBL(TogliSpazi(IMPONIBILE), 9)
        Dato(11) = VBL(TogliSpazi(IVA), 9)

        If Trim(CFAnag & PIVAAnag) = "" Then
          ' The log line names the registration number, document number, date and RAGIONESOCIALE.
          ' The row is still added.
          CreaLog("FE-Fatture emesse: La reg. N. " & rs.Fields("NTestata").Value & " doc. n." & Dato(9) & " del  " & Dato(7) & " con codice anagrafico " & rs.Fields("RAGIONESOCIALE").Value & " non ha né partita iva né codice fiscale")
        End If
        ' Eleven values, Dato(1) to Dato(11), in column order for the FE grid.
        frmModello.AggiungiRiga(rpt, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11))
        ' The loop runs on the UI thread, so this lets the form repaint and the progress bar move
        ' between records.
        Application.DoEvents()

      End If
      ' Advanced for every record, foreign ones included. With a Minimum of 0, the bar ends at
      ' RecordCount, one below Maximum.
      frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1
      rs.MoveNext()
    Loop
    ' rs is closed rather than replaced and is reopened below with the next query.
    rs.Close()

    ' Lets pending UI work run before the totals are computed.
    Application.DoEvents()
    frmModello.CalcolaTotali(rpt)

    '****************************************************************
    rpt = frmModello.rptcFR
    ' FR reads purchase documents of TIPODOC "A", filtered on the year of DATAOPERAZIONE.
    rs.Open("SELECT * FROM TESTATEDOCACQ WHERE CODICEAZ=" & CodAnaAzienda & " AND YEAR(DATAOPERAZIONE)='" & Anno & "' AND TIPODOC='A'", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
    If Not rs.EOF Then
      rs.MoveLast()
      rs.MoveFirst()
      frmModello.pgbTempo.Maximum = rs.RecordCount + 1
      frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
    End If
    Do While Not rs.EOF
      ' Only the supplier's PartitaIVA is read. Dato(2) stays empty on FR rows.
      If Not AnaEstera(rs.Fields("codiceana").Value, "F") Then
        SvuotaDato()
        Dim PIVAAnag As String = PIVAAna(rs.Fields("codiceana").Value, "F")

        Dim IMPONIBILE As Long = 0
        Dim IVA As Long = 0

        If Not IsDBNull(rs.Fields("CodIVA1").Value) Then
          If CodiceIVADaconsiderare(rs.Fields("CodIVA1").Value) Then
            IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile1").Value)
            IVA = IVA + CLng(rs.Fields("Imposta1").Value)
          End If
        End If
        If Not IsDBNull(rs.Fields("CodIVA2").Value) Then
          If CodiceIVADaconsiderare(rs.Fields("CodIVA2").Value) Then
            IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile2").Value)
            IVA = IVA + CLng(rs.Fields("Imposta2").Value)
          End If
        End If
        If Not IsDBNull(rs.Fields("CodIVA3").Value) Then
          If CodiceIVADaconsiderare(rs.Fields("CodIVA3").Value) Then
            IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile3").Value)
            IVA = IVA + CLng(rs.Fields("Imposta3").Value)
          End If
        End If
        If Not IsDBNull(rs.Fields("CodIVA4").Value) Then
          If CodiceIVADaconsiderare(rs.Fields("CodIVA4").Value) Then
            IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile4").Value)
            IVA = IVA + CLng(rs.Fields("Imposta4").Value)
          End If
        End If
        If Not IsDBNull(rs.Fields("CodIVA5").Value) Then
          If CodiceIVADaconsiderare(rs.Fields("CodIVA5").Value) Then
            IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile5").Value)
            IVA = IVA + CLng(rs.Fields("Imposta5").Value)
          End If
        End If


        Dato(1) = VBL(TogliSpazi(PIVAAnag), 11)
        Dato(2) = ""
        ' Dato(3) takes the invoice date and Dato(4) the operation date. Each stays empty when its
        ' field is null.
        If Not IsDBNull(rs.Fields("DataFattura").Value) Then
          Dato(3) = FormatDateTime(rs.Fields("DataFattura").Value, DateFormat.GeneralDate)
        End If
        If Not IsDBNull(rs.Fields("DataOperazione").Value) Then
          Dato(4) = FormatDateTime(rs.Fields("DataOperazione").Value, DateFormat.GeneralDate)
        End If
        Dato(5) = ""
        Dato(6) = ""
        Dato(7) = ""
        Dato(8) = VBL(TogliSpazi(IMPONIBILE), 9)
        Dato(9) = VBL(TogliSpazi(IVA), 9)
        ' Only a missing partita IVA is logged, since FR rows carry no codice fiscale. The row is
        ' still added.
        If Trim(PIVAAnag) = "" Then
          CreaLog("FR-Fatture ricevute: La reg. N. " & rs.Fields("NTestata").Value & "  del  " & Dato(4) & " con codice anagrafico " & rs.Fields("RAGIONESOCIALE").Value & " non ha partita iva.")
        End If
        ' Nine values, Dato(1) to Dato(9), for the FR grid.
        frmModello.AggiungiRiga(rpt, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9))
        Application.DoEvents()

      Else
        ' Foreign suppliers from countries without the BL or IntraUE flag are written to FR with
        ' the same nine-value layout. Flagged ones are added to neither FR nor SE.
        If Not AnaEsteraNoBL_e_NoIntra(rs.Fields("CODICEANA").Value, "F") Then
          SvuotaDato()
          Dim PIVAAnag As String = PIVAAna(CodAnaAzienda, "F")

          Dim IMPONIBILE As Long = 0
          Dim IVA As Long = 0

          If Not IsDBNull(rs.Fields("CodIVA1").Value) Then
            If CodiceIVADaconsiderare(rs.Fields("CodIVA1").Value) Then
              IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile1").Value)
              IVA = IVA + CLng(rs.Fields("Imposta1").Value)
            End If
          End If
          If Not IsDBNull(rs.Fields("CodIVA2").Value) Then
            If CodiceIVADaconsiderare(rs.Fields("CodIVA2").Value) Then
              IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile2").Value)
              IVA = IVA + CLng(rs.Fields("Imposta2").Value)
            End If
          End If
          If Not IsDBNull(rs.Fields("CodIVA3").Value) Then
            If CodiceIVADaconsiderare(rs.Fields("CodIVA3").Value) Then
              IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile3").Value)
              IVA = IVA + CLng(rs.Fields("Imposta3").Value)
            End If
          End If
          If Not IsDBNull(rs.Fields("CodIVA4").Value) Then
            If CodiceIVADaconsiderare(rs.Fields("CodIVA4").Value) Then
              IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile4").Value)
              IVA = IVA + CLng(rs.Fields("Imposta4").Value)
            End If
          End If
          If Not IsDBNull(rs.Fields("CodIVA5").Value) Then
            If CodiceIVADaconsiderare(rs.Fields("CodIVA5").Value) Then
              IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile5").Value)
              IVA = IVA + CLng(rs.Fields("Imposta5").Value)
            End If
          End If

          Dato(1) = VBL(TogliSpazi(PIVAAnag), 11)
          Dato(2) = ""
          If Not IsDBNull(rs.Fields("datafattura").Value) Then
            Dato(3) = FormatDateTime(rs.Fields("datafattura").Value, DateFormat.GeneralDate)
          End If
          If Not IsDBNull(rs.Fields("DataOperazione").Value) Then
            Dato(4) = FormatDateTime(rs.Fields("DataOperazione").Value, DateFormat.GeneralDate)
          End If
          ' Dato(5) to Dato(7) are empty on FR rows. The amounts follow in Dato(8) and Dato(9).
          Dato(5) = ""
          Dato(6) = ""
          Dato(7) = ""
          Dato(8) = VBL(TogliSpazi(IMPONIBILE), 9)
          Dato(9) = VBL(TogliSpazi(IVA), 9)
          If Trim(PIVAAnag) = "" Then
            CreaLog("FR-Fatture ricevute: La reg. N. " & rs.Fields("NTestata").Value & "  del  " & Dato(4) & " con codice anagrafico " & rs.Fields("RAGIONESOCIALE").Value & " non ha partita iva.")
          End If
          frmModello.AggiungiRiga(rpt, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9))
          Application.DoEvents()
        End If
      End If
      frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1
      rs.MoveNext()
    Loop
    rs.Close()

    Application.DoEvents()
    frmModello.CalcolaTotali(rpt)

    '****************************************************************
    rpt = frmModello.rptcNE
    ' NE reads sales documents of TIPODOC "2" only, the type that FE leaves out.
    rs.Open("SELECT * FROM TESTATEDOC WHERE CODICEAZ=" & CodAnaAzienda & " AND YEAR(DATAFATTURA)=" & Anno & " AND TIPODOC='2'", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
    If Not rs.EOF Then
      rs.MoveLast()
      rs.MoveFirst()
      frmModello.pgbTempo.Maximum = rs.RecordCount + 1
      frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
    End If
    Do While Not rs.EOF
      If Not AnaEstera(rs.Fields("codiceana").Value, "C") Then
        SvuotaDato()
        ' The same id rule as FE applies: the codice fiscale is fetched only when PartitaIVA is
        ' empty.
        Dim PIVAAnag As String = PIVAAna(rs.Fields("codiceana").Value, "C")
        Dim CFAnag As String = ""
        If PIVAAnag = "" Then
          CFAnag = CFAAna(rs.Fields("codiceana").Value, "C")
        End If

        Dim IMPONIBILE As Long = 0
        Dim IVA As Long = 0

        If Not IsDBNull(rs.Fields("CodIVA1").Value) Then
          If CodiceIVADaconsiderare(rs.Fields("CodIVA1").Value) Then
            IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile1").Value)
            IVA = IVA + CLng(rs.Fields("Imposta1").Value)
          End If
        End If
        If Not IsDBNull(rs.Fields("CodIVA2").Value) Then
          If CodiceIVADaconsiderare(rs.Fields("CodIVA2").Value) Then
            IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile2").Value)
            IVA = IVA + CLng(rs.Fields("Imposta2").Value)
          End If
        End If
        If Not IsDBNull(rs.Fields("CodIVA3").Value) Then
          If CodiceIVADaconsiderare(rs.Fields("CodIVA3").Value) Then
            IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile3").Value)
            IVA = IVA + CLng(rs.Fields("Imposta3").Value)
          End If
        End If
        If Not IsDBNull(rs.Fields("CodIVA4").Value) Then
          If CodiceIVADaconsiderare(rs.Fields("CodIVA4").Value) Then
            IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile4").Value)
            IVA = IVA + CLng(rs.Fields("Imposta4").Value)
          End If
        End If
        If Not IsDBNull(rs.Fields("CodIVA5").Value) Then
          If CodiceIVADaconsiderare(rs.Fields("CodIVA5").Value) Then
            IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile5").Value)
            IVA = IVA + CLng(rs.Fields("Imposta5").Value)
          End If
        End If

        Dato(1) = VBL(TogliSpazi(PIVAAnag), 11)
        Dato(2) = UCase(VBL(TogliSpazi(CFAnag), 16))
        ' Dato(3) and Dato(4) both hold DataFattura. Dato(5) holds the document number cut to 10
        ' characters.
        If Not IsDBNull(rs.Fields("datafattura").Value) Then
          Dato(3) = FormatDateTime(rs.Fields("datafattura").Value, DateFormat.GeneralDate)
        End If
        If Not IsDBNull(rs.Fields("datafattura").Value) Then
          Dato(4) = FormatDateTime(rs.Fields("datafattura").Value, DateFormat.GeneralDate)
        End If
        If Not IsDBNull(rs.Fields("NUMEROFATTURA").Value) Then
          Dato(5) = VBL(rs.Fields("NUMEROFATTURA").Value, 10)
        End If
        Dato(6) = VBL(TogliSpazi(IMPONIBILE), 9)
        Dato(7) = VBL(TogliSpazi(IVA), 9)
        If Trim(CFAnag & PIVAAnag) = "" Then
          CreaLog("NE-Note variazione emesse: La reg. N. " & rs.Fields("NTestata").Value & " doc. n." & Dato(5) & " del  " & Dato(3) & " con codice anagrafico " & rs.Fields("RAGIONESOCIALE").Value & " non ha ne partita iva ne codice fiscale")
        End If
        ' Seven values for the NE grid: two ids, two dates, the number and two amounts.
        frmModello.AggiungiRiga(rpt, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7))
        Application.DoEvents()

      End If
      frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1
      rs.MoveNext()
    Loop
    rs.Close()
    '****************************************************************
    Application.DoEvents()
    frmModello.CalcolaTotali(rpt)

    '*************************
    rpt = frmModello.rptcNR


    ' NR reads purchase documents of TIPODOC "N", and only domestic suppliers produce an NR row.
    rs.Open("SELECT * FROM TESTATEDOCACQ WHERE CODICEAZ=" & CodAnaAzienda & " AND YEAR(DATAOPERAZIONE)='" & Anno & "' AND TIPODOC='N'", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
    If Not rs.EOF Then
      rs.MoveLast()
      rs.MoveFirst()
      frmModello.pgbTempo.Maximum = rs.RecordCount + 1
      frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
    End If
    Do While Not rs.EOF
      If Not AnaEstera(rs.Fields("codiceana").Value, "F") Then
        SvuotaDato()
        Dim PIVAAnag As String = PIVAAna(rs.Fields("codiceana").Value, "F")

        Dim IMPONIBILE As Long = 0
        Dim IVA As Long = 0

        If Not IsDBNull(rs.Fields("CodIVA1").Value) Then
          If CodiceIVADaconsiderare(rs.Fields("CodIVA1").Value) Then
            IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile1").Value)
            IVA = IVA + CLng(rs.Fields("Imposta1").Value)
          End If
        End If
        If Not IsDBNull(rs.Fields("CodIVA2").Value) Then
          If CodiceIVADaconsiderare(rs.Fields("CodIVA2").Value) Then
            IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile2").Value)
            IVA = IVA + CLng(rs.Fields("Imposta2").Value)
          End If
        End If
        If Not IsDBNull(rs.Fields("CodIVA3").Value) Then
          If CodiceIVADaconsiderare(rs.Fields("CodIVA3").Value) Then
            IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile3").Value)
            IVA = IVA + CLng(rs.Fields("Imposta3").Value)
          End If
        End If
        If Not IsDBNull(rs.Fields("CodIVA4").Value) Then
          If CodiceIVADaconsiderare(rs.Fields("CodIVA4").Value) Then
            IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile4").Value)
            IVA = IVA + CLng(rs.Fields("Imposta4").Value)
          End If
        End If
        If Not IsDBNull(rs.Fields("CodIVA5").Value) Then
          If CodiceIVADaconsiderare(rs.Fields("CodIVA5").Value) Then
            IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile5").Value)
            IVA = IVA + CLng(rs.Fields("Imposta5").Value)
          End If
        End If
        ' NR rows have five columns: partita IVA, invoice date, operation date, taxable amount and
        ' tax.
        Dato(1) = VBL(TogliSpazi(PIVAAnag), 11)
        If Not IsDBNull(rs.Fields("datafattura").Value) Then
          Dato(2) = FormatDateTime(rs.Fields("datafattura").Value, DateFormat.GeneralDate)
        End If
        If Not IsDBNull(rs.Fields("DataOperazione").Value) Then
          Dato(3) = FormatDateTime(rs.Fields("DataOperazione").Value, DateFormat.GeneralDate)
        End If
        Dato(4) = VBL(TogliSpazi(IMPONIBILE), 9)
        Dato(5) = VBL(TogliSpazi(IVA), 9)
        If Trim(PIVAAnag) = "" Then
          ' Only a missing partita IVA is logged. The row is still added.
          CreaLog("NR-Note variazione ricevute: La reg. N. " & rs.Fields("NTestata").Value & "  del  " & Dato(2) & " con codice anagrafico " & rs.Fields("RAGIONESOCIALE").Value & " non ha partita iva.")
        End If
        frmModello.AggiungiRiga(rpt, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5))
        Application.DoEvents()

        frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1
      End If
      rs.MoveNext()
    Loop
    rs.Close()
    '*************************
    Application.DoEvents()
    frmModello.CalcolaTotali(rpt)

    '*************************
    rpt = frmModello.rptcFN
    ' FN reruns the FE query and keeps only foreign clients whose country carries neither flag.
    ' Each sales document of type 1, 4, 7 or 8 therefore ends up in FE, in FN, or in neither when
    ' its country is flagged.
    rs.Open("SELECT * FROM TESTATEDOC WHERE CODICEAZ=" & CodAnaAzienda & " AND YEAR(DATAFATTURA)=" & Anno & " AND (TIPODOC='1' OR TIPODOC='4'  OR TIPODOC='7'  OR TIPODOC='8')", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
    If Not rs.EOF Then
      rs.MoveLast()
      rs.MoveFirst()
      frmModello.pgbTempo.Maximum = rs.RecordCount + 1
      frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
    End If
    Do While Not rs.EOF
      If AnaEstera(rs.Fields("codiceana").Value, "C") Then
        If Not AnaEsteraNoBL_e_NoIntra(rs.Fields("codiceana").Value, "C") Then
          SvuotaDato()
          Dim rsFornitori As New ADODB.Recordset
          Dim rsCliente As New ADODB.Recordset
          ' rsFornitori reads CLIENTI here. The row is built only when the client exists in that
          ' registry; otherwise nothing is added for the document.
          rsFornitori.Open("SELECT * FROM CLIENTI WHERE CodiceAna=" & rs.Fields("codiceana").Value, BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
          If Not rsFornitori.EOF Then
            Dim PIVAAnag As String = PIVAAna(rs.Fields("codiceana").Value, "C")
            Dim CFAnag As String = ""
            If PIVAAnag = "" Then
              CFAnag = CFAAna(rs.Fields("codiceana").Value, "C")
            End If

            Dim IMPONIBILE As Long = 0
            Dim IVA As Long = 0

            If Not IsDBNull(rs.Fields("CodIVA1").Value) Then
              If CodiceIVADaconsiderare(rs.Fields("CodIVA1").Value) Then
                IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile1").Value)
                IVA = IVA + CLng(rs.Fields("Imposta1").Value)
              End If
            End If
            If Not IsDBNull(rs.Fields("CodIVA2").Value) Then
              If CodiceIVADaconsiderare(rs.Fields("CodIVA2").Value) Then
                IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile2").Value)
                IVA = IVA + CLng(rs.Fields("Imposta2").Value)
              End If
            End If
            If Not IsDBNull(rs.Fields("CodIVA3").Value) Then
              If CodiceIVADaconsiderare(rs.Fields("CodIVA3").Value) Then
                IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile3").Value)
                IVA = IVA + CLng(rs.Fields("Imposta3").Value)
              End If
            End If
            If Not IsDBNull(rs.Fields("CodIVA4").Value) Then
              If CodiceIVADaconsiderare(rs.Fields("CodIVA4").Value) Then
                IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile4").Value)
                IVA = IVA + CLng(rs.Fields("Imposta4").Value)
              End If
            End If
            If Not IsDBNull(rs.Fields("CodIVA5").Value) Then
              If CodiceIVADaconsiderare(rs.Fields("CodIVA5").Value) Then
                IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile5").Value)
                IVA = IVA + CLng(rs.Fields("Imposta5").Value)
              End If
            End If


            ' Registry name, town, state code and address fill Dato(7) to Dato(10), as on the
            ' aggregated BL rows.
            If Not IsDBNull(rsFornitori.Fields("RagioneSociale").Value) Then
              Dato(7) = VBL(rsFornitori.Fields("RagioneSociale").Value, 60)
            End If
            If Not IsDBNull(rsFornitori.Fields("Comune").Value) Then
              Dato(8) = VBL(rsFornitori.Fields("Comune").Value, 40)
            End If
            ' An unknown country id gives the default state code "000".
            Dato(9) = VBL(TogliSpazi(CodiceStato_da_CODICESTERO(rsFornitori.Fields("CODICESTERO").Value)), 3)
            If Not IsDBNull(rsFornitori.Fields("Indirizzo").Value) Then
              Dato(10) = VBL(rsFornitori.Fields("Indirizzo").Value, 40)
            End If
            If Not IsDBNull(rsFornitori.Fields("NumeroCivico").Value) Then
              Dato(10) = VBL(Dato(10) & " " & rsFornitori.Fields("NumeroCivico").Value, 40)
            End If
            ' Both dates come from the same field. When a date exists, Dato(12) holds it and
            ' Dato(11) is cleared by the check below; when none exists, both stay empty.
            If Not IsDBNull(rs.Fields("datafattura").Value) Then
              Dato(11) = FormatDateTime(rs.Fields("datafattura").Value, DateFormat.GeneralDate)
            End If
            If Not IsDBNull(rs.Fields("datafattura").Value) Then
              Dato(12) = FormatDateTime(rs.Fields("datafattura").Value, DateFormat.GeneralDate)
            End If
            If Trim(Dato(12)) <> "" Then
              Dato(11) = ""
            End If
            If Not IsDBNull(rs.Fields("numerofattura").Value) Then
              Dato(13) = VBL(rs.Fields("numerofattura").Value, 10)
            End If
            Dato(14) = ""
            Dato(15) = VBL(TogliSpazi(IMPONIBILE), 9)
            Dato(16) = VBL(TogliSpazi(IVA), 9)

            ' Fifteen values: Dato(14) is not passed, so the document number in Dato(13) is
            ' followed directly by the amounts in Dato(15) and Dato(16).
            frmModello.AggiungiRiga(rpt, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), Dato(13), Dato(15), Dato(16))
            Application.DoEvents()

          End If
          ' rsFornitori is opened whether or not the registry row is found, so it is closed on
          ' both paths.
          rsFornitori.Close()
        End If
      End If
      frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1
      rs.MoveNext()
    Loop
    rs.Close()
    ' FN totals are computed once, after the last foreign client document.
    frmModello.CalcolaTotali(rpt)
    '+*****************+
    rpt = frmModello.rptcSE
    ' SE reads purchase documents of TIPODOC "N" and keeps only foreign suppliers whose country is
    ' not flagged. Their registry data come from FORNITORI.
    rs.Open("SELECT * FROM TESTATEDOCACQ WHERE CODICEAZ=" & CodAnaAzienda & " AND YEAR(DATAOPERAZIONE)='" & Anno & "' AND TIPODOC='N'", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
    If Not rs.EOF Then
      rs.MoveLast()
      rs.MoveFirst()
      frmModello.pgbTempo.Maximum = rs.RecordCount + 1
      frmModello.pgbTempo.Value = frmModello.pgbTempo.Minimum
    End If


    Do While Not rs.EOF
      If AnaEstera(rs.Fields("codiceana").Value, "F") Then
        If Not AnaEsteraNoBL_e_NoIntra(rs.Fields("codiceana").Value, "F") Then
          SvuotaDato()
          Dim rsFornitori As New ADODB.Recordset
          Dim rsCliente As New ADODB.Recordset
          rsFornitori.Open("SELECT * FROM FORNITORI WHERE CodiceAna=" & rs.Fields("codiceana").Value, BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
          ' As in FN, no row is added for a document whose supplier has no FORNITORI row.
          If Not rsFornitori.EOF Then
            Dim PIVAAnag As String = PIVAAna(rs.Fields("codiceana").Value, "F")
            Dim CFAnag As String = ""
            If PIVAAnag = "" Then
              CFAnag = CFAAna(rs.Fields("codiceana").Value, "F")
            End If

            Dim IMPONIBILE As Long = 0
            Dim IVA As Long = 0

            If Not IsDBNull(rs.Fields("CodIVA1").Value) Then
              If CodiceIVADaconsiderare(rs.Fields("CodIVA1").Value) Then
                IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile1").Value)
                IVA = IVA + CLng(rs.Fields("Imposta1").Value)
              End If
            End If
            If Not IsDBNull(rs.Fields("CodIVA2").Value) Then
              If CodiceIVADaconsiderare(rs.Fields("CodIVA2").Value) Then
                IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile2").Value)
                IVA = IVA + CLng(rs.Fields("Imposta2").Value)
              End If
            End If
            If Not IsDBNull(rs.Fields("CodIVA3").Value) Then
              If CodiceIVADaconsiderare(rs.Fields("CodIVA3").Value) Then
                IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile3").Value)
                IVA = IVA + CLng(rs.Fields("Imposta3").Value)
              End If
            End If
            If Not IsDBNull(rs.Fields("CodIVA4").Value) Then
              If CodiceIVADaconsiderare(rs.Fields("CodIVA4").Value) Then
                IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile4").Value)
                IVA = IVA + CLng(rs.Fields("Imposta4").Value)
              End If
            End If
            If Not IsDBNull(rs.Fields("CodIVA5").Value) Then
              If CodiceIVADaconsiderare(rs.Fields("CodIVA5").Value) Then
                IMPONIBILE = IMPONIBILE + CLng(rs.Fields("Imponibile5").Value)
                IVA = IVA + CLng(rs.Fields("Imposta5").Value)
              End If
            End If


            If Not IsDBNull(rsFornitori.Fields("RagioneSociale").Value) Then
              Dato(7) = VBL(rsFornitori.Fields("RagioneSociale").Value, 60)
            End If
            If Not IsDBNull(rsFornitori.Fields("Comune").Value) Then
              Dato(8) = VBL(rsFornitori.Fields("Comune").Value, 40)
            End If
            Dato(9) = VBL(TogliSpazi(CodiceStato_da_CODICESTERO(rsFornitori.Fields("CODICESTERO").Value)), 3)
            If Not IsDBNull(rsFornitori.Fields("Indirizzo").Value) Then
              Dato(10) = VBL(rsFornitori.Fields("Indirizzo").Value, 40)
            End If
            If Not IsDBNull(rsFornitori.Fields("NumeroCivico").Value) Then
              Dato(10) = VBL(Dato(10) & " " & rsFornitori.Fields("NumeroCivico").Value, 40)
            End If


            Dato(11) = ""
            If Dato(6) = "037" Then
              Dato(11) = VBL(rsFornitori.Fields("PartitaIVA").Value, 11)
            End If
            ' When the state code just written to Dato(9) equals "037", Dato(11) receives the
            ' supplier's PartitaIVA cut to 11 characters. For any other code, Dato(11) stays
            ' empty.
            If Dato(9) = "037" Then
              Dato(11) = VBL(rsFornitori.Fields("PartitaIVA").Value, 11)
            End If
            ' Dato(12) holds the invoice date and Dato(13) the operation date. Dato(14) receives
            ' the operation date and then, if a document number exists, that number, but it is not
            ' among the values sent to the grid.
            If Not IsDBNull(rs.Fields("datafattura").Value) Then
              Dato(12) = FormatDateTime(rs.Fields("datafattura").Value, DateFormat.GeneralDate)
            End If
            If Not IsDBNull(rs.Fields("DataOperazione").Value) Then
              Dato(13) = FormatDateTime(rs.Fields("DataOperazione").Value, DateFormat.GeneralDate)
            End If
            If Not IsDBNull(rs.Fields("DataOperazione").Value) Then
              Dato(14) = FormatDateTime(rs.Fields("DataOperazione").Value, DateFormat.GeneralDate)
            End If
            If Not IsDBNull(rs.Fields("numerofattura").Value) Then
              Dato(14) = VBL(rs.Fields("numerofattura").Value, 10)
            End If
            Dato(15) = VBL(TogliSpazi(IMPONIBILE), 9)
            Dato(16) = VBL(TogliSpazi(IVA), 9)

            ' Fifteen values, skipping Dato(14), in the same order as the FN rows.
            frmModello.AggiungiRiga(rpt, False, Dato(1), Dato(2), Dato(3), Dato(4), Dato(5), Dato(6), Dato(7), Dato(8), Dato(9), Dato(10), Dato(11), Dato(12), Dato(13), Dato(15), Dato(16))
            Application.DoEvents()

          End If
          rsFornitori.Close()
        End If
      End If
      ' Advanced for every purchase note record, whether or not it produced an SE row.
      frmModello.pgbTempo.Value = frmModello.pgbTempo.Value + 1
      rs.MoveNext()
    Loop
    rs.Close()

    Application.DoEvents()

    frmModello.CalcolaTotali(rpt)

    ' This sets the import flag back to False and restores the form, the cursor and the progress
    ' bar, as the error handler does when the import is not resumed.
    InsRigoDaImportazione = False

    frmModello.stbPanelLeftTempo.Visible = False
    frmModello.pgbTempo.Visible = False
    frmModello.Enabled = True
    frmModello.UseWaitCursor = False
    frmModello.Cursor = Cursors.Default

    Application.DoEvents()

    If System.IO.File.Exists(DesktopPath & "\abacospesometro2017.txt") Then
      If MsgBox("Riscontrate anomalie nei quadri importati. Vuoi visualizzare il file con le anomalie?", vbCritical + vbQuestion + vbYesNo, "Controllo Import Abaco") = vbYes Then
        ApriLink(DesktopPath & "\abacospesometro2017.txt")
      End If
    Else
      MsgBox("Importazione terminata.", vbInformation, "Importazione dati dettaglio Abaco")
    End If

    ' Closes the connection opened at the start. The error handler below also closes it when it
    ' does not resume.
    BaseMondoAbacoParcellazione.Close()

    Exit Sub

Errore:
    ' On "N", the routine restores the same form state as the normal path, closes the connection
    ' and returns to ImportaAbacoParcellazione, which then calls Messaggio. Any other answer
    ' resumes after the failing statement.
    If GestioneERRORE(Err.Number, Err.Description, "Importazione dati dettaglio Mondo Abaco Parc", False) <> "N" Then
      Resume Next
    End If
    InsRigoDaImportazione = False
    frmModello.stbPanelLeftTempo.Visible = False
    frmModello.pgbTempo.Visible = False
    frmModello.Enabled = True
    frmModello.UseWaitCursor = False
    frmModello.Cursor = Cursors.Default
    BaseMondoAbacoParcellazione.Close()

  End Sub

  ''' <summary>
  ''' Returns the PartitaIVA of a client ("C") or supplier ("F") registry row. CodiceAna is
  ''' concatenated unquoted, so it has to be a numeric key.
  ''' </summary>
  Private Function PIVAAna(CodiceAna As String, Tipo As String) As String
    On Error GoTo Errore
    Dim rs As New ADODB.Recordset
    PIVAAna = ""
    Select Case Tipo
      Case "C"
        rs.Open("SELECT PartitaIVA FROM CLIENTI WHERE CodiceAna=" & CodiceAna & "", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
      Case "F"
        rs.Open("SELECT PartitaIVA FROM FORNITORI WHERE CodiceAna=" & CodiceAna & "", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
    End Select
    ' A missing registry row and a null field both leave the default "" in place.
    If Not rs.EOF Then
      If Not IsDBNull(rs.Fields("PartitaIVA").Value) Then
        PIVAAna = rs.Fields("PartitaIVA").Value
      End If
    End If
    rs.Close()
    Exit Function
Errore:
    If GestioneERRORE(Err.Number, Err.Description, "PIVAAna", False) <> "N" Then
      Resume Next
    End If
  End Function

  ''' <summary>
  ''' Follows the same pattern as PIVAAna but returns CodiceFiscale, with "" for a missing row or a
  ''' null value. Callers ask for it only when the partita IVA is blank.
  ''' </summary>
  Private Function CFAAna(CodiceAna As String, Tipo As String) As String
    On Error GoTo Errore
    Dim rs As New ADODB.Recordset
    CFAAna = ""
    Select Case Tipo
      Case "C"
        rs.Open("SELECT CodiceFiscale FROM CLIENTI WHERE CodiceAna=" & CodiceAna & "", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
      Case "F"
        rs.Open("SELECT CodiceFiscale FROM FORNITORI WHERE CodiceAna=" & CodiceAna & "", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
    End Select
    If Not rs.EOF Then
      If Not IsDBNull(rs.Fields("CodiceFiscale").Value) Then
        CFAAna = rs.Fields("CodiceFiscale").Value
      End If
    End If
    rs.Close()
    Exit Function
Errore:
    If GestioneERRORE(Err.Number, Err.Description, "CFAAna", False) <> "N" Then
      Resume Next
    End If
  End Function

  ''' <summary>
  ''' A counterparty counts as foreign when its registry row has a non-null, non-empty CODICESTERO.
  ''' A missing row or an empty code counts as domestic, which sends the counterparty to the
  ''' domestic grids.
  ''' </summary>
  Private Function AnaEstera(CodiceAna As String, Tipo As String) As Boolean
    On Error GoTo Errore
    Dim rs As New ADODB.Recordset
    AnaEstera = False
    Select Case Tipo
      Case "C"
        rs.Open("SELECT CODICESTERO FROM CLIENTI WHERE CodiceAna=" & CodiceAna & "", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
      Case "F"
        rs.Open("SELECT CODICESTERO FROM FORNITORI WHERE CodiceAna=" & CodiceAna & "", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
    End Select
    If Not rs.EOF Then
      If Not IsDBNull(rs.Fields("CODICESTERO").Value) Then
        ' Any non-empty value counts, without checking that it matches a StatiEsteri row.
        If Len(rs.Fields("CODICESTERO").Value) > 0 Then
          AnaEstera = True
        End If
      End If
    End If
    rs.Close()
    Exit Function
Errore:
    If GestioneERRORE(Err.Number, Err.Description, "AnaEstera", False) <> "N" Then
      Resume Next
    End If
  End Function

  ''' <summary>
  ''' Returns True when the counterparty's StatiEsteri row has BL or IntraUE set. It returns False
  ''' for a domestic counterparty, for a country id with no row, or when neither flag is set, and
  ''' callers negate the result to select unflagged foreign counterparties.
  ''' </summary>
  Private Function AnaEsteraNoBL_e_NoIntra(CodiceAna As String, Tipo As String) As Boolean
    On Error GoTo Errore
    Dim rs As New ADODB.Recordset
    Dim rs1 As New ADODB.Recordset
    AnaEsteraNoBL_e_NoIntra = False
    Select Case Tipo
      Case "C"
        rs.Open("SELECT CODICESTERO FROM CLIENTI WHERE CodiceAna=" & CodiceAna & "", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
      Case "F"
        rs.Open("SELECT CODICESTERO FROM FORNITORI WHERE CodiceAna=" & CodiceAna & "", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
    End Select
    If Not rs.EOF Then
      If Not IsDBNull(rs.Fields("CODICESTERO").Value) Then
        If Len(rs.Fields("CODICESTERO").Value) > 0 Then
          ' CODICESTERO is used directly as the numeric ID of StatiEsteri.
          rs1.Open("SELECT * FROM StatiEsteri WHERE ID=" & rs.Fields("CODICESTERO").Value & "", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
          If Not rs1.EOF Then
            ' Either flag alone is enough. CBool converts the stored value, so 0 or False leaves
            ' the result unchanged.
            If CBool(rs1.Fields("BL").Value) Then
              AnaEsteraNoBL_e_NoIntra = True
            End If
            If CBool(rs1.Fields("IntraUE").Value) Then
              AnaEsteraNoBL_e_NoIntra = True
            End If
          End If
          rs1.Close()
        End If
      End If
    End If
    rs.Close()
    Exit Function
Errore:
    If GestioneERRORE(Err.Number, Err.Description, "AnaEsteraNoBL_e_NoIntra", False) <> "N" Then
      Resume Next
    End If
  End Function


  ''' <summary>
  ''' Maps a StatiEsteri ID to its CodiceStato and falls back to "000" when no row matches. Callers
  ''' cut the result to 3 characters.
  ''' </summary>
  Private Function CodiceStato_da_CODICESTERO(CODICESTERO As Integer) As String
    On Error GoTo Errore
    Dim rs As New ADODB.Recordset
    CodiceStato_da_CODICESTERO = "000"
    rs.Open("SELECT CodiceStato FROM StatiEsteri WHERE ID=" & CODICESTERO & "", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
    If Not rs.EOF Then
      CodiceStato_da_CODICESTERO = rs.Fields("CodiceStato").Value
    End If
    rs.Close()
    Exit Function
Errore:
    If GestioneERRORE(Err.Number, Err.Description, "CodiceStato_da_CODICESTERO", False) <> "N" Then
      Resume Next
    End If
  End Function


  ''' <summary>
  ''' Turns any value into a string without spaces, dots, hyphens, colons, semicolons or commas,
  ''' trimming after each step. A number such as 1234 stays "1234", while -150 loses its sign and
  ''' becomes "150".
  ''' </summary>
  Private Function TogliSpazi(ByVal tsCampo As Object) As String
    Dim Appoggio As String = Trim(Replace(tsCampo, " ", "", 1))
    Appoggio = Trim(Replace(Appoggio, ".", "", 1))
    Appoggio = Trim(Replace(Appoggio, "-", "", 1))
    Appoggio = Trim(Replace(Appoggio, ":", "", 1))
    Appoggio = Trim(Replace(Appoggio, ";", "", 1))
    Appoggio = Trim(Replace(Appoggio, ",", "", 1))
    TogliSpazi = Appoggio
  End Function

  ''' <summary>
  ''' Returns at most vblLen leading characters and leaves a shorter string unchanged, so
  ''' VBL("ABCDEFGHIJKL", 10) gives "ABCDEFGHIJ".
  ''' </summary>
  Private Function VBL(ByVal vblCampo As String, ByVal vblLen As Integer) As String
    VBL = Left(vblCampo, vblLen)
  End Function

  ''' <summary>
  ''' Resets every element of the shared Dato array to an empty string, index 0 included. Every row
  ''' builder calls it before filling the array.
  ''' </summary>
  Private Sub SvuotaDato()
    Dim Indice As Integer
    ' The loop runs up to UBound, so it covers whatever size Dato was declared with. The BL rows
    ' use indices up to 25.
    For Indice = 0 To UBound(Dato)
      Dato(Indice) = ""
    Next Indice
  End Sub

  ''' <summary>
  ''' Appends one line to abacospesometro2017.txt on the current user's desktop. The writer is
  ''' flushed and closed on every call, so earlier lines are already on disk if the import stops
  ''' later.
  ''' </summary>
  Private Sub CreaLog(ByVal Testo As String)
    Dim Desktop As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
    ' AppendText creates the file when it is missing, so the first anomaly of a run recreates the
    ' file the import deleted at its start.
    Dim objWriter As System.IO.StreamWriter = System.IO.File.AppendText(Desktop & "\abacospesometro2017.txt")
    objWriter.WriteLine(Testo)
    objWriter.Flush()
    objWriter.Close()
  End Sub

  ''' <summary>
  ''' Decides whether a VAT slot counts: the result is True unless the CodiciIVA row for the code
  ''' has Tipo "Escluso". A code with no row, or with a null Tipo, counts, and quotes in the code
  ''' are doubled to keep it inside the SQL literal.
  ''' </summary>
  Private Function CodiceIVADaconsiderare(ByVal CIVA As String) As Boolean
    Dim rs As New ADODB.Recordset
    CodiceIVADaconsiderare = True
    rs.Open("SELECT Tipo From CodiciIVA WHERE CodiceIVA='" & Replace(CIVA, "'", "''") & "'", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
    If Not rs.EOF Then
      If Not IsDBNull(rs.Fields("Tipo").Value) Then
        ' Only the exact text "Escluso" excludes a code. Any other Tipo value leaves the result
        ' True.
        If rs.Fields("Tipo").Value = "Escluso" Then
          CodiceIVADaconsiderare = False
        End If
      End If
    End If
    rs.Close()
    Exit Function
Errore:
    If GestioneERRORE(Err.Number, Err.Description, "CodiceIVADaconsiderare", False) <> "N" Then
      Resume Next
    End If
  End Function


End Module
