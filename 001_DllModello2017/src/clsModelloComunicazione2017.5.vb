' Fills the page template 6.pdf for one declarant. The tax code and a module number go in the
' header, then six identical client blocks are stamped onto the page. Each block has a VAT number
' and a tax code written one character per box, a row of Dato values and two amounts. Every value
' is drawn at fixed coordinates, so each array must already hold one character or value per
' element. The filled document is passed to SalvaFile, and the form's progress bar is then
' advanced and redrawn.
Imports System.Windows.Forms
Imports ADODB

Partial Public Class clsModelloComunicazione2017

    ''' <summary>
    ''' NMod needs at least 8 elements, each PartitaIvaCli array 11, each CodicefiscaleCli array 16,
    ''' and Dato at least 92 (highest index read is 91). A shorter array throws outside any Try,
    ''' which ends the method before SalvaFile runs.
    ''' </summary>
    Private Sub ScriviFoglio5(ByVal Dato() As String, ByVal CodiceFiscale As String, ByVal NMod() As String, ByVal PartitaIvaCli1() As String, ByVal PartitaIvaCli2() As String, ByVal PartitaIvaCli3() As String, ByVal PartitaIvaCli4() As String, ByVal PartitaIvaCli5() As String, ByVal PartitaIvaCli6() As String, ByVal CodicefiscaleCli1() As String, ByVal CodicefiscaleCli2() As String, ByVal CodicefiscaleCli3() As String, ByVal CodicefiscaleCli4() As String, ByVal CodicefiscaleCli5() As String, ByVal CodicefiscaleCli6() As String)
        Dim PDFFile As New PDFCreatorPilotLib.PDFDocument4
        Dim riga As New ListViewItem
        Dim Valore As String = ""


        PDFFile.SetLicenseData("YOUR_LICENSE_NAME", "YOUR_LICENSE_KEY")
        ' The template's fixed box layout is what every X/Y pair below targets, so a different
        ' template would need new coordinates.
        PDFFile.Open(PathModelli & "\6.pdf", "")

        PDFFile.ShowTextAt(108, 32, CodiceFiscale)

        Dim I As Integer
        ' Module-number boxes are 14 units apart, so its 8 characters land at x = 452, 466, …,
        ' 550.
        Dim X As Integer = 452

        PDFFile.ShowTextAt(X, 32, NMod(0))
        For I = 1 To 7
            X = X + 14

            PDFFile.ShowTextAt(X, 32, NMod(I))
        Next

        X = 142
        ' VAT number: 11 characters, one per box, from x = 142 to 142 + 10×14 = 282.
        PDFFile.ShowTextAt(X, 60, PartitaIvaCli1(0))
        For I = 1 To 10
            X = X + 14
            PDFFile.ShowTextAt(X, 60, PartitaIvaCli1(I))
        Next

        X = 336
        ' Tax code: 16 characters from x = 336 to 336 + 15×14 = 546, to the right of the VAT
        ' boxes.
        PDFFile.ShowTextAt(X, 60, CodicefiscaleCli1(0))
        For I = 1 To 15
            X = X + 14

            PDFFile.ShowTextAt(X, 60, CodicefiscaleCli1(I))
        Next


        ' Dato is read in blocks with a stride of 15. Block n (0–5) uses indices 4 + 15n through
        ' 16 + 15n, so block 0 reads 4–16 and block 1 starts at 19. The two indices after each
        ' block's second amount are not read here.
        PDFFile.ShowTextAt(142, 94, Dato(4))
        PDFFile.ShowTextAt(190, 94, Dato(5))
        PDFFile.ShowTextAt(236, 94, Dato(6))
        PDFFile.ShowTextAt(280, 94, Dato(7))

        PDFFile.ShowTextAt(328, 98, Dato(8))
        PDFFile.ShowTextAt(358, 98, Dato(9))
        PDFFile.ShowTextAt(390, 98, Dato(10))
        PDFFile.ShowTextAt(456, 98, Dato(11))
        PDFFile.ShowTextAt(482, 98, Dato(12))
        PDFFile.ShowTextAt(506, 98, Dato(13))


        ' The last text field of each block is printed on the same row as its two amounts.
        PDFFile.ShowTextAt(142, 120, Dato(14))

        ' FormatNumber throws on an empty or non-numeric string. Each amount is written on its
        ' own, so only that amount field stays blank. With 0 decimals, "1234.56" is printed
        ' rounded to a whole number, grouped by the current culture.
        Try

            ScriviImporto(PDFFile, 321, 120, Dato(15))
            ScriviImporto(PDFFile, 452, 120, Dato(16))
        Catch ex As Exception

        End Try

        X = 142
        ' Second client block: same X layout as the first, moved down the page and with Dato
        ' indices shifted by 15.
        PDFFile.ShowTextAt(X, 146, PartitaIvaCli2(0))
        For I = 1 To 10
            X = X + 14
            PDFFile.ShowTextAt(X, 146, PartitaIvaCli2(I))
        Next

        X = 336
        PDFFile.ShowTextAt(X, 146, CodicefiscaleCli2(0))
        For I = 1 To 15
            X = X + 14

            PDFFile.ShowTextAt(X, 146, CodicefiscaleCli2(I))
        Next


        ' Dato(19..31) is block 0's mapping plus 15. The same shift applies to every later block:
        ' 34, 49, 64 and 79.
        PDFFile.ShowTextAt(142, 180, Dato(19))
        PDFFile.ShowTextAt(190, 180, Dato(20))
        PDFFile.ShowTextAt(236, 180, Dato(21))
        PDFFile.ShowTextAt(280, 180, Dato(22))

        PDFFile.ShowTextAt(328, 182, Dato(23))
        PDFFile.ShowTextAt(358, 182, Dato(24))
        PDFFile.ShowTextAt(390, 182, Dato(25))
        PDFFile.ShowTextAt(456, 182, Dato(26))
        PDFFile.ShowTextAt(482, 182, Dato(27))
        PDFFile.ShowTextAt(506, 182, Dato(28))

        PDFFile.ShowTextAt(142, 204, Dato(29))

        Try

            ScriviImporto(PDFFile, 321, 204, Dato(30))
            ScriviImporto(PDFFile, 452, 204, Dato(31))
        Catch ex As Exception

        End Try

        X = 142
        ' Third client block, reading Dato(34..46).
        PDFFile.ShowTextAt(X, 230, PartitaIvaCli3(0))
        For I = 1 To 10
            X = X + 14
            PDFFile.ShowTextAt(X, 230, PartitaIvaCli3(I))
        Next

        X = 336
        PDFFile.ShowTextAt(X, 230, CodicefiscaleCli3(0))
        For I = 1 To 15
            X = X + 14

            PDFFile.ShowTextAt(X, 230, CodicefiscaleCli3(I))
        Next


        PDFFile.ShowTextAt(142, 264, Dato(34))
        PDFFile.ShowTextAt(190, 264, Dato(35))
        PDFFile.ShowTextAt(236, 264, Dato(36))
        PDFFile.ShowTextAt(280, 264, Dato(37))

        PDFFile.ShowTextAt(328, 266, Dato(38))
        PDFFile.ShowTextAt(358, 266, Dato(39))
        PDFFile.ShowTextAt(390, 266, Dato(40))
        PDFFile.ShowTextAt(456, 266, Dato(41))
        PDFFile.ShowTextAt(482, 266, Dato(42))
        PDFFile.ShowTextAt(506, 266, Dato(43))

        PDFFile.ShowTextAt(142, 286, Dato(44))

        Try

            ScriviImporto(PDFFile, 321, 286, Dato(45))
            ScriviImporto(PDFFile, 452, 286, Dato(46))
        Catch ex As Exception

        End Try

        X = 142
        ' Fourth client block, reading Dato(49..61). Here the ten Dato fields share one row at y =
        ' 350.
        PDFFile.ShowTextAt(X, 314, PartitaIvaCli4(0))
        For I = 1 To 10
            X = X + 14
            PDFFile.ShowTextAt(X, 314, PartitaIvaCli4(I))
        Next

        X = 336
        PDFFile.ShowTextAt(X, 314, CodicefiscaleCli4(0))
        For I = 1 To 15
            X = X + 14

            PDFFile.ShowTextAt(X, 314, CodicefiscaleCli4(I))
        Next


        PDFFile.ShowTextAt(142, 350, Dato(49))
        PDFFile.ShowTextAt(190, 350, Dato(50))
        PDFFile.ShowTextAt(236, 350, Dato(51))
        PDFFile.ShowTextAt(280, 350, Dato(52))

        PDFFile.ShowTextAt(328, 350, Dato(53))
        PDFFile.ShowTextAt(358, 350, Dato(54))
        PDFFile.ShowTextAt(390, 350, Dato(55))
        PDFFile.ShowTextAt(456, 350, Dato(56))
        PDFFile.ShowTextAt(482, 350, Dato(57))
        PDFFile.ShowTextAt(506, 350, Dato(58))

        PDFFile.ShowTextAt(142, 372, Dato(59))

        Try

            ScriviImporto(PDFFile, 321, 372, Dato(60))
            ScriviImporto(PDFFile, 452, 372, Dato(61))
        Catch ex As Exception

        End Try

        X = 142
        ' Fifth client block, reading Dato(64..76).
        PDFFile.ShowTextAt(X, 400, PartitaIvaCli5(0))
        For I = 1 To 10
            X = X + 14
            PDFFile.ShowTextAt(X, 400, PartitaIvaCli5(I))
        Next

        X = 336
        PDFFile.ShowTextAt(X, 400, CodicefiscaleCli5(0))
        For I = 1 To 15
            X = X + 14

            PDFFile.ShowTextAt(X, 400, CodicefiscaleCli5(I))
        Next


        PDFFile.ShowTextAt(142, 435, Dato(64))
        PDFFile.ShowTextAt(190, 435, Dato(65))
        PDFFile.ShowTextAt(236, 435, Dato(66))
        PDFFile.ShowTextAt(280, 435, Dato(67))

        PDFFile.ShowTextAt(328, 435, Dato(68))
        PDFFile.ShowTextAt(358, 435, Dato(69))
        PDFFile.ShowTextAt(390, 435, Dato(70))
        PDFFile.ShowTextAt(456, 435, Dato(71))
        PDFFile.ShowTextAt(482, 435, Dato(72))
        PDFFile.ShowTextAt(506, 435, Dato(73))

        PDFFile.ShowTextAt(142, 457, Dato(74))

        Try

            ScriviImporto(PDFFile, 321, 457, Dato(75))
            ScriviImporto(PDFFile, 452, 457, Dato(76))
        Catch ex As Exception

        End Try

        X = 142
        ' Sixth and last client block. Its second amount reads Dato(91), the highest index this
        ' method touches.
        PDFFile.ShowTextAt(X, 480, PartitaIvaCli6(0))
        For I = 1 To 10
            X = X + 14
            PDFFile.ShowTextAt(X, 480, PartitaIvaCli6(I))
        Next

        X = 336
        PDFFile.ShowTextAt(X, 480, CodicefiscaleCli6(0))
        For I = 1 To 15
            X = X + 14

            PDFFile.ShowTextAt(X, 480, CodicefiscaleCli6(I))
        Next


        PDFFile.ShowTextAt(142, 516, Dato(79))
        PDFFile.ShowTextAt(190, 516, Dato(80))
        PDFFile.ShowTextAt(236, 516, Dato(81))
        PDFFile.ShowTextAt(280, 516, Dato(82))

        PDFFile.ShowTextAt(328, 518, Dato(83))
        PDFFile.ShowTextAt(358, 518, Dato(84))
        PDFFile.ShowTextAt(390, 518, Dato(85))
        PDFFile.ShowTextAt(456, 518, Dato(86))
        PDFFile.ShowTextAt(482, 518, Dato(87))
        PDFFile.ShowTextAt(506, 518, Dato(88))

        PDFFile.ShowTextAt(142, 540, Dato(89))

        Try

            ScriviImporto(PDFFile, 321, 540, Dato(90))
            ScriviImporto(PDFFile, 452, 540, Dato(91))
        Catch ex As Exception

        End Try

        ' Reached only if every indexing step above succeeded, because only the amount writes are
        ' guarded.
        SalvaFile(PDFFile)
        Try
            ' Setting ProgressBar.Value above Maximum throws ArgumentOutOfRangeException. The
            ' Catch swallows it, and ControllaBarra("FR") is then skipped for this call.
            FormB.PBar.Value = FormB.PBar.Value + 1
            ControllaBarra("FR")
        Catch ex As Exception

        End Try

        Try
            ' Kept in a separate Try so the form and bar are still redrawn when the progress
            ' update above failed.
            FormB.Refresh()
            FormB.PBar.Refresh()
        Catch ex As Exception

        End Try


    End Sub

End Class
