''' <summary>
''' Maintains a code/description lookup table, with an optional third CODICEA column, stored through
''' the connection Base. It lists the table's rows in a grid and edits one row at a time in
''' txtDato0–txtDato2. RichiamaTabelle must run before the form loads, because Load reads NCampi and
''' LunghezzaCodice to decide whether the third field shows and how long a code may be. Typing in a
''' field enables cmdSalva, and that enabled state doubles as the unsaved-changes flag checked by
''' Annulla and by closing. Typing a code in txtDato0 looks the row up and fills the other fields,
''' so the same fields either add a new code or edit an existing one.
''' </summary>
Public Class frmTabelle

    ''' <summary>
    ''' Table name, field count (3 adds the CODICEA column) and maximum code length, set only by
    ''' RichiamaTabelle and read from Load onward.
    ''' </summary>
    Private Tabella As String
    Private NCampi As Integer
    Private LunghezzaCodice As Integer

    ''' <summary>
    ''' Only stores the three settings; nothing is queried until the form's Load event, so this must
    ''' be called before the form is shown.
    ''' </summary>
    Sub RichiamaTabelle(ByVal rtTabella As String, ByVal rtNCampi As Integer, ByVal rtLunghezzaCodice As Integer)

        Tabella = rtTabella
        NCampi = rtNCampi
        LunghezzaCodice = rtLunghezzaCodice

    End Sub

    Private Sub frmTabelle_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        'CONTROLLA SE CI SONO MODIFICHE IN CORSO E SALVA
        If (uiCommandManagerStandard.Commands.Item("cmdSalva").IsEnabled = True) Then
            Select Case MsgBox("Salvo le modifiche?", MsgBoxStyle.Question + vbYesNoCancel, Me.Text)
                Case MsgBoxResult.Yes
                    ' The close is cancelled even after Yes, so the form stays open after saving.
                    ' A successful Salva disables cmdSalva, so the next close goes through without
                    ' asking. If validation fails, cmdSalva stays enabled and the question
                    ' repeats.
                    e.Cancel = True
                    Salva()
                Case MsgBoxResult.Cancel
                    e.Cancel = True
            End Select
        End If

    End Sub

    Private Sub frmTabelle_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'TRADUCE GRIGLIA
        rptcListaTabella.BuiltInTexts(Janus.Windows.GridEX.GridEXBuiltInText.GroupByBoxInstruction) = "Trascina qui la colonna per raggurppare"
        rptcListaTabella.BuiltInTexts(Janus.Windows.GridEX.GridEXBuiltInText.NoDataToDisplay) = "Nessun dato da visualizzare"

        'CONTROLLA LE MASCHERE VISUALIZZATE
        If (NCampi = 3) Then
            txtDato2.Visible = True
        Else
            txtDato2.Visible = False
        End If

        ' Limits typed codes to the configured length; ControllaDati itself only checks that the
        ' code is not blank.
        txtDato0.MaxLength = LunghezzaCodice
        RiempiLista()
        ' Runs after the grid is filled; clearing txtDato0 raises its TextChanged and so a lookup
        ' for the empty code.
        SvuotaCampi()
        AbilitaControlli(False)

    End Sub

    Private Sub uiCommandManagerStandard_CommandClick(ByVal sender As System.Object, ByVal e As Janus.Windows.UI.CommandBars.CommandEventArgs) Handles UiCommandBarMenu.CommandClick, UiCommandBarBottoni.CommandClick

        Select Case (e.Command.Key)

            Case "cmdSalva"
                Salva()

            Case "cmdAnnulla"
                ' An enabled cmdSalva means there are pending edits; the default button is No,
                ' which discards them without saving.
                If (uiCommandManagerStandard.Commands.Item("cmdSalva").IsEnabled = True) Then
                    If (MsgBox("Salvo le modifiche?", vbYesNo + vbQuestion + vbDefaultButton2, Me.Text) = vbYes) Then
                        Salva()
                    Else
                        SvuotaCampi()
                        AbilitaControlli(False)
                    End If
                Else
                    SvuotaCampi()
                    AbilitaControlli(False)
                End If

            Case "cmdElimina"
                ' Deletes only when a code is typed or loaded, removing every row whose CODICE
                ' equals it. Apostrophes are doubled so a code like O'K stays one SQL literal.
                If (Trim(txtDato0.Text) <> "") Then
                    If (MsgBox("Confermi eliminazione?", vbYesNo + vbQuestion + vbDefaultButton2, Me.Text) = vbYes) Then
                        Base.Execute("DELETE * FROM [" & Tabella & "] WHERE CODICE='" & Replace(txtDato0.Text, "'", "''") & "'")
                        RiempiLista()
                        SvuotaCampi()
                        AbilitaControlli(False)
                    End If
                End If

            Case "cmdStampa"
                printDocument.DocumentName = Me.Text
                printDocument.PageHeaderCenter = Me.Text
                ' The footer carries today's date in short format.
                printDocument.PageFooterCenter = FormatDateTime(Now, DateFormat.ShortDate)
                Dim Stampa As New frmPrintPreview
                Stampa.Show(printDocument, Me, Me.Text)

            Case "cmdUscita"
                Me.Close()

        End Select

    End Sub

    ''' <summary>
    ''' Rebuilds the grid's columns and rows from scratch on every call, keeping the form disabled
    ''' with a wait cursor while the table is read.
    ''' </summary>
    Private Sub RiempiLista()

        On Error GoTo ErrorHandler

        Dim aTemp As New ADODB.Recordset
        Dim newRiga As Janus.Windows.GridEX.GridEXRow

        Me.Enabled = False
        Cursor.Current = (Cursors.WaitCursor)

        rptcListaTabella.RootTable.Columns.Clear()
        rptcListaTabella.RootTable.HeaderLines = 1

        'CREA COSTRUZIONE LISTA
        rptcListaTabella.RootTable.Columns.Add("Codice")
        rptcListaTabella.RootTable.Columns(0).Width = 30
        rptcListaTabella.RootTable.Columns.Add("Descrizione")
        rptcListaTabella.RootTable.Columns(1).Width = 100
        If (NCampi = 3) Then
            rptcListaTabella.RootTable.Columns.Add("Codide (A)")
            rptcListaTabella.RootTable.Columns(2).Width = 15
        End If

        rptcListaTabella.ClearItems()
        ' Cursor type 1 and lock type 1 are ADO's keyset cursor and read-only lock; rows arrive
        ' sorted by CODICE.
        aTemp.Open("SELECT * FROM [" & Tabella & "] ORDER BY CODICE", Base, 1, 1)
        Do Until aTemp.EOF

            newRiga = rptcListaTabella.AddItem()
            newRiga.BeginEdit()

            If Not IsDBNull(aTemp.Fields("CODICE").Value) Then
                newRiga.Cells(0).Value = CStr(aTemp.Fields("CODICE").Value)
            Else
                ' A NULL code is shown as "0", while NULL descriptions and CODICEA values show as
                ' empty text.
                newRiga.Cells(0).Value = "0"
            End If
            If Not IsDBNull(aTemp.Fields("DESCRIZIONE").Value) Then
                newRiga.Cells(1).Value = aTemp.Fields("DESCRIZIONE").Value
            Else
                newRiga.Cells(1).Value = ""
            End If
            If (NCampi = 3) Then
                If Not IsDBNull(aTemp.Fields("CODICEA").Value) Then
                    newRiga.Cells(2).Value = aTemp.Fields("CODICEA").Value
                Else
                    newRiga.Cells(2).Value = ""
                End If
            End If

            aTemp.MoveNext()
            newRiga.EndEdit()

        Loop

        aTemp.Close()
        If (rptcListaTabella.RowCount > 0) Then
            ' Selects the first row whenever the table has any.
            rptcListaTabella.Row = 0
        End If

        Cursor.Current = (Cursors.Default)
        Me.Enabled = True

        Exit Sub

ErrorHandler:

        ' Any answer from GestioneERRORE other than "N" resumes at the statement after the failing
        ' one. On "N" the normal exit was skipped, so the recordset is closed and the cursor and
        ' form restored here.
        If (GestioneERRORE(Err.Number, Err.Description, Me.Text & " RiempiLista", False) <> "N") Then
            Resume Next
        Else
            If (aTemp.State <> ADODB.ObjectStateEnum.adStateClosed) Then aTemp.Close()
            Cursor.Current = (Cursors.Default)
            Me.Enabled = True
        End If

    End Sub

    Private Sub Salva()

        On Error GoTo ErrorHandler

        Dim aTemp As New ADODB.Recordset

        If (ControllaDati()) Then

            ' Lock type 3 is ADO's optimistic lock, so the opened row can be written.
            aTemp.Open("SELECT * FROM [" & Tabella & "] WHERE CODICE='" & Replace(txtDato0.Text, "'", "''") & "'", Base, 1, 3)
            ' Insert-or-update keyed on CODICE: saving code "A1" overwrites the existing A1 row,
            ' or adds a new one through AddNew when none matches.
            If aTemp.EOF Then
                aTemp.AddNew()
            End If
            aTemp.Fields("CODICE").Value = txtDato0.Text
            aTemp.Fields("DESCRIZIONE").Value = txtDato1.Text
            If (NCampi = 3) Then
                aTemp.Fields("CODICEA").Value = txtDato2.Text
            End If
            aTemp.Update()
            aTemp.Close()
            RiempiLista()
            SvuotaCampi()
            AbilitaControlli(False)
        End If

        Exit Sub

ErrorHandler:

        ' On "N" nothing is reset, so the form stays in edit mode with the fields as typed.
        If (GestioneERRORE(Err.Number, Err.Description, Me.Text & " Salva", False) <> "N") Then
            Resume Next
        End If

    End Sub

    ''' <summary>
    ''' Returns True unless the code is empty or only spaces; in that case it warns and moves focus
    ''' to txtDato0 so Salva writes nothing.
    ''' </summary>
    Private Function ControllaDati() As Boolean

        ControllaDati = True

        'CAMPO0 (codice)

        If (Trim(txtDato0.Text) = "") Then
            MsgBox("Campo Codice obbligatorio.", MsgBoxStyle.Exclamation, "Controllo")
            ControllaDati = False
            txtDato0.Focus()
        Else
        End If

    End Function

    ''' <summary>
    ''' Setting txtDato0 fires TextChanged, which reloads the description from the database before
    ''' the grid values below overwrite it. Assigning text in code raises no KeyPress, so the form
    ''' stays in browse mode until the user types.
    ''' </summary>
    Private Sub rptcLista_RowDoubleClick(ByVal sender As Object, ByVal e As Janus.Windows.GridEX.RowActionEventArgs) Handles rptcListaTabella.RowDoubleClick

        'CLICK SU LISTA
        txtDato0.Text = e.Row.Cells.Item(0).Value
        txtDato1.Text = e.Row.Cells.Item(1).Value

        If (NCampi = 3) Then
            txtDato2.Text = e.Row.Cells.Item(2).Value
        End If

    End Sub

    ''' <summary>
    ''' Edit mode enables Save and disables Delete, browse mode does the reverse, and Annulla and
    ''' Uscita stay enabled in both.
    ''' </summary>
    Private Sub AbilitaControlli(ByVal Modifica As Boolean)

        If (Modifica = True) Then

            uiCommandManagerStandard.Commands.Item("cmdSalva").IsEnabled = True
            uiCommandManagerStandard.Commands.Item("cmdAnnulla").IsEnabled = True
            uiCommandManagerStandard.Commands.Item("cmdElimina").IsEnabled = False
            uiCommandManagerStandard.Commands.Item("cmdUscita").IsEnabled = True

        Else

            uiCommandManagerStandard.Commands.Item("cmdSalva").IsEnabled = False
            uiCommandManagerStandard.Commands.Item("cmdAnnulla").IsEnabled = True
            uiCommandManagerStandard.Commands.Item("cmdElimina").IsEnabled = True
            uiCommandManagerStandard.Commands.Item("cmdUscita").IsEnabled = True

        End If

    End Sub

    Private Sub txtDato_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDato2.KeyPress, txtDato1.KeyPress, txtDato0.KeyPress

        ' Any character typed in one of the three fields marks the record as changed, even if the
        ' text ends up unchanged.
        AbilitaControlli(True)

    End Sub

    Private Sub txtDato_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDato2.TextAlignChanged, txtDato0.TextChanged

        On Error GoTo ErrorHandler

        Dim aTemp As New ADODB.Recordset

        'PER VELOCIZZARE CHIAMATA SOLO QUANDO SI RICERCA IN BASE AL TESTO INSERITO
        If (CType(sender, System.Windows.Forms.TextBox).Name = "txtDato0") Then

            ' Runs on each change, so typing "AB" queries "A" and then "AB". When no row matches,
            ' the other fields keep their current text.
            aTemp.Open("SELECT * FROM [" & Tabella & "] WHERE CODICE='" & Replace(txtDato0.Text, "'", "''") & "'", Base, 1, 1)
            If Not aTemp.EOF Then
                If Not IsDBNull(aTemp.Fields("DESCRIZIONE").Value) Then
                    txtDato1.Text = aTemp.Fields("DESCRIZIONE").Value
                Else
                    txtDato1.Text = ""
                End If
                If (NCampi = 3) Then
                    If Not IsDBNull(aTemp.Fields("CODICEA").Value) Then
                        txtDato2.Text = aTemp.Fields("CODICEA").Value
                    Else
                        txtDato2.Text = ""
                    End If
                End If
            End If
            aTemp.Close()
            aTemp = Nothing

        End If

        Exit Sub

ErrorHandler:

        If (GestioneERRORE(Err.Number, Err.Description, Me.Text & " txtDato_TextChanged", False) <> "N") Then
            Resume Next
        End If

    End Sub

    ''' <summary>
    ''' Clears all three fields whatever NCampi is, which also triggers the txtDato0 lookup.
    ''' </summary>
    Private Sub SvuotaCampi()

        txtDato0.Text = ""
        txtDato1.Text = ""
        txtDato2.Text = ""

    End Sub

End Class
