' Fills one page of a PDF template with the data of up to nine client blocks and saves it, as
' another part of the partial class clsModelloComunicazione2017. ScriviFoglio7 opens the template
' found under PathModelli and writes CodiceFiscale and the NMod values. It then repeats one
' placement pattern nine times, each time moving 84 units along the second coordinate: a
' PartitaIvaCli array, a CodicefiscaleCli array, seven Dato fields and two amounts through
' ScriviImporto. The finished document goes to SalvaFile, and only then does the method advance
' the progress bar on FormB.
Option Strict Off
Option Explicit On

Imports ADODB

Partial Public Class clsModelloComunicazione2017

    ''' <summary>
    ''' Callers must size the arrays to match the fixed loops: NMod needs at least 8 elements, each
    ''' PartitaIvaCli array 11, each CodicefiscaleCli array 16, and Dato 101. A shorter array raises
    ''' an index error that no Try here catches, so nothing is saved. Block k (1 to 9) reads
    ''' Dato(11k-7) through Dato(11k+1), so indices 0-3 and each pair between blocks, such as 13-14
    ''' and 24-25, are never read.
    ''' </summary>
    Private Sub ScriviFoglio7(ByVal Dato() As String, ByVal CodiceFiscale As String, ByVal NMod() As String, ByVal PartitaIvaCli1() As String, ByVal PartitaIvaCli2() As String, ByVal PartitaIvaCli3() As String, ByVal PartitaIvaCli4() As String, ByVal PartitaIvaCli5() As String, ByVal PartitaIvaCli6() As String, ByVal PartitaIvaCli7() As String, ByVal PartitaIvaCli8() As String, ByVal PartitaIvaCli9() As String, ByVal CodicefiscaleCli1() As String, ByVal CodicefiscaleCli2() As String, ByVal CodicefiscaleCli3() As String, ByVal CodicefiscaleCli4() As String, ByVal CodicefiscaleCli5() As String, ByVal CodicefiscaleCli6() As String, ByVal CodicefiscaleCli7() As String, ByVal CodicefiscaleCli8() As String, ByVal CodicefiscaleCli9() As String)

        Dim oDoc As PDFCreatorPilotLib.PDFDocument4
        ' Each call builds its own document object, so no PDF state is carried over from one page
        ' to the next.
        oDoc = New PDFCreatorPilotLib.PDFDocument4

        Dim ItmX As New ListViewItem
        Dim NomeFile As String = ""

        oDoc.SetLicenseData("YOUR_LICENSE_NAME", "YOUR_LICENSE_KEY")

        oDoc.Open(PathModelli & "\8.pdf", "")

        ' Coordinates here are absolute template positions, and no value is measured or wrapped,
        ' so text that is too long can run past its box.
        oDoc.ShowTextAt(108, 32, CodiceFiscale)

        Dim Riga As Integer
        ' Each NMod element gets its own box, stepped 14 units along the first coordinate: NMod(0)
        ' at 452 through NMod(7) at 452 + 7*14 = 550.
        Riga = 452
        Dim I As Integer
        oDoc.ShowTextAt(Riga, 32, NMod(0))
        For I = 1 To 7
            Riga = Riga + 14
            oDoc.ShowTextAt(Riga, 32, NMod(I))
        Next

        ' The first client block sits at second coordinate 74. Its 11 PartitaIvaCli1 values run
        ' from 140 to 140 + 10*14 = 280.
        Riga = 140
        oDoc.ShowTextAt(Riga, 74, PartitaIvaCli1(0))
        For I = 1 To 10
            Riga = Riga + 14
            oDoc.ShowTextAt(Riga, 74, PartitaIvaCli1(I))
        Next
        ' The restart at 336 leaves a gap after 280, and the 16 CodicefiscaleCli1 values then run
        ' up to 336 + 15*14 = 546.
        Riga = 336
        oDoc.ShowTextAt(Riga, 74, CodicefiscaleCli1(0))
        For I = 1 To 15
            Riga = Riga + 14
            oDoc.ShowTextAt(Riga, 74, CodicefiscaleCli1(I))
        Next

        ' These seven fields are written as given, with no formatting, at 24 units past the
        ' block's base (74 + 24 = 98).
        oDoc.ShowTextAt(144, 98, Dato(4))
        oDoc.ShowTextAt(172, 98, Dato(5))
        oDoc.ShowTextAt(206, 98, Dato(6))
        oDoc.ShowTextAt(272, 98, Dato(7))
        oDoc.ShowTextAt(298, 98, Dato(8))
        oDoc.ShowTextAt(336, 98, Dato(9))
        oDoc.ShowTextAt(410, 98, Dato(10))
        ' FormatNumber throws on a value that is not numeric, including an empty string. If the
        ' first amount fails, the second is still placed, and the page still gets written. With
        ' 0 decimals the value is rounded and grouped according to the current culture.
        Try
            ScriviImporto(oDoc, 134, 120, Dato(11))
            ScriviImporto(oDoc, 266, 120, Dato(12))
        Catch ex As Exception

        End Try


        ' The second block copies the first with the second coordinate moved by 84 (74 to 158),
        ' and its Dato indices move by 11. Blocks three to nine repeat this pattern, so a change
        ' to the layout has to be made in all nine.
        Riga = 140
        oDoc.ShowTextAt(Riga, 158, PartitaIvaCli2(0))
        For I = 1 To 10
            Riga = Riga + 14
            oDoc.ShowTextAt(Riga, 158, PartitaIvaCli2(I))
        Next
        Riga = 336
        oDoc.ShowTextAt(Riga, 158, CodicefiscaleCli2(0))
        For I = 1 To 15
            Riga = Riga + 14
            oDoc.ShowTextAt(Riga, 158, CodicefiscaleCli2(I))
        Next

        ' Dato(15) to Dato(21) are the first block's Dato(4) to Dato(10) plus 11.
        oDoc.ShowTextAt(144, 182, Dato(15))
        oDoc.ShowTextAt(172, 182, Dato(16))
        oDoc.ShowTextAt(206, 182, Dato(17))
        oDoc.ShowTextAt(272, 182, Dato(18))
        oDoc.ShowTextAt(298, 182, Dato(19))
        oDoc.ShowTextAt(336, 182, Dato(20))
        oDoc.ShowTextAt(410, 182, Dato(21))
        ' The amount row here is 24 past the fields row (182 to 206), while the first block uses
        ' 22 (98 to 120), and later blocks use 22 or 20. The offsets are not uniform, so edit each
        ' value exactly.
        Try
            ScriviImporto(oDoc, 134, 206, Dato(22))
            ScriviImporto(oDoc, 266, 206, Dato(23))
        Catch ex As Exception

        End Try

        Riga = 140
        oDoc.ShowTextAt(Riga, 242, PartitaIvaCli3(0))
        For I = 1 To 10
            Riga = Riga + 14
            oDoc.ShowTextAt(Riga, 242, PartitaIvaCli3(I))
        Next
        Riga = 336
        oDoc.ShowTextAt(Riga, 242, CodicefiscaleCli3(0))
        For I = 1 To 15
            Riga = Riga + 14
            oDoc.ShowTextAt(Riga, 242, CodicefiscaleCli3(I))
        Next

        oDoc.ShowTextAt(144, 266, Dato(26))
        oDoc.ShowTextAt(172, 266, Dato(27))
        oDoc.ShowTextAt(206, 266, Dato(28))
        oDoc.ShowTextAt(272, 266, Dato(29))
        oDoc.ShowTextAt(298, 266, Dato(30))
        oDoc.ShowTextAt(336, 266, Dato(31))
        oDoc.ShowTextAt(410, 266, Dato(32))
        Try
            ScriviImporto(oDoc, 134, 288, Dato(33))
            ScriviImporto(oDoc, 266, 288, Dato(34))
        Catch ex As Exception

        End Try

        Riga = 140
        oDoc.ShowTextAt(Riga, 326, PartitaIvaCli4(0))
        For I = 1 To 10
            Riga = Riga + 14
            oDoc.ShowTextAt(Riga, 326, PartitaIvaCli4(I))
        Next
        Riga = 336
        oDoc.ShowTextAt(Riga, 326, CodicefiscaleCli4(0))
        For I = 1 To 15
            Riga = Riga + 14
            oDoc.ShowTextAt(Riga, 326, CodicefiscaleCli4(I))
        Next

        oDoc.ShowTextAt(144, 350, Dato(37))
        oDoc.ShowTextAt(172, 350, Dato(38))
        oDoc.ShowTextAt(206, 350, Dato(39))
        oDoc.ShowTextAt(272, 350, Dato(40))
        oDoc.ShowTextAt(298, 350, Dato(41))
        oDoc.ShowTextAt(336, 350, Dato(42))
        oDoc.ShowTextAt(410, 350, Dato(43))
        Try
            ScriviImporto(oDoc, 134, 370, Dato(44))
            ScriviImporto(oDoc, 266, 370, Dato(45))
        Catch ex As Exception

        End Try

        ' The fifth block at 410 = 74 + 4*84 reads Dato(48) to Dato(56).
        Riga = 140
        oDoc.ShowTextAt(Riga, 410, PartitaIvaCli5(0))
        For I = 1 To 10
            Riga = Riga + 14
            oDoc.ShowTextAt(Riga, 410, PartitaIvaCli5(I))
        Next
        Riga = 336
        oDoc.ShowTextAt(Riga, 410, CodicefiscaleCli5(0))
        For I = 1 To 15
            Riga = Riga + 14
            oDoc.ShowTextAt(Riga, 410, CodicefiscaleCli5(I))
        Next

        oDoc.ShowTextAt(144, 434, Dato(48))
        oDoc.ShowTextAt(172, 434, Dato(49))
        oDoc.ShowTextAt(206, 434, Dato(50))
        oDoc.ShowTextAt(272, 434, Dato(51))
        oDoc.ShowTextAt(298, 434, Dato(52))
        oDoc.ShowTextAt(336, 434, Dato(53))
        oDoc.ShowTextAt(410, 434, Dato(54))
        Try
            ScriviImporto(oDoc, 134, 456, Dato(55))
            ScriviImporto(oDoc, 266, 456, Dato(56))
        Catch ex As Exception

        End Try

        Riga = 140
        oDoc.ShowTextAt(Riga, 494, PartitaIvaCli6(0))
        For I = 1 To 10
            Riga = Riga + 14
            oDoc.ShowTextAt(Riga, 494, PartitaIvaCli6(I))
        Next
        Riga = 336
        oDoc.ShowTextAt(Riga, 494, CodicefiscaleCli6(0))
        For I = 1 To 15
            Riga = Riga + 14
            oDoc.ShowTextAt(Riga, 494, CodicefiscaleCli6(I))
        Next

        oDoc.ShowTextAt(144, 518, Dato(59))
        oDoc.ShowTextAt(172, 518, Dato(60))
        oDoc.ShowTextAt(206, 518, Dato(61))
        oDoc.ShowTextAt(272, 518, Dato(62))
        oDoc.ShowTextAt(298, 518, Dato(63))
        oDoc.ShowTextAt(336, 518, Dato(64))
        oDoc.ShowTextAt(410, 518, Dato(65))
        Try
            ScriviImporto(oDoc, 134, 540, Dato(66))
            ScriviImporto(oDoc, 266, 540, Dato(67))
        Catch ex As Exception

        End Try

        Riga = 140
        oDoc.ShowTextAt(Riga, 578, PartitaIvaCli7(0))
        For I = 1 To 10
            Riga = Riga + 14
            oDoc.ShowTextAt(Riga, 578, PartitaIvaCli7(I))
        Next
        Riga = 336
        oDoc.ShowTextAt(Riga, 578, CodicefiscaleCli7(0))
        For I = 1 To 15
            Riga = Riga + 14
            oDoc.ShowTextAt(Riga, 578, CodicefiscaleCli7(I))
        Next

        oDoc.ShowTextAt(144, 602, Dato(70))
        oDoc.ShowTextAt(172, 602, Dato(71))
        oDoc.ShowTextAt(206, 602, Dato(72))
        oDoc.ShowTextAt(272, 602, Dato(73))
        oDoc.ShowTextAt(298, 602, Dato(74))
        oDoc.ShowTextAt(336, 602, Dato(75))
        oDoc.ShowTextAt(410, 602, Dato(76))
        Try
            ScriviImporto(oDoc, 134, 624, Dato(77))
            ScriviImporto(oDoc, 266, 624, Dato(78))
        Catch ex As Exception

        End Try

        Riga = 140
        oDoc.ShowTextAt(Riga, 662, PartitaIvaCli8(0))
        For I = 1 To 10
            Riga = Riga + 14
            oDoc.ShowTextAt(Riga, 662, PartitaIvaCli8(I))
        Next
        Riga = 336
        oDoc.ShowTextAt(Riga, 662, CodicefiscaleCli8(0))
        For I = 1 To 15
            Riga = Riga + 14
            oDoc.ShowTextAt(Riga, 662, CodicefiscaleCli8(I))
        Next

        oDoc.ShowTextAt(144, 686, Dato(81))
        oDoc.ShowTextAt(172, 686, Dato(82))
        oDoc.ShowTextAt(206, 686, Dato(83))
        oDoc.ShowTextAt(272, 686, Dato(84))
        oDoc.ShowTextAt(298, 686, Dato(85))
        oDoc.ShowTextAt(336, 686, Dato(86))
        oDoc.ShowTextAt(410, 686, Dato(87))
        Try
            ScriviImporto(oDoc, 134, 708, Dato(88))
            ScriviImporto(oDoc, 266, 708, Dato(89))
        Catch ex As Exception

        End Try

        ' The ninth and last block is at 746 = 74 + 8*84 and reads Dato(92) to Dato(100). That is
        ' the highest index used, which sets the 101-element minimum for Dato.
        Riga = 140
        oDoc.ShowTextAt(Riga, 746, PartitaIvaCli9(0))
        For I = 1 To 10
            Riga = Riga + 14
            oDoc.ShowTextAt(Riga, 746, PartitaIvaCli9(I))
        Next
        Riga = 336
        oDoc.ShowTextAt(Riga, 746, CodicefiscaleCli9(0))
        For I = 1 To 15
            Riga = Riga + 14
            oDoc.ShowTextAt(Riga, 746, CodicefiscaleCli9(I))
        Next

        oDoc.ShowTextAt(144, 770, Dato(92))
        oDoc.ShowTextAt(172, 770, Dato(93))
        oDoc.ShowTextAt(206, 770, Dato(94))
        oDoc.ShowTextAt(272, 770, Dato(95))
        oDoc.ShowTextAt(298, 770, Dato(96))
        oDoc.ShowTextAt(336, 770, Dato(97))
        oDoc.ShowTextAt(410, 770, Dato(98))
        Try
            ScriviImporto(oDoc, 134, 790, Dato(99))
            ScriviImporto(oDoc, 266, 790, Dato(100))
        Catch ex As Exception

        End Try

        ' Saving comes only after all nine blocks are placed. An exception raised earlier outside
        ' the Try blocks passes to the caller, and the file is not saved.
        SalvaFile(oDoc)

        ' The progress step is taken only after SalvaFile returns. Errors from the bar or from
        ' ControllaBarra are swallowed, so a display problem is not reported as a failed page
        ' after the file has already been written.
        Try
            FormB.PBar.Value = FormB.PBar.Value + 1
            ControllaBarra("NE")
        Catch ex As Exception

        End Try

        Try
            ' Refresh repaints the form and bar right away rather than waiting for queued paint
            ' messages, and any failure here is ignored as well.
            FormB.Refresh()
            FormB.PBar.Refresh()
        Catch ex As Exception

        End Try

    End Sub


End Class
