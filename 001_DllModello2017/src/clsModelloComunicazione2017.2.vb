' Builds one PDF out of separately filled pages. ScriviFoglio1 stamps the supplied values onto a
' template page and hands it to SalvaFile. SalvaFile saves the page as a time-stamped file under
' StrTmp and adds its path to lstvLista. SalvaDocumento then appends every listed path to PDFDoc
' in list order, adds a trailing file if one exists, saves the result to the desktop and opens it.
' Each step advances FormB.PBar, and any progress-bar failure is swallowed.
Imports System.IO.Path
Partial Public Class clsModelloComunicazione2017

    Private Sub SalvaDocumento(ByVal NomeFileFinale As String)
        Dim PathCompleto As String
        Dim pr As System.Diagnostics.Process
        pr = New System.Diagnostics.Process
        Dim Stam As String
        Dim x As Integer
        Dim NomeTemp As String
        Dim PathTemp As String
        Dim NomeFinale As String
        Dim NFile As String
        Dim Dire As String
        Dim FileTmp As String
        ' The output always goes to the current user's desktop, whatever folder the caller has in
        ' mind.
        Dim PathDocumenti As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)

        Try
            FormB.PBar.Value = 1
        Catch ex As Exception

        End Try

        Try
            FormB.Refresh()
            FormB.PBar.Refresh()
        Catch ex As Exception

        End Try

        ' A plain "\" join, so NomeFileFinale must be a bare file name ending in ".pdf" for the
        ' copy-naming loop below to work.
        NomeFinale = PathDocumenti & "\" & NomeFileFinale
        PathCompleto = NomeFinale

        ' x starts at 0, and each name is rebuilt from the original PathCompleto, so suffixes
        ' never stack. If "A.pdf" and "A- Copia(0).pdf" both exist, the loop ends on "A-
        ' Copia(1).pdf".
        Do While System.IO.File.Exists(NomeFinale)
            NFile = GetFileName(PathCompleto)
            NFile = Replace(NFile, ".pdf", "")
            Dire = GetDirectoryName(PathCompleto) & "\"
            NomeFinale = Dire & NFile & "- Copia(" & x & ")" & ".pdf"
            x = x + 1
        Loop


        Try
            If lstvLista.Items.Count > 0 Then
                ' x is reused here as the list index; its copy-counter value is no longer needed
                ' once NomeFinale is fixed.
                For x = 0 To lstvLista.Items.Count - 1
                    ' Items hold full paths written by SalvaFile, so pages are appended in the
                    ' order the sheets were generated.
                    PDFDoc.Append(lstvLista.Items(x).Text)

                    System.Threading.Thread.Sleep(1000)


                    Try
                        FormB.PBar.Value = FormB.PBar.Value + 1
                    Catch ex As Exception

                    End Try

                    Try
                        FormB.Refresh()
                        FormB.PBar.Refresh()
                    Catch ex As Exception

                    End Try

                    ' Lets the form repaint the progress bar while this loop holds the UI thread.
                    Application.DoEvents()
                Next
            End If
        Catch ex As Exception
            ' A failed append abandons the whole save, so no partial document reaches the desktop.
            MsgBox(ex.Message, MsgBoxStyle.Information, "SalvaDocumento")
            Exit Sub
        End Try

        Try
            ' Saved once before the optional trailing file, so a valid document already exists
            ' even if that later append or re-save fails.
            PDFDoc.SaveToFile(NomeFinale, False)
            FileTmp = "Impegnoatrasmettere.pdf"
            FileTmp = StrTmp & "\" & FileTmp
            If System.IO.File.Exists(FileTmp) Then
                ' A file with this name in StrTmp is attached as the last page, and the same
                ' output file is overwritten with the longer document.
                PDFDoc.Append(FileTmp)

                System.Threading.Thread.Sleep(1000)
                Try
                    FormB.PBar.Value = FormB.PBar.Value + 1
                Catch ex As Exception

                End Try

                Try
                    FormB.Refresh()
                    FormB.PBar.Refresh()
                Catch ex As Exception

                End Try

                Try
                    PDFDoc.SaveToFile(NomeFinale, False)
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Information, "SalvaDocumento con Imp")
                End Try

            End If

            Try
                pr.StartInfo.FileName = NomeFinale
                pr.StartInfo.Arguments = ""
                ' Shell execution opens the PDF with whatever program is associated with the
                ' extension.
                pr.StartInfo.UseShellExecute = True
                pr.Start()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Information, "SalvaDocumento")
            End Try

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "StampaDefinitivamente")
        End Try
    End Sub
    Private Sub SalvaFile(ByVal FileP As PDFCreatorPilotLib.PDFDocument4)
        ' Saves one generated page to a unique file in StrTmp and records it in lstvLista, which
        ' SalvaDocumento later reads back in order.
        Dim StrFile As String = ""
        Dim lst As New ListViewItem
        Dim lst1 As New ListViewItem.ListViewSubItem

        Try
            lst = New ListViewItem
            ' Now() is converted to text with the current culture, and the replacements strip its
            ' separators. The name therefore contains only the date and time digits, unique to the
            ' second.
            StrFile = Now()
            StrFile = Replace(StrFile, "/", "")
            StrFile = Replace(StrFile, "\", "")
            StrFile = Replace(StrFile, ":", "")
            StrFile = Replace(StrFile, ".", "")
            StrFile = Replace(StrFile, ".", "")
            StrFile = Replace(StrFile, " ", "")
            StrFile = Trim(StrFile) & "PDFOV3.pdf"
            StrFile = StrTmp & "\" & StrFile
            ' Two pages saved within the same second get the same name, so the earlier file is
            ' deleted and replaced.
            If System.IO.File.Exists(StrFile) Then
                Try
                    Kill(StrFile)
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Information, "SalvaFile")
                End Try
            End If
            FileP.SaveToFile(StrFile, False)
            lst.Text = StrFile
            ' The count is taken before the Add, so the sub-item is the new row's zero-based
            ' position: the first page gets "000" and the twelfth "011".
            lst1.Text = Format(lstvLista.Items.Count, "000")
            lst.SubItems.Add(lst1)
            lstvLista.Items.Add(lst)
            ' Spins until the saved file is visible on disk before continuing. It has no timeout,
            ' so a save that never produces the file hangs here.
            Do While Not System.IO.File.Exists(StrFile)

            Loop
            System.Threading.Thread.Sleep(1000)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "SalvaFile")
        End Try
    End Sub
    ''' <summary>
    ''' Fills the template 2.pdf with values at fixed page coordinates. Dato must have at least 61
    ''' elements. Each split code array needs 16 characters, and PartitaIVASpezzata needs 11. A
    ''' shorter array raises an exception that this method does not catch.
    ''' </summary>
    Private Sub ScriviFoglio1(ByVal Dato As String(), ByVal CodiceFiscaleSpezzato As String(), ByVal PartitaIVASpezzata As String(), ByVal CodiceFiscaleDD As String(), ByVal CodiceFiscaleInt As String())
        Dim i As Integer

        Dim PDFDocNew As New PDFCreatorPilotLib.PDFDocument4
        Dim lstVocePrinc As New ListViewItem
        Dim Str As String = ""
        Dim strDDMM As String


        PDFDocNew.SetLicenseData("QualaVia", "YOUR-LICENSE-KEY")
        PDFDocNew.Open(PathModelli & "\2.pdf")

        Dim x As Integer
        ' Split codes are drawn one character per box, 14 units apart. Sixteen characters from 337
        ' end at 337 + 15 × 14 = 547.
        x = 337
        PDFDocNew.ShowTextAt(x, 58, CodiceFiscaleSpezzato(0)) 'campocftitolare1
        For i = 1 To 15
            x = x + 14
            PDFDocNew.ShowTextAt(x, 58, CodiceFiscaleSpezzato(i)) 'campocftitolare1
        Next i

        PDFDocNew.ShowTextAt(348, 132, Dato(1))
        PDFDocNew.ShowTextAt(506, 132, Dato(2))
        PDFDocNew.ShowTextAt(150, 155, Dato(3))
        PDFDocNew.ShowTextAt(205, 155, Dato(4))
        PDFDocNew.ShowTextAt(262, 155, Dato(5))
        PDFDocNew.ShowTextAt(348, 155, Dato(6))
        PDFDocNew.ShowTextAt(490, 155, Dato(7))
        PDFDocNew.ShowTextAt(220, 179, Dato(8))

        PDFDocNew.ShowTextAt(490, 179, Dato(9))

        PDFDocNew.ShowTextAt(220, 227, Dato(10))    ' n.civico
        PDFDocNew.ShowTextAt(355, 227, Dato(11)) 'prov
        PDFDocNew.ShowTextAt(490, 227, Dato(12)) 'cap

        PDFDocNew.ShowTextAt(220, 275, Dato(13))    ' n.civico
        PDFDocNew.ShowTextAt(355, 275, Dato(14)) 'prov
        PDFDocNew.ShowTextAt(490, 275, Dato(15)) 'cap
        PDFDocNew.ShowTextAt(220, 299, Dato(16))    ' n.civico
        PDFDocNew.ShowTextAt(355, 299, Dato(17)) 'prov
        PDFDocNew.ShowTextAt(490, 299, Dato(18)) 'cap


        PDFDocNew.ShowTextAt(220, 334, Dato(19))    ' n.civico

        PDFDocNew.ShowTextAt(490, 334, Dato(20)) 'fax cap

        ' The 11 VAT-number characters run from 120 to 260, just before the second code row
        ' starting at 286.
        x = 120

        PDFDocNew.ShowTextAt(x, 385, PartitaIVASpezzata(0))

        For i = 1 To 10
            x = x + 14
            PDFDocNew.ShowTextAt(x, 385, PartitaIVASpezzata(i))
        Next i

        ' The same fiscal-code characters are printed a second time on this row, from 286 to 496.
        x = 286

        PDFDocNew.ShowTextAt(x, 385, CodiceFiscaleSpezzato(0)) 'campocftitolare1

        For i = 1 To 15
            x = x + 14
            PDFDocNew.ShowTextAt(x, 385, CodiceFiscaleSpezzato(i)) 'campocftitolare1
        Next i

        PDFDocNew.ShowTextAt(520, 385, Dato(23))
        PDFDocNew.ShowTextAt(118, 406, Dato(24))
        PDFDocNew.ShowTextAt(284, 406, Dato(25))
        PDFDocNew.ShowTextAt(428, 406, Dato(26))

        PDFDocNew.ShowTextAt(118, 442, Dato(27))
        PDFDocNew.ShowTextAt(298, 442, Dato(28))

        PDFDocNew.ShowTextAt(521, 447, Dato(29))
        PDFDocNew.ShowTextAt(551, 447, Dato(30))

        PDFDocNew.ShowTextAt(119, 470, Dato(31))
        PDFDocNew.ShowTextAt(149, 470, Dato(32))
        PDFDocNew.ShowTextAt(179, 470, Dato(33))
        PDFDocNew.ShowTextAt(239, 470, Dato(34))
        PDFDocNew.ShowTextAt(520, 470, Dato(35))

        PDFDocNew.ShowTextAt(119, 503, Dato(36))

        ' The same 16-box layout is used for CodiceFiscaleDD here and for CodiceFiscaleInt further
        ' down.
        x = 120

        PDFDocNew.ShowTextAt(x, 564, CodiceFiscaleDD(0))

        For i = 1 To 15
            x = x + 14
            PDFDocNew.ShowTextAt(x, 564, CodiceFiscaleDD(i))
        Next i


        PDFDocNew.ShowTextAt(531, 564, Dato(38))

        PDFDocNew.ShowTextAt(235, 600, Dato(39))
        PDFDocNew.ShowTextAt(268, 600, Dato(40))
        PDFDocNew.ShowTextAt(292, 600, Dato(41))

        PDFDocNew.ShowTextAt(452, 600, Dato(42))
        PDFDocNew.ShowTextAt(482, 600, Dato(43))
        PDFDocNew.ShowTextAt(508, 600, Dato(44))

        PDFDocNew.ShowTextAt(118, 634, Dato(45))
        PDFDocNew.ShowTextAt(296, 634, Dato(46))

        PDFDocNew.ShowTextAt(521, 638, Dato(47))
        PDFDocNew.ShowTextAt(550, 638, Dato(48))

        PDFDocNew.ShowTextAt(122, 660, Dato(49))
        PDFDocNew.ShowTextAt(148, 660, Dato(50))
        PDFDocNew.ShowTextAt(174, 660, Dato(51))
        PDFDocNew.ShowTextAt(240, 660, Dato(52))
        PDFDocNew.ShowTextAt(519, 660, Dato(53))

        PDFDocNew.ShowTextAt(118, 695, Dato(54))

        x = 120

        PDFDocNew.ShowTextAt(x, 742, CodiceFiscaleInt(0))

        For i = 1 To 15
            x = x + 14
            PDFDocNew.ShowTextAt(x, 742, CodiceFiscaleInt(i))
        Next i

        PDFDocNew.ShowTextAt(400, 742, Dato(56))
        PDFDocNew.ShowTextAt(474, 742, Dato(57))
        PDFDocNew.ShowTextAt(196, 769, Dato(58))
        PDFDocNew.ShowTextAt(219, 769, Dato(59))
        PDFDocNew.ShowTextAt(251, 769, Dato(60))

        ' The page only reaches the final document once SalvaFile has listed its path.
        SalvaFile(PDFDocNew)

        Try
            FormB.PBar.Value = FormB.PBar.Value + 1
            ' Inside the same Try as the progress update, so a failure in either call is silently
            ' ignored.
            ControllaBarra("FA")
        Catch ex As Exception

        End Try

        Try
            FormB.Refresh()
            FormB.PBar.Refresh()
        Catch ex As Exception

        End Try

    End Sub
End Class
