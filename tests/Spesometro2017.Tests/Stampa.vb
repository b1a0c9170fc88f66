' Printing: the filing's model and the commitment to transmit, as PDFs on the Desktop; missing templates.
Imports System.Text.RegularExpressions

Public Class Stampa
    Private Shared ReadOnly Scrivania As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)

    ' A company with an intermediary and an aggregated filing with an FA and an SA row, opened from
    ' frmGestioneModello; the templates beside the database as start.sh puts them.
    Private Shared Function Modello() As frmModello
        NuovaBase()
        Dim Pagine = Path.Combine(Path.GetDirectoryName(CartellaDtb), "Modelli", "Pagine")
        Directory.CreateDirectory(Pagine)
        For Each p In Directory.GetFiles(Path.Combine(Radice, "001_DllModello2017/Modelli/Pagine"), "*.pdf")
            File.Copy(p, Path.Combine(Pagine, Path.GetFileName(p)), True)
        Next
        NuovaAzienda(Intermediario:="RSSMRA80A01H501U", NumeroCaf:="00000", NomeIntermediario:="Studio Rossi")
        Esegui("INSERT INTO AB_FRONTESPIZIO (CodiceAna, ANNO, TIPOINVIO, TIPO_DATI, DATAIMPEGNO, TIPO_IMPEGNO) VALUES (@p0, '2016', '0', 'A', '15/02/2017', '1')", CodAnaAzienda)
        Dim ID = Valore("SELECT MAX(ID) FROM AB_FRONTESPIZIO")
        Esegui("INSERT INTO FA (ID, CodiceAna, PROGRESSIVO, PIVA, N_ATTIVE, ATTIVE_IMPONIBILE, ATTIVE_IMPOSTA) VALUES (@p0, @p1, 1, '00000010215', 2, 1234, 271)", ID, CodAnaAzienda)
        Esegui("INSERT INTO SA (ID, CodiceAna, PROGRESSIVO, CF, N_OPERAZIONI, IMPORTO) VALUES (@p0, @p1, 1, 'VRDLGU70A01A944X', 1, 5678)", ID, CodAnaAzienda)
        Return Apri("A")
    End Function

    ' Clicks the command's item, answering No to the formal check the save asks for; returns the text of each page of the PDF left on the Desktop as Nome.
    Private Shared Function Stampa(ByVal f As frmModello, ByVal Chiave As String, ByVal Nome As String) As String()
        Dim Pdf = Path.Combine(Scrivania, Nome)
        File.Delete(Pdf)
        Messaggi.Clear()
        Comando(f, Chiave, DialogResult.No)
        Attendi()
        Assert.True(f.Enabled)
        Try
            Dim p = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & Pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim Testo = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return Regex.Replace(Testo, "[ \n]+", " ").Split(ChrW(12)).Select(Function(t) t.Trim()).ToArray()
        Finally
            File.Delete(Pdf)
        End Try
    End Function

    ' Template 1, the cover, the FA and SA pages, the totals; the save before printing counts the modules.
    <Fact>
    Public Sub StampaModello()
        Dim f = Modello()
        Dim p = Stampa(f, "cmdStampaModello", "Modello.pdf")
        Assert.Equal(6, p.Length)
        Assert.Equal("", p(0))
        Assert.Contains("0 1 2 3 4 5 6 7 8 9 7 2016", p(1))
        Assert.Contains("Alfa srl R S S M R A 8 0 A 0 1 H 5 0 1 U", p(1))
        Assert.Contains("0 0 0 0 0 0 1 0 2 1 5 2 0 " & FormatNumber(1234, 0) & " 271", p(2))
        Assert.Contains("V R D L G U 7 0 A 0 1 A 9 4 4 X 1 " & FormatNumber(5678, 0), p(3))
        Assert.StartsWith("01234567897 0 0 0 0 0 0 0 1 1 1 0", p(4))
        Assert.Equal("1|1", Valore("SELECT FA001||'|'||SA002 FROM AB_FRONTESPIZIO"))
        Assert.Empty(Application.OpenForms.OfType(Of DllModello2017.frmAgg))
        Chiudi()
    End Sub

    ' Two commitment pages with the intermediary and the company, the cover, the totals (FA001, SA002); the
    ' company has no e-mail, phone, fax or person's data (NULL).
    <Fact>
    Public Sub StampaImpegno()
        Dim f = Modello()
        Esegui("UPDATE AB_AZIENDE SET EMAIL=NULL, TELEFONO=NULL, FAX=NULL, COGNOME=NULL, NOME=NULL, COMUNENASCITA=NULL, PROVINCIANASCITA=NULL")
        Dim p = Stampa(f, "cmdStampaImpegno", "impegnoatrasmettere.pdf")
        Assert.Equal(5, p.Length)
        For i = 0 To 1
            Assert.Equal("Studio Rossi RSSMRA80A01H501U 00000 Modello di Comunicazione Polivalente 2016 Alfa srl 01234567897 15/02/2017", p(i))
        Next
        Assert.Contains("Alfa srl R S S M R A 8 0 A 0 1 H 5 0 1 U", p(2))
        Assert.StartsWith("01234567897 0 0 0 0 0 0 0 1 1 1 0", p(3))
        Chiudi()
    End Sub

    ' The templates' check stops at the first missing page and names it; the commitment needs its own.
    <Fact>
    Public Sub ModelloMancante()
        Dim Cartella = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Cartella)
        For Each n In Enumerable.Range(1, 15).Where(Function(i) i <> 5)
            File.Copy(Path.Combine(Radice, "001_DllModello2017/Modelli/Pagine", n & ".pdf"), Path.Combine(Cartella, n & ".pdf"))
        Next
        DllModello2017.basModulo.PathModelli = Cartella
        Messaggi.Clear()
        Rispondi()
        Assert.False(New DllModello2017.clsModelloComunicazione2017().ControlloEsistezaModelli())
        Assert.Equal({"File " & Cartella & "\5.pdf inesistente."}, Messaggi)
        Assert.False(New DllModello2017.clsModelloImpegnoATrasmettere2017().ControlloEsistezaModelli())
    End Sub
End Class
