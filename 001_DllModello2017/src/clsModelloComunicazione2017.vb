' Prepares PDF printing from numbered template files and checks that those templates exist.
' InizializzaStampa must run first: it stores the template folder in PathModelli and the
' connection string, opens the ADODB connection, and loads template 1.pdf into PDFDoc. It also
' shows a progress form owned by the caller's form. ControlloEsistezaModelli then relies on
' PathModelli to look for templates 1.pdf through 15.pdf.
Partial Public Class clsModelloComunicazione2017
    '##########################################################
    Private TEST As Boolean = False
    Private PDFDoc As PDFCreatorPilotLib.PDFDocument4 = New PDFCreatorPilotLib.PDFDocument4Class
    Private fnt As Integer
    Private StrTmp As String = Environment.GetEnvironmentVariable("TEMP")
    Private lstvLista As System.Windows.Forms.ListView
    Private FormB As New frmAgg

    Private StringaAgg As String = "Stampa in corso, attendere...."
    '##########################################################


    Public Function ControlloEsistezaModelli() As Boolean
        ' Each pass overwrites the result, so it ends True only if all fifteen files exist; the
        ' first missing file shows a message and ends the loop.
        ControlloEsistezaModelli = False
        Try

            For i As Int16 = 1 To 15
                ControlloEsistezaModelli = System.IO.File.Exists(PathModelli & "\" & i.ToString & ".pdf")
                If ControlloEsistezaModelli = False Then
                    MsgBox("File " & PathModelli & "\" & i.ToString & ".pdf inesistente.", MsgBoxStyle.Critical, "Controllo:")
                    Exit For
                End If
            Next

        Catch ex As Exception
            ' The message also shows the result reached before the exception.
            MsgBox(ex.Message & " " & ControlloEsistezaModelli)
        End Try
    End Function


    Public Sub InizializzaStampa(ByVal PathFileModelli As String, ByVal ConnessioneDTb As String, ByVal TestStampa As Boolean, ByVal FormP As Object)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        PathModelli = PathFileModelli
        ConnessioneVista = ConnessioneDTb
        Base = New ADODB.Connection
        Base.ConnectionString = ConnessioneVista
        Base.Open()

        ' The hidden list has two zero-width columns, so it is never displayed to the user.
        lstvLista = New System.Windows.Forms.ListView
        lstvLista.View = System.Windows.Forms.View.Details
        lstvLista.Visible = False
        lstvLista.Columns.Add("NOMEFILE", 0, System.Windows.Forms.HorizontalAlignment.Center)
        lstvLista.Columns.Add("ORDINE", 0, System.Windows.Forms.HorizontalAlignment.Center)

        TEST = TestStampa

        PDFDoc.SetLicenseData("LICENSE_NAME", "LICENSE_KEY")
        ' Needs PathModelli set above; the path is built from that folder.
        PDFDoc.Open(PathModelli & "\1.pdf", "")

        ' Replaces the form created when the field was initialised; the progress bar runs 0 to
        ' 100.
        FormB = New frmAgg
        FormB.PBar.Maximum = 100
        FormB.Show(FormP)

    End Sub

End Class
