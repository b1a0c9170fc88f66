' Fills a fixed set of PDF templates with company, signatory and intermediary data read over ADO,
' and merges them into one file on the desktop. InizializzaStampa must run first. It sets the
' shared connection and template folder in basModulo, opens the main template into PDFDoc and
' creates the hidden list that tracks temporary files. CreaStampa then reads the records for one
' ID and draws each page through the ScriviFoglio methods. Each of those saves a snapshot to the
' TEMP folder through SalvaFile, which records its path in order. SalvaDocumento finally appends
' those snapshots to PDFDoc, saves the result on the desktop and opens it.
Imports ADODB
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports PDFCreatorPilotLib

Public Class clsModelloImpegnoATrasmettere2017

  '**************************** INIZIO SEZIONE DICHIARAZIONE VARIABILI MODULO ****************************
  Dim fnt As Integer
  ''' <summary>
  ''' Folder for the intermediate PDFs written by SalvaFile and read back by SalvaDocumento.
  ''' </summary>
  Dim StrTmp As String = Environment.GetEnvironmentVariable("TEMP")
  ''' <summary>
  ''' Main document. InizializzaStampa opens it on the main template, ScriviFoglio1 writes on it,
  ''' and SalvaDocumento extends it with the other pages and saves it.
  ''' </summary>
  Dim PDFDoc As New PDFCreatorPilotLib.PDFDocument4
  ''' <summary>
  ''' Hidden list used only as an ordered record of temporary file paths. Each item's text is the
  ''' path and its sub-item the zero-padded position, so item 0 is the first snapshot saved.
  ''' </summary>
  Dim lstvLista As ListView
  ''' <summary>
  ''' Returns True only when the main template is present in the template folder; any exception
  ''' during the check leaves the result False.
  ''' </summary>
  Public Function ControlloEsistezaModelli() As Boolean
    Dim NomeEsatto As Boolean = False
    Try
      NomeEsatto = File.Exists(PathModelli + "\IMPTRASMETTERE.pdf")
    Catch Err As Exception
    End Try
    Return NomeEsatto
  End Function

  ''' <summary>
  ''' Must run before each CreaStampa, because CreaStampa releases the shared connection when it
  ''' succeeds and this method also starts a fresh temporary-file list. Nothing here catches errors,
  ''' so a bad connection string fails right at Open.
  ''' </summary>
  Public Sub InizializzaStampa(ByVal PathFileModelli As String, ByVal ConnessioneDTb As String)
    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

    PathModelli = PathFileModelli
    ConnessioneVista = ConnessioneDTb

    Base = New Connection()
    Base.ConnectionString = ConnessioneVista
    Base.Open()

    PDFDoc.SetLicenseData("YOUR_LICENSE_NAME", "YOUR_LICENSE_KEY")
    ' Loads the main template into the shared document; its first two pages later receive the
    ' header data.
    PDFDoc.Open(PathModelli + "\IMPTRASMETTERE.pdf", "")

    lstvLista = New ListView
    lstvLista.View = View.Details
    lstvLista.Visible = False

    ' Both columns have zero width since the list is never shown; only its items are used.
    lstvLista.Columns.Add("NOMEFILE", 0, HorizontalAlignment.Center)
    lstvLista.Columns.Add("ORDINE", 0, HorizontalAlignment.Center)
  End Sub

  ''' <summary>
  ''' Builds the whole printout for one AB_FRONTESPIZIO ID. It returns with no output when the main
  ''' template is missing, the ID is empty or the ID is "0". A non-numeric ID fails in CLng and is
  ''' reported by the Catch below.
  ''' </summary>
  Public Sub CreaStampa(ByVal IDrigo As String)
    Dim ApriWord As Process = New Process
    If Not ControlloEsistezaModelli() Then
      MsgBox("File " + PathModelli + "\IMPTRASMETTERE.pdf", MsgBoxStyle.Critical, "Controllo:")
      Exit Sub
    End If

    If Len(IDrigo) = 0 Then
      Exit Sub
    End If

    If IDrigo = "0" Then Exit Sub
    Dim vDatiStudio(7) As String
    Dim rsDati As New Recordset
    Dim rsSpese As New Recordset
    Dim j As Short
    Dim Periodo As String = ""
    Dim CodiceAzienda As String = ""
    Dim CodiceFiscale As String = ""
    Dim CodiceFiscaleSpezzato(15) As String
    Dim StringaDato As Object
    Dim CFDD As String = ""
    Dim CodiceFiscaleDDSpezzato(15) As String
    Dim PartitaIva As String = ""
    Dim PartitaIVASpezzata(11) As String
    Dim CFINT As String = ""
    Dim CodiceFiscaleINTSpezzato(15) As String
    Dim DataSpese As Object
    Dim Dato(60) As String
    Dim DatoFoglio15(16) As String
    Dim NumeroModello As String
    Dim NumeroModelloSpezzato(7) As String
    Dim AppSpese As Double
    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
    Try
      ' Reopens the shared connection from InizializzaStampa. If a previous run already released
      ' it, Base is Nothing, the call throws, and the Catch only shows the message.
      Base.Close()
      Base.Open()
      ' First query: only the company code and year of the selected row are taken here, to look up
      ' the company and fill the header.
      rsSpese.Open("SELECT * FROM AB_FRONTESPIZIO WHERE ID=" & CLng(IDrigo) & "", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
      If Not rsSpese.EOF Then
        CodiceAzienda = rsSpese.Fields("codiceana").Value
        If Not IsDBNull(rsSpese.Fields("ANNO").Value) Then
          Periodo = rsSpese.Fields("ANNO").Value
        End If
      End If

      ' Quotes in the company code are doubled so the code can sit inside the SQL string literal.
      rsDati.Open("SELECT * FROM AB_AZIENDE WHERE CODICEANA='" & Replace(CodiceAzienda, "'", "''") & "'", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
      If Not rsDati.EOF Then
        ' vDatiStudio carries the header for ScriviFoglio1: 0 intermediary name, 1 intermediary
        ' tax code, 2 fixed title, 3 year, 4 taxpayer name, 5 tax code, 6 commitment date, 7
        ' intermediary CAF number.
        For j = 0 To 7
          vDatiStudio(j) = ""
        Next
        If Not IsDBNull(rsDati.Fields("INTERMEDIARIORS").Value) Then
          vDatiStudio(0) = rsDati.Fields("INTERMEDIARIORS").Value
        End If
        If Not IsDBNull(rsDati.Fields("INTERMEDIARIOCF").Value) Then
          vDatiStudio(1) = rsDati.Fields("INTERMEDIARIOCF").Value
        End If
        vDatiStudio(2) = "Modello di Comunicazione Polivalente"
        vDatiStudio(3) = Periodo
        ' When Persona is false the company name is used. Otherwise the name is the surname, a
        ' space, then the first name, so a person with no surname gets a leading space.
        If Not rsDati.Fields("Persona").Value Then
          If Not IsDBNull(rsDati.Fields("RS").Value) Then
            vDatiStudio(4) = rsDati.Fields("RS").Value
          End If
        Else
          If Not IsDBNull(rsDati.Fields("COGNOME").Value) Then
            vDatiStudio(4) = rsDati.Fields("COGNOME").Value
          End If
          If Not IsDBNull(rsDati.Fields("Nome").Value) Then
            vDatiStudio(4) = vDatiStudio(4) & " " & rsDati.Fields("Nome").Value
          End If
        End If
        If Not IsDBNull(rsDati.Fields("CF").Value) Then
          vDatiStudio(5) = rsDati.Fields("CF").Value
        End If
        ' The commitment date is read from the first recordset, which is still open at this point.
        If Not IsDBNull(rsSpese.Fields("DATAIMPEGNO").Value) Then
          vDatiStudio(6) = rsSpese.Fields("DATAIMPEGNO").Value
        End If
        If Not IsDBNull(rsDati.Fields("INTERMEDIARIONCAF").Value) Then vDatiStudio(7) = rsDati.Fields("INTERMEDIARIONCAF").Value
      Else
        ' The header is still drawn after this message, with all eight slots left unset.
        MsgBox("Anagrafica non trovata", MsgBoxStyle.Information, "Controllo:")
      End If
      rsDati.Close()
      rsSpese.Close()
      ' Draws the header on PDFDoc and stores its snapshot as list item 0. SalvaDocumento later
      ' skips that item, because PDFDoc already holds those pages.
      ScriviFoglio1(vDatiStudio)
      rsDati = New ADODB.Recordset()
      ' Second query joins the company and the header row, so one record supplies every field of
      ' page 2.
      rsDati.Open("SELECT AB_AZIENDE.*, AB_FRONTESPIZIO.* FROM AB_AZIENDE INNER JOIN AB_FRONTESPIZIO ON AB_AZIENDE.CodiceAna = AB_FRONTESPIZIO.CodiceAna WHERE AB_FRONTESPIZIO.ID=" & CLng(IDrigo) & "", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

      If Not rsDati.EOF Then
        ' No null check here: a null CF cannot become a String, so control goes to the outer Catch
        ' and the print is abandoned.
        CodiceFiscale = rsDati.Fields("CF").Value
        If Len(CodiceFiscale) > 0 Then
          ' Splits the code one character per slot for the per-character boxes. Character j goes
          ' to index j-1, so a 16-character code fills slots 0 to 15.
          For j = 1 To CodiceFiscale.Length
            CodiceFiscaleSpezzato(j - 1) = Mid(CodiceFiscale, (j), 1)
          Next
        End If

        Dato(0) = ""

        'Anno
        Dato(1) = rsDati.Fields("ANNO").Value

        'Mese
        Dato(2) = rsDati.Fields("MESE").Value

        'TipoInvio
        Select Case rsDati.Fields("TIPOINVIO").Value
          ' Each sending type ticks one of the boxes Dato(3) to Dato(5), and types 1 and 2 also
          ' carry the protocol numbers in Dato(6) and Dato(7). Any other value leaves all five
          ' slots unset.
          Case "0"
            Dato(3) = "X"
            Dato(4) = ""
            Dato(5) = ""
            Dato(6) = ""
            Dato(7) = ""
          Case "1"
            Dato(3) = ""
            Dato(4) = "X"
            Dato(5) = ""
            Dato(6) = rsDati.Fields("PROTOCOLLO_SOST_ANN").Value
            Dato(7) = rsDati.Fields("PROTOCOLLO").Value
          Case "2"
            Dato(3) = ""
            Dato(4) = ""
            Dato(5) = "X"
            Dato(6) = rsDati.Fields("PROTOCOLLO_SOST_ANN").Value
            Dato(7) = rsDati.Fields("PROTOCOLLO").Value
        End Select

        'TipoDati
        Select Case rsDati.Fields("TIPO_DATI").Value
          ' A and BL tick the first data-type box; any other value ticks the second.
          Case "A", "BL"
            Dato(8) = "X"
            Dato(9) = ""
          Case Else
            Dato(8) = ""
            Dato(9) = "X"
        End Select

        'Tipo Comunicazione Mista
        Dato(10) = ""
        Dato(11) = ""
        Dato(12) = ""
        Dato(13) = ""
        Dato(14) = ""
        Dato(15) = ""
        Dato(16) = ""
        Dato(17) = ""
        Dato(18) = ""
        Dato(19) = ""
        Dato(20) = ""

        ' Each true flag ticks its own box, Dato(10) to Dato(20). The slots were cleared just
        ' above, so false flags print nothing.
        If rsDati.Fields("FA").Value = True Then
          Dato(10) = "X"
        End If
        If rsDati.Fields("SA").Value = True Then
          Dato(11) = "X"
        End If
        If rsDati.Fields("BL").Value = True Then
          Dato(12) = "X"
        End If
        If rsDati.Fields("FE").Value = True Then
          Dato(13) = "X"
        End If
        If rsDati.Fields("FR").Value = True Then
          Dato(14) = "X"
        End If
        If rsDati.Fields("NE").Value = True Then
          Dato(15) = "X"
        End If
        If rsDati.Fields("NR").Value = True Then
          Dato(16) = "X"
        End If
        If rsDati.Fields("DF").Value = True Then
          Dato(17) = "X"
        End If
        If rsDati.Fields("FN").Value = True Then
          Dato(18) = "X"
        End If
        If rsDati.Fields("TU").Value = True Then
          Dato(19) = "X"
        End If
        If rsDati.Fields("SE").Value = True Then
          Dato(20) = "X"
        End If

        'Relazioni Aternative Semplificate
        Dato(21) = ""

        'Partita IVA
        PartitaIva = rsDati.Fields("PartitaIVA").Value
        ' Same split as the tax code, feeding the eleven VAT-number boxes drawn by ScriviFoglio2.
        If Len(PartitaIva) > 0 Then
          For j = 1 To PartitaIva.Length
            PartitaIVASpezzata(j - 1) = Mid(PartitaIva, (j), 1)
          Next
        End If

        'Soggetto a studi di settore
        Dato(22) = ""

        'Attivita (Codice Attivita Economica)
        If Not IsDBNull(rsDati.Fields("CODATTIVITA").Value) Then
          Dato(23) = rsDati.Fields("CODATTIVITA").Value
        End If

        'Indirizzo E-mail
        If Not IsDBNull(rsDati.Fields("EMAIL").Value) Then
          Dato(24) = rsDati.Fields("EMAIL").Value
        End If

        'Telefono
        If Not IsDBNull(rsDati.Fields("TELEFONO").Value) Then
          Dato(25) = rsDati.Fields("TELEFONO").Value
        End If

        'Fax
        If Not IsDBNull(rsDati.Fields("FAX").Value) Then
          Dato(26) = rsDati.Fields("FAX").Value
        End If

        'Cognome
        If Not IsDBNull(rsDati.Fields("COGNOME").Value) Then
          Dato(27) = rsDati.Fields("COGNOME").Value
        End If

        'Nome
        If Not IsDBNull(rsDati.Fields("NOME").Value) Then
          Dato(28) = rsDati.Fields("NOME").Value
        End If

        'Sesso
        Select Case rsDati.Fields("SESSO").Value
          ' M ticks Dato(29) and F ticks Dato(30); any other value leaves both unset.
          Case "M"
            Dato(29) = "X"
            Dato(30) = ""
          Case "F"
            Dato(29) = ""
            Dato(30) = "X"
        End Select

        'Data Di Nascita
        Try
          ' All three parts convert the same value, so a null or unparsable date fails on the
          ' first conversion and leaves day, month and year all empty.
          Dato(31) = CDate(rsDati.Fields("DATANASCITA").Value).Day
          Dato(32) = CDate(rsDati.Fields("DATANASCITA").Value).Month
          Dato(33) = CDate(rsDati.Fields("DATANASCITA").Value).Year
        Catch ex As Exception
        End Try

        'Comune Di Nascita
        Dato(34) = rsDati.Fields("COMUNENASCITA").Value & ""

        'Provincia Di Nascita
        Dato(35) = rsDati.Fields("PROVINCIANASCITA").Value & ""

        'R_S
        Dato(36) = rsDati.Fields("RS").Value & ""

        ' The signatory tax code is optional. When it is null CFDD stays empty and no character
        ' slots are filled.
        If Not IsDBNull(rsDati.Fields("DDCodiceFiscale").Value) Then
          CFDD = rsDati.Fields("DDCodiceFiscale").Value
        End If
        If Len(CFDD) > 0 Then
          For j = 1 To CFDD.Length
            CodiceFiscaleDDSpezzato(j - 1) = Mid(CFDD, (j), 1)
          Next
        End If

        'Divisione In Categorie
        Dato(37) = ""

        'Dichiarante:CodCarica
        Dato(38) = rsDati.Fields("DDCodiceCarica").Value

        'DataDeliberaInizio
        If Len(rsDati.Fields("DDDataInizio").Value) > 0 Then
          ' Date parts are skipped when the column is empty, and left unset when it does not
          ' parse, matching the birth-date handling above.
          Try
            Dato(39) = CDate(rsDati.Fields("DDDataInizio").Value).Day
            Dato(40) = CDate(rsDati.Fields("DDDataInizio").Value).Month
            Dato(41) = CDate(rsDati.Fields("DDDataInizio").Value).Year
          Catch ex As Exception
          End Try
        End If

        'DataDeliberaFine:day:month:year
        If Len(rsDati.Fields("DDDataFine").Value) > 0 Then
          Try
            Dato(42) = CDate(rsDati.Fields("DDDataFine").Value).Day
            Dato(43) = CDate(rsDati.Fields("DDDataFine").Value).Month
            Dato(44) = CDate(rsDati.Fields("DDDataFine").Value).Year
          Catch ex As Exception
          End Try
        End If

        'Cognome
        Dato(45) = rsDati.Fields("DDCOGNOME").Value

        'Nome
        Dato(46) = rsDati.Fields("DDNOME").Value

        'Sesso
        Select Case rsDati.Fields("DDSesso").Value
          Case "M"
            Dato(47) = "X"
            Dato(48) = ""
          Case "F"
            Dato(47) = ""
            Dato(48) = "X"
        End Select

        'Data di Nascita
        If Len(rsDati.Fields("DDDATANASCITA").Value) > 0 Then
          Try
            Dato(49) = CDate(rsDati.Fields("DDDATANASCITA").Value).Day
            Dato(50) = CDate(rsDati.Fields("DDDATANASCITA").Value).Month
            Dato(51) = CDate(rsDati.Fields("DDDATANASCITA").Value).Year
          Catch ex As Exception
          End Try
        End If

        'Comune
        Dato(52) = rsDati.Fields("DDCOMUNENASCITA").Value & ""

        'Provincia
        Dato(53) = rsDati.Fields("DDPROVINCIANASCITA").Value & ""

        'R_S
        Dato(54) = rsDati.Fields("DDRS").Value & ""

        'Socio Di Minoranza
        Dato(55) = ""

        'Intermediario
        If Not IsDBNull(rsDati.Fields("INTERMEDIARIOCF").Value) Then
          CFINT = rsDati.Fields("INTERMEDIARIOCF").Value
        End If
        If Len(CFINT) > 0 Then
          For j = 1 To CFINT.Length
            CodiceFiscaleINTSpezzato(j - 1) = Mid(CFINT, (j), 1)
          Next
        End If
        'tipo impegno
        Dato(56) = rsDati.Fields("TIPO_IMPEGNO").Value
        ' Dato(56) to Dato(60) fill the commitment section: the type, the CAF number, then the
        ' commitment date split into day, month and year.
        Dato(57) = rsDati.Fields("INTERMEDIARIONCAF").Value
        Try
          Dato(58) = CDate(rsDati.Fields("DATAIMPEGNO").Value).Day
          Dato(59) = CDate(rsDati.Fields("DATAIMPEGNO").Value).Month
          Dato(60) = CDate(rsDati.Fields("DATAIMPEGNO").Value).Year
        Catch ex As Exception
        End Try
      End If
      rsDati.Close()
      rsDati = Nothing
      ' Page 2 is drawn on its own template and saved as the next list item, after the header
      ' snapshot.
      ScriviFoglio2(Dato, CodiceFiscaleSpezzato, PartitaIVASpezzata, CodiceFiscaleDDSpezzato, CodiceFiscaleINTSpezzato)


      rsDati = New Recordset
      ' One page 15 is produced per matching row, and each is saved as its own snapshot in row
      ' order.
      rsDati.Open("SELECT * FROM AB_FRONTESPIZIO WHERE ID=" & CLng(IDrigo) & "", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
      Do Until rsDati.EOF
        ' The model number is always 1 padded to eight digits, "00000001", split into eight boxes
        ' at indices 0 to 7.
        NumeroModello = Format(1, "00000000")
        If Len(NumeroModello) > 0 Then
          For j = 1 To NumeroModelloSpezzato.Length
            NumeroModelloSpezzato(j - 1) = Mid(NumeroModello, (j), 1)
          Next
        End If
        ' Slots 2 to 16 hold the fifteen amount fields of page 15; slots 0 and 1 are never filled.
        ' As with CF, a null in any of these columns ends the run through the Catch.
        DatoFoglio15(2) = rsDati.Fields("FA001").Value
        DatoFoglio15(3) = rsDati.Fields("SA002").Value
        DatoFoglio15(4) = rsDati.Fields("BL003_1").Value
        DatoFoglio15(5) = rsDati.Fields("BL003_2").Value
        DatoFoglio15(6) = rsDati.Fields("BL003_3").Value
        DatoFoglio15(7) = rsDati.Fields("FE004_1").Value
        DatoFoglio15(8) = rsDati.Fields("FE004_2").Value
        DatoFoglio15(9) = rsDati.Fields("FR005_1").Value
        DatoFoglio15(10) = rsDati.Fields("FR005_2").Value
        DatoFoglio15(11) = rsDati.Fields("NE006").Value
        DatoFoglio15(12) = rsDati.Fields("NR007").Value
        DatoFoglio15(13) = rsDati.Fields("DF008").Value
        DatoFoglio15(14) = rsDati.Fields("FN009").Value
        DatoFoglio15(15) = rsDati.Fields("SE010").Value
        DatoFoglio15(16) = rsDati.Fields("TU011").Value
        ScriviFoglio15(DatoFoglio15, CodiceFiscale, NumeroModelloSpezzato)
        rsDati.MoveNext()
      Loop
      rsDati.Close()
      ' Merges the snapshots into PDFDoc and writes the final file to the desktop.
      SalvaDocumento("impegnoatrasmettere.pdf")

      ' After this, Base is Nothing, and only a new InizializzaStampa makes CreaStampa usable
      ' again.
      Base.Close()
      Base = Nothing
    Catch ex As Exception
      MsgBox("Errore " + ex.Message)
      If Base IsNot Nothing Then
        ' Closes only a connection that is still open, so a failure that happened before the
        ' connection opened does not raise a second error here.
        If Base.State <> ObjectStateEnum.adStateClosed Then Base.Close()
        Base = Nothing
      End If
    End Try
  End Sub

  Private Sub ScriviFoglio1(ByVal Dato() As String)
    ' The same eight header values are drawn at identical positions on pages 0 and 1.
    PDFDoc.CurrentPage = 0
    PDFDoc.ShowTextAt(60, 174, Dato(0))
    PDFDoc.ShowTextAt(60, 213, Dato(1))
    PDFDoc.ShowTextAt(160, 265, Dato(2))
    PDFDoc.ShowTextAt(410, 265, Dato(3))
    PDFDoc.ShowTextAt(60, 350, Dato(4))
    PDFDoc.ShowTextAt(60, 380, Dato(5))
    PDFDoc.ShowTextAt(75, 540, Dato(6))
    PDFDoc.ShowTextAt(384, 213, Dato(7))

    PDFDoc.CurrentPage = 1
    PDFDoc.ShowTextAt(60, 174, Dato(0))
    PDFDoc.ShowTextAt(60, 213, Dato(1))
    PDFDoc.ShowTextAt(160, 265, Dato(2))
    PDFDoc.ShowTextAt(410, 265, Dato(3))
    PDFDoc.ShowTextAt(60, 350, Dato(4))
    PDFDoc.ShowTextAt(60, 380, Dato(5))
    PDFDoc.ShowTextAt(75, 540, Dato(6))
    PDFDoc.ShowTextAt(384, 213, Dato(7))

    ' Saves a snapshot of PDFDoc, which becomes list item 0 since this is the first SalvaFile call
    ' after InizializzaStampa.
    SalvaFile(PDFDoc)

  End Sub

  ''' <summary>
  ''' Picks a free desktop file name, appends the page snapshots, saves and opens the result.
  ''' </summary>
  Private Sub SalvaDocumento(ByVal NomeFileFinale As String)
    Dim ApriWord As Process = New Process
    Dim i As Integer
    Dim FileScrivania As String
    FileScrivania = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
    Dim NomeFilemod, Percorso As String
    Dim SalvaFileCon As String
    SalvaFileCon = FileScrivania & "\" & NomeFileFinale
    Dim strNomeFileOriginale As String = SalvaFileCon
    ' While the name is taken, a numbered copy name is tried instead. For example, if
    ' impegnoatrasmettere.pdf exists, it tries "impegnoatrasmettere- Copia(0).pdf", then "(1)",
    ' and so on until a name is free.
    While File.Exists(SalvaFileCon)
      NomeFilemod = Path.GetFileName(strNomeFileOriginale)
      NomeFilemod = Replace(NomeFilemod, ".pdf", "")
      Percorso = Path.GetDirectoryName(strNomeFileOriginale) & "\"
      SalvaFileCon = Percorso & NomeFilemod & "- Copia" & "(" & i & ")" & ".pdf"
      i = i + 1
    End While
    Try
      If lstvLista.Items.Count > 0 Then
        ' Starts at 1 because item 0 is the snapshot of PDFDoc itself. The rest are appended in
        ' save order: page 2, then each page 15. Append errors are swallowed, so a failing
        ' snapshot just leaves its page out.
        For i = 1 To lstvLista.Items.Count - 1
          PDFDoc.Append(lstvLista.Items(i).Text, "")
          System.Threading.Thread.Sleep(1000)
        Next i
      End If
    Catch ex As Exception
    End Try
    Try
      ' Saved before the optional append, so the desktop file exists even when the extra TEMP file
      ' is absent.
      PDFDoc.SaveToFile(SalvaFileCon, False)
      Dim FileP1 As String
      FileP1 = "Impegnoatrasmettere.pdf"
      FileP1 = StrTmp + "\" & FileP1
      ' If a file with this name is present in TEMP, it is appended last and the desktop file is
      ' overwritten with the longer document.
      If File.Exists(FileP1) Then
        PDFDoc.Append(FileP1, "")
        System.Threading.Thread.Sleep(1000)
        Try
          PDFDoc.SaveToFile(SalvaFileCon, False)
        Catch ex As Exception
          MsgBox(ex.Message, vbInformation, "SalvaDocumento con Imp")
        End Try
      End If

      Try
        ' Shell execution opens the saved PDF with whatever program is associated with .pdf files.
        ApriWord.StartInfo.FileName = SalvaFileCon
        ApriWord.StartInfo.Arguments = ""
        ApriWord.StartInfo.UseShellExecute = True
        ApriWord.Start()
      Catch ex As Exception
        MsgBox(ex.Message, vbInformation, "SalvaDocumento")
      End Try

    Catch ex As Exception
      MsgBox(ex.Message, vbInformation, "StampaDefinitivamente")
    End Try

  End Sub

  ''' <summary>
  ''' Draws page 2 from template 2.pdf. Split codes go one character per box, 14 units apart. The
  ''' top tax code runs from x=337 to 337+15×14=547, and the tax code on row 385 runs from 286 to
  ''' 496.
  ''' </summary>
  Private Sub ScriviFoglio2(ByVal Dato() As String, ByVal CodiceFiscaleSpezzato() As String, ByVal PartitaIVASpezzata() As String, ByVal CodiceFiscaleDD() As String, ByVal CodiceFiscaleInt() As String)
    Dim DocPdf As New PDFCreatorPilotLib.PDFDocument4
    Dim Appoggio As ListViewItem = New ListViewItem
    Dim NomStatmp As String = ""
    Dim i As Integer
    DocPdf.SetLicenseData("YOUR_LICENSE_NAME", "YOUR_LICENSE_KEY")
    DocPdf.Open(PathModelli + "\2.pdf", "")
    Dim x As Integer = 337
    DocPdf.ShowTextAt(x, 58, CodiceFiscaleSpezzato(0))
    For i = 1 To 15
      x = x + 14
      DocPdf.ShowTextAt(x, 58, CodiceFiscaleSpezzato(i))
    Next
    DocPdf.ShowTextAt(348, 132, Dato(1))
    DocPdf.ShowTextAt(506, 132, Dato(2))

    DocPdf.ShowTextAt(150, 155, Dato(3))
    DocPdf.ShowTextAt(205, 155, Dato(4))
    DocPdf.ShowTextAt(262, 155, Dato(5))
    DocPdf.ShowTextAt(348, 155, Dato(6))
    DocPdf.ShowTextAt(490, 155, Dato(7))

    DocPdf.ShowTextAt(220, 179, Dato(8))
    DocPdf.ShowTextAt(490, 179, Dato(9))

    DocPdf.ShowTextAt(220, 227, Dato(10))
    DocPdf.ShowTextAt(355, 227, Dato(11))
    DocPdf.ShowTextAt(490, 227, Dato(12))

    DocPdf.ShowTextAt(220, 275, Dato(13))
    DocPdf.ShowTextAt(355, 275, Dato(14))
    DocPdf.ShowTextAt(490, 275, Dato(15))

    DocPdf.ShowTextAt(220, 299, Dato(16))
    DocPdf.ShowTextAt(355, 299, Dato(17))
    DocPdf.ShowTextAt(490, 299, Dato(18))

    DocPdf.ShowTextAt(220, 334, Dato(19))
    DocPdf.ShowTextAt(490, 334, Dato(20))

    x = 120
    DocPdf.ShowTextAt(x, 385, PartitaIVASpezzata(0))
    ' VAT digits use indices 0 to 10, placed from x=120 to 120+10×14=260.
    For i = 1 To 10
      x = x + 14
      DocPdf.ShowTextAt(x, 385, PartitaIVASpezzata(i))
    Next
    x = 286
    DocPdf.ShowTextAt(x, 385, CodiceFiscaleSpezzato(0))
    For i = 1 To 15
      x = x + 14
      DocPdf.ShowTextAt(x, 385, CodiceFiscaleSpezzato(i))
    Next
    DocPdf.ShowTextAt(520, 385, Dato(23))

    DocPdf.ShowTextAt(118, 406, Dato(24))
    DocPdf.ShowTextAt(284, 406, Dato(25))
    DocPdf.ShowTextAt(428, 406, Dato(26))
    DocPdf.ShowTextAt(118, 442, Dato(27))
    DocPdf.ShowTextAt(298, 442, Dato(28))
    DocPdf.ShowTextAt(521, 447, Dato(29))
    DocPdf.ShowTextAt(551, 447, Dato(30))
    DocPdf.ShowTextAt(119, 470, Dato(31))
    DocPdf.ShowTextAt(149, 470, Dato(32))
    DocPdf.ShowTextAt(179, 470, Dato(33))
    DocPdf.ShowTextAt(239, 470, Dato(34))
    DocPdf.ShowTextAt(520, 470, Dato(35))
    DocPdf.ShowTextAt(119, 503, Dato(36))

    x = 120
    DocPdf.ShowTextAt(x, 564, CodiceFiscaleDD(0))
    For i = 1 To 15
      x = x + 14
      DocPdf.ShowTextAt(x, 564, CodiceFiscaleDD(i))
    Next
    DocPdf.ShowTextAt(531, 564, Dato(38))
    DocPdf.ShowTextAt(235, 600, Dato(39))
    DocPdf.ShowTextAt(268, 600, Dato(40))
    DocPdf.ShowTextAt(292, 600, Dato(41))
    DocPdf.ShowTextAt(452, 600, Dato(42))
    DocPdf.ShowTextAt(482, 600, Dato(43))
    DocPdf.ShowTextAt(508, 600, Dato(44))
    DocPdf.ShowTextAt(118, 634, Dato(45))
    DocPdf.ShowTextAt(296, 634, Dato(46))
    DocPdf.ShowTextAt(521, 638, Dato(47))
    DocPdf.ShowTextAt(550, 638, Dato(48))
    DocPdf.ShowTextAt(122, 660, Dato(49))
    DocPdf.ShowTextAt(148, 660, Dato(50))
    DocPdf.ShowTextAt(174, 660, Dato(51))
    DocPdf.ShowTextAt(240, 660, Dato(52))
    DocPdf.ShowTextAt(519, 660, Dato(53))
    DocPdf.ShowTextAt(118, 695, Dato(54))
    x = 120
    ' The intermediary tax code uses the same spacing as the signatory code above, from x=120 to
    ' 330.
    DocPdf.ShowTextAt(x, 742, CodiceFiscaleInt(0))
    For i = 1 To 15
      x = x + 14
      DocPdf.ShowTextAt(x, 742, CodiceFiscaleInt(i))
    Next
    DocPdf.ShowTextAt(400, 742, Dato(56))
    DocPdf.ShowTextAt(474, 742, Dato(57))
    DocPdf.ShowTextAt(196, 769, Dato(58))
    DocPdf.ShowTextAt(219, 769, Dato(59))
    DocPdf.ShowTextAt(251, 769, Dato(60))

    SalvaFile(DocPdf)
  End Sub

  ''' <summary>
  ''' Draws one page 15 from 15.pdf. The full tax code goes at the top as one string, the model
  ''' number in eight boxes from x=452 to 550, and the amounts from Dato(2) to Dato(16).
  ''' </summary>
  Private Sub ScriviFoglio15(ByVal Dato() As String, ByVal CodiceFiscale As String, ByVal NMod() As String)
    Dim DocPdf As New PDFCreatorPilotLib.PDFDocument4
    Dim Appoggio As ListViewItem = New ListViewItem
    Dim NomStatmp As String = ""
    Dim i As Integer

    DocPdf.SetLicenseData("YOUR_LICENSE_NAME", "YOUR_LICENSE_KEY")
    DocPdf.Open(PathModelli + "\15.pdf", "")
    DocPdf.ShowTextAt(108, 32, CodiceFiscale)
    Dim x As Integer = 452
    DocPdf.ShowTextAt(x, 32, NMod(0))
    For i = 1 To 7
      x = x + 14
      DocPdf.ShowTextAt(x, 32, NMod(i))
    Next
    DocPdf.ShowTextAt(156, 82, Dato(2))
    DocPdf.ShowTextAt(156, 132, Dato(3))
    DocPdf.ShowTextAt(156, 180, Dato(4))
    DocPdf.ShowTextAt(306, 180, Dato(5))
    DocPdf.ShowTextAt(456, 180, Dato(6))
    DocPdf.ShowTextAt(156, 228, Dato(7))
    DocPdf.ShowTextAt(306, 228, Dato(8))
    DocPdf.ShowTextAt(156, 278, Dato(9))
    DocPdf.ShowTextAt(306, 278, Dato(10))
    DocPdf.ShowTextAt(156, 324, Dato(11))
    DocPdf.ShowTextAt(156, 370, Dato(12))
    DocPdf.ShowTextAt(156, 420, Dato(13))
    DocPdf.ShowTextAt(156, 468, Dato(14))
    DocPdf.ShowTextAt(156, 518, Dato(15))
    DocPdf.ShowTextAt(156, 564, Dato(16))

    SalvaFile(DocPdf)
  End Sub

  ''' <summary>
  ''' Saves a document to TEMP under a name built from the current time and records the path as the
  ''' next list item. Its order sub-item is the item count before adding, for example "002" for the
  ''' third file.
  ''' </summary>
  Private Sub SalvaFile(ByVal FileP As PDFCreatorPilotLib.PDFDocument4)
    Dim StringaDato, NomeFileP As String
    Dim Appoggio As ListViewItem = New ListViewItem
    Dim SottoItem As ListViewItem.ListViewSubItem = New ListViewItem.ListViewSubItem
    Try
      Appoggio = New ListViewItem
      ' The date-time text loses its separators and spaces, so the name depends on the clock down
      ' to the second and on the culture's date format.
      StringaDato = Now
      StringaDato = Replace(StringaDato, "/", "")
      StringaDato = Replace(StringaDato, "\", "")
      StringaDato = Replace(StringaDato, ":", "")
      StringaDato = Replace(StringaDato, ".", "")
      StringaDato = Replace(StringaDato, ".", "")
      StringaDato = Replace(StringaDato, " ", "")
      StringaDato = Trim(StringaDato) & "PDFOV3" & ".pdf"
      NomeFileP = StrTmp + "\" & StringaDato
      ' An older file with the same name is deleted first. If deletion fails, the error is only
      ' reported and the save is still attempted.
      If File.Exists(NomeFileP) Then
        Try
          Kill(NomeFileP)
        Catch ex As Exception
          MsgBox(ex.Message, vbInformation, "SalvaFile")
        End Try
      End If

      FileP.SaveToFile(NomeFileP, False)

      Appoggio.Text = NomeFileP
      SottoItem.Text = Format(lstvLista.Items.Count, "000")
      Appoggio.SubItems.Add(SottoItem)
      lstvLista.Items.Add(Appoggio)

      While Not File.Exists(NomeFileP)
      End While

      ' The one-second pause makes the next call build its name at a later second, so consecutive
      ' snapshots do not share a name when the time text includes seconds.
      System.Threading.Thread.Sleep(1000)

    Catch ex As Exception
      MsgBox(ex.Message, vbInformation, "SalvaFile")
    End Try
  End Sub


End Class
