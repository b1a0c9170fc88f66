' Companies: the list at start, master data, activity code lookup, open, delete, import.
Imports Spesometro2017.My

Public Class Aziende

    ''' <summary>
    ''' Counts a table's rows through Valore. The table name is pasted straight into the SQL, so it
    ''' is only called with fixed table names from these tests.
    ''' </summary>
    Private Shared Function Conta(ByVal Tabella As String) As Integer
        Return CInt(Valore("SELECT COUNT(*) FROM " & Tabella))
    End Function

    <Fact>
    Public Sub ElencoAllAvvio()
        NuovaBase()
        NuovaAzienda()
        NuovaAzienda("00000010215", "Beta spa")
        Dim f As New frmInputAzienda
        f.Show()
        Attendi()
        ' Column 0 of each list row holds the tax code. The company added second comes first, so
        ' the list is in tax-code order, not insertion order.
        Dim CF = f.rptcLista.GetDataRows().Select(Function(r) CStr(r.Cells(0).Value)).ToList()
        Assert.Equal({"00000010215", "01234567897"}, CF)
        ' Opening the list writes the current day into _COSTANTI under AGGIORNAMENTO. Both sides
        ' pass through the short date format and CDate, so the time of day drops out and the text
        ' uses the same culture.
        Assert.Equal(CStr(Valore("SELECT descrizione FROM _COSTANTI WHERE CODICE='AGGIORNAMENTO'")), CStr(CDate(FormatDateTime(Now, DateFormat.ShortDate))))
        f.Close()
    End Sub

    ' _RELEASE gets the running version once; companies and records of the 2016 database come over once.
    <Fact>
    Public Sub ConversioneDa2016()
        ' The 2016 database is the 2017 schema script plus one company with ABACO set and two
        ' counterparts: one known only by surname, one only by company name.
        Dim Db2016 = CreaDatabase(File.ReadAllText(Path.Combine(Radice, "003_Spesometro2017/src/Dati2017.sql")) &
            "INSERT INTO AB_AZIENDE (CodiceAna, CF, RS, Persona, ABACO) VALUES ('5', '01234567897', 'Alfa srl', 0, 1);" &
            "INSERT INTO _ANA_CLI_FOR (COGNOME, DENOMINAZIONE) VALUES ('Bianchi', ''), ('', 'Gamma spa');")
        ' Imposta writes each "program|section|key|value" setting and returns an action that
        ' restores the earlier values. That action runs in Finally whatever the outcome.
        Dim Ripristina = Imposta("Spesometro2016|Costanti|Connessione|" & Db2016, "Spesometro2017|Costanti|Conversione2016|No")
        Try
            NuovaBase()
            Dim v = GetType(frmInputAzienda).Assembly.GetName().Version
            ' The release row keeps Major, Minor and Revision as three-digit groups, and Build
            ' plays no part. For a version 1.2.x.30 the expected text is "001002030".
            Assert.Equal(Format(v.Major, "000") & Format(v.Minor, "000") & Format(v.Revision, "000"), Valore("SELECT Major||Minor||Revision FROM _RELEASE"))
            Assert.Equal("Alfa srl", Valore("SELECT RS FROM AB_AZIENDE WHERE CodiceAna='5' AND ABACO"))
            Assert.Equal(2, Conta("_ANA_CLI_FOR"))
            ' Running Conversioni again on the converted base still reports success. It adds no
            ' second _RELEASE row and no duplicate counterparts.
            Assert.True(Conversioni())
            Assert.Equal(1, Conta("_RELEASE"))
            Assert.Equal(2, Conta("_ANA_CLI_FOR"))
            ' A further fresh base gets no companies, so the 2016 companies are not brought over
            ' again.
            NuovaBase()
            Assert.Equal(0, Conta("AB_AZIENDE"))
        Finally
            Ripristina()
        End Try
    End Sub

    ' A new company opens an empty master-data form; with one company the single-company licence refuses.
    <Fact>
    Public Sub NuovaAziendaELicenza()
        NuovaBase()
        ' MyProject.Forms hands out the default instance and makes a new one once the old one is
        ' disposed. That is why f is fetched again after the list has closed.
        Dim f = MyProject.Forms.frmInputAzienda
        f.Show()
        Attendi()
        ' With no companies, the create command closes the list and opens an empty master-data
        ' form with no company code selected.
        f.cmdCreaNuova.PerformClick()
        Attendi()
        Dim g = MyProject.Forms.frmGestioneModello
        Assert.True(f.IsDisposed)
        Assert.True(g.Visible)
        Assert.Equal("", g.txtCF.Text & g.txtRS.Text & CodAnaAzienda)
        ' Answering No to the question asked on leaving writes nothing, as the count below shows.
        Rispondi(DialogResult.No)
        g.cmdCambioAzienda.PerformClick()
        Attendi()
        Assert.Equal(0, Conta("AB_AZIENDE"))
        NuovaAzienda()
        f = MyProject.Forms.frmInputAzienda
        ' The list is visible without any Show call, so leaving the master-data form reopens it.
        Assert.True(f.Visible)
        f.cmdCreaNuova.PerformClick()
        Attendi()
        ' Single also proves that exactly one licence form opens; the list stays open and no
        ' master-data form appears.
        Dim l = Application.OpenForms.OfType(Of frmLicenza).Single()
        Assert.StartsWith("Licenza monoaziendale", l.lblMessaggio.Text)
        Assert.True(f.Visible)
        Assert.Empty(Application.OpenForms.OfType(Of frmGestioneModello))
        Chiudi()
    End Sub

    ' Master data of a new company typed in and saved on closing; then changed to a legal person.
    <Fact>
    Public Sub DatiAnagrafici()
        NuovaBase()
        Dim g = MyProject.Forms.frmGestioneModello
        g.Show()
        g.txtCF.Text = "RSSMRA85T10A562S" : g.txtPARTITAIVA.Text = "01234567897" : g.txtCODATTIVITA.Text = "620100"
        g.txtCOGNOME.Text = "Rossi" : g.txtNOME.Text = "Mario" : g.optSessoF.Checked = True : g.txtDATANASCITA.Text = "10/12/1985"
        g.txtDDCodiceFiscale.Text = "VRDLGU70A01A944X" : g.cmbDDCodiceCarica.SelectedValue = "02" : g.txtDDCOGNOME.Text = "Verdi" : g.optDDSessoF.Checked = True
        g.txtINTERMEDIARIOCF.Text = "00000010215" : g.txtINTERMEDIARIONCAF.Text = "00000" : g.txtINTERMEDIARIORS.Text = "Studio"
        ' The queued Yes answers the save question asked when cmdCambioAzienda leaves the form.
        Rispondi(DialogResult.Yes)
        g.cmdCambioAzienda.PerformClick()
        Attendi()
        ' The new company gets code 0 and Persona 1 for a natural person. RS stays empty and the
        ' sex comes from the option buttons.
        Assert.Equal("0|RSSMRA85T10A562S|620100|1|Rossi|F|10/12/1985||02|Verdi|F|00000010215|00000", Valore("SELECT CodiceAna||'|'||CF||'|'||CODATTIVITA||'|'||Persona||'|'||COGNOME||'|'||SESSO||'|'||DATANASCITA||'|'||RS||'|'||DDCodiceCarica||'|'||DDCOGNOME||'|'||DDSesso||'|'||INTERMEDIARIOCF||'|'||INTERMEDIARIONCAF FROM AB_AZIENDE"))
        ' For a natural person, the list's name column joins surname and first name with a space.
        Assert.Equal("Rossi Mario", MyProject.Forms.frmInputAzienda.rptcLista.GetDataRows()(0).Cells(1).Value)
        ' Saved again: a legal person has no sex; without a declarant's code the declarant is cleared.
        Chiudi()
        ' Fetched again because Chiudi disposed the earlier instance; the save below changes the
        ' same row, code 0.
        g = MyProject.Forms.frmGestioneModello
        g.Show()
        ' optPersona2 marks a legal person, stored as Persona 0 below.
        g.optPersona2.Checked = True : g.txtRS.Text = "Rossi srl" : g.txtDDCodiceFiscale.Text = ""
        g.cmdCambioAzienda.PerformClick()
        Attendi()
        Assert.Equal("0|Rossi srl||0||", Valore("SELECT CodiceAna||'|'||RS||'|'||SESSO||'|'||Persona||'|'||DDCOGNOME||'|'||DDCodiceCarica FROM AB_AZIENDE"))
        Chiudi()
    End Sub

    ' Closing with "save" answered Yes, then the given answers (OK too: Mono's OK button has no
    ' DialogResult, so an unqueued OK box would stay open); the messages shown after the first.
    Private Shared Function Salva(ByVal g As frmGestioneModello, ByVal ParamArray Risposte() As DialogResult) As String
        ' Clearing first makes Skip(1) drop exactly the save question, so the result lists only
        ' the check messages. It is empty when the save goes through without any other message.
        Messaggi.Clear()
        Rispondi(DialogResult.Yes)
        Rispondi(Risposte)
        g.cmdCambioAzienda.PerformClick()
        Attendi()
        Return String.Join("|", Messaggi.Skip(1))
    End Function

    ' ControllaDati: check characters of tax code and VAT number (forcing offered), required fields.
    <Fact>
    Public Sub ControlloDati()
        NuovaBase()
        Dim g = MyProject.Forms.frmGestioneModello
        g.Show()
        ' The tax code differs from the accepted one only in its last character, and that is
        ' enough for the formal check to reject it.
        g.txtCF.Text = "RSSMRA85T10A562T" : g.txtPARTITAIVA.Text = "01234567897" : g.txtCODATTIVITA.Text = "620100" : g.txtCOGNOME.Text = "Rossi"
        ' Refusing the forcing stops the save and keeps the form open, so every later call here
        ' works on the same unsaved form.
        Assert.Equal("Campo 'codice fiscale' formalmente errato. Forzatura?", Salva(g, DialogResult.No))
        g.txtCF.Text = "01234567890"
        ' An 11-digit numeric value in the tax-code field is checked too, and rejected here.
        Assert.Equal("Campo 'codice fiscale' formalmente errato. Forzatura?", Salva(g, DialogResult.No))
        g.txtCF.Text = "RSSMRA85T10A562S" : g.txtPARTITAIVA.Text = "01234567890"
        Assert.Equal("Campo 'Partita IVA' formalmente errato. Forzatura?", Salva(g, DialogResult.No))
        g.txtPARTITAIVA.Text = "01234567897"
        ' With both codes valid, the required-field check runs next; OK closes its message box.
        Assert.Equal("Campo nome obbligatorio.", Salva(g, DialogResult.OK))
        g.txtNOME.Text = "Mario" : g.txtINTERMEDIARIOCF.Text = "RSSMRA85T10A562T"
        ' Forcing the delegate's tax code with Yes lets the check go on to the next field, which
        ' OK dismisses. StartsWith covers only the start of that second message.
        Assert.StartsWith("Campo 'codice fiscale del delegato' formalmente errato. Forzatura?|Campo 'N. Iscrizione", Salva(g, DialogResult.Yes, DialogResult.OK))
        ' A legal person needs a company name instead. Clearing the delegate's code removes its
        ' messages from the result.
        g.optPersona2.Checked = True : g.txtINTERMEDIARIOCF.Text = ""
        Assert.Equal("Campo Denominazione/Ragione Sociale obbligatorio.", Salva(g, DialogResult.OK))
        Assert.False(g.IsDisposed)
        Assert.Equal(0, Conta("AB_AZIENDE"))
        g.txtRS.Text = "Rossi srl"
        ' An empty result means only the save question appeared, after which the form closes.
        Assert.Equal("", Salva(g))
        Assert.True(g.IsDisposed)
        ' The surname typed earlier is not stored once the company is a legal person.
        Assert.Equal("RSSMRA85T10A562S|01234567897||Rossi srl", Valore("SELECT CF||'|'||PARTITAIVA||'|'||COGNOME||'|'||RS FROM AB_AZIENDE"))
        Chiudi()
    End Sub

    ' The activity code picked in frmRicerca, after filtering on typed text.
    <Fact>
    Public Sub CodiceAttivita()
        NuovaBase()
        Dim g = MyProject.Forms.frmGestioneModello
        g.Show()
        Dim Righe As New List(Of Integer)
        ' Quando runs its action when a frmRicerca opens, which cmdHelp3 does below. The list
        ' records the row count before and after the filter is typed.
        Quando(Of frmRicerca)(Sub(r)
                                  Righe.Add(r.rptcListaCerca.RowCount)
                                  r.txtFiltro.Text = "commerciali"
                                  Righe.Add(r.rptcListaCerca.RowCount)
                                  ' Row 1 is the second of the two filtered rows, and its code
                                  ' lands in the activity-code box.
                                  r.rptcListaCerca.Row = 1
                                  r.cmdOk.PerformClick()
                              End Sub)
        g.cmdHelp3.PerformClick()
        Assert.Equal({5, 2}, Righe)
        Assert.Equal("692012", g.txtCODATTIVITA.Text)
        Chiudi()
    End Sub

    ' A company opened from the list (double-click, or the button) shows its data; closing goes back.
    <Fact>
    Public Sub ApriAzienda()
        NuovaBase()
        ' The positional arguments describe a natural person (the True after the phone numbers)
        ' with an activity code typed with dots. The code shows without dots below.
        SalvaAB_AZIENDE("RSSMRA85T10A562S", "01234567897", "62.01.00", "r@x.it", "051", "052", True, "Rossi", "Mario", "F", "10/12/1985", "Bologna", "BO", "",
                        "VRDLGU70A01A944X", "01", "01/01/2017", "", "Verdi", "Luigi", "M", "01/01/1970", "Bologna", "BO", "", "00000010215", "00000", "Studio", False, "", False, False)
        NuovaAzienda("00000010215", "Beta spa")
        Dim f = MyProject.Forms.frmInputAzienda
        f.Show()
        Attendi()
        ' Rows follow tax-code order, so row 1 is the company saved just above, with code 0.
        DoppioClic(f.rptcLista, 1)
        Attendi()
        Dim g = MyProject.Forms.frmGestioneModello
        Assert.True(f.IsDisposed)
        Assert.Equal("RSSMRA85T10A562S|620100|True|Rossi|True|01|Verdi|Studio", String.Join("|", g.txtCF.Text, g.txtCODATTIVITA.Text, g.optPersona1.Checked, g.txtCOGNOME.Text, g.optSessoF.Checked, g.cmbDDCodiceCarica.SelectedValue, g.txtDDCOGNOME.Text, g.txtINTERMEDIARIORS.Text))
        g.txtEMAIL.Text = "n@x.it"
        Messaggi.Clear()
        ' Nothing is queued: leaving an existing company after an edit saves without any question,
        ' as the empty Messaggi shows.
        Rispondi()
        g.cmdCambioAzienda.PerformClick()
        Attendi()
        Assert.Empty(Messaggi)
        Assert.Equal("n@x.it", Valore("SELECT EMAIL FROM AB_AZIENDE WHERE CodiceAna='0'"))
        f = MyProject.Forms.frmInputAzienda
        Assert.True(f.Visible)
        ' Row 0 is the other company, code 1, which cmdGestioneIntrastat opens just as a
        ' double-click would.
        f.rptcLista.Row = 0
        f.cmdGestioneIntrastat.PerformClick()
        Attendi()
        g = MyProject.Forms.frmGestioneModello
        Assert.Equal("1|Beta spa|True", String.Join("|", CodAnaAzienda, g.txtRS.Text, g.optPersona2.Checked))
        Chiudi()
    End Sub

    ' Deleting a company takes its filings and section rows, and nothing of the other company.
    <Fact>
    Public Sub EliminaAzienda()
        NuovaBase()
        NuovaAzienda()
        NuovaAzienda("00000010215", "Beta spa")
        ' Each of these tables is keyed by CodiceAna; each gets one row for code 0 and one for
        ' code 1.
        Dim Tabelle = {"AB_FRONTESPIZIO", "FA", "SA", "BL", "FE", "NE", "DF", "FR", "NR", "FN", "TU", "SE"}
        For Each t In Tabelle
            Base.Execute("INSERT INTO " & t & " (CodiceAna) VALUES ('0'), ('1')")
        Next
        Dim f = MyProject.Forms.frmInputAzienda
        f.Show()
        Attendi()
        ' Row 1 is the company with code 0, sorted after the other by tax code.
        f.rptcLista.Row = 1
        ' With No the delete is refused and both companies stay; the question names the company.
        Rispondi(DialogResult.No)
        f.cmdEliminaAzienda.PerformClick()
        Assert.Equal(2, Conta("AB_AZIENDE"))
        Assert.Contains("l'azienda Alfa srl verranno eliminati", Messaggi.Last())
        Rispondi(DialogResult.Yes)
        f.cmdEliminaAzienda.PerformClick()
        ' Only code 1 remains, in the companies table and in every per-company table.
        Assert.Equal("1", Valore("SELECT group_concat(CodiceAna) FROM AB_AZIENDE"))
        For Each t In Tabelle
            Assert.Equal("1", Valore("SELECT group_concat(CodiceAna) FROM " & t))
        Next
        ' The list drops the deleted row without being reopened.
        Assert.Equal(1, f.rptcLista.RowCount)
        Chiudi()
    End Sub

    ' The programs registered in the settings: the offer at start, then the ticked companies imported.
    <Fact>
    Public Sub ImportaAziende()
        NuovaBase()
        ' A fresh folder per run holds the two databases that the connection settings point to.
        Dim Cartella = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Cartella)
        ' The 'BASE' company, and A03 with no master-data row, never appear in the list checked
        ' below. A02's name field pads the surname to 60 characters before the first name, and the
        ' import splits it there.
        Dim Abaco = CreaDatabase("CREATE TABLE Aziende (CodiceAz TEXT); INSERT INTO Aziende VALUES ('BASE'), ('A01'), ('A02'), ('A03');" &
            "CREATE TABLE Anagrafiche (CodiceAna TEXT, CodiceFiscale TEXT, PartitaIVA TEXT, RagioneSociale TEXT, Persona INTEGER, Email TEXT, Telefono1 TEXT, Fax TEXT);" &
            "INSERT INTO Anagrafiche VALUES ('BASE', '', '', 'Base', 0, '', '', ''), ('A01', '01234567897', '01234567897', 'Alfa srl', 0, '', '', ''), " &
            "('A02', 'RSSMRA85T10A562S', '00000010215', '" & "Rossi".PadRight(60) & "Mario', 1, 'r@x.it', '051', '052');")
        Dim Mondo = "CREATE TABLE Aziende (CodiceAna INTEGER, CodiceFiscale TEXT, RagioneSociale TEXT, PartitaIVA TEXT, Email TEXT, Telefono1 TEXT, Fax TEXT);"
        ' Both files sit in the same folder under fixed names, one reached through the
        ' Fatturazione setting and one through Parcellazione.
        CreaDatabase(Mondo & "INSERT INTO Aziende VALUES (7, '01234567897', 'Gamma snc', '01234567897', 'g@x.it', '', '');", Path.Combine(Cartella, "DatiNET.mdb"))
        CreaDatabase(Mondo & "INSERT INTO Aziende VALUES (9, '00000010215', 'Delta studio', '00000010215', '', '', '');", Path.Combine(Cartella, "DatiParcNET.mdb"))
        Dim Ripristina = Imposta("AbaAziendale|Costanti|CartellaProgramma|" & Cartella, "AbaAziendale|Costanti|PathDBAccess|" & Abaco,
                                 "Fatturazione|Costanti|Connessione|" & Cartella, "Parcellazione|Costanti|Connessione|" & Cartella)
        Try
            ' No refuses the import offered when the list opens, and that offer is the only
            ' message shown.
            Rispondi(DialogResult.No)
            Dim f = MyProject.Forms.frmInputAzienda
            f.Show()
            Attendi()
            Assert.Equal("Vuoi importare le aziende di Abaco Enterprise?", Messaggi.Single())
            Dim Elenco = ""
            Quando(Of frmImportAziendaAbaco)(Sub(d)
                                                 ' Columns 1 to 6 of each row are tax code, name,
                                                 ' source code, and one mark for each source: the
                                                 ' Abaco database, the Fatturazione file and the
                                                 ' Parcellazione file.
                                                 Elenco = String.Join(";", d.rptcListaAziende.GetDataRows().Select(Function(r) String.Join(",", Enumerable.Range(1, 6).Select(Function(i) Trim(CStr(r.Cells(i).Value))))))
                                                 Dim v = CType(d.rptcListaAziende.Controls(0), DataGridView)
                                                 ' Column 0 is the tick box. Rows 1 to 3 are ticked
                                                 ' and row 0 is left out, so that company is not
                                                 ' imported.
                                                 For i = 1 To 3
                                                     v(0, i).Value = True
                                                 Next
                                                 d.cmdCreaNuova.PerformClick()
                                             End Sub)
            f.cmdImportaAbaco.PerformClick()
            Assert.Equal("01234567897,Alfa srl,A01,X,,;RSSMRA85T10A562S," & "Rossi".PadRight(60) & "Mario,A02,X,,;01234567897,Gamma snc,7,,X,;00000010215,Delta studio,9,,,X", Elenco)
            ' Column 2 of the list shows the company code, and the imported companies keep their
            ' source codes.
            Assert.Equal("7,9,A02", String.Join(",", f.rptcLista.GetDataRows().Select(Function(r) CStr(r.Cells(2).Value)).OrderBy(Function(c) c)))
            ' Imported names are upper-cased, and each source sets only its own flag among ABACO,
            ' GESTIONALE and PARCELLAZIONE.
            Assert.Equal("7|GAMMA SNC|0|1|0;9|DELTA STUDIO|0|0|1", Valore("SELECT group_concat(CodiceAna||'|'||RS||'|'||ABACO||'|'||GESTIONALE||'|'||PARCELLAZIONE, ';') FROM AB_AZIENDE WHERE NOT ABACO"))
            ' trim removes the padding left by the 60-character split. The VAT number, email and
            ' natural-person flag come over unchanged.
            Assert.Equal("ROSSI|MARIO|1|1|00000010215|r@x.it", Valore("SELECT trim(COGNOME)||'|'||NOME||'|'||Persona||'|'||ABACO||'|'||PARTITAIVA||'|'||EMAIL FROM AB_AZIENDE WHERE CodiceAna='A02'"))
        Finally
            Ripristina()
            Chiudi()
        End Try
    End Sub

    ' Help commands hand their link to ApriLink; stand-in openers in PATH record what they get.
    <Fact>
    Public Sub Guida()
        NuovaBase()
        Dim Cartella = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Cartella)
        ' Each script appends its arguments as one line of aperti.txt.
        Dim Registro = Path.Combine(Cartella, "aperti.txt")
        For Each n In {"xdg-open", "rundll32.exe"}
            ' Both names get the same shell script; chmod makes it executable so the PATH lookup
            ' can run it.
            File.WriteAllText(Path.Combine(Cartella, n), "#!/bin/sh" & vbLf & "echo ""$*"" >> " & Registro & vbLf)
            Process.Start("chmod", "+x " & Path.Combine(Cartella, n)).WaitForExit()
        Next
        Dim Percorso = Environment.GetEnvironmentVariable("PATH")
        ' The folder goes in front of PATH, with the Unix separator, so these scripts are found
        ' before any system opener.
        Environment.SetEnvironmentVariable("PATH", Cartella & ":" & Percorso)
        Try
            Dim f = MyProject.Forms.frmInputAzienda
            f.Show()
            Attendi()
            f.cmdHelp.PerformClick()
            f.cmdFaq.PerformClick()
            f.cmdIstruzioni_Ministeriali.PerformClick()
            ' The openers run as separate processes, so the test polls every 100 ms for up to five
            ' seconds until three lines are written.
            Dim Fine = Now.AddSeconds(5)
            Do While (Not File.Exists(Registro) OrElse File.ReadAllLines(Registro).Length < 3) AndAlso Now < Fine
                Attendi(100)
            Loop
            Dim Aperti = File.ReadAllLines(Registro)
            ' Sorting gives a fixed order whatever order the processes finish in.
            Array.Sort(Aperti)
            ' The manual's local path may have a backslash between folder names, and its spaces
            ' come out as '+'.
            Assert.Matches("Modelli\\?Pagine\\?Istruzioni\+al\+modello\+polivalente\.pdf$", Aperti(0))
            Assert.EndsWith("/spesometro/faq.aspx", Aperti(1))
            Assert.EndsWith("/spesometro/manuale.aspx", Aperti(2))
        Finally
            Environment.SetEnvironmentVariable("PATH", Percorso)
            Chiudi()
        End Try
    End Sub

    ' SalvaAB_AZIENDE inserts, then updates the same company; CreaCodiceAzienda skips a taken code.
    <Fact>
    Public Sub CodiciAzienda()
        NuovaBase()
        NuovaAzienda()
        ' This uses the same tax code as the company made by NuovaAzienda, so the call updates row
        ' 0 instead of adding a row.
        SalvaAB_AZIENDE("01234567897", "01234567897", "", "", "", "", False, "", "", "", "", "", "", "Alfa spa", "", "", "", "", "", "", "", "", "", "", "", "", "", "", False, "", False, False)
        Assert.Equal("0|Alfa spa", Valore("SELECT group_concat(CodiceAna||'|'||RS) FROM AB_AZIENDE"))
        Base.Execute("INSERT INTO AB_AZIENDE (CodiceAna) VALUES ('2')")
        ' With codes 0 and 2 taken, the next code is 3, not the free 1: the new code follows the
        ' highest one.
        Assert.Equal("3", CreaCodiceAzienda())
    End Sub
End Class
