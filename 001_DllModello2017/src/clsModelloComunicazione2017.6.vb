Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports PDFCreatorPilotLib
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Partial Public Class clsModelloComunicazione2017

    ''' <summary>
    ''' Fills one page from six blocks of 13 Dato entries. Block k (0 to 5) reads Dato(3 + 13k) to
    ''' Dato(14 + 13k). For example, block 2 starts at Dato(16) and block 6 ends at Dato(79). So
    ''' Dato needs at least 80 elements, NMod at least 8, and each PartitaIvaCli array at least 11,
    ''' or an IndexOutOfRangeException ends the page before it is saved.
    ''' </summary>
    Private Sub ScriviFoglio6(ByVal Dato() As String, ByVal CodiceFiscale As String, ByVal NMod() As String, ByVal PartitaIvaCli1 As String(), ByVal PartitaIvaCli2() As String, ByVal PartitaIvaCli3() As String, ByVal PartitaIvaCli4() As String, ByVal PartitaIvaCli5() As String, ByVal PartitaIvaCli6() As String)

        Dim dd As PDFCreatorPilotLib.PDFDocument4
        Dim CampoDaScrivere As String
        Dim MioCampo As ListViewItem
        Dim Punto As Integer

        dd = New PDFCreatorPilotLib.PDFDocument4()
        MioCampo = New ListViewItem
        CampoDaScrivere = ""

        dd.SetLicenseData("ExampleLicensee", "LICENSE-KEY-PLACEHOLDER")
        ' The template file 7.pdf must exist in PathModelli. It is opened with an empty password,
        ' and every coordinate below is in that template's layout.
        dd.Open(PathModelli & "\7.pdf", "")

        'Questo è il codice fiscale
        '==========================

        dd.ShowTextAt(108, 32, CodiceFiscale)

        'Questi sono i numeri dei moduli di cui fa parte il quadro
        '=========================================================

        ' Scrive Numeri Modulo 
        Punto = 452
        ' Eight module-number boxes, 14 points apart, from X 452 to X 550.
        dd.ShowTextAt(Punto, 32, NMod(0))
        For CicloAttivita As Integer = 1 To 7
            Punto = Punto + 14
            dd.ShowTextAt(Punto, 32, NMod(CicloAttivita))
        Next


        ' Codice fiscale cliente altro da quello percipiente
        Punto = 140
        ' Each character goes into its own box, 14 points apart: 11 boxes from X 140 to X 280. A
        ' shorter array must still hold 11 elements, for example empty strings.
        dd.ShowTextAt(Punto, 74, PartitaIvaCli1(0))
        For i As Integer = 1 To 10
            Punto = Punto + 14
            dd.ShowTextAt(Punto, 74, PartitaIvaCli1(i))
        Next


        'Tipo Documento
        dd.ShowTextAt(303, 74, Dato(3))

        'Anno
        dd.ShowTextAt(330, 74, Dato(4))

        'Numero
        dd.ShowTextAt(358, 74, Dato(5))

        'Data
        dd.ShowTextAt(396, 74, Dato(6))

        'Imponibile
        dd.ShowTextAt(454, 74, Dato(7))
        'imposte
        dd.ShowTextAt(478, 74, Dato(8))

        'ritenute
        dd.ShowTextAt(508, 74, Dato(9))

        'Causale
        dd.ShowTextAt(158, 108, Dato(10))

        'Valore Dichiarato Imponibile
        dd.ShowTextAt(220, 108, Dato(11))

        'Soggetto attivo
        dd.ShowTextAt(280, 108, Dato(12))

        'Importo ritenute a titolo d'imposta
        Try

            ' Each withholding amount is written on its own, so one that is not numeric, such as an
            ' empty one, leaves only its own box blank. FormatNumber with 0 decimals rounds the
            ' amount and adds the current culture's group separators before FormattaADestra gets it
            ' with width 30.
            ScriviImporto(dd, 328, 108, Dato(13))


            'Importo altre ritenute indicate 
            ScriviImporto(dd, 450, 108, Dato(14))
        Catch ex As Exception

        End Try

        '============================================================================
        'SECONDO BLOCCO
        '============================================================================
        ' Codice fiscale cliente altro da quello percipiente
        Punto = 140
        ' The Y coordinates match the template rows (74, 146, 218, 292, 362, 436, with second
        ' lines at 108, 180, 252, 322, 394, 468). They are not evenly spaced, so they cannot be
        ' computed from the block number.
        dd.ShowTextAt(Punto, 146, PartitaIvaCli2(0))
        For i As Integer = 1 To 10
            Punto = Punto + 14
            dd.ShowTextAt(Punto, 146, PartitaIvaCli2(i))
        Next


        'Tipo Documento
        dd.ShowTextAt(303, 146, Dato(16))

        'Anno
        dd.ShowTextAt(330, 146, Dato(17))

        'Numero
        dd.ShowTextAt(358, 146, Dato(18))

        'Data
        dd.ShowTextAt(396, 146, Dato(19))

        'Imponibile
        dd.ShowTextAt(454, 146, Dato(20))
        'imposte
        dd.ShowTextAt(478, 146, Dato(21))

        'ritenute
        dd.ShowTextAt(508, 146, Dato(22))

        'Causale
        dd.ShowTextAt(158, 180, Dato(23))

        'Valore Dichiarato Imponibile
        dd.ShowTextAt(220, 180, Dato(24))

        'Soggetto attivo
        dd.ShowTextAt(280, 180, Dato(25))

        'Importo ritenute a titolo d'imposta
        Try

            ScriviImporto(dd, 328, 180, Dato(26))
            'Importo altre ritenute indicate 
            ScriviImporto(dd, 450, 180, Dato(27))
        Catch ex As Exception

        End Try
        '============================================================================
        'TERZO BLOCCO
        '============================================================================
        ' Codice fiscale cliente altro da quello percipiente
        Punto = 140
        dd.ShowTextAt(Punto, 218, PartitaIvaCli3(0))
        For i As Integer = 1 To 10
            Punto = Punto + 14
            dd.ShowTextAt(Punto, 218, PartitaIvaCli3(i))
        Next


        'Tipo Documento
        dd.ShowTextAt(303, 218, Dato(29))

        'Anno
        dd.ShowTextAt(330, 218, Dato(30))

        'Numero
        dd.ShowTextAt(358, 218, Dato(31))

        'Data
        dd.ShowTextAt(396, 218, Dato(32))

        'Imponibile
        dd.ShowTextAt(454, 218, Dato(33))
        'imposte
        dd.ShowTextAt(478, 218, Dato(34))

        'ritenute
        dd.ShowTextAt(508, 218, Dato(35))

        'Causale
        dd.ShowTextAt(158, 252, Dato(36))

        'Valore Dichiarato Imponibile
        dd.ShowTextAt(220, 252, Dato(37))

        'Soggetto attivo
        dd.ShowTextAt(280, 252, Dato(38))

        'Importo ritenute a titolo d'imposta
        Try

            ScriviImporto(dd, 328, 252, Dato(39))
            'Importo altre ritenute indicate 
            ScriviImporto(dd, 450, 252, Dato(40))
        Catch ex As Exception

        End Try
        '============================================================================
        'QUARTO BLOCCO
        '============================================================================
        ' Codice fiscale cliente altro da quello percipiente
        Punto = 140
        dd.ShowTextAt(Punto, 292, PartitaIvaCli4(0))
        For i As Integer = 1 To 10
            Punto = Punto + 14
            dd.ShowTextAt(Punto, 292, PartitaIvaCli4(i))
        Next


        'Tipo Documento
        dd.ShowTextAt(303, 292, Dato(42))

        'Anno
        dd.ShowTextAt(330, 292, Dato(43))

        'Numero
        dd.ShowTextAt(358, 292, Dato(44))

        'Data
        dd.ShowTextAt(396, 292, Dato(45))

        'Imponibile
        dd.ShowTextAt(454, 292, Dato(46))
        'imposte
        dd.ShowTextAt(478, 292, Dato(47))

        'ritenute
        dd.ShowTextAt(508, 292, Dato(48))

        'Causale
        dd.ShowTextAt(158, 322, Dato(49))

        'Valore Dichiarato Imponibile
        dd.ShowTextAt(220, 322, Dato(50))

        'Soggetto attivo
        dd.ShowTextAt(280, 322, Dato(51))

        'Importo ritenute a titolo d'imposta
        Try

            ScriviImporto(dd, 328, 322, Dato(52))
            'Importo altre ritenute indicate 
            ScriviImporto(dd, 450, 322, Dato(53))
        Catch ex As Exception

        End Try
        '============================================================================
        'QUINTO BLOCCO
        '============================================================================
        ' Codice fiscale cliente altro da quello percipiente
        Punto = 140
        dd.ShowTextAt(Punto, 362, PartitaIvaCli5(0))
        For i As Integer = 1 To 10
            Punto = Punto + 14
            dd.ShowTextAt(Punto, 362, PartitaIvaCli5(i))
        Next


        'Tipo Documento
        dd.ShowTextAt(303, 362, Dato(55))

        'Anno
        dd.ShowTextAt(330, 362, Dato(56))

        'Numero
        dd.ShowTextAt(358, 362, Dato(57))

        'Data
        dd.ShowTextAt(396, 362, Dato(58))

        'Imponibile
        dd.ShowTextAt(454, 362, Dato(59))
        'imposte
        dd.ShowTextAt(478, 362, Dato(60))

        'ritenute
        dd.ShowTextAt(508, 362, Dato(61))

        'Causale
        dd.ShowTextAt(158, 394, Dato(62))

        'Valore Dichiarato Imponibile
        dd.ShowTextAt(220, 394, Dato(63))

        'Soggetto attivo
        dd.ShowTextAt(280, 394, Dato(64))

        'Importo ritenute a titolo d'imposta
        Try

            ScriviImporto(dd, 328, 394, Dato(65))
            'Importo altre ritenute indicate 
            ScriviImporto(dd, 450, 394, Dato(66))
        Catch ex As Exception

        End Try
        '============================================================================
        'SESTO BLOCCO
        '============================================================================
        ' Codice fiscale cliente altro da quello percipiente
        Punto = 140
        dd.ShowTextAt(Punto, 436, PartitaIvaCli6(0))
        For i As Integer = 1 To 10
            Punto = Punto + 14
            dd.ShowTextAt(Punto, 436, PartitaIvaCli6(i))
        Next


        'Tipo Documento
        dd.ShowTextAt(303, 436, Dato(68))

        'Anno
        dd.ShowTextAt(330, 436, Dato(69))

        'Numero
        dd.ShowTextAt(358, 436, Dato(70))

        'Data
        dd.ShowTextAt(396, 436, Dato(71))

        'Imponibile
        dd.ShowTextAt(454, 436, Dato(72))
        'imposte
        dd.ShowTextAt(478, 436, Dato(73))

        'ritenute
        dd.ShowTextAt(508, 436, Dato(74))

        'Causale
        dd.ShowTextAt(158, 468, Dato(75))

        'Valore Dichiarato Imponibile
        dd.ShowTextAt(220, 468, Dato(76))

        'Soggetto attivo
        dd.ShowTextAt(280, 468, Dato(77))

        'Importo ritenute a titolo d'imposta
        Try

            ScriviImporto(dd, 328, 468, Dato(78))
            'Importo altre ritenute indicate 
            ScriviImporto(dd, 450, 468, Dato(79))
        Catch ex As Exception

        End Try

        ' The page is saved before the progress bar moves, so the bar counts only pages that have
        ' been written.
        SalvaFile(dd)

        Try
            ' Errors here are swallowed so the progress display can never stop the page run. FormB
            ' may be Nothing, and setting Value above the bar's Maximum throws
            ' ArgumentOutOfRangeException.
            FormB.PBar.Value = FormB.PBar.Value + 1
            ControllaBarra("NE")
        Catch ex As Exception

        End Try
        Try
            ' These calls force a repaint right away, so the new bar value shows while later pages
            ' are still being written.
            FormB.Refresh()
            FormB.PBar.Refresh()
        Catch ex As Exception

        End Try

    End Sub


End Class
