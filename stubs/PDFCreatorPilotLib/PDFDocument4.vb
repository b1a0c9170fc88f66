' Stand-in for the PDFCreator Pilot COM library (PDFDocument4): opens a template PDF, writes text at
' points measured from the top left of the current page, appends the pages of other files and saves,
' all through PDFsharp. The licence data is accepted and ignored.
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

Public Class PDFDocument4
    Private Shared ReadOnly Fnt As XFont
    Private Doc As PdfDocument
    Private G As XGraphics
    Private GPage As PdfPage
    Public Property CurrentPage As Integer

    Shared Sub New()
        PdfSharp.Fonts.GlobalFontSettings.FontResolver = New PdfSharp.Snippets.Font.FailsafeFontResolver()
        Fnt = New XFont("Arial", 10)
    End Sub

    Public Sub SetLicenseData(Name As String, Key As String)
    End Sub

    ' False when the file cannot be read (callers check the templates themselves).
    Public Function Open(Path As String, Optional Password As String = "") As Boolean
        Fine()
        CurrentPage = 0
        Try
            Doc = PdfReader.Open(Path, PdfDocumentOpenMode.Modify)
            Return True
        Catch ex As Exception
            Doc = Nothing
            Return False
        End Try
    End Function

    Public Sub ShowTextAt(X As Double, Y As Double, Text As String)
        If String.IsNullOrWhiteSpace(Text) Then Return
        Dim P = Doc.Pages(CurrentPage)
        If P IsNot GPage Then
            Fine()
            GPage = P
            G = XGraphics.FromPdfPage(P, XGraphicsPdfPageOptions.Append)
        End If
        G.DrawString(Text, Fnt, XBrushes.Black, X, Y)
    End Sub

    Public Sub Append(Path As String, Optional Password As String = "")
        Fine()
        Dim Src = PdfReader.Open(Path, PdfDocumentOpenMode.Import)
        For Each P As PdfPage In Src.Pages
            Doc.AddPage(P)
        Next
    End Sub

    ' Written through memory and read back, so the document stays usable for further Append/Save.
    Public Sub SaveToFile(Path As String, Optional Apri As Boolean = False)
        Fine()
        Dim Ms As New System.IO.MemoryStream
        Doc.Save(Ms, False)
        System.IO.File.WriteAllBytes(Path, Ms.ToArray())
        Ms.Position = 0
        Doc = PdfReader.Open(Ms, PdfDocumentOpenMode.Modify)
    End Sub

    Private Sub Fine()
        If G IsNot Nothing Then G.Dispose()
        G = Nothing
        GPage = Nothing
    End Sub
End Class

Public Class PDFDocument4Class
    Inherits PDFDocument4
End Class
