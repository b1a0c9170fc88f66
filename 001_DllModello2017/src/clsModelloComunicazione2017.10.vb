' Fills three PDF template pages (13.pdf, 14.pdf and 15.pdf under PathModelli) by stamping strings
' at fixed page coordinates, then saves each page through SalvaFile and advances the progress bar
' on FormB. Each ScriviFoglio method opens its own document and writes the same header: the
' CodiceFiscale, then eight NMod characters 14 units apart. It then copies Dato entries into the
' page's boxes in index order. ScriviFoglio12 also calls ControllaBarra, which reads the
' class-level StringaAgg and lstvLista to label the page count, wraps the bar back to its minimum
' when full, and pumps pending window messages.
Imports PDFCreatorPilotLib
Imports System.Windows.Forms

Partial Public Class clsModelloComunicazione2017

    ''' <summary>
    ''' Reads Dato(2) through Dato(67), so Dato needs at least 68 elements, and NMod needs at least
    ''' 8. The page repeats one layout three times, with each block about 204 units below the one
    ''' before (rows 72, 276, 480).
    ''' </summary>
    Private Sub ScriviFoglio12(ByVal Dato() As String, ByVal CodiceFiscale As String, ByVal NMod() As String)

        ' A fresh document is created for each call and opened on the template with an empty
        ' password, so nothing carries over from the previous page.
        Dim MyDoc As New PDFDocument4Class
        Dim sbItem As New ListViewItem
        Dim nRiga As String = ""

        ' The license data is set before Open and before any text is written.
        MyDoc.SetLicenseData("ExampleLicensee", "XXXXX-XXXXX-XXXXX-XXXXX")
        MyDoc.Open(PathModelli & "\13.pdf", "")

        MyDoc.ShowTextAt(108, 32, CodiceFiscale)
        ' The first NMod character goes at x 452, and each of the next seven goes 14 units further
        ' right, ending at 452 + 7 × 14 = 550.
        Dim posX As Integer = 452
        MyDoc.ShowTextAt(posX, 32, NMod(0))

        For n As Integer = 1 To 7
            posX = posX + 14
            MyDoc.ShowTextAt(posX, 32, NMod(n))
        Next

        MyDoc.ShowTextAt(136, 72, Dato(2))
        MyDoc.ShowTextAt(300, 72, Dato(3))
        MyDoc.ShowTextAt(456, 72, Dato(4))
        MyDoc.ShowTextAt(483, 72, Dato(5))
        MyDoc.ShowTextAt(518, 72, Dato(6))
        MyDoc.ShowTextAt(136, 96, Dato(7))
        MyDoc.ShowTextAt(434, 96, Dato(8))
        MyDoc.ShowTextAt(474, 96, Dato(9))

        MyDoc.ShowTextAt(136, 132, Dato(10))
        MyDoc.ShowTextAt(342, 132, Dato(11))
        MyDoc.ShowTextAt(136, 156, Dato(12))
        MyDoc.ShowTextAt(208, 156, Dato(13))

        MyDoc.ShowTextAt(136, 186, Dato(14))
        MyDoc.ShowTextAt(146, 218, Dato(15))
        MyDoc.ShowTextAt(176, 218, Dato(16))
        MyDoc.ShowTextAt(208, 218, Dato(17))
        MyDoc.ShowTextAt(282, 218, Dato(18))
        MyDoc.ShowTextAt(312, 218, Dato(19))
        MyDoc.ShowTextAt(345, 218, Dato(20))
        MyDoc.ShowTextAt(420, 218, Dato(21))

        Try
            ' FormatNumber throws on a non-numeric value, including an empty string, and the Catch
            ' is silent. Each amount of the pair is written on its own, so a failing value leaves
            ' only its own box blank. FormatNumber(x, 0) rounds to whole units using the
            ' current culture's grouping, e.g. "12345.6" becomes "12.346" under an Italian
            ' culture.
            ScriviImporto(MyDoc, 144, 240, Dato(22))
            ScriviImporto(MyDoc, 282, 240, Dato(23))
        Catch ex As Exception

        End Try

        MyDoc.ShowTextAt(136, 276, Dato(24))
        MyDoc.ShowTextAt(300, 276, Dato(25))
        MyDoc.ShowTextAt(456, 276, Dato(26))
        MyDoc.ShowTextAt(483, 276, Dato(27))
        MyDoc.ShowTextAt(518, 276, Dato(28))

        MyDoc.ShowTextAt(136, 300, Dato(29))
        MyDoc.ShowTextAt(434, 300, Dato(30))
        MyDoc.ShowTextAt(474, 300, Dato(31))

        MyDoc.ShowTextAt(136, 336, Dato(32))
        MyDoc.ShowTextAt(342, 336, Dato(33))
        MyDoc.ShowTextAt(136, 360, Dato(34))
        MyDoc.ShowTextAt(208, 360, Dato(35))

        MyDoc.ShowTextAt(136, 390, Dato(36))
        MyDoc.ShowTextAt(146, 422, Dato(37))
        MyDoc.ShowTextAt(176, 422, Dato(38))
        MyDoc.ShowTextAt(208, 422, Dato(39))
        ' In the second block the last four columns sit at 270, 300, 333 and 386, not at 282, 312,
        ' 345 and 420 as in the first and third blocks.
        MyDoc.ShowTextAt(270, 422, Dato(40))
        MyDoc.ShowTextAt(300, 422, Dato(41))
        MyDoc.ShowTextAt(333, 422, Dato(42))
        MyDoc.ShowTextAt(386, 422, Dato(43))

        Try
            ScriviImporto(MyDoc, 144, 444, Dato(44))
            ScriviImporto(MyDoc, 282, 444, Dato(45))
        Catch ex As Exception

        End Try

        MyDoc.ShowTextAt(136, 480, Dato(46))
        MyDoc.ShowTextAt(300, 480, Dato(47))
        MyDoc.ShowTextAt(456, 480, Dato(48))
        MyDoc.ShowTextAt(483, 480, Dato(49))
        MyDoc.ShowTextAt(518, 480, Dato(50))

        MyDoc.ShowTextAt(136, 504, Dato(51))
        MyDoc.ShowTextAt(434, 504, Dato(52))
        MyDoc.ShowTextAt(474, 504, Dato(53))

        MyDoc.ShowTextAt(136, 540, Dato(54))
        MyDoc.ShowTextAt(342, 540, Dato(55))
        MyDoc.ShowTextAt(136, 564, Dato(56))
        MyDoc.ShowTextAt(208, 564, Dato(57))

        MyDoc.ShowTextAt(136, 594, Dato(58))
        MyDoc.ShowTextAt(146, 626, Dato(59))
        MyDoc.ShowTextAt(176, 626, Dato(60))
        MyDoc.ShowTextAt(208, 626, Dato(61))
        MyDoc.ShowTextAt(282, 626, Dato(62))
        MyDoc.ShowTextAt(312, 626, Dato(63))
        MyDoc.ShowTextAt(345, 626, Dato(64))
        MyDoc.ShowTextAt(420, 626, Dato(65))

        Try
            ScriviImporto(MyDoc, 144, 646, Dato(66))
            ScriviImporto(MyDoc, 282, 646, Dato(67))
        Catch ex As Exception

        End Try

        ' The save comes after every box is written; the progress update comes only after that.
        SalvaFile(MyDoc)
        Try
            ' Setting a ProgressBar Value above its Maximum raises ArgumentOutOfRangeException.
            ' The Catch swallows that error, and ControllaBarra in the same Try is then skipped.
            FormB.PBar.Value = FormB.PBar.Value + 1
            ControllaBarra("TA")
        Catch ex As Exception

        End Try

        Try
            FormB.Refresh()
            FormB.PBar.Refresh()
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Reads Dato(2) through Dato(58), so Dato needs at least 59 elements. It has three blocks like
    ''' ScriviFoglio12 but with fewer fields per block, and the second amount column is at x 277.
    ''' </summary>
    Private Sub ScriviFoglio13(ByVal Dato() As String, ByVal CodiceFiscale As String, ByVal NMod() As String)

        Dim MyDoc As New PDFDocument4Class
        Dim sbItem As New ListViewItem
        Dim nRiga As String = ""

        MyDoc.SetLicenseData("ExampleLicensee", "XXXXX-XXXXX-XXXXX-XXXXX")
        MyDoc.Open(PathModelli & "\14.pdf", "")

        MyDoc.ShowTextAt(108, 32, CodiceFiscale)
        Dim posX As Integer = 452
        MyDoc.ShowTextAt(posX, 32, NMod(0))

        For n As Integer = 1 To 7
            posX = posX + 14
            MyDoc.ShowTextAt(posX, 32, NMod(n))
        Next

        MyDoc.ShowTextAt(136, 72, Dato(2))
        MyDoc.ShowTextAt(310, 72, Dato(3))
        MyDoc.ShowTextAt(456, 72, Dato(4))
        MyDoc.ShowTextAt(483, 72, Dato(5))
        MyDoc.ShowTextAt(518, 72, Dato(6))
        MyDoc.ShowTextAt(136, 96, Dato(7))
        ' Dato(8) fills a single box at x 452, where ScriviFoglio12 splits this row between two
        ' boxes at 434 and 474.
        MyDoc.ShowTextAt(452, 96, Dato(8))

        MyDoc.ShowTextAt(136, 132, Dato(9))
        MyDoc.ShowTextAt(136, 156, Dato(10))
        MyDoc.ShowTextAt(208, 156, Dato(11))
        MyDoc.ShowTextAt(146, 192, Dato(12))
        MyDoc.ShowTextAt(176, 192, Dato(13))
        MyDoc.ShowTextAt(208, 192, Dato(14))
        MyDoc.ShowTextAt(280, 192, Dato(15))
        MyDoc.ShowTextAt(310, 192, Dato(16))
        MyDoc.ShowTextAt(343, 192, Dato(17))
        MyDoc.ShowTextAt(418, 192, Dato(18))

        Try
            ScriviImporto(MyDoc, 144, 216, Dato(19))
            ScriviImporto(MyDoc, 277, 216, Dato(20))
        Catch ex As Exception

        End Try

        MyDoc.ShowTextAt(136, 254, Dato(21))
        MyDoc.ShowTextAt(310, 254, Dato(22))
        MyDoc.ShowTextAt(456, 254, Dato(23))
        MyDoc.ShowTextAt(483, 254, Dato(24))
        MyDoc.ShowTextAt(518, 254, Dato(25))
        MyDoc.ShowTextAt(136, 276, Dato(26))
        MyDoc.ShowTextAt(452, 276, Dato(27))

        MyDoc.ShowTextAt(136, 314, Dato(28))
        MyDoc.ShowTextAt(136, 336, Dato(29))
        MyDoc.ShowTextAt(208, 336, Dato(30))
        MyDoc.ShowTextAt(146, 376, Dato(31))
        MyDoc.ShowTextAt(176, 376, Dato(32))
        MyDoc.ShowTextAt(208, 376, Dato(33))
        MyDoc.ShowTextAt(280, 376, Dato(34))
        MyDoc.ShowTextAt(310, 376, Dato(35))
        MyDoc.ShowTextAt(343, 376, Dato(36))
        MyDoc.ShowTextAt(418, 376, Dato(37))

        Try
            ScriviImporto(MyDoc, 144, 396, Dato(38))
            ScriviImporto(MyDoc, 277, 396, Dato(39))
        Catch ex As Exception

        End Try

        MyDoc.ShowTextAt(136, 432, Dato(40))
        MyDoc.ShowTextAt(310, 432, Dato(41))
        MyDoc.ShowTextAt(456, 432, Dato(42))
        MyDoc.ShowTextAt(483, 432, Dato(43))
        MyDoc.ShowTextAt(518, 432, Dato(44))

        MyDoc.ShowTextAt(136, 456, Dato(45))
        MyDoc.ShowTextAt(452, 456, Dato(46))

        MyDoc.ShowTextAt(136, 492, Dato(47))
        MyDoc.ShowTextAt(136, 516, Dato(48))
        MyDoc.ShowTextAt(208, 516, Dato(49))
        MyDoc.ShowTextAt(146, 554, Dato(50))
        MyDoc.ShowTextAt(176, 554, Dato(51))
        MyDoc.ShowTextAt(208, 554, Dato(52))
        MyDoc.ShowTextAt(280, 554, Dato(53))
        MyDoc.ShowTextAt(310, 554, Dato(54))
        MyDoc.ShowTextAt(343, 554, Dato(55))
        MyDoc.ShowTextAt(418, 554, Dato(56))

        Try
            ScriviImporto(MyDoc, 144, 576, Dato(57))
            ScriviImporto(MyDoc, 277, 576, Dato(58))
        Catch ex As Exception

        End Try

        ' No ControllaBarra call follows here, so the bar is never wrapped. If it is already at
        ' Maximum, the increment fails silently and the bar stays full.
        SalvaFile(MyDoc)
        Try
            FormB.PBar.Value = FormB.PBar.Value + 1
        Catch ex As Exception

        End Try

        Try
            FormB.Refresh()
            FormB.PBar.Refresh()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads Dato(2) through Dato(16), so Dato needs at least 17 elements. Most values go in a
    ''' single column at x 156, and no amounts are formatted on this page.
    ''' </summary>
    Private Sub ScriviFoglio14(ByVal Dato() As String, ByVal CodiceFiscale As String, ByVal NMod() As String)

        Dim MyDoc As New PDFDocument4Class
        Dim sbItem As New ListViewItem
        Dim nRiga As String = ""

        MyDoc.SetLicenseData("ExampleLicensee", "XXXXX-XXXXX-XXXXX-XXXXX")
        MyDoc.Open(PathModelli & "\15.pdf", "")

        MyDoc.ShowTextAt(108, 32, CodiceFiscale)
        Dim posX As Integer = 452
        MyDoc.ShowTextAt(posX, 32, NMod(0))

        For n As Integer = 1 To 7
            posX = posX + 14
            MyDoc.ShowTextAt(posX, 32, NMod(n))
        Next

        ' The rows are not evenly spaced, running 82, 132, 180, 228, 278 and so on, so each y
        ' value must match the template.
        MyDoc.ShowTextAt(156, 82, Dato(2))
        MyDoc.ShowTextAt(156, 132, Dato(3))
        MyDoc.ShowTextAt(156, 180, Dato(4))
        MyDoc.ShowTextAt(306, 180, Dato(5))
        MyDoc.ShowTextAt(456, 180, Dato(6))
        MyDoc.ShowTextAt(156, 228, Dato(7))
        MyDoc.ShowTextAt(306, 228, Dato(8))
        MyDoc.ShowTextAt(156, 278, Dato(9))
        MyDoc.ShowTextAt(306, 278, Dato(10))
        MyDoc.ShowTextAt(156, 324, Dato(11))
        MyDoc.ShowTextAt(156, 370, Dato(12))
        MyDoc.ShowTextAt(156, 420, Dato(13))
        MyDoc.ShowTextAt(156, 468, Dato(14))
        MyDoc.ShowTextAt(156, 518, Dato(15))
        MyDoc.ShowTextAt(156, 564, Dato(16))

        SalvaFile(MyDoc)
        Try
            FormB.PBar.Value = FormB.PBar.Value + 1
        Catch ex As Exception

        End Try

        Try
            FormB.Refresh()
            FormB.PBar.Refresh()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The Quadro argument does not enter any step of the body.
    ''' </summary>
    Private Sub ControllaBarra(ByVal Quadro As String)

        Try

            ' The & operator binds more loosely than +, so Count + 2 is added as a number before
            ' the text is joined. For example, 3 list items give "n. pagina creata: 5".
            FormB.lblAgg.Text = StringaAgg & "n. pagina creata: " & lstvLista.Items.Count + 2

            ' Resetting the bar to Minimum at Maximum lets later increments succeed, so the bar
            ' cycles instead of stopping once full.
            If FormB.PBar.Value = FormB.PBar.Maximum Then
                FormB.PBar.Value = FormB.PBar.Minimum
            End If

            ' DoEvents handles pending paint and input messages so the label and bar visibly
            ' update during a long run of page writes.
            Application.DoEvents()


        Catch ex As Exception

        End Try

    End Sub

End Class
