' Lists the companies stored in AB_AZIENDE in a Janus grid and serves as the entry point for
' opening, creating, deleting or importing a company. CaricaListaAziende fills the grid and
' enables the buttons that need a row. The load, import and delete handlers all call it again
' afterwards, so the grid and buttons match the database. Opening a company copies the row's code
' and three source flags into CodAnaAzienda, AziendaAbaco, AziendaGestionale and
' AziendaParcellazione before showing frmGestioneModello, so these must be set before Show. Every
' query here runs on the connection Base.
Imports ADODB
Imports SKeyLicenzaSpesometro2017
Imports System.Runtime.InteropServices.Marshal
Imports System.IO
Imports Janus.Windows.GridEX

Public Class frmInputAzienda

    Private Sub frmInputAzienda_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ControlloAggiornamentoSito(True)
        Call CaricaListaAziende()
        ' The ElseIf chain means only the first registry source with a non-empty value shows the
        ' import button and decides the prompt. The import is offered only while the grid has no
        ' companies.
        If GetSetting("AbaAziendale", "Costanti", "CartellaProgramma", "") <> "" Then
            cmdImportaAbaco.Visible = True
            'Controllo se ci sono aziende
            If rptcLista.RecordCount = 0 Then
                Select Case MsgBox("Vuoi importare le aziende di Abaco Enterprise?", vbYesNo + vbQuestion, "Abaco Enterprise")
                    Case vbYes
                        frmImportAziendaAbaco.ShowDialog()
                        Call CaricaListaAziende()
                End Select
            End If
        ElseIf GetSetting("Fatturazione", "Costanti", "Connessione", "") <> "" Then
            cmdImportaAbaco.Visible = True
            'Controllo se ci sono aziende
            If rptcLista.RecordCount = 0 Then
                Select Case MsgBox("Vuoi importare le aziende di ZallaFen Gestionale?", vbYesNo + vbQuestion, "Abaco Enterprise")
                    Case vbYes
                        frmImportAziendaAbaco.ShowDialog()
                        Call CaricaListaAziende()
                End Select
            End If
        ElseIf GetSetting("Parcellazione", "Costanti", "Connessione", "") <> "" Then
            cmdImportaAbaco.Visible = True
            'Controllo se ci sono aziende
            If rptcLista.RecordCount = 0 Then
                Select Case MsgBox("Vuoi importare le aziende di ZallaFen Parcellazione?", vbYesNo + vbQuestion, "Abaco Enterprise")
                    Case vbYes
                        frmImportAziendaAbaco.ShowDialog()
                        Call CaricaListaAziende()
                End Select
            End If
        End If
        ' The three source flags are cleared on every load, whichever branch ran, so they stay
        ' False until a company is picked.
        AziendaAbaco = False
        AziendaGestionale = False
        AziendaParcellazione = False
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from AB_AZIENDE in PARTITAIVA order. Column 0 holds CF, column 1 a display
    ''' name, column 2 CodiceANA, and columns 3 to 5 the three source flags. Other handlers read
    ''' cells by these indexes, so the layout must stay in step with them.
    ''' </summary>
    Private Sub CaricaListaAziende()
        On Error GoTo gesterr
        Dim rs As New Recordset
        Dim rsParam As New Recordset

        Cursor.Current = Cursors.WaitCursor
        ' The form is disabled while loading, and both the normal exit and the error exit
        ' re-enable it and restore the cursor.
        Enabled = False
        rptcLista.ClearItems()
        rs.Open("SELECT * FROM AB_AZIENDE Order by PARTITAIVA", Base, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, 1)
        ' These three buttons read the selected row or need existing companies, so they are
        ' enabled only when the query returns at least one record.
        If Not rs.EOF Then
            cmdGestioneIntrastat.Enabled = True
            cmdEliminaAzienda.Enabled = True
            cmdTelematico.Enabled = True
        Else
            cmdGestioneIntrastat.Enabled = False
            cmdEliminaAzienda.Enabled = False
            cmdTelematico.Enabled = False
        End If
        While Not rs.EOF
            Dim row As Janus.Windows.GridEX.GridEXRow
            row = rptcLista.AddItem
            row.BeginEdit()
            If Not IsDBNull(rs.Fields("CF").Value) Then
                row.Cells(0).Value = rs.Fields("CF").Value
            Else
                row.Cells(0).Value = ""
            End If
            ' The name is RS followed by COGNOME and NOME, each appended with a space and trimmed.
            ' With RS null, COGNOME "Rossi" and NOME "Mario", this gives "" then "Rossi" then
            ' "Rossi Mario". With RS "Alfa" and both others null, it stays "Alfa".
            If Not IsDBNull(rs.Fields("RS").Value) Then
                row.Cells(1).Value = rs.Fields("RS").Value
            Else
                row.Cells(1).Value = ""
            End If
            If Not IsDBNull(rs.Fields("COGNOME").Value) Then
                row.Cells(1).Value = Trim(row.Cells(1).Value & " " & rs.Fields("COGNOME").Value)
            End If
            If Not IsDBNull(rs.Fields("NOME").Value) Then
                row.Cells(1).Value = Trim(row.Cells(1).Value & " " & rs.Fields("NOME").Value)
            End If
            If Not IsDBNull(rs.Fields("CodiceANA").Value) Then
                row.Cells(2).Value = rs.Fields("CodiceANA").Value
            Else
                row.Cells(2).Value = ""
            End If
            ' A null flag becomes an empty cell rather than a converted value, and the open
            ' handlers later pass that empty cell to DaXABoolean.
            If Not IsDBNull(rs.Fields("ABACO").Value) Then
                row.Cells(3).Value = DaBooleanAX(rs.Fields("ABACO").Value)
            Else
                row.Cells(3).Value = ""
            End If
            If Not IsDBNull(rs.Fields("GESTIONALE").Value) Then
                row.Cells(4).Value = DaBooleanAX(rs.Fields("GESTIONALE").Value)
            Else
                row.Cells(4).Value = ""
            End If
            If Not IsDBNull(rs.Fields("PARCELLAZIONE").Value) Then
                row.Cells(5).Value = DaBooleanAX(rs.Fields("PARCELLAZIONE").Value)
            Else
                row.Cells(5).Value = ""
            End If

            row.EndEdit()
            rs.MoveNext()
        End While
        rs.Close()
        rs = Nothing
        ' Selecting the first row gives SelectedItems(0) a value for the Intrastat and delete
        ' buttons.
        If rptcLista.RowCount > 0 Then
            rptcLista.Row = 0
        End If
        Cursor.Current = Cursors.Default
        Enabled = True
        Exit Sub
gesterr:
        ' When GestioneErrore returns "N", Resume Next continues with the statement after the
        ' failing one. Any other answer abandons the load and restores the form.
        If GestioneErrore(Err.Number, Err.Description, Me.Text & " CaricaListaAziende") = "N" Then
            Resume Next
        Else
            rs = Nothing
            Enabled = True
            Cursor.Current = Cursors.Default
            Exit Sub
        End If
    End Sub

    'Richiamo Gestione Aziende
    Private Sub rptcLista_RowDoubleClick(ByVal sender As System.Object, ByVal e As Janus.Windows.GridEX.RowActionEventArgs) Handles rptcLista.RowDoubleClick
        ' Cell indexes follow the layout written by CaricaListaAziende: 2 is the company code and
        ' 3 to 5 are the source flags.
        CodAnaAzienda = e.Row.Cells(2).Value
        AziendaAbaco = DaXABoolean(e.Row.Cells(3).Value)
        AziendaGestionale = DaXABoolean(e.Row.Cells(4).Value)
        AziendaParcellazione = DaXABoolean(e.Row.Cells(5).Value)
        frmGestioneModello.Show()
        Me.Close()
        Me.Dispose()
    End Sub

    'Creo Nuova Azienda
    Private Sub cmdCreaNuova_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCreaNuova.Click
        ' The first company can always be created. Once any company exists, a new one is allowed
        ' only if VersioneMultiaziendale returns True.
        Dim rs As New Recordset
        rs.Open("SELECT CodiceANA FROM AB_AZIENDE", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly, -1)
        If Not rs.EOF Then
            If Not VersioneMultiaziendale() Then
                rs.Close()
                rs = Nothing
                Exit Sub
            End If
        End If
        rs.Close()
        rs = Nothing
        ' A new company is opened with an empty code and all three source flags False.
        CodAnaAzienda = ""
        AziendaAbaco = False
        AziendaGestionale = False
        AziendaParcellazione = False
        frmGestioneModello.Show()
        Me.Close()
        Me.Dispose()
    End Sub

    'Esce dal programma
    Private Sub cmdAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnnulla.Click
        ' Closes the shared connection, then End terminates the whole process, not just this form.
        Base.Close()
        End
    End Sub

    'Gestione Intrastat
    Private Sub cmdGestioneIntrastat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGestioneIntrastat.Click
        Dim row As Janus.Windows.GridEX.GridEXRow
        ' Assumes a selected row exists. The button is enabled only when the list has companies,
        ' and the load selects row 0.
        row = rptcLista.SelectedItems(0).GetRow
        CodAnaAzienda = row.Cells(2).Value
        AziendaAbaco = DaXABoolean(row.Cells(3).Value)
        AziendaGestionale = DaXABoolean(row.Cells(4).Value)
        AziendaParcellazione = DaXABoolean(row.Cells(5).Value)
        frmGestioneModello.Show()
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub cmdEliminaAzienda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEliminaAzienda.Click
        If rptcLista.RecordCount > 0 Then
            Dim row As Janus.Windows.GridEX.GridEXRow
            Dim CodiceANA As String = ""
            Dim RagioneSociale As String = ""
            row = rptcLista.SelectedItems(0).GetRow
            CodiceANA = row.Cells(2).Value
            RagioneSociale = row.Cells(1).Value
            ' Asks for confirmation with No as the default button, because the delete also removes
            ' all of the company's models.
            If MsgBox("Attenzione! Eliminando l'azienda " & RagioneSociale & " verranno eliminati anche tutti i suoi modelli. Confermi?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Eliminazione archivio azienda") = MsgBoxResult.Yes Then
                Cursor = Cursors.WaitCursor
                ' Doubling single quotes keeps the code inside the SQL string literal, so O'Neil
                ' becomes O''Neil.
                CodiceANA = Replace(CodiceANA, "'", "''")
                ' Rows in the model tables are deleted before the AB_AZIENDE row, so the company
                ' record is the last to go.
                Base.Execute("DELETE * FROM AB_FRONTESPIZIO WHERE CodiceAna='" & CodiceANA & "'")
                Base.Execute("DELETE * FROM FA WHERE CodiceAna='" & CodiceANA & "'")
                Base.Execute("DELETE * FROM SA WHERE CodiceAna='" & CodiceANA & "'")
                Base.Execute("DELETE * FROM BL WHERE CodiceAna='" & CodiceANA & "'")
                Base.Execute("DELETE * FROM FE WHERE CodiceAna='" & CodiceANA & "'")
                Base.Execute("DELETE * FROM NE WHERE CodiceAna='" & CodiceANA & "'")
                Base.Execute("DELETE * FROM DF WHERE CodiceAna='" & CodiceANA & "'")
                Base.Execute("DELETE * FROM FR WHERE CodiceAna='" & CodiceANA & "'")
                Base.Execute("DELETE * FROM NR WHERE CodiceAna='" & CodiceANA & "'")
                Base.Execute("DELETE * FROM FN WHERE CodiceAna='" & CodiceANA & "'")
                Base.Execute("DELETE * FROM TU WHERE CodiceAna='" & CodiceANA & "'")
                Base.Execute("DELETE * FROM SE WHERE CodiceAna='" & CodiceANA & "'")
                Base.Execute("DELETE * FROM AB_AZIENDE WHERE CodiceAna='" & CodiceANA & "'")
                ' Reloading refreshes the grid and disables the buttons if no companies remain.
                Call CaricaListaAziende()
                Cursor = Cursors.Default
            End If
        End If
    End Sub

    'Crea file CEE
    Private Sub cmdTelematico_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTelematico.Click
        ' Opens the telematic form and closes and disposes this one, like the other navigation
        ' handlers.
        frmInvioTelematico.Show()
        Me.Close()
        Me.Dispose()
    End Sub

    'Importa file CEE
    Private Sub txtImportCEE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtImportCEE.Click
        ' The import dialog is modal, so the reload runs only after it closes and then shows any
        ' imported companies.
        frmImportaFile.ShowDialog()
        Call CaricaListaAziende()
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ApriLink("http://www.produttore.example/prodotti/spesometro/manuale.aspx")
    End Sub

    Private Sub cmdFaq_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFaq.Click
        ApriLink("http://www.produttore.example/prodotti/spesometro/faq.aspx")
    End Sub

    Private Sub cmdCSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCSV.Click
        ' Three options of the CSV dialog are hidden before it is shown modally from here.
        frmImportaCSV.chkIntestazioneSuPrimaRigaCSV.Visible = False
        frmImportaCSV.chkFormattaPIVA.Visible = False
        frmImportaCSV.cmdImporta.Visible = False
        frmImportaCSV.ShowDialog()

    End Sub

    Private Sub cmdIstruzioni_Ministeriali_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdIstruzioni_Ministeriali.Click
        Dim ruta As String
        ' The PDF path is built from the folder that contains CartellaDtb. For CartellaDtb
        ' "C:\Dati\db.mdb", it becomes
        ' "C:\Dati\Modelli\Pagine\Istruzioni+al+modello+polivalente.pdf".
        ruta = Path.GetDirectoryName(CartellaDtb) & "\Modelli\Pagine\"
        ApriLink(ruta & "Istruzioni+al+modello+polivalente.pdf")
    End Sub

    ''' <summary>
    ''' This follows the same import-then-reload sequence as the prompt shown on load.
    ''' </summary>
    Private Sub UiButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportaAbaco.Click
        frmImportAziendaAbaco.ShowDialog()
        Call CaricaListaAziende()
    End Sub

    Private Sub rptcLista_FormattingRow(sender As Object, e As RowLoadEventArgs) Handles rptcLista.FormattingRow

    End Sub
End Class
