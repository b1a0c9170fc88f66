' Fills two PDF template pages, 4.pdf and 5.pdf under PathModelli, by stamping text at fixed page
' coordinates with PDFCreatorPilotLib. Each writer opens its own template, writes the header value
' CodiceFiscale and the eight NMod boxes, and then writes its body fields from arrays read at
' fixed positions. It then hands the document to SalvaFile and advances the progress bar on FormB
' through ControllaBarra. Amounts go through FormatNumber and FormattaADestra inside Try blocks,
' so a non-numeric amount leaves a blank box instead of stopping the page.
Partial Public Class clsModelloComunicazione2017

    'FORM CHIAMANTE


    Private Sub ScriviFoglio3(ByVal Dato() As String, ByVal CodiceFiscale As String, ByVal NMod() As String, ByVal CodiceFiscale1() As String, ByVal CodiceFiscale2() As String, ByVal CodiceFiscale3() As String, ByVal CodiceFiscale4() As String, ByVal CodiceFiscale5() As String, ByVal CodiceFiscale6() As String, ByVal CodiceFiscale7() As String, ByVal CodiceFiscale8() As String, ByVal CodiceFiscale9() As String, ByVal CodiceFiscale10() As String)
        ' Each call creates its own document object, so the two pages share only PathModelli,
        ' FormB and the helper methods.
        Dim oDoc As PDFCreatorPilotLib.PDFDocument4 = New PDFCreatorPilotLib.PDFDocument4Class
        Dim oListItem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem
        Dim ChiaveRow As String
        Dim x As Integer
        Dim r As Integer

        ChiaveRow = ""

        ' Licence data is set before the template is opened and drawn on, in the same order
        ' ScriviFoglio4 uses.
        oDoc.SetLicenseData("LICENSE_NAME", "LICENSE_KEY")
        oDoc.Open(PathModelli & "\4.pdf", "")
        oDoc.ShowTextAt(108, 32, CodiceFiscale)
        ' NMod(0) goes at 452 and NMod(1) to NMod(7) follow 14 points apart, from 466 to 550. NMod
        ' therefore needs at least eight elements, one character per box.
        x = 452
        oDoc.ShowTextAt(x, 32, NMod(0))
        For r = 1 To 7 Step 1
            x = x + 14
            oDoc.ShowTextAt(x, 32, NMod(r))
        Next r

        ' Ten rows follow this pattern. Each row writes a 16-element array at x 142 to 352, then
        ' three Dato values at 376, 452 and 544. Row k reads Dato(4k-1), Dato(4k) and Dato(4k+1);
        ' for example, row 3 reads 11, 12 and 13. Dato therefore needs at least 42 elements.
        x = 142
        For r = 0 To 15 Step 1
            oDoc.ShowTextAt(x, 75, CodiceFiscale1(r))
            x = x + 14
        Next r
        oDoc.ShowTextAt(376, 75, Dato(3))
        Try
            ' FormatNumber with zero decimals rounds the amount and throws on non-numeric text.
            ' The empty Catch then leaves only this box blank, and Dato(5) is still written.
            oDoc.ShowTextAt(452, 75, FormattaADestra(FormatNumber(Dato(4), 0), 30, ""))
        Catch ex As Exception

        End Try
        oDoc.ShowTextAt(544, 75, Dato(5))

        x = 142
        For r = 0 To 15 Step 1
            oDoc.ShowTextAt(x, 109, CodiceFiscale2(r))
            x = x + 14
        Next r
        oDoc.ShowTextAt(376, 110, Dato(7))
        Try
            oDoc.ShowTextAt(452, 110, FormattaADestra(FormatNumber(Dato(8), 0), 30, ""))
        Catch ex As Exception

        End Try
        oDoc.ShowTextAt(544, 110, Dato(9))

        x = 142
        For r = 0 To 15 Step 1
            oDoc.ShowTextAt(x, 146, CodiceFiscale3(r))
            x = x + 14
        Next r
        oDoc.ShowTextAt(376, 146, Dato(11))
        Try
            oDoc.ShowTextAt(452, 146, FormattaADestra(FormatNumber(Dato(12), 0), 30, ""))
        Catch ex As Exception

        End Try
        oDoc.ShowTextAt(544, 146, Dato(13))

        x = 142
        For r = 0 To 15 Step 1
            oDoc.ShowTextAt(x, 182, CodiceFiscale4(r))
            x = x + 14
        Next r
        oDoc.ShowTextAt(376, 182, Dato(15))
        Try
            oDoc.ShowTextAt(452, 182, FormattaADestra(FormatNumber(Dato(16), 0), 30, ""))
        Catch ex As Exception

        End Try
        oDoc.ShowTextAt(544, 182, Dato(17))

        x = 142
        For r = 0 To 15 Step 1
            oDoc.ShowTextAt(x, 218, CodiceFiscale5(r))
            x = x + 14
        Next r
        oDoc.ShowTextAt(376, 218, Dato(19))
        Try
            oDoc.ShowTextAt(452, 218, FormattaADestra(FormatNumber(Dato(20), 0), 30, ""))
        Catch ex As Exception

        End Try
        oDoc.ShowTextAt(544, 218, Dato(21))

        x = 142
        For r = 0 To 15 Step 1
            oDoc.ShowTextAt(x, 254, CodiceFiscale6(r))
            x = x + 14
        Next r
        oDoc.ShowTextAt(376, 254, Dato(23))
        Try
            oDoc.ShowTextAt(452, 254, FormattaADestra(FormatNumber(Dato(24), 0), 30, ""))
        Catch ex As Exception

        End Try
        oDoc.ShowTextAt(544, 254, Dato(25))

        x = 142
        For r = 0 To 15 Step 1
            oDoc.ShowTextAt(x, 290, CodiceFiscale7(r))
            x = x + 14
        Next r
        oDoc.ShowTextAt(376, 290, Dato(27))
        Try
            oDoc.ShowTextAt(452, 290, FormattaADestra(FormatNumber(Dato(28), 0), 30, ""))
        Catch ex As Exception

        End Try
        oDoc.ShowTextAt(544, 290, Dato(29))

        x = 142
        For r = 0 To 15 Step 1
            oDoc.ShowTextAt(x, 326, CodiceFiscale8(r))
            x = x + 14
        Next r
        oDoc.ShowTextAt(376, 326, Dato(31))
        Try
            oDoc.ShowTextAt(452, 326, FormattaADestra(FormatNumber(Dato(32), 0), 30, ""))
        Catch ex As Exception

        End Try
        oDoc.ShowTextAt(544, 326, Dato(33))

        x = 142
        For r = 0 To 15 Step 1
            oDoc.ShowTextAt(x, 362, CodiceFiscale9(r))
            x = x + 14
        Next r
        oDoc.ShowTextAt(376, 362, Dato(35))
        Try
            oDoc.ShowTextAt(452, 362, FormattaADestra(FormatNumber(Dato(36), 0), 30, ""))
        Catch ex As Exception

        End Try
        oDoc.ShowTextAt(544, 362, Dato(37))

        x = 142
        For r = 0 To 15 Step 1
            oDoc.ShowTextAt(x, 396, CodiceFiscale10(r))
            x = x + 14
        Next r
        oDoc.ShowTextAt(376, 396, Dato(39))
        Try
            oDoc.ShowTextAt(452, 396, FormattaADestra(FormatNumber(Dato(40), 0), 30, ""))
        Catch ex As Exception

        End Try
        oDoc.ShowTextAt(544, 396, Dato(41))

        ' The page is saved only after all ten rows are drawn, so the progress step below counts a
        ' finished page.
        SalvaFile(oDoc)

        Try
            ' Errors from the progress form are swallowed, so the page already saved stands even
            ' if the bar cannot be updated.
            FormB.PBar.Value = FormB.PBar.Value + 1
            ' The tag passed to ControllaBarra is "BL" here and "FE" in ScriviFoglio4.
            ControllaBarra("BL")
        Catch ex As Exception

        End Try

        Try
            ' The form and the bar are both repainted so the new value shows before the next page
            ' is built.
            FormB.Refresh()
            FormB.PBar.Refresh()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub ScriviFoglio4(ByVal Dato() As String, ByVal CodiceFiscale As String, ByVal NMod() As String, ByVal PartitaIvaCli() As String)
        Dim oDoc As PDFCreatorPilotLib.PDFDocument4 = New PDFCreatorPilotLib.PDFDocument4Class
        Dim oListItem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem
        Dim ChiaveRow As String
        Dim x As Integer
        ChiaveRow = ""

        oDoc.SetLicenseData("LICENSE_NAME", "LICENSE_KEY")
        ' The header is laid out the same way as in ScriviFoglio3, using the 5.pdf template.
        oDoc.Open(PathModelli & "\5.pdf", "")
        oDoc.ShowTextAt(108, 32, CodiceFiscale)
        Dim r As Integer
        x = 452
        oDoc.ShowTextAt(x, 32, NMod(0))
        For r = 1 To 7 Step 1
            x = x + 14
            oDoc.ShowTextAt(x, 32, NMod(r))
        Next r


        oDoc.ShowTextAt(138, 74, Dato(2))
        oDoc.ShowTextAt(296, 74, Dato(3))
        oDoc.ShowTextAt(453, 74, Dato(4))
        oDoc.ShowTextAt(482, 74, Dato(5))
        oDoc.ShowTextAt(518, 74, Dato(6))

        oDoc.ShowTextAt(138, 96, Dato(7))
        oDoc.ShowTextAt(422, 96, Dato(8))
        oDoc.ShowTextAt(473, 96, Dato(9))

        oDoc.ShowTextAt(138, 132, Dato(10))
        oDoc.ShowTextAt(342, 132, Dato(11))

        oDoc.ShowTextAt(138, 157, Dato(12))
        oDoc.ShowTextAt(203, 157, Dato(13))

        ' PartitaIvaCli needs 16 elements, placed one per box from x 140 to 350.
        x = 140
        For r = 0 To 15 Step 1
            oDoc.ShowTextAt(x, 193, PartitaIvaCli(r))
            x = x + 14
        Next r
        oDoc.ShowTextAt(378, 193, Dato(15))

        oDoc.ShowTextAt(458, 193, Dato(16))
        oDoc.ShowTextAt(538, 193, Dato(17))

        ' Each amount is written on its own, so a non-numeric value leaves only its own box
        ' empty and the amounts after it are still written.
        Try

            ' Left amounts sit at x 138 and right amounts at x 448. Dato(18) to Dato(28) are read,
            ' so Dato needs at least 29 elements. Dato(26) has no right-hand partner.
            ScriviImporto(oDoc, 138, 240, Dato(18))
            ScriviImporto(oDoc, 448, 240, Dato(19))

            ScriviImporto(oDoc, 138, 289, Dato(20))
            ScriviImporto(oDoc, 448, 289, Dato(21))

            ScriviImporto(oDoc, 138, 324, Dato(22))
            ScriviImporto(oDoc, 448, 324, Dato(23))

            ScriviImporto(oDoc, 138, 374, Dato(24))
            ScriviImporto(oDoc, 448, 374, Dato(25))

            ScriviImporto(oDoc, 138, 410, Dato(26))

            ScriviImporto(oDoc, 138, 444, Dato(27))
            ScriviImporto(oDoc, 448, 444, Dato(28))

        Catch ex As Exception

        End Try

        SalvaFile(oDoc)

        Try
            FormB.PBar.Value = FormB.PBar.Value + 1
            ControllaBarra("FE")
        Catch ex As Exception

        End Try

        Try
            FormB.Refresh()
            FormB.PBar.Refresh()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Writes one amount at the given position. The value is rounded to a whole number by
    ''' FormatNumber and then passed to FormattaADestra with 30 and an empty string. For example,
    ''' 1234.6 becomes 1,235 under a culture that groups digits with commas. Any exception is
    ''' swallowed here, so the caller's next amount still runs.
    ''' </summary>
    Private Sub ScriviImporto(ByVal oDoc As PDFCreatorPilotLib.PDFDocument4, ByVal PosX As Integer, ByVal PosY As Integer, ByVal Valore As String)
        Try
            oDoc.ShowTextAt(PosX, PosY, FormattaADestra(FormatNumber(Valore, 0), 30, ""))
        Catch ex As Exception

        End Try
    End Sub

End Class
