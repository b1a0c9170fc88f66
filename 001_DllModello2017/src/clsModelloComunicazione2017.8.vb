' Fills two pages of a fixed PDF form by placing strings at absolute coordinates. ScriviFoglio8
' writes onto template 9.pdf and ScriviFoglio9 onto template 10.pdf, both read from PathModelli.
' Each method opens its own PDFDocument4 and writes the header: the CodiceFiscale string and the
' eight NMod characters. It then writes one or more rows, each an 11-character PartitaIvaCli
' array, values from Dato at fixed indices and two amounts, and hands the document to SalvaFile.
' After saving, each advances FormB's progress bar by one and calls ControllaBarra, ScriviFoglio8
' with "NE" and ScriviFoglio9 with "FN".
Imports System.Data.OleDb
Imports ADODB

Partial Public Class clsModelloComunicazione2017
    ''' <summary>
    ''' Writes a single row. Indices 4 to 12 are read, so Dato must hold at least 13 entries; NMod
    ''' needs at least 8, PartitaIvaCli1 at least 11 and CodicefiscaleCli1 at least 16. A shorter
    ''' array throws IndexOutOfRangeException outside any Try, so the page is not saved and the
    ''' progress bar does not move.
    ''' </summary>
    Private Sub ScriviFoglio8(ByVal Dato() As String, ByVal CodiceFiscale As String, ByVal NMod() As String, ByVal PartitaIvaCli1() As String, ByVal PartitaIvaCli2() As String, ByVal PartitaIvaCli3() As String, ByVal PartitaIvaCli4() As String, ByVal PartitaIvaCli5() As String, ByVal PartitaIvaCli6() As String, ByVal PartitaIvaCli7() As String, ByVal PartitaIvaCli8() As String, ByVal PartitaIvaCli9() As String, ByVal CodicefiscaleCli1() As String, ByVal CodicefiscaleCli2() As String, ByVal CodicefiscaleCli3() As String, ByVal CodicefiscaleCli4() As String, ByVal CodicefiscaleCli5() As String, ByVal CodicefiscaleCli6() As String, ByVal CodicefiscaleCli7() As String, ByVal CodicefiscaleCli8() As String, ByVal CodicefiscaleCli9() As String)
        Dim doc As New PDFCreatorPilotLib.PDFDocument4
        Dim r As New ListViewItem
        Dim Sost As String = ""
        Dim X As Integer
        Dim Y As Integer

        doc.SetLicenseData("LICENSE_NAME_PLACEHOLDER", "LICENSE_KEY_PLACEHOLDER")
        doc.Open(PathModelli & "\9.pdf", "")

        ' CodiceFiscale is placed as one whole string, unlike the arrays below, which are placed
        ' one character per box.
        doc.ShowTextAt(108, 32, CodiceFiscale)

        ' NMod fills eight boxes 14 points apart, so X runs 452, 466, and so on up to 452 + 7×14 =
        ' 550.
        X = 452
        doc.ShowTextAt(X, 32, NMod(0))

        For Y = 1 To 7
            X = X + 14
            doc.ShowTextAt(X, 32, NMod(Y))
        Next Y

        ' The eleven characters of PartitaIvaCli1 land at X = 140, 154, and so on up to 140 +
        ' 10×14 = 280 on row 74.
        X = 140
        doc.ShowTextAt(X, 74, PartitaIvaCli1(0))

        For Y = 1 To 10
            X = X + 14
            doc.ShowTextAt(X, 74, PartitaIvaCli1(Y))
        Next Y

        ' CodicefiscaleCli1 takes 16 boxes on the same row, from 336 to 336 + 15×14 = 546, so it
        ' starts after the 280 where the previous array ends.
        X = 336
        doc.ShowTextAt(X, 74, CodicefiscaleCli1(0))

        For Y = 1 To 15
            X = X + 14
            doc.ShowTextAt(X, 74, CodicefiscaleCli1(Y))
        Next Y

        ' Dato(4) to Dato(10) go on row 98 as a group of three, a second group of three and a
        ' single box.
        doc.ShowTextAt(144, 98, Dato(4))
        doc.ShowTextAt(172, 98, Dato(5))
        doc.ShowTextAt(206, 98, Dato(6))

        doc.ShowTextAt(272, 98, Dato(7))
        doc.ShowTextAt(298, 98, Dato(8))
        doc.ShowTextAt(336, 98, Dato(9))

        doc.ShowTextAt(410, 98, Dato(10))

        ' FormatNumber rounds to whole units with group separators, so "1234.56" gives "1,235"
        ' under an en-US culture. A non-numeric value such as an empty string throws. Each amount
        ' has its own Try, so a failure on the first leaves only that box blank.
        Try
            doc.ShowTextAt(134, 120, FormattaADestra(FormatNumber(Dato(11), 0), 50, ""))
        Catch ex As Exception

        End Try
        Try
            doc.ShowTextAt(266, 120, FormattaADestra(FormatNumber(Dato(12), 0), 50, ""))
        Catch ex As Exception

        End Try

        ' Saving comes only after every field has been written, so all text must be placed before
        ' this call.
        SalvaFile(doc)

        Try
            ' If PBar.Value is already at Maximum, the assignment throws
            ' ArgumentOutOfRangeException. It is swallowed here, and ControllaBarra is then
            ' skipped.
            FormB.PBar.Value = FormB.PBar.Value + 1
            ControllaBarra("NE")
        Catch ex As Exception

        End Try

        Try
            ' This has its own Try so the repaint still runs when the bar update above failed.
            FormB.Refresh()
            FormB.PBar.Refresh()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Writes ten rows with one layout. The last index read is Dato(91), so Dato needs at least 92
    ''' entries, and each PartitaIvaCli array needs at least 11. An out-of-range index outside a Try
    ''' stops the method before SalvaFile, so no page is saved.
    ''' </summary>
    Private Sub ScriviFoglio9(ByVal Dato() As String, ByVal CodiceFiscale As String, ByVal NMod() As String, ByVal PartitaIvaCli1() As String, ByVal PartitaIvaCli2() As String, ByVal PartitaIvaCli3() As String, ByVal PartitaIvaCli4() As String, ByVal PartitaIvaCli5() As String, ByVal PartitaIvaCli6() As String, ByVal PartitaIvaCli7() As String, ByVal PartitaIvaCli8() As String, ByVal PartitaIvaCli9() As String, ByVal PartitaIvaCli10() As String)
        Dim doc As New PDFCreatorPilotLib.PDFDocument4
        Dim r As New ListViewItem
        Dim Sost As String = ""
        Dim X As Integer
        Dim Y As Integer

        doc.SetLicenseData("LICENSE_NAME_PLACEHOLDER", "LICENSE_KEY_PLACEHOLDER")
        doc.Open(PathModelli & "\10.pdf", "")

        ' The header uses the same positions as in ScriviFoglio8, so both pages carry
        ' CodiceFiscale and NMod in identical places.
        doc.ShowTextAt(108, 32, CodiceFiscale)

        X = 452
        doc.ShowTextAt(X, 32, NMod(0))

        For Y = 1 To 7
            X = X + 14
            doc.ShowTextAt(X, 32, NMod(Y))
        Next Y

        X = 140
        doc.ShowTextAt(X, 74, PartitaIvaCli1(0))

        For Y = 1 To 10
            X = X + 14
            doc.ShowTextAt(X, 74, PartitaIvaCli1(Y))
        Next Y

        ' Row k (1 to 10) reads six values starting at Dato(9k − 6), then its two amounts at the
        ' next two indices. Row 1 uses 3 to 10 and row 10 uses 84 to 91, and the index after each
        ' row's amounts (11, 20, and so on) is never read.
        doc.ShowTextAt(319, 74, Dato(3))
        doc.ShowTextAt(347, 74, Dato(4))
        doc.ShowTextAt(383, 74, Dato(5))

        doc.ShowTextAt(445, 74, Dato(6))
        doc.ShowTextAt(474, 74, Dato(7))
        doc.ShowTextAt(505, 74, Dato(8))

        ' Amounts sit about 22 points below their row. A bad first amount leaves only its own box
        ' blank.
        Try
            ' Both calls share one Try, so if the first one throws, the second is skipped as well.
            ScriviImporto(doc, 144, 96, Dato(9))
            ScriviImporto(doc, 268, 96, Dato(10))
        Catch ex As Exception

        End Try

        ' Row Y values are 74, 136, 192 and 254, then step by 60 up to 614, and each row's amounts
        ' sit 20 to 24 points lower.
        X = 140
        doc.ShowTextAt(X, 136, PartitaIvaCli2(0))

        For Y = 1 To 10
            X = X + 14
            doc.ShowTextAt(X, 136, PartitaIvaCli2(Y))
        Next Y

        ' The six Dato boxes keep X = 319, 347, 383, 445, 474 and 505 on every row, and only the
        ' row's Y and the Dato base index change.
        doc.ShowTextAt(319, 136, Dato(12))
        doc.ShowTextAt(347, 136, Dato(13))
        doc.ShowTextAt(383, 136, Dato(14))

        doc.ShowTextAt(445, 136, Dato(15))
        doc.ShowTextAt(474, 136, Dato(16))
        doc.ShowTextAt(505, 136, Dato(17))

        Try
            ScriviImporto(doc, 144, 156, Dato(18))
            ScriviImporto(doc, 268, 156, Dato(19))
        Catch ex As Exception

        End Try

        X = 140
        doc.ShowTextAt(X, 192, PartitaIvaCli3(0))

        For Y = 1 To 10
            X = X + 14
            doc.ShowTextAt(X, 192, PartitaIvaCli3(Y))
        Next Y

        doc.ShowTextAt(319, 192, Dato(21))
        doc.ShowTextAt(347, 192, Dato(22))
        doc.ShowTextAt(383, 192, Dato(23))

        doc.ShowTextAt(445, 192, Dato(24))
        doc.ShowTextAt(474, 192, Dato(25))
        doc.ShowTextAt(505, 192, Dato(26))

        ' Here too the two amounts share one Try.
        Try
            ScriviImporto(doc, 144, 216, Dato(27))
            ScriviImporto(doc, 268, 216, Dato(28))
        Catch ex As Exception

        End Try

        X = 140
        doc.ShowTextAt(X, 254, PartitaIvaCli4(0))

        For Y = 1 To 10
            X = X + 14
            doc.ShowTextAt(X, 254, PartitaIvaCli4(Y))
        Next Y

        doc.ShowTextAt(319, 254, Dato(30))
        doc.ShowTextAt(347, 254, Dato(31))
        doc.ShowTextAt(383, 254, Dato(32))

        doc.ShowTextAt(445, 254, Dato(33))
        doc.ShowTextAt(474, 254, Dato(34))
        doc.ShowTextAt(505, 254, Dato(35))

        Try
            ScriviImporto(doc, 144, 276, Dato(36))
            ScriviImporto(doc, 268, 276, Dato(37))
        Catch ex As Exception

        End Try

        X = 140
        doc.ShowTextAt(X, 314, PartitaIvaCli5(0))

        For Y = 1 To 10
            X = X + 14
            doc.ShowTextAt(X, 314, PartitaIvaCli5(Y))
        Next Y

        doc.ShowTextAt(319, 314, Dato(39))
        doc.ShowTextAt(347, 314, Dato(40))
        doc.ShowTextAt(383, 314, Dato(41))

        doc.ShowTextAt(445, 314, Dato(42))
        doc.ShowTextAt(474, 314, Dato(43))
        doc.ShowTextAt(505, 314, Dato(44))


        Try
            ScriviImporto(doc, 144, 336, Dato(45))
            ScriviImporto(doc, 268, 336, Dato(46))
        Catch ex As Exception

        End Try

        X = 140
        doc.ShowTextAt(X, 374, PartitaIvaCli6(0))

        For Y = 1 To 10
            X = X + 14
            doc.ShowTextAt(X, 374, PartitaIvaCli6(Y))
        Next Y

        doc.ShowTextAt(319, 374, Dato(48))
        doc.ShowTextAt(347, 374, Dato(49))
        doc.ShowTextAt(383, 374, Dato(50))

        doc.ShowTextAt(445, 374, Dato(51))
        doc.ShowTextAt(474, 374, Dato(52))
        doc.ShowTextAt(505, 374, Dato(53))


        Try
            ScriviImporto(doc, 144, 396, Dato(54))
            ScriviImporto(doc, 268, 396, Dato(55))
        Catch ex As Exception

        End Try

        X = 140
        doc.ShowTextAt(X, 434, PartitaIvaCli7(0))

        For Y = 1 To 10
            X = X + 14
            doc.ShowTextAt(X, 434, PartitaIvaCli7(Y))
        Next Y

        doc.ShowTextAt(319, 434, Dato(57))
        doc.ShowTextAt(347, 434, Dato(58))
        doc.ShowTextAt(383, 434, Dato(59))

        doc.ShowTextAt(445, 434, Dato(60))
        doc.ShowTextAt(474, 434, Dato(61))
        doc.ShowTextAt(505, 434, Dato(62))


        Try
            ScriviImporto(doc, 144, 456, Dato(63))
            ScriviImporto(doc, 268, 456, Dato(64))
        Catch ex As Exception

        End Try

        X = 140
        doc.ShowTextAt(X, 494, PartitaIvaCli8(0))

        For Y = 1 To 10
            X = X + 14
            doc.ShowTextAt(X, 494, PartitaIvaCli8(Y))
        Next Y

        doc.ShowTextAt(319, 494, Dato(66))
        doc.ShowTextAt(347, 494, Dato(67))
        doc.ShowTextAt(383, 494, Dato(68))

        doc.ShowTextAt(445, 494, Dato(69))
        doc.ShowTextAt(474, 494, Dato(70))
        doc.ShowTextAt(505, 494, Dato(71))


        Try
            ScriviImporto(doc, 144, 516, Dato(72))
            ScriviImporto(doc, 268, 516, Dato(73))
        Catch ex As Exception

        End Try

        X = 140
        doc.ShowTextAt(X, 554, PartitaIvaCli9(0))

        For Y = 1 To 10
            X = X + 14
            doc.ShowTextAt(X, 554, PartitaIvaCli9(Y))
        Next Y

        doc.ShowTextAt(319, 554, Dato(75))
        doc.ShowTextAt(347, 554, Dato(76))
        doc.ShowTextAt(383, 554, Dato(77))

        doc.ShowTextAt(445, 554, Dato(78))
        doc.ShowTextAt(474, 554, Dato(79))
        doc.ShowTextAt(505, 554, Dato(80))

        Try
            ScriviImporto(doc, 144, 576, Dato(81))
            ScriviImporto(doc, 268, 576, Dato(82))
        Catch ex As Exception

        End Try

        ' The tenth row, at Y 614, is the lowest on the page, and its amounts at 638 read Dato(90)
        ' and Dato(91).
        X = 140
        doc.ShowTextAt(X, 614, PartitaIvaCli10(0))

        For Y = 1 To 10
            X = X + 14
            doc.ShowTextAt(X, 614, PartitaIvaCli10(Y))
        Next Y

        doc.ShowTextAt(319, 614, Dato(84))
        doc.ShowTextAt(347, 614, Dato(85))
        doc.ShowTextAt(383, 614, Dato(86))

        doc.ShowTextAt(445, 614, Dato(87))
        doc.ShowTextAt(474, 614, Dato(88))
        doc.ShowTextAt(505, 614, Dato(89))

        Try
            ScriviImporto(doc, 144, 638, Dato(90))
            ScriviImporto(doc, 268, 638, Dato(91))
        Catch ex As Exception

        End Try

        ' Saving happens once, after all ten rows, so an exception thrown earlier outside a Try
        ' leaves no saved page.
        SalvaFile(doc)

        Try
            ' This works as in ScriviFoglio8: a bar already at Maximum throws here, and
            ' ControllaBarra("FN") is then skipped without notice.
            FormB.PBar.Value = FormB.PBar.Value + 1
            ControllaBarra("FN")
        Catch ex As Exception

        End Try

        Try
            FormB.Refresh()
            FormB.PBar.Refresh()
        Catch ex As Exception

        End Try
    End Sub
End Class
