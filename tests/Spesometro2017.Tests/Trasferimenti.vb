' Data in and out of a filing: CSV import, imports from the accounting programs, telematic file, list print, export.
Public Class Trasferimenti
    Private Shared ReadOnly Property Moduli As Spesometro2017.My.MyProject.MyForms
        Get
            Return Spesometro2017.My.MyProject.Forms
        End Get
    End Property

    ' A user types the path in the open/save dialog's file name box and presses its button.
    Private Shared Sub ScegliFile(ByVal File As String)
        Quando(Of Form)(Sub(f)
                            Dim Tutti As Func(Of Control, IEnumerable(Of Control)) = Nothing
                            Tutti = Function(c) c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Tutti(x)))
                            Tutti(f).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = File
                            CType(f.AcceptButton, Button).PerformClick()
                        End Sub, Function(f) f.GetType().Name = "DialogForm")
    End Sub

    ' A company saved as frmGestioneModello saves it, then a new filing of the given data type opened from it.
    ' Sql (with @p0 for the company code) adds stored data first.
    Private Shared Function ApriModello(ByVal TipoDati As String, Optional ByVal Sql As String = "") As frmModello
        NuovaBase()
        NuovaAzienda()
        If Sql <> "" Then Esegui(Sql, CodAnaAzienda)
        Return Apri(TipoDati)
    End Function

    ' A wrong column count is refused; a right file becomes FE rows with the section's totals.
    ' A date of 2016 as the grids show it.
    Private Shared Function Il(ByVal Mese As Integer, ByVal Giorno As Integer) As String
        Return FormatDateTime(New Date(2016, Mese, Giorno), DateFormat.ShortDate)
    End Function

    ' Each row of a section grid as its non-empty cells (after the first) joined by spaces.
    Private Shared Function Righe(ByVal g As Janus.Windows.GridEX.GridEX) As String()
        Return g.GetDataRows().Select(Function(r) String.Join(" ", Enumerable.Range(1, g.RootTable.Columns.Count - 1).Select(Function(k) CStr(r.Cells(k).Value)).Where(Function(v) v <> ""))).ToArray()
    End Function

    <Fact>
    Public Sub ImportaCSV()
        Dim m = ApriModello("D")
        Dim Csv = Path.Combine(Path.GetTempPath(), "fe.csv")
        For Each Dati As String In {"1;2;3;4;5;6;7;8;9;10", "01234567897;;;;;;01/02/2017;03/02/2017;12;1000;220"}
            File.WriteAllLines(Csv, {"intestazione;" & Dati.Substring(Dati.IndexOf(";") + 1), Dati})
            Quando(Of frmImportaCSV)(Sub(c)
                                         c.optModelloFE.Checked = True
                                         ScegliFile(Csv)
                                         Rispondi(DialogResult.No)
                                         c.cmdImporta.PerformClick()
                                         c.Close()
                                     End Sub)
            Comando(m, "Importa Elenchi da File CSV")
        Next
        Assert.StartsWith("Nel file sono presenti 10 colonne invece che le 11", Messaggi(0))
        Assert.Equal(1, m.rptcFE.RowCount)
        Comando(m, "cmdSalva", DialogResult.No)
        Assert.Equal("01234567897|12|1000|220", Valore("SELECT PARTITA_IVA||'|'||N_DOC||'|'||IMPORTO||'|'||IMPOSTA FROM FE"))
        Assert.Equal("1", m.lblFE004_1.Text)
        Chiudi()
    End Sub
    ' From frmInputAzienda's cmdCSV: a sample file for every section, with as many titles and values as its option states.
    <Fact>
    Public Sub FileDiEsempio()
        Dim Ripristina = Imposta(Aggiornamento)
        Try
            NuovaBase()
            Dim a = Moduli.frmInputAzienda
            a.Show()
            Attendi()
            Dim Cartella = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
            Directory.CreateDirectory(Cartella)
            Dim Attesi As New Dictionary(Of String, Integer)
            Quando(Of frmImportaCSV)(
                   Sub(c)
                       Assert.False(c.cmdImporta.Visible)
                       For Each o In {c.optModelloFA, c.optModelloSA, c.optModelloBL, c.optModelloFE, c.optModelloNE, c.optModelloDF, c.optModelloFR, c.optModelloNR, c.optModelloFN, c.optModelloTU, c.optModelloSE}
                           o.Checked = True
                           Dim Nome = Path.Combine(Cartella, o.Name & ".csv")
                           Attesi(Nome) = CInt(Text.RegularExpressions.Regex.Match(o.Text, "N\. Campi = \(?(\d+)").Groups(1).Value)
                           ScegliFile(Nome)
                           Rispondi(DialogResult.OK)
                           c.cmdGeneraFileEsempio.PerformClick()
                       Next
                       c.Close()
                   End Sub)
            a.cmdCSV.PerformClick()
            Assert.Equal(11, Attesi.Count)
            For Each e In Attesi
                Dim Linee = File.ReadAllLines(e.Key)
                Assert.Equal({e.Value, e.Value}, Linee.Select(Function(r) r.Split(";"c).Length))
            Next
        Finally
            Ripristina()
            Chiudi()
        End Try
    End Sub

    ' A stored filing's FE section printed (preview pages) and exported to the file chosen in the save dialog.
    <Fact>
    Public Sub StampaEdEsporta()
        Dim m = ApriModello("D", "INSERT INTO AB_FRONTESPIZIO (ID, CodiceAna, TIPOINVIO, TIPO_DATI) VALUES (7, @p0, '0', 'D'); " &
                            "INSERT INTO FE (ID, CodiceAna, PROGRESSIVO, PARTITA_IVA, N_DOC, IMPORTO, IMPOSTA) VALUES (7, @p0, 1, '01234567897', 'F12', 1000, 220), (7, @p0, 2, '00000010215', 'F13', 500, 110)")
        Assert.Equal(2, m.rptcFE.RowCount)
        Scheda(m, 4)
        Comando(m, "cmdStampaLista")
        Attendi()
        Dim Doc = CType(Application.OpenForms.OfType(Of frmPrintPreview).Single().Controls.OfType(Of PrintPreviewControl).Single().Document, Janus.Windows.GridEX.GridEXPrintDocument)
        Assert.Same(m.rptcFE, Doc.GridEX)
        Assert.Equal(m.tabModello.TabPages(4).Text, Doc.PageHeaderCenter)
        Dim Anteprima As New Drawing.Printing.PreviewPrintController
        Doc.PrintController = Anteprima
        Doc.Print()
        Assert.Equal(1, Anteprima.GetPreviewPageInfo().Length)
        Dim Xml = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".xml")
        ScegliFile(Xml)
        Comando(m, "cmdExportCSV", DialogResult.OK)
        Dim Testo = File.ReadAllText(Xml)
        Assert.Contains("QuadroFE", Testo)
        Assert.Contains("F13", Testo)
        Assert.Contains("Esportazione terminata", Messaggi)
        Chiudi()
    End Sub

    ' A fixed-width line: the record type, then each (column, text) placed at its 1-based column.
    Private Shared Function Record(ByVal Tipo As String, ByVal ParamArray Campi() As Object) As String
        Dim r As New Text.StringBuilder(Tipo.PadRight(1898))
        For k = 0 To Campi.Length - 1 Step 2
            r.Remove(CInt(Campi(k)) - 1, CStr(Campi(k + 1)).Length).Insert(CInt(Campi(k)) - 1, Campi(k + 1))
        Next
        Return r.ToString()
    End Function

    ' From frmInputAzienda's txtImportCEE: a file whose first record is not an A record is refused; a file of
    ' A, B, D, E, Z records becomes the company, the filing (sent) with its counters, and its FE rows; then a
    ' file with that group again and a type A group with a C record for FA.
    <Fact>
    Public Sub ImportaFileTelematico()
        Dim Ripristina = Imposta(Aggiornamento)
        Try
            NuovaBase()
            Dim Errato = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".txt")
            Dim Buono = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".txt")
            Dim Aggregato = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".txt")
            File.WriteAllLines(Errato, {Record("B", 2, "01234567897")})
            Dim Slot = Function(Chiave As String, Dato As String) Chiave & Dato.PadLeft(16)
            Dim Dettaglio = {
                Record("B", 2, "01234567897", 90, "100", 116, "01", 118, "00010000000", 130, "01234567897", 141, "620100", 316, "Gamma srl", 376, "2016"),
                Record("D", 90, Slot("FE001001", "00000010215") & Slot("FE001007", "01022017") & Slot("FE001009", "F12") & Slot("FE001010", "1000") & Slot("FE001011", "220") &
                                Slot("FE002001", "01234567897") & Slot("FE002010", "500")),
                Record("E", 90, Slot("TA004001", "2"))}
            File.WriteAllLines(Buono, {Record("A", 16, "NSP0001RSSMRA80A01H501U")}.Concat(Dettaglio).Concat({Record("Z", 16, "000000001")}))
            ' The second file holds two groups: the detailed one again, then the aggregate one, whose E writes only its own rows.
            File.WriteAllLines(Aggregato, {Record("A", 16, "NSP0001RSSMRA80A01H501U")}.Concat(Dettaglio).Concat({Record("B", 2, "01234567897", 116, "10", 118, "10000000000", 130, "01234567897", 316, "Gamma srl", 376, "2016"),
                Record("C", 90, Slot("FA001001", "00000010215") & Slot("FA001004", "3") & Slot("FA001007", "1000")), Record("E", 90, Slot("TA001001", "1"))}))
            Dim a = Moduli.frmInputAzienda
            a.Show()
            Attendi()
            For Each Giro In New String()() {New String() {Errato, Buono}, New String() {Aggregato}}
                Quando(Of frmImportaFile)(
                       Sub(f)
                           For Each Nome In Giro
                               ScegliFile(Nome)
                               Rispondi(DialogResult.Yes, DialogResult.OK)
                               f.cmdImporta.PerformClick()
                           Next
                       End Sub)
                a.txtImportCEE.PerformClick()
            Next
            Assert.Equal({"Il file non è un flusso di tipo corretto.", "Importazione file terminata.", "Importazione file terminata."}, Messaggi.Where(Function(x) Not x.StartsWith("Attenzione")))
            Assert.Equal("Gamma srl|01234567897", Valore("SELECT RS||'|'||PARTITAIVA FROM AB_AZIENDE WHERE CF='01234567897'"))
            Assert.Equal("D|0|1|2|1|0 A|0|1|0|0|1", Valore("SELECT group_concat(TIPO_DATI||'|'||TIPOINVIO||'|'||INVIATO||'|'||FE004_1||'|'||FE||'|'||FA001, ' ') FROM AB_FRONTESPIZIO"))
            Assert.Equal("00000010215 01/02/2017 F12 1000 220|01234567897   500 0", Valore("SELECT group_concat(PARTITA_IVA||' '||DATA_DOC||' '||N_DOC||' '||IMPORTO||' '||IMPOSTA, '|') FROM FE"))
            Assert.Equal("00000010215 3 1000", Valore("SELECT PIVA||' '||N_ATTIVE||' '||ATTIVE_IMPONIBILE FROM FA"))
            Assert.Equal({"01234567897"}, a.rptcLista.GetDataRows().Select(Function(r) CStr(r.Cells(0).Value)))
        Finally
            Ripristina()
            Chiudi()
        End Try
    End Sub

    ' A company linked to another program (its code there is 1) opens a new filing of type A or D, as after frmInputAzienda.
    Private Shared Function ApriCollegata(ByVal TipoDati As String, ByVal Abaco As Boolean, ByVal Gestionale As Boolean, ByVal Parcellazione As Boolean, ByVal ParamArray Risposte() As DialogResult) As frmModello
        NuovaBase()
        NuovaAzienda(Abaco:=Abaco, Gestionale:=Gestionale, Parcellazione:=Parcellazione)
        AziendaAbaco = Abaco : AziendaGestionale = Gestionale : AziendaParcellazione = Parcellazione
        Return Apri(TipoDati, Risposte)
    End Function

    ' The imports' anomaly log, on the user's desktop.
    Private Shared ReadOnly Diario As String = Path.Combine(Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)).FullName, "abacospesometro2017.txt")

    ' Offered when a new filing opens, from the Abaco database registered in the settings, for 2016: type A gives one FA row
    ' per customer/supplier (sales, purchases, credit notes), SA from receipts of 3600 or more and BL for a black-list
    ' customer; type D one row per document in FE, FR, NE, DF and FN, whose counters and marks are saved. An excluded VAT
    ' code is left out; a customer without VAT number or tax code is logged.
    <Fact>
    Public Sub ImportaDaAbaco()
        Dim Db = CreaDatabase(
            "CREATE TABLE Aziende (CodiceAz TEXT, NRegistriIVAVendite INTEGER, NRegistriIVAAcquisti INTEGER, NRegistriIVACorrispettivi INTEGER);" &
            "CREATE TABLE Anagrafiche (CodiceAna TEXT, CodiceFiscale TEXT, PartitaIVA TEXT, RagioneSociale TEXT, Persona INTEGER, CodicePF TEXT, IDStato INTEGER, Comune TEXT, Indirizzo TEXT, NumeroCivico TEXT);" &
            "CREATE TABLE AnaPerFis (CodiceAna TEXT, Cognome TEXT, Nome TEXT, DataNascita DATETIME, ComuneNascita TEXT, ProvinciaNascita TEXT);" &
            "CREATE TABLE MovIVA (CODICEAZ TEXT, AnnoIVA TEXT, Anno TEXT, NTestata INTEGER, NRigo INTEGER, TipoRegistro TEXT, NRegistro INTEGER, NProtocollo INTEGER, CodCF TEXT, CodiceIVA TEXT, Imponibile REAL, Imposta REAL, SNC BOOLEAN, IntraUE BOOLEAN, NTESTATAAF INTEGER, NTestataUE INTEGER, Autofattura BOOLEAN, ReverseCharge BOOLEAN, DataDoc DATETIME, DataOperazione DATETIME, NDoc TEXT);" &
            "CREATE TABLE CorrispettiviGest3000 (CODICEAZ TEXT, AnnoIVA TEXT, CodiceFiscale TEXT, DataOp DATETIME, Importo REAL);" &
            "CREATE TABLE StatiEsteri (ID INTEGER, CodiceStato TEXT, BL BOOLEAN, IntraUE BOOLEAN);" &
            "CREATE TABLE CodiciIVA (CodiceIVA TEXT, Tipo TEXT);" &
            "INSERT INTO Aziende VALUES ('1', 1, 1, 1);" &
            "INSERT INTO Anagrafiche VALUES ('C1', '', '00000010215', 'Beta spa', 0, '', 0, '', '', ''), ('C2', '', '', 'Senza dati', 0, '', 0, '', '', ''), ('C3', '', '', 'Gamma ltd', 0, '', 5, 'Panama', 'Main St', '1');" &
            "INSERT INTO StatiEsteri VALUES (5, '051', 1, 0);" &
            "INSERT INTO CodiciIVA VALUES ('22', 'Imponibile'), ('ES', 'Escluso');" &
            "INSERT INTO MovIVA VALUES ('1','2016','2016',1,1,'VE',1,1,'C1','22',1000,220,0,0,0,0,0,0,'2016-03-01','2016-03-01','12')," &
            "('1','2016','2016',1,2,'VE',1,1,'C1','ES',50,0,0,0,0,0,0,0,'2016-03-01','2016-03-01','12')," &
            "('1','2016','2016',2,1,'VE',1,2,'C2','22',200,44,0,0,0,0,0,0,'2016-04-01','2016-04-01','13')," &
            "('1','2016','2016',3,1,'AQ',1,1,'C1','22',300,66,0,0,0,0,0,0,'2016-05-01','2016-05-02','A7')," &
            "('1','2016','2016',4,1,'VE',1,3,'C1','22',100,22,1,0,0,0,0,0,'2016-06-01','2016-06-01','N1')," &
            "('1','2016','2016',5,1,'VE',1,4,'C3','NI',700,0,0,0,0,0,0,0,'2016-08-01','2016-08-01','14');" &
            "INSERT INTO CorrispettiviGest3000 VALUES ('1','2016','RSSMRA80A01H501U','2016-07-01',4000), ('1','2016','RSSMRA80A01H501U','2016-09-01',3600)")
        Dim Ripristina = Imposta("AbaAziendale|Costanti|CartellaProgramma|" & Path.GetTempPath(), "AbaAziendale|Costanti|TipoServer|ACCESS", "AbaAziendale|Costanti|PathDBAccess|" & Db)
        Try
            For Each Tipo In {"A", "D"}
                Dim m = ApriCollegata(Tipo, True, False, False, DialogResult.Yes, DialogResult.No, DialogResult.OK)
                Assert.Equal("Vuoi importare i quadri da Jalvevio Enterprise?", Messaggi(0))
                If Tipo = "A" Then
                    Assert.Equal({"00000010215 1 2 1000 220 0 0 0 300 66 0 100 22", "1 0 200 44 0 0 0 0 0 0 0 0"}, Righe(m.rptcFA))
                    Assert.Equal({"RSSMRA80A01H501U 2 7600"}, Righe(m.rptcSA))
                    Assert.Equal({"Gamma ltd Panama 051 Main St 1"}, Righe(m.rptcBL).Select(Function(r) r.Substring(0, 30)))
                Else
                    Assert.Equal({"00000010215 " & Il(3, 1) & " " & Il(3, 1) & " 12 1000 220", Il(4, 1) & " " & Il(4, 1) & " 13 200 44"}, Righe(m.rptcFE))
                    Assert.Equal({"00000010215 " & Il(5, 1) & " " & Il(5, 2) & " 300 66"}, Righe(m.rptcFR))
                    Assert.Equal({"00000010215 " & Il(6, 1) & " " & Il(6, 1) & " N1 100 22"}, Righe(m.rptcNE))
                    Assert.Equal({"RSSMRA80A01H501U " & Il(7, 1) & " 4000", "RSSMRA80A01H501U " & Il(9, 1) & " 3600"}, Righe(m.rptcDF))
                    Comando(m, "cmdSalva", DialogResult.No)
                    Assert.Equal("2 1 1 1", CStr(Valore("SELECT DF008 || ' ' || DF || ' ' || FN009 || ' ' || FN FROM AB_FRONTESPIZIO")))
                End If
                Assert.Contains("codice anagrafico C2 non ha né partita iva né codice fiscale", File.ReadAllText(Diario))
                Assert.StartsWith("Riscontrate anomalie", Messaggi(1))
                File.Delete(Diario)
                Chiudi()
            Next
        Finally
            Ripristina()
            File.Delete(Diario)
            Chiudi()
        End Try
    End Sub

    ' Offered when the new filing opens, from the invoicing program (DatiNET.mdb) and from the fees program (DatiParcNET.mdb)
    ' found through the settings: invoices issued and received and credit notes of 2016, a foreign customer's invoice in FN
    ' (its counter and mark saved); an excluded VAT code is left out and a customer without VAT number or tax code logged.
    <Fact>
    Public Sub ImportaDaGestionaleEParcellazione()
        Dim Testate = "(CODICEAZ INTEGER, NTestata INTEGER, TIPODOC TEXT, CODICEANA INTEGER, RAGIONESOCIALE TEXT, DataFattura DATETIME, DataOperazione DATETIME, NumeroFattura TEXT, " &
            "CodIVA1 TEXT, Imponibile1 REAL, Imposta1 REAL, CodIVA2 TEXT, Imponibile2 REAL, Imposta2 REAL, CodIVA3 TEXT, Imponibile3 REAL, Imposta3 REAL, CodIVA4 TEXT, Imponibile4 REAL, Imposta4 REAL, CodIVA5 TEXT, Imponibile5 REAL, Imposta5 REAL);"
        Dim Anagrafe = "(CodiceAna INTEGER, PartitaIVA TEXT, CodiceFiscale TEXT, RagioneSociale TEXT, CODICESTERO INTEGER, Comune TEXT, Indirizzo TEXT, NumeroCivico TEXT);"
        Dim Sql = "CREATE TABLE TESTATEDOC " & Testate & "CREATE TABLE TESTATEDOCACQ " & Testate & "CREATE TABLE CLIENTI " & Anagrafe & "CREATE TABLE FORNITORI " & Anagrafe &
            "CREATE TABLE StatiEsteri (ID INTEGER, CodiceStato TEXT, BL BOOLEAN, IntraUE BOOLEAN); CREATE TABLE CodiciIVA (CodiceIVA TEXT, Tipo TEXT); CREATE TABLE Aziende (CODICEAZ INTEGER);" &
            "INSERT INTO CodiciIVA VALUES ('22', 'Imponibile'), ('ES', 'Escluso');" &
            "INSERT INTO CLIENTI (CodiceAna, PartitaIVA, CodiceFiscale, RagioneSociale, CODICESTERO) VALUES (10, '00000010215', '', 'Beta spa', NULL), (11, '', '', 'Senza dati', NULL), (12, 'EC123', '', 'Omega sa', 6);" &
            "INSERT INTO StatiEsteri VALUES (6, '040', 0, 0);" &
            "INSERT INTO FORNITORI (CodiceAna, PartitaIVA, CodiceFiscale, RagioneSociale) VALUES (20, '01234567897', '', 'Forn srl');" &
            "INSERT INTO TESTATEDOC (CODICEAZ, NTestata, TIPODOC, CODICEANA, RAGIONESOCIALE, DataFattura, NumeroFattura, CodIVA1, Imponibile1, Imposta1, CodIVA2, Imponibile2, Imposta2) VALUES " &
            "(1, 1, '1', 10, 'Beta spa', '2016-03-01', 'F12', '22', 1000, 220, 'ES', 50, 0), (1, 2, '2', 10, 'Beta spa', '2016-06-01', 'N1', '22', 100, 22, NULL, 0, 0), " &
            "(1, 3, '1', 11, 'Senza dati', '2016-04-01', 'F13', '22', 200, 44, NULL, 0, 0), (1, 9, '1', 10, 'Beta spa', '2015-12-01', 'F99', '22', 9, 9, NULL, 0, 0), (1, 5, '1', 12, 'Omega sa', '2016-07-01', 'F14', '22', 500, 0, NULL, 0, 0);" &
            "INSERT INTO TESTATEDOCACQ (CODICEAZ, NTestata, TIPODOC, CODICEANA, RAGIONESOCIALE, DataFattura, DataOperazione, NumeroFattura, CodIVA1, Imponibile1, Imposta1) VALUES " &
            "(1, 4, 'A', 20, 'Forn srl', '2016-05-01', '2016-05-02', 'A7', '22', 300, 66)"
        For Each Programma In {"Fatturazione|DatiNET.mdb|Gestionale", "Parcellazione|DatiParcNET.mdb|Parcellazione"}
            Dim p = Programma.Split("|"c)
            Dim Cartella = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
            Directory.CreateDirectory(Cartella)
            CreaDatabase(Sql, Path.Combine(Cartella, p(1)))
            Dim Ripristina = Imposta(p(0) & "|Costanti|Connessione|" & Cartella)
            Try
                Dim m = ApriCollegata("D", False, p(0) = "Fatturazione", p(0) = "Parcellazione", DialogResult.Yes, DialogResult.No, DialogResult.OK)
                Assert.Equal("Vuoi importare i quadri da Mondo Jalvevio " & p(2) & "?", Messaggi(0))
                Assert.Equal({"00000010215 " & Il(3, 1) & " " & Il(3, 1) & " F12 1000 220", Il(4, 1) & " " & Il(4, 1) & " F13 200 44"}, Righe(m.rptcFE))
                Assert.Equal({"01234567897 " & Il(5, 1) & " " & Il(5, 2) & " 300 66"}, Righe(m.rptcFR))
                Assert.Equal({"00000010215 " & Il(6, 1) & " " & Il(6, 1) & " N1 100 22"}, Righe(m.rptcNE))
                Comando(m, "cmdSalva", DialogResult.No)
                Assert.Equal("1 1", CStr(Valore("SELECT FN009 || ' ' || FN FROM AB_FRONTESPIZIO")))
                Assert.Contains("Senza dati non ha né partita iva né codice fiscale", File.ReadAllText(Diario))
                Assert.StartsWith("Riscontrate anomalie", Messaggi(1))
            Finally
                Ripristina()
                File.Delete(Diario)
                Chiudi()
            End Try
        Next
    End Sub

    ' Private routines of a form, called as the program calls them.
    Private Shared Function Chiama(ByVal f As Object, ByVal Nome As String, ByVal ParamArray Arg() As Object) As Object
        Return f.GetType().GetMethod(Nome, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, Arg)
    End Function

    ' Two companies, one with an intermediary, and their filings (one of them sent), listed from frmInputAzienda's cmdTelematico.
    Private Shared Function ApriInvio() As frmInvioTelematico
        NuovaBase()
        NuovaAzienda(Intermediario:="RSSMRA80A01H501U", NomeIntermediario:="Studio Rossi")
        Dim A1 = CodAnaAzienda
        NuovaAzienda("00000010215", "Beta spa")
        Esegui("INSERT INTO AB_FRONTESPIZIO (CodiceAna, TIPOINVIO, TIPO_DATI, INVIATO) VALUES (@p0,'0','D',0), (@p0,'0','A',1), (@p1,'0','BL',0)", A1, CodAnaAzienda)
        Dim a = Moduli.frmInputAzienda
        a.Show()
        Attendi()
        a.cmdTelematico.PerformClick()
        Attendi()
        Return Moduli.frmInvioTelematico
    End Function

    ' The list by intermediary (the only one picked at once), with and without the filings already sent, and by
    ' taxpayer; then its print preview.
    <Fact>
    Public Sub ElencoTelematico()
        Dim Ripristina = Imposta(Aggiornamento.Concat({"Spesometro2017|Costanti|LimiteRecordXFile"}).ToArray())
        Try
            Dim t = ApriInvio()
            Assert.True(t.Visible)
            Dim Elenco = Function() t.rptcListaModelli.GetDataRows().Select(Function(r) CStr(r.Cells(1).Value) & " " & CStr(r.Cells(4).Value)).ToArray()
            Assert.Equal({"1 Invio ordinario - Dati analitici"}, Elenco())
            t.cmbCF.SelectedValue = "RSSMRA80A01H501U"
            Assert.Equal({"1 Invio ordinario - Dati analitici"}, Elenco())
            t.chkModelliInviati.Checked = True
            Assert.Equal({"1 Invio ordinario - Dati analitici", "2 Invio ordinario - Dati aggregati"}, Elenco())
            t.optIntermediario2.Checked = True
            t.cmbCF.SelectedValue = "00000010215"
            Assert.Equal({"3 Invio ordinario - Black List"}, Elenco())
            t.cmdStampa.PerformClick()
            Attendi()
            Dim pp = Application.OpenForms.OfType(Of frmPrintPreview).Single()
            Dim Doc = pp.Controls.OfType(Of PrintPreviewControl).Single().Document
            Dim Anteprima As New Drawing.Printing.PreviewPrintController
            Doc.PrintController = Anteprima
            Doc.Print()
            Assert.Equal(1, Anteprima.GetPreviewPageInfo().Length)
        Finally
            Ripristina()
            Chiudi()
        End Try
    End Sub

    ' Writing the file stays behind the demo check: frmLicenza opens and nothing else happens. Behind it, the
    ' records: the file count from the rows of the checked filing (limit 2 from the settings), head, tail, fields.
    <Fact>
    Public Sub FileTelematico()
        Dim Ripristina = Imposta(Aggiornamento.Concat({"Spesometro2017|Costanti|LimiteRecordXFile|2"}).ToArray())
        Try
            Dim t = ApriInvio()
            For i = 1 To 25 : Esegui("INSERT INTO FE (ID, PROGRESSIVO) VALUES (1, @p0)", i) : Next
            t.cmbCF.SelectedValue = "RSSMRA80A01H501U"
            t.rptcListaModelli.GetDataRows()(0).Cells(0).Value = True
            t.cmdTelematico.PerformClick()
            Attendi()
            Assert.True(VersioneDemo())
            Assert.NotEmpty(Application.OpenForms.OfType(Of frmLicenza))
            Assert.Empty(Messaggi)
            Assert.False(t.lblAttesa.Visible)
            Chiama(t, "ContaRecord")
            Dim A = CStr(Chiama(t, "RecordAdiTesta", "RSSMRA80A01H501U"))
            Assert.Equal(1898, A.Length)
            Assert.Equal({"A", "NSP0010RSSMRA80A01H501U", "00010005", "A"}, {A.Substring(0, 1), A.Substring(15, 23), A.Substring(521, 8), A.Substring(1897)})
            Dim Z = CStr(Chiama(t, "RecordZdiCoda", 1L, 2L, 3L, 40L))
            Assert.Equal(1898, Z.Length)
            Assert.Equal({"Z", "000000001000000002000000003000000040", "A"}, {Z.Substring(0, 1), Z.Substring(15, 36), Z.Substring(1897)})
            Assert.Equal({"00123", "Ab  ", "00001234567", "0", "2017"}, {"123|5|NU", "Ab|4|AN", "1234567|11|PI", "|1|CB", "12345672017|4|NU"}.Select(Function(x) CStr(Chiama(t, "FormattaStringaCPosizionali", x.Split("|"c)(0), CInt(x.Split("|"c)(1)), x.Split("|"c)(2)))))
            Assert.Equal({Space(13) & "123", "Ab" & Space(14), Space(15) & "1"}, {"123|NU", "Ab|AN", "X|CB"}.Select(Function(x) CStr(Chiama(t, "FormattaStringaCNonPosizionali", x.Split("|"c)(0), x.Split("|"c)(1)))))
        Finally
            Ripristina()
            Chiudi()
        End Try
    End Sub
End Class
