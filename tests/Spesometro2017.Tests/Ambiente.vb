' Test helpers: a new Dati2017 database from the shipped schema, opened as frmStart opens it, answers to
' the program's message boxes and steps on its dialogs, so that no test waits on one; a user's clicks.
Imports System.Reflection
Imports Mono.Data.Sqlite
Imports Spesometro2017.My

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Ambiente
    Public ReadOnly Radice As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(Ambiente).Assembly.Location), "../../../../.."))
    Public ReadOnly Messaggi As New List(Of String)
    Private ReadOnly Risposte As New Queue(Of DialogResult)
    Private WithEvents Orologio As Timer
    Private ReadOnly Passi As New List(Of KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form)))
    Private ReadOnly InCorso As New List(Of Form)
    Private ReadOnly Aperte As New Dictionary(Of Form, Integer)
    Public Errore As Exception

    ' Makes a database file from SQL statements (the shipped schema, or a source program's tables).
    Public Function CreaDatabase(ByVal Sql As String, Optional ByVal File As String = Nothing) As String
        If File Is Nothing Then File = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".mdb")
        Using c As New SqliteConnection("Data Source=" & File)
            c.Open()
            Using cmd = c.CreateCommand()
                cmd.CommandText = Sql
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return File
    End Function

    ' Closes what a test left open, without the forms' own closing logic, and drops its pending dialog
    ' steps; then throws the failure of a dialog step, if there was one.
    Public Sub Chiudi()
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList() : f.Dispose() : Next
        Passi.Clear()
        Aperte.Clear()
        Dim e = Errore
        Errore = Nothing
        If e IsNot Nothing Then Throw e
    End Sub

    ' A new Dati2017 as Base, after Conversioni, as frmStart leaves it once the licence passes.
    ' The forms a test left open are closed first; the culture is the one frmStart sets.
    Public Function NuovaBase() As String
        Errore = Nothing
        Chiudi()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("it-IT")
        CartellaDtb = CreaDatabase(IO.File.ReadAllText(Path.Combine(Radice, "003_Spesometro2017/src/Dati2017.sql")))
        ConnessioneVista = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & CartellaDtb & ";Mode=ReadWrite|Share Deny None;Persist Security Info=False;"
        Base = New ADODB.Connection
        Base.ConnectionString = ConnessioneVista
        Base.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Base.Open()
        CodAnaAzienda = ""
        Messaggi.Clear()
        Risposte.Clear()
        Assert.True(Conversioni())
        Return CartellaDtb
    End Function

    ' Runs SQL on the database of Base, with the values as parameters @p0, @p1 ...
    Public Sub Esegui(ByVal Sql As String, ByVal ParamArray Valori() As Object)
        Using c As New SqliteConnection("Data Source=" & CartellaDtb)
            c.Open()
            Using cmd = c.CreateCommand()
                cmd.CommandText = Sql
                For i = 0 To Valori.Length - 1 : cmd.Parameters.AddWithValue("@p" & i, Valori(i)) : Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' Registry settings "App|Section|Key[|Value]": sets those with a value; gives back what puts all of them back.
    Public Function Imposta(ByVal ParamArray Voci() As String) As Action
        Dim Vecchi = Voci.Select(Function(v) v.Split("|"c)).Select(Function(v) {v(0), v(1), v(2), GetSetting(v(0), v(1), v(2))}).ToList()
        For Each v In Voci.Select(Function(x) x.Split("|"c)).Where(Function(x) x.Length = 4) : SaveSetting(v(0), v(1), v(2), v(3)) : Next
        Return Sub()
                   For Each v In Vecchi
                       If v(3) <> "" Then SaveSetting(v(0), v(1), v(2), v(3)) Else If GetSetting(v(0), v(1), v(2)) <> "" Then DeleteSetting(v(0), v(1), v(2))
                   Next
               End Sub
    End Function

    ' What the update check writes (opening frmInputAzienda, frmAbout, the update command), and its priority.
    Public ReadOnly Aggiornamento As String() = {"MondoAbacoLiveUpdate|Spesometro2017|Priorità", "MondoAbacoLiveUpdate|Costanti|PathLiveUpdate", "MondoAbacoLiveUpdate|InfoProgramma|NomeProgramma", "MondoAbacoLiveUpdate|InfoProgramma|RelProgramma"}

    ' One value of the first row a query gives on Base, with the values as ? parameters.
    Public Function Valore(ByVal Sql As String, ByVal ParamArray Valori() As Object) As Object
        Dim Cmd As New ADODB.Command With {.ActiveConnection = Base, .CommandText = Sql}
        For Each v In Valori
            Cmd.Parameters.Append(Cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, v))
        Next
        Dim Rs As New ADODB.Recordset
        Rs.Open(Cmd, , ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)
        Valore = If(Rs.EOF, Nothing, Rs.Fields(0).Value)
        Rs.Close()
    End Function

    ' The answers the next message boxes get, in order; without one a box gets its first button.
    Public Sub Rispondi(ByVal ParamArray Scelte() As DialogResult)
        For Each s In Scelte : Risposte.Enqueue(s) : Next
        If Orologio Is Nothing Then Orologio = New Timer With {.Interval = 50, .Enabled = True}
    End Sub

    Private Sub Orologio_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Orologio.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().Name <> "MessageBoxForm" OrElse Not f.Visible Then Continue For
            Dim t = f.GetType()
            Messaggi.Add(CStr(t.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
            Dim Bottoni = CType(t.GetField("buttons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), Button())
            If Risposte.Count = 0 Then Bottoni(0).PerformClick() : Continue For
            ' Mono's message box closes through the handler of the button that was clicked.
            t.GetMethod(Risposte.Dequeue().ToString() & "Click", BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.IgnoreCase).Invoke(f, {Nothing, EventArgs.Empty})
        Next
        ' The first dialog step on the form it fits; a dialog no step waits for is closed after 3 s, as a failure.
        For Each b In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible AndAlso x.Modal AndAlso x.GetType().Name <> "MessageBoxForm").ToList()
            If InCorso.Contains(b) OrElse Passi.Any(Function(p) p.Key(b)) Then Continue For
            Dim n = 0
            Aperte.TryGetValue(b, n)
            Aperte(b) = n + 1
            If n < 60 Then Continue For
            If Errore Is Nothing Then Errore = New Exception("Dialog left open: " & b.Name)
            b.Close()
        Next
        If Passi.Count = 0 Then Return
        Dim a = Passi(0)
        Dim d = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.Visible AndAlso a.Key(x))
        If d Is Nothing Then Return
        Passi.RemoveAt(0)
        InCorso.Add(d)
        d.BeginInvoke(New MethodInvoker(Sub()
                                            Try
                                                a.Value.Invoke(d)
                                            Catch ex As Exception
                                                If Errore Is Nothing Then Errore = ex
                                                d.Close()
                                            Finally
                                                InCorso.Remove(d)
                                            End Try
                                        End Sub))
    End Sub

    ' Runs Azione on the next form T shown modally (a dialog the program opens), or on the next form Quale picks.
    ' Azione's failure closes the dialog and is thrown by Chiudi.
    Public Sub Quando(Of T As Form)(ByVal Azione As Action(Of T), Optional ByVal Quale As Func(Of Form, Boolean) = Nothing)
        Passi.Add(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(If(Quale, Function(x) TypeOf x Is T AndAlso x.Modal), Sub(f) Azione(CType(f, T))))
        Rispondi()
    End Sub

    ' Clicks the menu or toolbar item of a command of the form's uiCommandManagerStandard, found by its caption,
    ' with the answers for the message boxes it shows.
    Public Sub Comando(ByVal f As Form, ByVal Chiave As String, ByVal ParamArray Risposte() As DialogResult)
        Dim m = CType(f.GetType().GetProperty("uiCommandManagerStandard", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), Janus.Windows.UI.CommandBars.UICommandManager)
        Dim Testo = m.Commands(Chiave).Text
        Dim Voci = f.Controls.Find("UiCommandBarBottoni", True).Concat(f.Controls.Find("UiCommandBarMenu", True)).SelectMany(Function(b) CType(b, ToolStrip).Items.Cast(Of ToolStripItem)).ToList()
        Dim i = 0
        Do While i < Voci.Count
            Dim d = TryCast(Voci(i), ToolStripDropDownItem)
            If d IsNot Nothing Then Voci.AddRange(d.DropDownItems.Cast(Of ToolStripItem))
            i += 1
        Loop
        Rispondi(Risposte)
        Dim Voce = Voci.First(Function(v) v.Text = Testo AndAlso TypeOf v IsNot ToolStripSeparator)
        Assert.True(Voce.Enabled, Chiave)
        Voce.PerformClick()
        Attendi(100)
    End Sub

    ' frmGestioneModello's cmdSpesometro for an ordinary filing of a data type (A, D, BL, SE), with the answers for its message boxes.
    Friend Function Apri(ByVal Tipo As String, ByVal ParamArray Risposte() As DialogResult) As frmModello
        Dim g = MyProject.Forms.frmGestioneModello
        g.Show()
        Attendi()
        Select Case Tipo
            Case "A" : g.optDATIAGGREGATI.Checked = True
            Case "D" : g.optDATIANALITICI.Checked = True
            Case "BL" : g.optBL.Checked = True
            Case "SE" : g.optSE.Checked = True
        End Select
        Rispondi(Risposte)
        g.cmdSpesometro.PerformClick()
        Attendi()
        Return MyProject.Forms.frmModello
    End Function

    ' A user's click on a section's tab of frmModello.
    Friend Sub Scheda(ByVal f As frmModello, ByVal Quadro As Integer)
        f.tabModello.SelectedIndex = Quadro
        GetType(Control).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f.tabModello, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
    End Sub

    ' A user's double-click on a grid row.
    Public Sub DoppioClic(ByVal g As Janus.Windows.GridEX.GridEX, ByVal Riga As Integer)
        GetType(DataGridView).GetMethod("OnCellDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g.Controls(0), {New DataGridViewCellEventArgs(0, Riga)})
    End Sub

    ' A user's click on the button of the form named Nome.
    Public Sub Premi(ByVal f As Form, ByVal Nome As String)
        CType(f.Controls.Find(Nome, True)(0), Button).PerformClick()
    End Sub

    ' A new company saved as frmGestioneModello saves it, with an intermediary or linked to other programs (its code there 1).
    Public Sub NuovaAzienda(Optional ByVal CF As String = "01234567897", Optional ByVal RS As String = "Alfa srl", Optional ByVal Intermediario As String = "",
                            Optional ByVal NumeroCaf As String = "", Optional ByVal NomeIntermediario As String = "",
                            Optional ByVal Abaco As Boolean = False, Optional ByVal Gestionale As Boolean = False, Optional ByVal Parcellazione As Boolean = False)
        CodAnaAzienda = ""
        SalvaAB_AZIENDE(CF, CF, "620100", "", "", "", False, "", "", "", "", "", "", RS, "", "", "", "", "", "", "", "", "", "", "",
                        Intermediario, NumeroCaf, NomeIntermediario, Abaco, If(Abaco Or Gestionale Or Parcellazione, "1", ""), Gestionale, Parcellazione)
    End Sub

    ' Lets the forms handle their pending messages.
    Public Sub Attendi(Optional ByVal Millisecondi As Integer = 200)
        Dim Fine = Now.AddMilliseconds(Millisecondi)
        Do While Now < Fine
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub
End Module
