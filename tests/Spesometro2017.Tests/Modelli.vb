' Filings: open or create, the sections' rows, save, formal check, delete, lookup tables, about.
Imports System.Reflection
Imports Spesometro2017.My

''' <summary>
''' xUnit builds a new instance for each test and calls Dispose after it, so Chiudi runs at the end
''' of every test here.
''' </summary>
Public Class Modelli
    Implements IDisposable
    ''' <summary>
    ''' This is the formal check's anomaly log. Tests delete it before a check that must leave none,
    ''' and after reading it.
    ''' </summary>
    Private Shared ReadOnly LogFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), "Logspesometro2017.txt")

    ' Forms left undisposed crash Mono's finalizer thread at unload (their status bar's control host);
    ' Chiudi also throws a failed dialog step.
    Public Sub Dispose() Implements IDisposable.Dispose
        Chiudi()
    End Sub

    ' Adds a row in a section: the tab, the insert command, the section's form filled and confirmed.
    Private Shared Sub Riga(Of T As Form)(ByVal f As frmModello, ByVal Quadro As Integer, ByVal Compila As Action(Of T))
        ' Scheda selects the section's tab by index. The insert command then opens the section
        ' form, and the action registered with Quando runs inside it.
        Scheda(f, Quadro)
        Quando(Of T)(Sub(d)
                         Compila(d)
                         Premi(d, "cmdOK")
                         ' When the check keeps the form open, No answers the save question and
                         ' Cancel closes it, so a refused row never blocks the test.
                         If Not d.IsDisposed Then Rispondi(DialogResult.No) : Premi(d, "cmdCancel")
                     End Sub)
        Comando(f, "cmdInserisci")
    End Sub

    ''' <summary>
    ''' Fills one FA row: one VAT number, 2 operations, taxable 1000 and tax 220.
    ''' </summary>
    Private Shared Sub Fa(ByVal d As frmFA)
        d.txtPIVA.Text = "00000010215"
        d.txtN_ATTIVE.Value = 2
        d.txtATTIVE_IMPONIBILE.Value = 1000
        d.txtATTIVE_IMPOSTA.Value = 220
    End Sub

    ' A filing saved by SQL with the given rows, opened from frmGestioneModello.
    Private Shared Function ModelloSalvato(ByVal Tipo As String, ByVal ParamArray Righi() As String) As frmModello
        ' Each filing made here is for year 2016, month 05 and TIPOINVIO 0, with the given data
        ' type, under the current company.
        Esegui("INSERT INTO AB_FRONTESPIZIO (CodiceAna, ANNO, MESE, TIPOINVIO, TIPO_DATI) VALUES (@p0, '2016', '05', '0', @p1)", CodAnaAzienda, Tipo)
        ' MAX(ID) is taken as the front page just inserted, whose rows follow.
        Dim ID = Valore("SELECT MAX(ID) FROM AB_FRONTESPIZIO")
        For Each r In Righi
            ' Each row's SQL lists ID but gives no value for it. The rewrite adds CodiceAna and
            ' makes both the first parameters, so "(ID, PIVA) VALUES ('x')" becomes "(ID,
            ' CodiceAna, PIVA) VALUES (@p0, @p1, 'x')".
            Esegui(Replace(r, "(ID, ", "(ID, CodiceAna, ").Replace("VALUES (", "VALUES (@p0, @p1, "), ID, CodAnaAzienda)
        Next
        Return Apri(Tipo)
    End Function

    <Fact>
    Public Sub CreaSalvaRiapre()
        NuovaBase()
        NuovaAzienda()
        Dim f = Apri("A")
        Assert.True(f.Visible)
        ' A new aggregated filing is marked X, proposes year 2016 and has no ID until it is saved.
        Assert.Equal({"X", "2016", ""}, {f.lblTIPO_DATI_A.Text, f.lblANNO.Text, f.lblID.Text})
        Riga(Of frmFA)(f, 1, AddressOf Fa)
        Riga(Of frmSA)(f, 2, Sub(d)
                                 d.txtCF.Text = "RSSMRA80A01H501U"
                                 d.txtN_OPERAZIONI.Value = 1
                                 d.txtIMPORTO.Value = 5000
                             End Sub)
        ' Each section counts its rows in its counter label and shows X once it has any.
        Assert.Equal({"1", "X", "1", "X"}, {f.lblFA001.Text, f.lblFA.Text, f.lblSA002.Text, f.lblSA.Text})
        ' Deleting the log first lets the assertion below prove that a clean check writes none.
        If File.Exists(LogFile) Then File.Delete(LogFile)
        ' Yes answers the question asked on save; the formal check then finds no anomaly.
        Comando(f, "cmdSalva", DialogResult.Yes)
        Assert.Contains("Controllo formale terminato, nessuna anomalia riscontrata.", Messaggi)
        Assert.False(File.Exists(LogFile))
        ' The saved front page carries the section flags and both counters set to 1.
        Dim ID = CInt(Valore("SELECT ID FROM AB_FRONTESPIZIO WHERE TIPO_DATI='A' AND TIPOINVIO='0' AND FA=1 AND SA=1 AND FA001=1 AND SA002=1"))
        Assert.Equal(CStr(ID), f.lblID.Text)
        Assert.Equal("1000|220|2", CStr(Valore("SELECT ATTIVE_IMPONIBILE || '|' || ATTIVE_IMPOSTA || '|' || N_ATTIVE FROM FA WHERE ID=? AND PIVA='00000010215' AND PROGRESSIVO=1", ID)))
        Assert.Equal(5000, CInt(Valore("SELECT IMPORTO FROM SA WHERE ID=? AND CF='RSSMRA80A01H501U'", ID)))
        ' No answers the question asked on leaving the filing, and frmGestioneModello comes back.
        Comando(f, "cmdCambiaModello", DialogResult.No)
        Attendi()
        Assert.True(MyProject.Forms.frmGestioneModello.Visible)
        ' Reopening the same type loads the saved filing with its ID, counters and rows.
        f = Apri("A")
        Assert.Equal(CStr(ID), f.lblID.Text)
        Assert.Equal({"1", "1"}, {f.lblFA001.Text, f.lblSA002.Text})
        Assert.Equal("00000010215", f.rptcFA.GetDataRows()(0).Cells("1) Partita IVA").Text)
    End Sub

    <Fact>
    Public Sub RighiDeiQuadriAnalitici()
        NuovaBase()
        NuovaAzienda()
        ' D marks the analytic filing; each Riga below adds one row in a section from 4 to 11.
        Dim f = Apri("D")
        Assert.Equal("X", f.lblTIPO_DATI_D.Text)
        Riga(Of frmFE)(f, 4, Sub(d)
                                 d.txtPARTITA_IVA.Text = "00000010215" : d.txtN_DOC.Text = "1" : d.txtDATA_DOC.Text = "03/05/2016" : d.txtDATA_REG.Text = "03/05/2016"
                                 d.txtIMPORTO.Value = 100 : d.txtIMPOSTA.Value = 22
                             End Sub)
        Riga(Of frmNE)(f, 5, Sub(d)
                                 d.txtCODICE_FISCALE.Text = "RSSMRA80A01H501U" : d.txtN_DOC.Text = "2" : d.txtDATA_DOC.Text = "03/06/2016" : d.txtDATA_REG.Text = "03/06/2016"
                                 d.txtIMPORTO.Value = -100 : d.txtIMPOSTA.Value = -22
                             End Sub)
        Riga(Of frmDF)(f, 6, Sub(d)
                                 d.txtCF.Text = "RSSMRA80A01H501U" : d.txtDATA_DOC.Text = "03/07/2016" : d.txtIMPORTO.Value = 4000
                             End Sub)
        ' An FR row without a VAT number is refused with a required-field message. Riga's fallback
        ' then closes the form with no row added.
        Riga(Of frmFR)(f, 7, Sub(d) d.txtIMPORTO.Value = 100)
        Assert.Equal(0, f.rptcFR.RowCount)
        Assert.Contains("Campo 'Partita IVA' obbligatorio.", Messaggi)
        ' Cancel answered Yes (save first) whose check fails keeps the form open.
        Quando(Of frmFR)(Sub(d)
                             d.txtIMPORTO.Value = 100
                             Rispondi(DialogResult.Yes)
                             Premi(d, "cmdCancel")
                             ' None shows the form did not close.
                             Assert.Equal(DialogResult.None, d.DialogResult)
                             Rispondi(DialogResult.No) : Premi(d, "cmdCancel")
                         End Sub)
        Comando(f, "cmdInserisci")
        Assert.Equal(0, f.rptcFR.RowCount)
        Riga(Of frmFR)(f, 7, Sub(d)
                                 d.txtPARTITA_IVA.Text = "00000010215" : d.txtDATA_DOC.Text = "03/05/2016" : d.txtDATA_REG.Text = "03/05/2016"
                                 ' A row of this size is saved with CONFERMA_IMPORTO 'X', as
                                 ' checked after the save.
                                 d.txtIMPORTO.Value = 1000000 : d.txtIMPOSTA.Value = 220000
                             End Sub)
        Riga(Of frmNR)(f, 8, Sub(d)
                                 d.txtPARTITA_IVA.Text = "00000010215" : d.txtDATA_DOC.Text = "03/06/2016" : d.txtDATA_REG.Text = "03/06/2016"
                                 d.txtIMPORTO.Value = -100 : d.txtIMPOSTA.Value = -22
                             End Sub)
        Riga(Of frmFN)(f, 9, Sub(d)
                                 d.txtDENOMINAZIONE.Text = "Gamma AG" : d.txtCITTA_SEDE_LEGALE.Text = "Wien" : d.txtINDIRIZZO_SEDE_LEGALE.Text = "Ring 1"
                                 d.cmbSTATO_ESTERO_SEDE_LEGALE.SelectedValue = "003" : d.txtN_DOC.Text = "4" : d.txtDATA_DOC.Text = "03/05/2016"
                                 d.txtIMPORTO.Value = 100
                             End Sub)
        Riga(Of frmTU)(f, 10, Sub(d)
                                  d.txtCOGNOME.Text = "Bauer" : d.txtNOME.Text = "Hans" : d.txtDATA_NASCITA.Text = "01/02/1970" : d.txtCOMUNE_NASCITA.Text = "Graz"
                                  d.cmbSTATO_ESTERO_RESIDENZA.SelectedValue = "003" : d.txtCITTA_ESTERO_RESIDENZA.Text = "Graz" : d.txtINDIRIZZO_RESIDENZA.Text = "Platz 2"
                                  d.txtN_DOC.Text = "5" : d.txtDATA_DOC.Text = "03/05/2016" : d.txtIMPORTO.Value = 100 : d.txtIMPOSTA.Value = 22
                              End Sub)
        Riga(Of frmSE)(f, 11, Sub(d)
                                  d.txtDENOMINAZIONE.Text = "Delta SA" : d.txtCITTA_SEDE_LEGALE.Text = "Bern" : d.txtINDIRIZZO_SEDE_LEGALE.Text = "Gasse 3"
                                  d.cmbSTATO_ESTERO_SEDE_LEGALE.SelectedValue = "004" : d.txtN_DOC.Text = "6" : d.txtDATA_DOC.Text = "03/05/2016" : d.txtDATA_REG.Text = "03/05/2016"
                                  d.txtIMPORTO.Value = 100 : d.txtIMPOSTA.Value = 22
                              End Sub)
        Assert.Equal({1, 1, 1, 1, 1, 1, 1, 1}, {f.rptcFE, f.rptcNE, f.rptcDF, f.rptcFR, f.rptcNR, f.rptcFN, f.rptcTU, f.rptcSE}.Select(Function(g) g.RowCount))
        Assert.Equal({"1", "0", "1", "1", "1", "1", "1", "0"}, {f.lblFE004_1, f.lblFE004_2, f.lblNE006, f.lblDF008, f.lblFR005_1, f.lblNR007, f.lblFN009, f.lblFR005_2}.Select(Function(l) l.Text))
        ' modify (the selected row, through its form) and delete
        Scheda(f, 4)
        ' cmdModifica opens the selected FE row in frmFE, already filled with its values.
        Quando(Of frmFE)(Sub(d)
                             Assert.Equal("1", d.txtN_DOC.Text)
                             d.txtIMPORTO.Value = 200 : d.txtIMPOSTA.Value = 44
                             Premi(d, "cmdOK")
                         End Sub)
        Comando(f, "cmdModifica")
        Assert.Equal("200", f.rptcFE.GetDataRows()(0).Cells("10) Importo").Text)
        Scheda(f, 5)
        ' Deleting NE's only row sets its counter to 0 and clears its section mark.
        Comando(f, "cmdElimina")
        Assert.Equal({"0", ""}, {f.lblNE006.Text, f.lblNE.Text})
        Comando(f, "cmdSalva", DialogResult.No)
        Dim ID = f.lblID.Text
        ' After the save the database matches the grids: NE lost its row while every other section
        ' keeps one.
        Assert.Equal({1, 0, 1, 1, 1, 1, 1, 1}, {"FE", "NE", "DF", "FR", "NR", "FN", "TU", "SE"}.Select(Function(q) CInt(Valore("SELECT COUNT(*) FROM " & q & " WHERE ID=?", ID))))
        Assert.Equal("200|44", CStr(Valore("SELECT IMPORTO || '|' || IMPOSTA FROM FE WHERE ID=?", ID)))
        Assert.Equal("X", CStr(Valore("SELECT CONFERMA_IMPORTO FROM FR WHERE ID=?", ID)))
        ' The SE counterpart is written to _ANA_CLI_FOR and linked to the row through ID_ANA.
        Assert.Equal(CLng(Valore("SELECT ID_ANA FROM SE WHERE ID=?", ID)), CLng(Valore("SELECT ID FROM _ANA_CLI_FOR WHERE DENOMINAZIONE='Delta SA' AND STATO_ESTERO_SEDE_LEGALE='004'")))
    End Sub

    <Fact>
    Public Sub SvuotaQuadro()
        NuovaBase()
        NuovaAzienda()
        Dim f = Apri("A")
        Riga(Of frmFA)(f, 1, AddressOf Fa)
        ' Two rows, so the No case has something to keep.
        Riga(Of frmFA)(f, 1, AddressOf Fa)
        Comando(f, "cmdEliminaQuadro", DialogResult.No)
        Assert.Equal(2, f.rptcFA.RowCount)
        Comando(f, "cmdEliminaQuadro", DialogResult.Yes)
        ' Each command asks a question naming section FA, so two calls give two such messages;
        ' only the Yes empties the grid.
        Assert.Equal({0, 2}, {f.rptcFA.RowCount, Messaggi.Where(Function(m) m.Contains("quadro FA")).Count()})
        Assert.Equal({"0", ""}, {f.lblFA001.Text, f.lblFA.Text})
    End Sub

    <Fact>
    Public Sub SalvaConIntermediarioEControlloFormale()
        NuovaBase()
        ' With an intermediary, the date of the commitment to transmit becomes required on save.
        NuovaAzienda(Intermediario:="RSSMRA80A01H501U", NumeroCaf:="00000")
        If File.Exists(LogFile) Then File.Delete(LogFile)
        Dim f = Apri("A")
        Riga(Of frmFA)(f, 1, Sub(d)
                                 Fa(d)
                                 d.txtPIVA.Text = "" : d.txtCF.Text = "RSSMRA80A01H501X"
                             End Sub)
        ' The malformed tax code still goes into the row, as the log below shows.
        Assert.Contains("Campo 'Codice fiscale' formalmente errato. Forzatura?", Messaggi)
        ' With no date yet, the save stops at the message and writes no front page.
        Comando(f, "cmdSalva")
        Assert.Contains("Data dell'impegno a trasmettere obbligatoria in presenza di intermediario.", Messaggi)
        Assert.Equal(0, CInt(Valore("SELECT COUNT(*) FROM AB_FRONTESPIZIO")))
        f.txtDATAIMPEGNO.Text = "01/02/2017"
        ' Two Yes answers on leaving save the filing and run the check. The forced tax code is
        ' then logged as an anomaly, and frmGestioneModello returns.
        Comando(f, "cmdCambiaModello", DialogResult.Yes, DialogResult.Yes)
        Attendi()
        Assert.Equal("01/02/2017", CStr(Valore("SELECT DATAIMPEGNO FROM AB_FRONTESPIZIO WHERE FA001=1")))
        Assert.Contains("Riscontrate anomalie nei quadri. Verrà visualizzato un elenco delle anomalie", Messaggi)
        Assert.Equal({"FA record 1 - Campo 'Codice fiscale' formalmente errato."}, File.ReadAllLines(LogFile))
        Assert.True(MyProject.Forms.frmGestioneModello.Visible)
        File.Delete(LogFile)
    End Sub

    <Fact>
    Public Sub SegnalazioniDelControlloFormale()
        NuovaBase()
        NuovaAzienda()
        ' On an amount of 1005, a tax of 222 passes while 223 is reported. On -500, -111 passes
        ' while -112 is reported, so negative rows are bounded by size as well. In DF, 3600 passes
        ' and 3599 does not. Registration years 2015 and 2017 both clash with the 2016 filing.
        Dim f = ModelloSalvato("D",
            "INSERT INTO FE (ID, PARTITA_IVA, CODICE_FISCALE, N_DOC, DATA_REG, IMPORTO, IMPOSTA) VALUES ('00000010215', 'RSSMRA80A01H501U', '1', '', 100, 22)",
            "INSERT INTO FE (ID, PARTITA_IVA, N_DOC, DATA_REG, IMPORTO, IMPOSTA) VALUES ('80000000002', '2', '03/05/2015', 1005, 222)",
            "INSERT INTO FE (ID, PARTITA_IVA, N_DOC, IMPORTO, IMPOSTA) VALUES ('00000010215', '3', 1005, 223)",
            "INSERT INTO FE (ID, DOC_RIEPILOGATIVO, N_DOC, IMPORTO, IMPOSTA) VALUES ('X', '', 0, 0)",
            "INSERT INTO NE (ID, PARTITA_IVA, N_DOC, IMPORTO, IMPOSTA) VALUES ('00000010215', '5', -500, -111)",
            "INSERT INTO NE (ID, PARTITA_IVA, N_DOC, IMPORTO, IMPOSTA) VALUES ('00000010215', '6', -500, -112)",
            "INSERT INTO DF (ID, CF, DATA_OP, IMPORTO) VALUES ('RSSMRA80A01H501U', '03/05/2016', 3600)",
            "INSERT INTO DF (ID, CF, DATA_OP, IMPORTO) VALUES ('RSSMRA80A01H501U', '03/05/2016', 3599)",
            "INSERT INTO SE (ID, DENOMINAZIONE, CITTA_SEDE_LEGALE, STATO_ESTERO_SEDE_LEGALE, N_DOC, DATA_REG, IMPORTO) VALUES ('Delta SA', 'Bern', '004', '7', '03/05/2017', 100)")
        Rispondi()
        ' Called directly, without the save command. The log lists anomalies section by section,
        ' in record order.
        f.ControlloFormale()
        Assert.Equal({"FE record 1 - Indicare solo uno tra 'Codice fiscale' e 'Partita iva' (i campi sono alternativi).",
                      "FE record 2 - Campo 'Partita IVA' formalmente errato.",
                      "FE record 2 - Anno registrazione differente dall'anno di riferimento del modello (2016).",
                      "FE record 3 - L'imposta non può essere superiore all'aliquota massima dell'importo.",
                      "FE record 4 - Campo 'Numero documento' obbligatorio.",
                      "FE record 4 - Campo 'Importo o Imposta' devono essere maggiori o diversi da 0.",
                      "NE record 2 - L'imposta non può essere superiore all'aliquota massima dell'importo.",
                      "DF record 2 - Inserire un importo maggiore o uguale a 3.600 euro",
                      "SE record 1 - Anno registrazione differente dall'anno di riferimento del modello (2016).",
                      "SE record 1 - Campo 'Indirizzo sede legale' obbligatorio."}, File.ReadAllLines(LogFile))
        File.Delete(LogFile)
    End Sub

    <Fact>
    Public Sub EliminaModello()
        NuovaBase()
        NuovaAzienda()
        Dim f = ModelloSalvato("A", "INSERT INTO FA (ID, PIVA, N_ATTIVE, ATTIVE_IMPONIBILE) VALUES ('00000010215', 1, 100)",
                               "INSERT INTO SA (ID, CF, IMPORTO) VALUES ('RSSMRA80A01H501U', 4000)")
        Assert.Equal(1, f.rptcFA.RowCount)
        ' No leaves the filing in place.
        Comando(f, "cmdEliminaModello", DialogResult.No)
        Assert.Equal(1, CInt(Valore("SELECT COUNT(*) FROM AB_FRONTESPIZIO")))
        ' Yes removes the front page and its section rows, closes the filing and never asks to
        ' save changes.
        Comando(f, "cmdEliminaModello", DialogResult.Yes)
        Attendi()
        Assert.Equal({0, 0, 0}, {"AB_FRONTESPIZIO", "FA", "SA"}.Select(Function(t) CInt(Valore("SELECT COUNT(*) FROM " & t))))
        Assert.True(f.IsDisposed)
        Assert.True(MyProject.Forms.frmGestioneModello.Visible)
        Assert.DoesNotContain(Messaggi, Function(m) m = "Salvo le modifiche?")
    End Sub

    Private Shared Sub Se(ByVal d As frmSE)
        d.txtDENOMINAZIONE.Text = "Sigma srl" : d.txtCITTA_SEDE_LEGALE.Text = "Serravalle" : d.txtINDIRIZZO_SEDE_LEGALE.Text = "Via 1"
        ' A foreign counterpart with state 037 and a foreign VAT code; its 2017 dates match the
        ' year the SE filing proposes.
        d.cmbSTATO_ESTERO_SEDE_LEGALE.SelectedValue = "037" : d.txtCODICE_IVA.Text = "SM12345"
        d.txtN_DOC.Text = "9" : d.txtDATA_DOC.Text = "03/05/2017" : d.txtDATA_REG.Text = "03/05/2017" : d.txtIMPORTO.Value = 100 : d.txtIMPOSTA.Value = 22
    End Sub

    <Fact>
    Public Sub SanMarinoDaSceltaERicerca()
        NuovaBase()
        NuovaAzienda()
        Quando(Of frmSceltaModello)(Sub(d)
                                        ' With no SE filing saved yet, the first option, a new
                                        ' filing, is preselected.
                                        Assert.True(d.optModello1.Checked)
                                        d.OK_Button.PerformClick()
                                    End Sub)
        Dim f = Apri("SE")
        ' SE filings are monthly: the month box is enabled, and the year proposed is 2017.
        Assert.Equal({"X", "2017", "True"}, {f.lblSE.Text, f.lblANNO.Text, CStr(f.udMese.Enabled)})
        Riga(Of frmSE)(f, 11, AddressOf Se)
        f.udMese.Text = "05"
        Comando(f, "cmdSalva", DialogResult.No, DialogResult.No)
        Assert.Equal("05", CStr(Valore("SELECT MESE FROM AB_FRONTESPIZIO WHERE TIPO_DATI='SE' AND SE010=1")))
        Comando(f, "cmdCambiaModello")
        ' a new one proposes the next month
        Quando(Of frmSceltaModello)(Sub(d)
                                        d.optModello1.Checked = True
                                        d.OK_Button.PerformClick()
                                    End Sub)
        f = Apri("SE")
        ' A new SE filing proposes the month after the saved one, with no ID and no rows.
        Assert.Equal({"06", "", "0"}, {f.udMese.Text, f.lblID.Text, CStr(f.rptcSE.RowCount)})
        Comando(f, "cmdCambiaModello", DialogResult.No)
        ' the saved one, picked in frmRicerca
        Quando(Of frmSceltaModello)(Sub(d)
                                        ' Once an SE filing is saved, the second option is
                                        ' preselected and leads to frmRicerca.
                                        Assert.True(d.optModello2.Checked)
                                        d.OK_Button.PerformClick()
                                    End Sub)
        Quando(Of frmRicerca)(Sub(r)
                                  Assert.Equal("05", r.rptcListaCerca.GetDataRows()(0).Cells("Periodo").Text)
                                  ' Typing the period text filters the list down to the saved
                                  ' filing, and the double-click opens it.
                                  r.txtFiltro.Text = "mensile 05"
                                  Assert.Equal(1, r.rptcListaCerca.RowCount)
                                  DoppioClic(r.rptcListaCerca, 0)
                              End Sub)
        f = Apri("SE")
        Assert.Equal({"05", "1", "Sigma srl"}, {f.udMese.Text, CStr(f.rptcSE.RowCount), f.rptcSE.GetDataRows()(0).Cells("7) Denominazione/Ragione sociale").Text})
    End Sub

    <Fact>
    Public Sub ControparteDaAnagraficaEGriglie()
        NuovaBase()
        NuovaAzienda()
        Base.Execute("INSERT INTO _ANA_CLI_FOR (COGNOME, NOME) VALUES ('Rossi', 'Mario')")
        ' The second counterpart gets ID 2, which ID_ANA shows below.
        Base.Execute("INSERT INTO _ANA_CLI_FOR (DENOMINAZIONE, CITTA_SEDE_LEGALE, INDIRIZZO_SEDE_LEGALE, STATO_ESTERO_SEDE_LEGALE) VALUES ('Omega Ltd', 'Tirana', 'Rruga 5', '001')")
        Dim f = Apri("BL")
        Assert.Equal("X", f.lblBL.Text)
        Riga(Of frmBL)(f, 3, Sub(d)
                                 ' frmBL's lookup opens frmRicerca over _ANA_CLI_FOR. Filtering by
                                 ' city leaves one record, and its state code fills the combo with
                                 ' the country name.
                                 Quando(Of frmRicerca)(Sub(r)
                                                           Assert.Equal(2, r.rptcListaCerca.RowCount)
                                                           r.txtFiltro.Text = "tirana"
                                                           Assert.Equal(1, r.rptcListaCerca.RowCount)
                                                           DoppioClic(r.rptcListaCerca, 0)
                                                       End Sub)
                                 Premi(d, "cmdHelpAna")
                                 Assert.Equal({"Omega Ltd", "ALBANIA"}, {d.txtDENOMINAZIONE.Text, d.cmbSTATO_ESTERO_SEDE_LEGALE.Text})
                             End Sub)
        Dim r0 = f.rptcBL.GetDataRows()(0)
        ' ID_ANA links the row to counterpart 2, and the privileged-tax column is marked for it.
        Assert.Equal({"Omega Ltd", "X", "2"}, {r0.Cells("1.7) Denominazione/Ragione sociale").Text, r0.Cells("2.2) Op. con paesi con fisc. priv.").Text, CStr(r0.Cells("ID_ANA").Value)})
        Assert.Equal("1", f.lblBL003_1.Text)
        ' the bound section grid: a double-click opens the row in frmBL; the change goes to the row and to _ANA_CLI_FOR
        Quando(Of frmBL)(Sub(d)
                             Assert.Equal("Rruga 5", d.txtINDIRIZZO_SEDE_LEGALE.Text)
                             d.txtINDIRIZZO_SEDE_LEGALE.Text = "Rruga 6"
                             Premi(d, "cmdOK")
                         End Sub)
        ' The change is made in frmBL and updates record 2 in place, so the count stays 2.
        DoppioClic(f.rptcBL, 0)
        Assert.Equal("Rruga 6", f.rptcBL.GetDataRows()(0).Cells("1.10) Indirizzo estero della sede legale").Text)
        Assert.Equal("2|Rruga 6", CStr(Valore("SELECT (SELECT COUNT(*) FROM _ANA_CLI_FOR) || '|' || INDIRIZZO_SEDE_LEGALE FROM _ANA_CLI_FOR WHERE ID=2")))
    End Sub

    <Fact>
    Public Sub SostitutivaEAnnullamento()
        NuovaBase()
        NuovaAzienda()
        ' The saved filing is closed at once; only its data are needed below.
        ModelloSalvato("A", "INSERT INTO FA (ID, PIVA, N_ATTIVE, ATTIVE_IMPONIBILE) VALUES ('00000010215', 1, 100)").Dispose()
        Dim g = MyProject.Forms.frmGestioneModello
        g.Show()
        Attendi()
        g.optDATIAGGREGATI.Checked = True
        ' Aggregated data sent as a substitution, which enables the protocol to replace.
        g.optTipoInvio_1.Checked = True
        Assert.True(g.txtPROTOCOLLO_SOST_ANN.Enabled)
        g.txtPROTOCOLLO_SOST_ANN.Text = "123"
        Rispondi()
        g.cmdSpesometro.PerformClick()
        g.txtPROTOCOLLO_SOST_ANN.Text = "17010112345678901"
        g.cmdSpesometro.PerformClick()
        ' First the 3-character protocol fails the 17-character rule. Then, with 17 characters but
        ' no protocol of its own, the second check fails.
        Assert.Equal({"Campo protocollo telematico non corretto. Previsti 17 caratteri.", "Campo protocollo non corretto."}, Messaggi)
        g.txtPROTOCOLLO.Text = "42"
        ' With both protocols set, the substitute opens as a new filing, with no ID, carrying the
        ' saved filing's FA row.
        g.cmdSpesometro.PerformClick()
        Attendi()
        Dim f = MyProject.Forms.frmModello
        Assert.Equal({"X", "17010112345678901", "42", "", "1"}, {f.lblTIPOINVIO_1.Text, f.lblPROTOCOLLO_SOST_ANN.Text, f.lblPROTOCOLLO.Text, f.lblID.Text, CStr(f.rptcFA.RowCount)})
        Comando(f, "cmdSalva", DialogResult.No, DialogResult.No)
        Comando(f, "cmdCambiaModello")
        Attendi()
        ' The substitute is saved as its own front page, with its own FA row.
        Assert.Equal(1, CInt(Valore("SELECT COUNT(*) FROM FA WHERE ID=(SELECT ID FROM AB_FRONTESPIZIO WHERE TIPOINVIO='1' AND PROTOCOLLO_SOST_ANN='17010112345678901' AND PROTOCOLLO='42')")))
        ' the saved substitute's protocols come back; a cancellation shows no section rows
        g = MyProject.Forms.frmGestioneModello
        ' Choosing substitution again refills the protocol from the saved substitute.
        g.optTipoInvio_1.Checked = True
        Assert.Equal("17010112345678901", g.txtPROTOCOLLO_SOST_ANN.Text)
        g.optTipoInvio_2.Checked = True
        g.txtPROTOCOLLO_SOST_ANN.Text = "17010112345678901"
        g.txtPROTOCOLLO.Text = "42"
        Rispondi()
        g.cmdSpesometro.PerformClick()
        Attendi()
        f = MyProject.Forms.frmModello
        ' A cancellation carries no rows; the FE tab is disabled while FA stays enabled.
        Assert.Equal({"X", "0", "False", "True"}, {f.lblTIPOINVIO_2.Text, CStr(f.rptcFA.RowCount), CStr(f.UiTabPageFE.Enabled), CStr(f.UiTabPageFA.Enabled)})
    End Sub

    <Fact>
    Public Sub TotaliDeiQuadri()
        NuovaBase()
        NuovaAzienda()
        ' DOC_RIEPILOGATIVO 'X' marks a summary document. FE and FR count rows without it in _1
        ' and with it in _2, so FR's one plain row and two summary rows give 1 and 2.
        Dim f = ModelloSalvato("D",
            "INSERT INTO FE (ID, DOC_RIEPILOGATIVO, IMPORTO) VALUES ('X', 100)",
            "INSERT INTO FE (ID, DOC_RIEPILOGATIVO, IMPORTO) VALUES ('', 100)",
            "INSERT INTO FR (ID, DOC_RIEPILOGATIVO, IMPORTO) VALUES ('X', 100)",
            "INSERT INTO FR (ID, DOC_RIEPILOGATIVO, IMPORTO) VALUES ('X', 100)",
            "INSERT INTO FR (ID, DOC_RIEPILOGATIVO, IMPORTO) VALUES ('', 100)",
            "INSERT INTO NR (ID, IMPORTO) VALUES (100)",
            "INSERT INTO DF (ID, IMPORTO) VALUES (1000000)")
        Assert.Equal({"1", "1", "1", "2", "1", "1"}, {f.lblFE004_1, f.lblFE004_2, f.lblFR005_1, f.lblFR005_2, f.lblNR007, f.lblDF008}.Select(Function(l) l.Text))
        Scheda(f, 7)
        ' The deleted FR row is a summary one, so only FR005_2 drops, to 1.
        Comando(f, "cmdElimina")
        Scheda(f, 8)
        Comando(f, "cmdElimina")
        Assert.Equal({"1", "1", "0", ""}, {f.lblFR005_1.Text, f.lblFR005_2.Text, f.lblNR007.Text, f.lblNR.Text})
        Comando(f, "cmdSalva", DialogResult.No)
        ' The saved front page keeps these counters and marks, including NR's 0. The DF row of
        ' 1000000 is saved with CONFERMA_IMPORTO 'X'.
        Assert.Equal("1 1 1 1 1 1 0 1 X", CStr(Valore("SELECT FE004_1 || ' ' || FE004_2 || ' ' || FR005_1 || ' ' || FR005_2 || ' ' || FE || ' ' || FR || ' ' || NR || ' ' || DF008 || ' ' || (SELECT CONFERMA_IMPORTO FROM DF) FROM AB_FRONTESPIZIO")))
    End Sub

    <Fact>
    Public Sub ColonneTipizzateSenzaRighi()
        NuovaBase()
        NuovaAzienda()
        Dim f = Apri("BL")
        ' dsBL is private and read by reflection. Even with no rows, the BL table already has
        ' typed columns.
        Dim t = CType(GetType(frmModello).GetField("dsBL", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), DataSet).Tables("BL")
        Assert.Equal(0, t.Rows.Count)
        Assert.Equal({GetType(Integer), GetType(String), GetType(Integer)}, {"A_IMPONIBILE", "OP_BL", "ID_ANA"}.Select(Function(c) t.Columns(c).DataType))
    End Sub

    ' A user's keystroke in a text box (what enables frmTabelle's save command).
    Private Shared Sub Tasto(ByVal c As Control)
        ' OnKeyPress is protected, so reflection calls it to raise KeyPress as a typed key would.
        GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {New KeyPressEventArgs("x"c)})
    End Sub

    <Fact>
    Public Sub TabelleDiRiferimento()
        NuovaBase()
        NuovaAzienda()
        Dim f = Apri("A")
        Comando(f, "PROVINCE")
        Dim t = Application.OpenForms.OfType(Of frmTabelle).Single()
        ' The base holds seven provinces; saving the new code makes eight.
        Assert.Equal(7, t.rptcListaTabella.RowCount)
        t.txtDato0.Text = "GE" : t.txtDato1.Text = "GENOVA" : Tasto(t.txtDato1)
        Comando(t, "cmdSalva")
        Assert.Equal({"GENOVA", "8"}, {CStr(Valore("SELECT DESCRIZIONE FROM _PROVINCE WHERE CODICE='GE'")), CStr(t.rptcListaTabella.RowCount)})
        ' Row 2 of the list is the added code, and the double-click loads it into the edit boxes.
        DoppioClic(t.rptcListaTabella, 2)
        Assert.Equal("GENOVA", t.txtDato1.Text)
        t.txtDato1.Text = "GENOVA CITTA" : Tasto(t.txtDato1)
        Comando(t, "cmdSalva")
        Assert.Equal("GENOVA CITTA", CStr(Valore("SELECT DESCRIZIONE FROM _PROVINCE WHERE CODICE='GE'")))
        t.txtDato0.Text = "GE"
        ' Delete works on the code in txtDato0, after a Yes.
        Comando(t, "cmdElimina", DialogResult.Yes)
        Assert.Equal({"0", "7"}, {CStr(Valore("SELECT COUNT(*) FROM _PROVINCE WHERE CODICE='GE'")), CStr(t.rptcListaTabella.RowCount)})
        Comando(t, "cmdStampa")
        Attendi()
        Assert.Contains(Application.OpenForms.Cast(Of Form), Function(x) TypeOf x Is frmPrintPreview AndAlso x.Visible)
        t.Close()
        ' After two more tables are opened there is still a single frmTabelle, now holding the
        ' five activity codes frmRicerca lists in the companies tests.
        Comando(f, "Paesi internazionali")
        Comando(f, "CODICEATTIVITA")
        Assert.Equal(5, Application.OpenForms.OfType(Of frmTabelle).Single().rptcListaTabella.RowCount)
    End Sub

    <Fact>
    Public Sub InformazioniEPriorita()
        Dim Ripristina = Imposta(Aggiornamento)
        Try
            NuovaBase()
            NuovaAzienda()
            ' The priority level stored here is what the about box shows.
            SaveSetting("MondoAbacoLiveUpdate", "Spesometro2017", "Priorità", "7")
            Dim f = Apri("A")
            Comando(f, "Informazioni Su...")
            Dim a = Application.OpenForms.OfType(Of frmAbout).Single()
            Assert.EndsWith(" - Livello: 7", a.Version.Text)
            Assert.False(a.sldPriorita.Visible)
            ' OnKeyUp is protected; raising F10 through it reveals the priority slider.
            GetType(Form).GetMethod("OnKeyUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(a, {New KeyEventArgs(Keys.F10)})
            Assert.True(a.sldPriorita.Visible)
            a.sldPriorita.Value = 0
            ' The handler targets the first modal form that is not a message box. It fills that
            ' form's text box and presses its accept button to confirm the change.
            Quando(Of Form)(Sub(i)
                                i.Controls.OfType(Of TextBox).First().Text = "LIVEUPDATE"
                                i.AcceptButton.PerformClick()
                            End Sub, Function(x) x.Modal AndAlso x.GetType().Name <> "MessageBoxForm")
            a.cmdOK.PerformClick()
            Assert.Contains("Variazione priorità accettata", Messaggi)
            Assert.True(a.IsDisposed)
            Assert.Equal("0", GetSetting("MondoAbacoLiveUpdate", "Spesometro2017", "Priorità"))
            ' read back by basModulo: priority 0 checks for updates even on a day already checked
            Esegui("INSERT INTO _COSTANTI (CODICE, DESCRIZIONE) VALUES ('AGGIORNAMENTO', @p0)", CStr(CDate(FormatDateTime(Now, DateFormat.ShortDate))))
            DeleteSetting("MondoAbacoLiveUpdate", "InfoProgramma")
            ControlloAggiornamentoSito(True)
            Assert.Equal("Spesometro2017", GetSetting("MondoAbacoLiveUpdate", "InfoProgramma", "NomeProgramma"))
        Finally
            Ripristina()
        End Try
    End Sub

    <Fact>
    Public Sub ControlloAggiornamenti()
        Dim Ripristina = Imposta(Aggiornamento)
        Try
            NuovaBase()
            NuovaAzienda()
            SaveSetting("MondoAbacoLiveUpdate", "Spesometro2017", "Priorità", "5")
            ' The last check is long before today, with priority 5, so the first automatic call
            ' checks and stores today.
            Base.Execute("INSERT INTO _COSTANTI (CODICE, DESCRIZIONE) VALUES ('AGGIORNAMENTO', '01/01/2017')")
            ' automatic: once a day
            ControlloAggiornamentoSito(True)
            Dim Oggi = CStr(CDate(FormatDateTime(Now, DateFormat.ShortDate)))
            Assert.Equal(Oggi, CStr(Valore("SELECT DESCRIZIONE FROM _COSTANTI WHERE CODICE='AGGIORNAMENTO'")))
            ' After the release key is deleted, a second call on the same day leaves it missing
            ' ("§" is the default returned for an absent key), so the automatic check ran only
            ' once.
            DeleteSetting("MondoAbacoLiveUpdate", "InfoProgramma", "RelProgramma")
            ControlloAggiornamentoSito(True)
            Assert.Equal("§", GetSetting("MondoAbacoLiveUpdate", "InfoProgramma", "RelProgramma", "§"))
            ' the command in frmModello checks at once
            Comando(Apri("A"), "Controlla Aggiornamenti")
            Dim v = My.Application.Info.Version
            ' RelProgramma keeps Major unpadded, then Minor and Revision as three digits each.
            ' Version 1.2.x.30 gives "1002030", unlike the fully padded _RELEASE text.
            Assert.Equal(v.Major & Format(v.Minor, "000") & Format(v.Revision, "000"), GetSetting("MondoAbacoLiveUpdate", "InfoProgramma", "RelProgramma"))
        Finally
            Ripristina()
        End Try
    End Sub
End Class
