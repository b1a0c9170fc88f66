' Test helpers: a new Dati2017 database from the shipped schema, opened as frmStart opens it, and
' answers to the program's message boxes, so that no test waits on a dialog.
Imports System.Reflection
Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Ambiente
    Public ReadOnly Radice As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(Ambiente).Assembly.Location), "../../../../.."))
    Public ReadOnly Messaggi As New List(Of String)
    Private ReadOnly Risposte As New Queue(Of DialogResult)
    Private WithEvents Orologio As Timer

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

    ' A new Dati2017 as Base, after Conversioni, as frmStart leaves it once the licence passes.
    ' The forms a test left open are closed first; the culture is the one frmStart sets.
    Public Function NuovaBase() As String
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList() : f.Dispose() : Next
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
