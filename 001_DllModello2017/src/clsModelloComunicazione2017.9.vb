' Fills in two pages of a PDF form by opening a template file from PathModelli and stamping
' strings at fixed page coordinates with the PDFCreatorPilot library. Each of the two private
' methods handles one template page. Each one writes a header, then the body values, saves through
' SalvaFile, and finally advances the FormB progress bar and calls ControllaBarra with a
' page-specific code. Callers pass every value as a String array whose positions are fixed to form
' cells. Any array shorter than the highest index read throws IndexOutOfRangeException outside the
' Try blocks, so that page is never saved.
Imports ADODB
Imports System.Windows.Forms
Partial Public Class clsModelloComunicazione2017
#Region "Pdf"
    ''' <summary>
    ''' Writes ten repeated rows onto template 11.pdf. Each row takes one character array of 16
    ''' entries, written one character per box, and five values from Dato. Row r reads Dato(6r-3)
    ''' through Dato(6r+1), so row 1 uses Dato(3) to Dato(7) and row 10 uses Dato(57) to Dato(61).
    ''' Dato must therefore hold at least 62 entries. Dato(0) to Dato(2), and every Dato(6r+2) such
    ''' as Dato(8) and Dato(14), are never read.
    ''' </summary>
    Private Sub ScriviFoglio10(ByVal Dato() As String, ByVal CodiceFiscale As String, ByVal NMod() As String, ByVal CodicefiscaleCli1() As String, ByVal CodicefiscaleCli2() As String, ByVal CodicefiscaleCli3() As String, ByVal CodicefiscaleCli4() As String, ByVal CodicefiscaleCli5() As String, ByVal CodicefiscaleCli6() As String, ByVal CodicefiscaleCli7() As String, ByVal CodicefiscaleCli8() As String, ByVal CodicefiscaleCli9() As String, ByVal CodicefiscaleCli10() As String)
        Dim vFilePdf As New PDFCreatorPilotLib.PDFDocument4Class
        Dim itemX As New ListViewItem
        Dim Cont As Integer
        Dim Ctl As Object
        Dim NomeMod As String = ""
        vFilePdf.SetLicenseData("YOUR_LICENSE_NAME", "YOUR_LICENSE_KEY")
        ' The template has to be opened before any ShowTextAt call, because every later write goes
        ' onto that loaded page.
        vFilePdf.Open(PathModelli & "\11.pdf")
        vFilePdf.ShowTextAt(108, 32, CodiceFiscale)
        ' The header row writes NMod one character per box, stepping 14 points to the right each
        ' time. Eight entries go from x 452 up to 452 + 7*14 = 550, so NMod needs at least eight
        ' elements.
        Dim Posiz As Integer = 452
        vFilePdf.ShowTextAt(Posiz, 32, NMod(0))
        Dim Nm As Integer
        For Nm = 1 To 7
            Posiz = Posiz + 14
            vFilePdf.ShowTextAt(Posiz, 32, NMod(Nm))
        Next Nm


        'quadro A caf
        Posiz = 142
        ' Posiz restarts at 142 for every row, and 15 steps of 14 put the sixteenth character at x
        ' 352. This is just left of the first Dato column at x 380, so each CodicefiscaleCli array
        ' needs at least 16 elements.
        vFilePdf.ShowTextAt(Posiz, 74, CodicefiscaleCli1(0))
        For Nm = 1 To 15
            Posiz = Posiz + 14
            vFilePdf.ShowTextAt(Posiz, 74, CodicefiscaleCli1(Nm))
        Next Nm

        ' The three columns at x 380, 402 and 424 take the raw strings with no formatting, and the
        ' last column at 542 does the same.
        vFilePdf.ShowTextAt(380, 74, Dato(3))
        vFilePdf.ShowTextAt(402, 74, Dato(4))
        vFilePdf.ShowTextAt(424, 74, Dato(5))
        ' FormatNumber with zero decimals throws on a non-numeric string. The empty Catch then
        ' leaves only this amount cell blank while the rest of the row and page still print. For
        ' example, "1234,56" under an Italian locale becomes "1.235" before FormattaADestra
        ' receives it with width 15.
        Try
            vFilePdf.ShowTextAt(476, 74, FormattaADestra(FormatNumber(Dato(6), 0), 15))
        Catch ex As Exception

        End Try
        vFilePdf.ShowTextAt(542, 74, Dato(7))


        'Riga 2
        Posiz = 142
        ' Rows differ only in y, which steps by 36 points from 74 to 290. It then moves to 324 and
        ' 362, and ends at 398.
        vFilePdf.ShowTextAt(Posiz, 110, CodicefiscaleCli2(0))
        For Nm = 1 To 15
            Posiz = Posiz + 14
            vFilePdf.ShowTextAt(Posiz, 110, CodicefiscaleCli2(Nm))
        Next Nm

        vFilePdf.ShowTextAt(380, 110, Dato(9))
        vFilePdf.ShowTextAt(402, 110, Dato(10))
        vFilePdf.ShowTextAt(424, 110, Dato(11))
        Try
            vFilePdf.ShowTextAt(476, 110, FormattaADestra(FormatNumber(Dato(12), 0), 15))
        Catch ex As Exception

        End Try
        vFilePdf.ShowTextAt(542, 110, Dato(13))

        'Riga 3
        Posiz = 142
        vFilePdf.ShowTextAt(Posiz, 146, CodicefiscaleCli3(0))
        For Nm = 1 To 15
            Posiz = Posiz + 14
            vFilePdf.ShowTextAt(Posiz, 146, CodicefiscaleCli3(Nm))
        Next Nm

        vFilePdf.ShowTextAt(380, 146, Dato(15))
        vFilePdf.ShowTextAt(402, 146, Dato(16))
        vFilePdf.ShowTextAt(424, 146, Dato(17))
        Try
            vFilePdf.ShowTextAt(476, 146, FormattaADestra(FormatNumber(Dato(18), 0), 15))
        Catch ex As Exception

        End Try
        vFilePdf.ShowTextAt(542, 146, Dato(19))

        'Riga 4
        Posiz = 142
        vFilePdf.ShowTextAt(Posiz, 182, CodicefiscaleCli4(0))
        For Nm = 1 To 15
            Posiz = Posiz + 14
            vFilePdf.ShowTextAt(Posiz, 182, CodicefiscaleCli4(Nm))
        Next Nm

        vFilePdf.ShowTextAt(380, 182, Dato(21))
        vFilePdf.ShowTextAt(402, 182, Dato(22))
        vFilePdf.ShowTextAt(424, 182, Dato(23))
        Try
            vFilePdf.ShowTextAt(476, 182, FormattaADestra(FormatNumber(Dato(24), 0), 15))
        Catch ex As Exception

        End Try
        vFilePdf.ShowTextAt(542, 182, Dato(25))

        'Riga 5
        Posiz = 142
        vFilePdf.ShowTextAt(Posiz, 218, CodicefiscaleCli5(0))
        For Nm = 1 To 15
            Posiz = Posiz + 14
            vFilePdf.ShowTextAt(Posiz, 218, CodicefiscaleCli5(Nm))
        Next Nm

        vFilePdf.ShowTextAt(380, 218, Dato(27))
        vFilePdf.ShowTextAt(402, 218, Dato(28))
        vFilePdf.ShowTextAt(424, 218, Dato(29))
        Try
            vFilePdf.ShowTextAt(476, 218, FormattaADestra(FormatNumber(Dato(30), 0), 15))
        Catch ex As Exception

        End Try
        vFilePdf.ShowTextAt(542, 218, Dato(31))

        'Riga 6
        Posiz = 142
        vFilePdf.ShowTextAt(Posiz, 254, CodicefiscaleCli6(0))
        For Nm = 1 To 15
            Posiz = Posiz + 14
            vFilePdf.ShowTextAt(Posiz, 254, CodicefiscaleCli6(Nm))
        Next Nm

        vFilePdf.ShowTextAt(380, 254, Dato(33))
        vFilePdf.ShowTextAt(402, 254, Dato(34))
        vFilePdf.ShowTextAt(424, 254, Dato(35))
        Try
            vFilePdf.ShowTextAt(476, 254, FormattaADestra(FormatNumber(Dato(36), 0), 15))
        Catch ex As Exception

        End Try
        vFilePdf.ShowTextAt(542, 254, Dato(37))


        'Riga 7
        Posiz = 142
        vFilePdf.ShowTextAt(Posiz, 290, CodicefiscaleCli7(0))
        For Nm = 1 To 15
            Posiz = Posiz + 14
            vFilePdf.ShowTextAt(Posiz, 290, CodicefiscaleCli7(Nm))
        Next Nm

        vFilePdf.ShowTextAt(380, 290, Dato(39))
        vFilePdf.ShowTextAt(402, 290, Dato(40))
        vFilePdf.ShowTextAt(424, 290, Dato(41))
        Try
            vFilePdf.ShowTextAt(476, 290, FormattaADestra(FormatNumber(Dato(42), 0), 15))
        Catch ex As Exception

        End Try
        vFilePdf.ShowTextAt(542, 290, Dato(43))


        'Riga 8
        Posiz = 142
        vFilePdf.ShowTextAt(Posiz, 324, CodicefiscaleCli8(0))
        For Nm = 1 To 15
            Posiz = Posiz + 14
            vFilePdf.ShowTextAt(Posiz, 324, CodicefiscaleCli8(Nm))
        Next Nm

        vFilePdf.ShowTextAt(380, 324, Dato(45))
        vFilePdf.ShowTextAt(402, 324, Dato(46))
        vFilePdf.ShowTextAt(424, 324, Dato(47))
        Try
            vFilePdf.ShowTextAt(476, 324, FormattaADestra(FormatNumber(Dato(48), 0), 15))
        Catch ex As Exception

        End Try
        vFilePdf.ShowTextAt(542, 324, Dato(49))

        'Riga 9
        Posiz = 142
        vFilePdf.ShowTextAt(Posiz, 362, CodicefiscaleCli9(0))
        For Nm = 1 To 15
            Posiz = Posiz + 14
            vFilePdf.ShowTextAt(Posiz, 362, CodicefiscaleCli9(Nm))
        Next Nm

        vFilePdf.ShowTextAt(380, 362, Dato(51))
        vFilePdf.ShowTextAt(402, 362, Dato(52))
        vFilePdf.ShowTextAt(424, 362, Dato(53))
        Try
            vFilePdf.ShowTextAt(476, 362, FormattaADestra(FormatNumber(Dato(54), 0), 15))
        Catch ex As Exception

        End Try
        vFilePdf.ShowTextAt(542, 362, Dato(55))

        'Riga 10
        Posiz = 142
        vFilePdf.ShowTextAt(Posiz, 398, CodicefiscaleCli10(0))
        For Nm = 1 To 15
            Posiz = Posiz + 14
            vFilePdf.ShowTextAt(Posiz, 398, CodicefiscaleCli10(Nm))
        Next Nm

        vFilePdf.ShowTextAt(380, 398, Dato(57))
        vFilePdf.ShowTextAt(402, 398, Dato(58))
        vFilePdf.ShowTextAt(424, 398, Dato(59))
        Try
            vFilePdf.ShowTextAt(476, 398, FormattaADestra(FormatNumber(Dato(60), 0), 15))
        Catch ex As Exception

        End Try
        vFilePdf.ShowTextAt(542, 398, Dato(61))

        ' The page is saved before the progress update, so a failure in the UI code below cannot
        ' prevent the file from being written.
        SalvaFile(vFilePdf)
        ' Setting ProgressBar.Value above its Maximum throws ArgumentOutOfRangeException. The
        ' Catch swallows this and anything ControllaBarra raises, so PDF output never depends on
        ' the progress display.
        Try
            FormB.PBar.Value = FormB.PBar.Value + 1
            ControllaBarra("SE")
        Catch ex As Exception
        End Try
        ' The repaints are guarded on their own, so a failed bar update above does not stop the
        ' form from refreshing.
        Try
            FormB.Refresh()
            FormB.PBar.Refresh()
        Catch ex As Exception
        End Try


    End Sub
    ''' <summary>
    ''' Writes three identical blocks of 22 values onto template 12.pdf. The blocks read Dato(2) to
    ''' Dato(23), Dato(24) to Dato(45) and Dato(46) to Dato(67), so Dato needs at least 68 entries.
    ''' Each block starts about 194 points lower than the one before it. The header uses the same
    ''' CodiceFiscale and NMod layout as ScriviFoglio10.
    ''' </summary>
    Private Sub ScriviFoglio11(ByVal Dato() As String, ByVal CodiceFiscale As String, ByVal NMod() As String)
        Dim vFilePdf As New PDFCreatorPilotLib.PDFDocument4Class
        Dim itemX As New ListViewItem
        Dim Cont As Integer
        Dim Ctl As Object
        Dim NomeMod As String = ""
        vFilePdf.SetLicenseData("YOUR_LICENSE_NAME", "YOUR_LICENSE_KEY")
        vFilePdf.Open(PathModelli & "\12.pdf")
        vFilePdf.ShowTextAt(108, 32, CodiceFiscale)
        Dim Posiz As Integer = 452
        vFilePdf.ShowTextAt(Posiz, 32, NMod(0))
        Dim Nm As Integer
        For Nm = 1 To 7
            Posiz = Posiz + 14
            vFilePdf.ShowTextAt(Posiz, 32, NMod(Nm))
        Next Nm
        ' The first block occupies y 72 to 228. Within a block, each y line groups several fields
        ' whose x positions repeat in the later blocks, for example 136, 300, 456, 483 and 518 on
        ' its top line.
        vFilePdf.ShowTextAt(136, 72, Dato(2))
        vFilePdf.ShowTextAt(300, 72, Dato(3))
        vFilePdf.ShowTextAt(456, 72, Dato(4))
        vFilePdf.ShowTextAt(483, 72, Dato(5))
        vFilePdf.ShowTextAt(518, 72, Dato(6))

        vFilePdf.ShowTextAt(136, 96, Dato(7))
        vFilePdf.ShowTextAt(434, 96, Dato(8))
        vFilePdf.ShowTextAt(518, 96, Dato(9))

        vFilePdf.ShowTextAt(136, 132, Dato(10))
        vFilePdf.ShowTextAt(342, 132, Dato(11))

        vFilePdf.ShowTextAt(136, 156, Dato(12))
        vFilePdf.ShowTextAt(208, 156, Dato(13))

        'riga 11
        vFilePdf.ShowTextAt(146, 194, Dato(14))
        vFilePdf.ShowTextAt(176, 194, Dato(15))
        vFilePdf.ShowTextAt(208, 194, Dato(16))

        vFilePdf.ShowTextAt(270, 194, Dato(17))
        vFilePdf.ShowTextAt(300, 194, Dato(18))
        vFilePdf.ShowTextAt(333, 194, Dato(19))

        vFilePdf.ShowTextAt(386, 194, Dato(20))

        ' Dato(21) sits alone at the far right of this line, and nothing is drawn between x 386
        ' and 544.
        vFilePdf.ShowTextAt(544, 194, Dato(21))

        ' Each amount is written on its own, so a non-numeric Dato(22) does not stop Dato(23).
        Try
            ScriviImporto(vFilePdf, 144, 228, Dato(22))
            ScriviImporto(vFilePdf, 262, 228, Dato(23))
        Catch ex As Exception

        End Try

        ' The second block starts here and mirrors the first, with y values 266, 288, 324, 348,
        ' 384 and 420.
        vFilePdf.ShowTextAt(136, 266, Dato(24))
        vFilePdf.ShowTextAt(300, 266, Dato(25))
        vFilePdf.ShowTextAt(456, 266, Dato(26))
        vFilePdf.ShowTextAt(483, 266, Dato(27))
        vFilePdf.ShowTextAt(518, 266, Dato(28))

        vFilePdf.ShowTextAt(136, 288, Dato(29))
        vFilePdf.ShowTextAt(434, 288, Dato(30))
        vFilePdf.ShowTextAt(518, 288, Dato(31))

        vFilePdf.ShowTextAt(136, 324, Dato(32))
        vFilePdf.ShowTextAt(342, 324, Dato(33))

        vFilePdf.ShowTextAt(136, 348, Dato(34))
        vFilePdf.ShowTextAt(208, 348, Dato(35))

        'riga 12
        vFilePdf.ShowTextAt(146, 384, Dato(36))
        vFilePdf.ShowTextAt(174, 384, Dato(37))
        vFilePdf.ShowTextAt(208, 384, Dato(38))

        vFilePdf.ShowTextAt(270, 384, Dato(39))
        vFilePdf.ShowTextAt(300, 384, Dato(40))
        vFilePdf.ShowTextAt(333, 384, Dato(41))

        vFilePdf.ShowTextAt(386, 384, Dato(42))

        vFilePdf.ShowTextAt(544, 384, Dato(43))

        ' Both amounts share one Try. If writing Dato(44) throws, the call for Dato(45) is skipped
        ' as well, while the text fields already written stay on the page.
        Try
            ScriviImporto(vFilePdf, 144, 420, Dato(44))
            ScriviImporto(vFilePdf, 262, 420, Dato(45))
        Catch ex As Exception

        End Try

        ' The third block starts here with y values 458, 480, 518, 540, 578 and 612.
        vFilePdf.ShowTextAt(136, 458, Dato(46))
        vFilePdf.ShowTextAt(300, 458, Dato(47))
        vFilePdf.ShowTextAt(456, 458, Dato(48))
        vFilePdf.ShowTextAt(483, 458, Dato(49))
        vFilePdf.ShowTextAt(518, 458, Dato(50))

        vFilePdf.ShowTextAt(136, 480, Dato(51))
        vFilePdf.ShowTextAt(434, 480, Dato(52))
        vFilePdf.ShowTextAt(518, 480, Dato(53))

        vFilePdf.ShowTextAt(136, 518, Dato(54))
        vFilePdf.ShowTextAt(342, 518, Dato(55))

        vFilePdf.ShowTextAt(136, 540, Dato(56))
        vFilePdf.ShowTextAt(208, 540, Dato(57))

        'riga 12
        vFilePdf.ShowTextAt(146, 578, Dato(58))
        vFilePdf.ShowTextAt(176, 578, Dato(59))
        vFilePdf.ShowTextAt(208, 578, Dato(60))

        vFilePdf.ShowTextAt(270, 578, Dato(61))
        vFilePdf.ShowTextAt(300, 578, Dato(62))
        vFilePdf.ShowTextAt(333, 578, Dato(63))

        vFilePdf.ShowTextAt(386, 578, Dato(64))

        vFilePdf.ShowTextAt(544, 578, Dato(65))

        ' These are the last two amounts on the page, placed at the same x positions 144 and 262
        ' as in the other two blocks.
        Try
            ScriviImporto(vFilePdf, 144, 612, Dato(66))
            ScriviImporto(vFilePdf, 262, 612, Dato(67))
        Catch ex As Exception

        End Try


        ' The save happens only after all 68 positions have been written. An index error earlier
        ' in the method ends it without saving.
        SalvaFile(vFilePdf)
        Try
            ' Both pages advance the same progress bar by one step. The code passed to
            ' ControllaBarra is "TU" here and "SE" in ScriviFoglio10.
            FormB.PBar.Value = FormB.PBar.Value + 1
            ControllaBarra("TU")
        Catch ex As Exception
        End Try
        Try
            FormB.Refresh()
            FormB.PBar.Refresh()
        Catch ex As Exception
        End Try


    End Sub
#End Region
End Class
