' Fills in one sheet of a PDF form by opening the 3.pdf template under PathModelli, drawing the
' caller's strings at fixed page coordinates, and saving the result through SalvaFile. The page
' holds a header with the form codes, then three blocks laid out alike: the declarant and two
' entities. Each block gets a VAT number and a fiscal code one character per box, four text fields
' and up to ten amounts from Dato. After saving, it advances FormB's progress bar, calls
' ControllaBarra("SA") and repaints the form.
Imports PDFCreatorPilotLib
Partial Public Class clsModelloComunicazione2017

    Private Sub ScriviFoglio2(ByVal Dato() As String, ByVal CodiceFiscale As String, ByVal NMod() As String, _
                              ByVal PartitaIVA1() As String, ByVal CodiceFiscale1() As String, ByVal PartitaIVA2() As String, ByVal CodiceFiscale2() As String, _
                              ByVal PartitaIVA3() As String, ByVal CodiceFiscale3() As String)

        Dim myPdfDoc As New PDFDocument4
        Dim myitem1 As New System.Windows.Forms.ListViewItem
        Dim Segnalibro As String = ""

        myPdfDoc.SetLicenseData("YOUR-LICENSE-NAME", "YOUR-LICENSE-KEY")

        ' Every ShowTextAt coordinate below is tuned to this template's layout, so swapping the
        ' template means retuning every x,y pair.
        myPdfDoc.Open(PathModelli & "\3.pdf", "")

        'INTESTAZIONE
        myPdfDoc.ShowTextAt(108, 32, CodiceFiscale)

        ' NMod is drawn one character per box, with x starting at 452 and stepping 14, so NMod(0)
        ' to NMod(7) land at 452, 466 … 550. NMod therefore needs at least 8 elements, and an
        ' index past its end here is not caught.
        Dim C As Integer = 452
        myPdfDoc.ShowTextAt(C, 32, NMod(0))
        For i = 1 To 7
            C = C + 14
            myPdfDoc.ShowTextAt(C, 32, NMod(i))
        Next

        ' The VAT grid fills 11 boxes from x=140 to 280. The fiscal-code grid below fills 16 boxes
        ' from 337 to 547. The arrays must hold at least 11 and 16 elements.
        C = 140
        myPdfDoc.ShowTextAt(C, 75, PartitaIVA1(0))
        For i = 1 To 10
            C = C + 14
            myPdfDoc.ShowTextAt(C, 75, PartitaIVA1(i))
        Next

        C = 337
        myPdfDoc.ShowTextAt(C, 75, CodiceFiscale1(0))
        For i = 1 To 15
            C = C + 14
            myPdfDoc.ShowTextAt(C, 75, CodiceFiscale1(i))
        Next

        '4.1 Dati del dichiarante
        myPdfDoc.ShowTextAt(176, 96, Dato(4))
        myPdfDoc.ShowTextAt(303, 96, Dato(5))
        myPdfDoc.ShowTextAt(432, 96, Dato(6))
        myPdfDoc.ShowTextAt(543, 96, Dato(7))

        ' Each amount is written on its own, so a non-numeric value leaves only its own box
        ' empty.
        Try
            'B.1-C.1
            ScriviImporto(myPdfDoc, 136, 144, Dato(8))
            ScriviImporto(myPdfDoc, 296, 144, Dato(9))
            ScriviImporto(myPdfDoc, 450, 144, Dato(10))
            'B.2-C.2
            ScriviImporto(myPdfDoc, 136, 180, Dato(11))
            ' Rows 2 and 4 of each amount block fill only the first and third columns (x 136 and
            ' 450). Rows 1 and 3 also use the middle column at 296.
            ScriviImporto(myPdfDoc, 450, 180, Dato(12))
            'B.3-C.3
            ScriviImporto(myPdfDoc, 136, 230, Dato(13))
            ScriviImporto(myPdfDoc, 296, 230, Dato(14))
            ScriviImporto(myPdfDoc, 450, 230, Dato(15))
            'B.4-C.4
            ScriviImporto(myPdfDoc, 136, 266, Dato(16))
            ScriviImporto(myPdfDoc, 450, 266, Dato(17))
        Catch ex As Exception
        End Try

        'PRIMA ENTITA'

        C = 140
        ' The first entity repeats the declarant's layout lower on the page, with every Dato index
        ' shifted by 16: 4→20 and 8→24.
        myPdfDoc.ShowTextAt(C, 300, PartitaIVA2(0))
        For i = 1 To 10
            C = C + 14
            myPdfDoc.ShowTextAt(C, 300, PartitaIVA2(i))
        Next

        C = 337
        myPdfDoc.ShowTextAt(C, 300, CodiceFiscale2(0))
        For i = 1 To 15
            C = C + 14
            myPdfDoc.ShowTextAt(C, 300, CodiceFiscale2(i))
        Next

        '4.1 Dati del dichiarante
        myPdfDoc.ShowTextAt(176, 324, Dato(20))
        myPdfDoc.ShowTextAt(303, 324, Dato(21))
        myPdfDoc.ShowTextAt(432, 324, Dato(22))
        myPdfDoc.ShowTextAt(543, 324, Dato(23))

        Try
            'A1-B1-C1
            ScriviImporto(myPdfDoc, 136, 372, Dato(24))
            ScriviImporto(myPdfDoc, 296, 372, Dato(25))
            ScriviImporto(myPdfDoc, 450, 372, Dato(26))
            'A2-B2-C2
            ScriviImporto(myPdfDoc, 136, 408, Dato(27))
            ScriviImporto(myPdfDoc, 450, 408, Dato(28))
            'A3-B3-C3
            ScriviImporto(myPdfDoc, 136, 456, Dato(29))
            ScriviImporto(myPdfDoc, 296, 456, Dato(30))
            ScriviImporto(myPdfDoc, 450, 456, Dato(31))
            'A4-B4-C4
            ScriviImporto(myPdfDoc, 136, 492, Dato(32))
            ScriviImporto(myPdfDoc, 450, 492, Dato(33))
        Catch ex As Exception
        End Try

        'SECONDA ENTITA'

        C = 140
        ' The second entity shifts the Dato indexes by another 16, using Dato(36) to Dato(39) for
        ' text and Dato(40) to Dato(49) for amounts. Dato therefore needs at least 50 elements.
        myPdfDoc.ShowTextAt(C, 530, PartitaIVA3(0))
        For i = 1 To 10
            C = C + 14
            myPdfDoc.ShowTextAt(C, 530, PartitaIVA3(i))
        Next

        C = 337
        myPdfDoc.ShowTextAt(C, 530, CodiceFiscale3(0))
        For i = 1 To 15
            C = C + 14
            myPdfDoc.ShowTextAt(C, 530, CodiceFiscale3(i))
        Next

        '4.1 Dati del dichiarante
        myPdfDoc.ShowTextAt(176, 552, Dato(36))
        myPdfDoc.ShowTextAt(303, 552, Dato(37))
        myPdfDoc.ShowTextAt(432, 552, Dato(38))
        myPdfDoc.ShowTextAt(543, 552, Dato(39))

        Try
            'A1-B1
            ScriviImporto(myPdfDoc, 136, 600, Dato(40))
            ScriviImporto(myPdfDoc, 296, 600, Dato(41))
            ScriviImporto(myPdfDoc, 450, 600, Dato(42))
            'A2-B2
            ScriviImporto(myPdfDoc, 136, 638, Dato(43))
            ScriviImporto(myPdfDoc, 450, 638, Dato(44))
            'A3-B3
            ScriviImporto(myPdfDoc, 136, 684, Dato(45))
            ScriviImporto(myPdfDoc, 296, 684, Dato(46))
            ScriviImporto(myPdfDoc, 450, 684, Dato(47))
            'A4-B4
            ScriviImporto(myPdfDoc, 136, 720, Dato(48))
            ScriviImporto(myPdfDoc, 450, 720, Dato(49))
        Catch ex As Exception
        End Try

        ' Saving happens only after every field is drawn. Because it sits outside any Try, an
        ' error here reaches the caller and skips the progress update.
        SalvaFile(myPdfDoc)

        Try
            ' The progress step and ControllaBarra sit in their own Try, so any error from the
            ' form or the bar is swallowed after the file is already saved.
            FormB.PBar.Value = FormB.PBar.Value + 1
            ControllaBarra("SA")
        Catch ex As Exception

        End Try

        Try
            ' Refresh makes the form and the bar repaint at once instead of waiting for the next
            ' paint cycle.
            FormB.Refresh()
            FormB.PBar.Refresh()
        Catch ex As Exception

        End Try

    End Sub

End Class
