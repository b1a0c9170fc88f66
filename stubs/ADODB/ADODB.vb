' Stand-in for the ADODB COM library (ADO) over SQLite (Mono.Data.Sqlite), with only the members the
' program calls. The Jet connection string's Data Source is the SQLite file; the Access SQL in the code
' is translated here. Also holds OleDbDataAdapter.Fill(DataSet, Recordset, table), which Mono lacks.
Imports System.Data
Imports System.Linq
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Enum CursorTypeEnum
    adOpenUnspecified = -1
    adOpenForwardOnly = 0
    adOpenKeyset = 1
    adOpenDynamic = 2
    adOpenStatic = 3
End Enum
Public Enum LockTypeEnum
    adLockReadOnly = 1
    adLockOptimistic = 3
End Enum
Public Enum CursorLocationEnum
    adUseServer = 2
    adUseClient = 3
End Enum
Public Enum CommandTypeEnum
    adCmdText = 1
End Enum
Public Enum DataTypeEnum
    adVarWChar = 202
End Enum
Public Enum ParameterDirectionEnum
    adParamInput = 1
End Enum
Public Enum ObjectStateEnum
    adStateClosed = 0
    adStateOpen = 1
End Enum
Public Enum EditModeEnum
    adEditNone = 0
    adEditInProgress = 1
    adEditAdd = 2
End Enum

Public Class Connection
    Public ConnectionString As String
    Public CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer
    ''' <summary>
    ''' This stub keeps the value but never passes it to the commands, unlike ADO, where it limits
    ''' how long a command may run.
    ''' </summary>
    Public CommandTimeout As Integer = 30
    Private Db As SqliteConnection

    Public Sub Open()
        Dim p = Regex.Match(ConnectionString, "Data Source\s*=\s*([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value.Trim().Replace("\", "/")
        If Not IO.File.Exists(p) Then Throw New IO.FileNotFoundException("Database not found: " & p, p)
        Db = New SqliteConnection("Data Source=" & p)
        Db.Open()
    End Sub

    Public Sub Close()
        If Db IsNot Nothing Then Db.Close()
        Db = Nothing
    End Sub

    Public ReadOnly Property State As ObjectStateEnum
        Get
            Return If(Db Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
        End Get
    End Property

    Public Sub Execute(sql As String)
        ' This stub runs the text with no parameters and returns nothing, while ADO's Execute
        ' returns a recordset.
        Using c = Cmd(Jet(sql))
            c.ExecuteNonQuery()
        End Using
    End Sub

    Friend Function Cmd(sql As String, ParamArray args() As Object) As SqliteCommand
        Dim c = Db.CreateCommand()
        c.CommandText = sql
        For Each a In args
            c.Parameters.Add(New SqliteParameter With {.Value = a})
        Next
        Return c
    End Function

    ' Access SQL -> SQLite: DELETE *, SELECT TOP n, YEAR(col) (also compared with a quoted year).
    Friend Shared Function Jet(s As String) As String
        Const I = RegexOptions.IgnoreCase
        s = Regex.Replace(s, "^\s*DELETE\s+\*\s+FROM\b", "DELETE FROM", I)
        s = Regex.Replace(s, "^\s*SELECT\s+TOP\s+(\d+)\s+(.*)$", "SELECT $2 LIMIT $1", I Or RegexOptions.Singleline)
        s = Regex.Replace(s, "\bYEAR\s*\(([^()]+)\)\s*=\s*'(\d+)'", "YEAR($1)=$2", I)
        Return Regex.Replace(s, "\bYEAR\s*\(([^()]+)\)", "CAST(strftime('%Y',$1) AS INTEGER)", I)
    End Function
End Class

Public Class Recordset
    Friend Names As New List(Of String), Types As New List(Of Type), Decl As New List(Of String)
    Friend Rows As New List(Of Object()), Pos As Integer
    Private Cn As Connection, Tbl As String, IsNew As Boolean, Dirty As New List(Of Integer), Orig As Object()

    ' Source: SQL text, a bare [table] or a Command; the row set is read whole, rowid kept for Update.
    Public Sub Open(Source As Object, Optional ActiveConnection As Connection = Nothing, Optional CursorType As Integer = -1, Optional LockType As Integer = -1, Optional Options As Integer = -1)
        Dim k = TryCast(Source, Command), args As New List(Of Object), sql As String
        Cn = ActiveConnection
        If k Is Nothing Then
            sql = Source
        Else
            Cn = k.ActiveConnection : sql = k.CommandText
            args.AddRange(k.Parameters.L.Select(Function(p) p.Value))
        End If
        If Not Regex.IsMatch(sql, "^\s*SELECT\s", RegexOptions.IgnoreCase) Then sql = "SELECT * FROM " & sql
        sql = Connection.Jet(sql)
        Dim m = Regex.Match(sql, "^\s*SELECT\s.*?\bFROM\s+\[?(\w+)\]?", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Tbl = Nothing
        ' CursorType and Options are ignored in this stub, because every cursor reads all rows up
        ' front. Only a single-table query opened with a lock above read-only becomes updatable
        ' here, while ADO can also update through some joins.
        If LockType > 1 AndAlso m.Success AndAlso Not Regex.IsMatch(sql, "\b(JOIN|GROUP\s+BY)\b", RegexOptions.IgnoreCase) Then
            Tbl = m.Groups(1).Value
            sql = Regex.Replace(sql, "^\s*SELECT\s", "SELECT rowid AS rowid__, ", RegexOptions.IgnoreCase)
        End If
        Names.Clear() : Types.Clear() : Decl.Clear() : Rows.Clear() : Dirty.Clear()
        Pos = 0 : IsNew = False
        Dim o = If(Tbl Is Nothing, 0, 1)
        Using k2 = Cn.Cmd(sql, args.ToArray()), r = k2.ExecuteReader()
            For i = o To r.FieldCount - 1
                Names.Add(r.GetName(i)) : Decl.Add(r.GetDataTypeName(i))
                Types.Add(If(r.GetFieldType(i) Is GetType(Long), GetType(Integer), r.GetFieldType(i)))
            Next
            While r.Read()
                Dim v(Names.Count) As Object
                For i = 0 To Names.Count - 1
                    v(i) = Conv(r.GetValue(i + o))
                Next
                If o = 1 Then v(Names.Count) = r.GetValue(0)
                Rows.Add(v)
            End While
        End Using
    End Sub

    ' Jet's Long is 32-bit.
    Private Shared Function Conv(v As Object) As Object
        If TypeOf v Is Long AndAlso v >= Integer.MinValue AndAlso v <= Integer.MaxValue Then Return CInt(v)
        Return v
    End Function

    Public Sub Close()
        Rows.Clear() : Dirty.Clear()
        Pos = 0 : IsNew = False : Cn = Nothing
    End Sub

    Public ReadOnly Property State As ObjectStateEnum
        Get
            Return If(Cn Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
        End Get
    End Property
    Public ReadOnly Property EditMode As EditModeEnum
        Get
            Return If(IsNew, EditModeEnum.adEditAdd, If(Dirty.Count > 0, EditModeEnum.adEditInProgress, EditModeEnum.adEditNone))
        End Get
    End Property

    ' Drops the pending new row, or puts back the values the current row had before its edit.
    Public Sub CancelUpdate()
        If IsNew Then
            Rows.RemoveAt(Pos)
        ElseIf Dirty.Count > 0 Then
            Rows(Pos) = Orig
        End If
        Dirty.Clear() : IsNew = False
    End Sub

    Public ReadOnly Property EOF As Boolean
        Get
            Return Pos >= Rows.Count
        End Get
    End Property
    Public ReadOnly Property RecordCount As Integer
        Get
            ' This stub always gives the full row count, even where ADO reports -1 for a
            ' forward-only cursor.
            Return Rows.Count
        End Get
    End Property
    Public ReadOnly Property Fields As Fields
        Get
            Return New Fields(Me)
        End Get
    End Property
    Default Public ReadOnly Property Item(Index As Object) As Field
        Get
            Return Fields(Index)
        End Get
    End Property

    Private Sub Flush()
        If IsNew OrElse Dirty.Count > 0 Then Update()
    End Sub
    Public Sub MoveNext()
        Flush() : Pos += 1
    End Sub
    Public Sub MoveFirst()
        Flush() : Pos = 0
    End Sub
    Public Sub MoveLast()
        Flush() : Pos = Math.Max(Rows.Count - 1, 0)
    End Sub

    Public Sub AddNew()
        Flush()
        Dim v(Names.Count) As Object
        For i = 0 To Names.Count - 1
            v(i) = DBNull.Value
        Next
        Rows.Add(v)
        Pos = Rows.Count - 1 : IsNew = True
    End Sub

    Friend Sub SetValue(i As Integer, v As Object)
        If v Is Nothing OrElse IsDBNull(v) Then v = DBNull.Value Else v = CTypeDynamic(v, Types(i))
        If Not IsNew AndAlso Dirty.Count = 0 Then Orig = CType(Rows(Pos).Clone(), Object())
        Rows(Pos)(i) = v
        If Not Dirty.Contains(i) Then Dirty.Add(i)
    End Sub

    ' Writes the new or changed row (INSERT, or UPDATE by rowid) and reads it back, so defaults and
    ' the autoincrement ID show.
    Public Sub Update()
        If Not IsNew AndAlso Dirty.Count = 0 Then Return
        If Tbl Is Nothing Then Throw New InvalidOperationException("Recordset is read-only")
        Dim v = Rows(Pos), cols = Dirty.Select(Function(i) "[" & Names(i) & "]").ToArray()
        Dim a = Dirty.Select(Function(i) v(i)).ToList()
        If IsNew Then
            Using k = Cn.Cmd("INSERT INTO [" & Tbl & "] " & If(cols.Length = 0, "DEFAULT VALUES", "(" & String.Join(",", cols) & ") VALUES (" & String.Join(",", cols.Select(Function(c) "?")) & ")"), a.ToArray()), k2 = Cn.Cmd("SELECT last_insert_rowid()")
                k.ExecuteNonQuery()
                v(Names.Count) = k2.ExecuteScalar()
            End Using
        Else
            a.Add(v(Names.Count))
            Using k = Cn.Cmd("UPDATE [" & Tbl & "] SET " & String.Join(",", cols.Select(Function(c) c & "=?")) & " WHERE rowid=?", a.ToArray())
                k.ExecuteNonQuery()
            End Using
        End If
        Using k = Cn.Cmd("SELECT " & String.Join(",", Names.Select(Function(n) "[" & n & "]")) & " FROM [" & Tbl & "] WHERE rowid=?", v(Names.Count)), r = k.ExecuteReader()
            r.Read()
            For i = 0 To Names.Count - 1
                v(i) = Conv(r.GetValue(i))
            Next
        End Using
        Dirty.Clear() : IsNew = False
    End Sub
End Class

Public Class Fields
    Implements IEnumerable
    Private ReadOnly R As Recordset
    Friend Sub New(rs As Recordset)
        R = rs
    End Sub
    Public ReadOnly Property Count As Integer
        Get
            Return R.Names.Count
        End Get
    End Property
    ' By index or by name (case-insensitive).
    Default Public ReadOnly Property Item(Index As Object) As Field
        Get
            If TypeOf Index Is String Then
                Dim k = R.Names.FindIndex(Function(n) String.Equals(n, CStr(Index), StringComparison.OrdinalIgnoreCase))
                ' In this stub an unknown name throws IndexOutOfRangeException, while ADO through
                ' COM interop raises a COMException with this message.
                If k < 0 Then Throw New IndexOutOfRangeException("Item cannot be found in the collection: " & Index)
                Return New Field(R, k)
            End If
            Return New Field(R, CInt(Index))
        End Get
    End Property
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Enumerable.Range(0, Count).Select(Function(k) New Field(R, k)).GetEnumerator()
    End Function
End Class

Public Class Field
    Private ReadOnly R As Recordset, I As Integer
    Friend Sub New(rs As Recordset, index As Integer)
        R = rs : I = index
    End Sub
    Public ReadOnly Property Name As String
        Get
            Return R.Names(I)
        End Get
    End Property
    ' Size from the declared type, e.g. TEXT(20).
    Public ReadOnly Property DefinedSize As Integer
        Get
            Dim m = Regex.Match(R.Decl(I), "\((\d+)\)")
            Return If(m.Success, CInt(m.Groups(1).Value), 0)
        End Get
    End Property
    Public Property Value As Object
        Get
            Return R.Rows(R.Pos)(I)
        End Get
        Set(v As Object)
            R.SetValue(I, v)
        End Set
    End Property
End Class

Public Class Command
    Public ActiveConnection As Connection
    Public CommandText As String
    Public ReadOnly Parameters As New Parameters
    Public Function CreateParameter(Name As String, Type As DataTypeEnum, Direction As ParameterDirectionEnum, Size As Integer, Value As Object) As Parameter
        ' This stub ignores the name, type, direction and size and binds only the value by
        ' position, while ADO uses all of them.
        Return New Parameter With {.Value = Value}
    End Function
End Class

Public Class Parameter
    Public Value As Object
End Class

Public Class Parameters
    Friend ReadOnly L As New List(Of Parameter)
    Public Sub Append(p As Parameter)
        L.Add(p)
    End Sub
End Class

' Fill from an ADO recordset: typed columns even with no rows, rows from the current one on, then
' the recordset is closed.
Public Class OleDbDataAdapter
    Public Function Fill(ds As DataSet, rs As Recordset, srcTable As String) As Integer
        Dim t = If(ds.Tables(srcTable), ds.Tables.Add(srcTable)), n = 0
        For i = 0 To rs.Names.Count - 1
            If Not t.Columns.Contains(rs.Names(i)) Then t.Columns.Add(rs.Names(i), rs.Types(i))
        Next
        Do While Not rs.EOF
            Dim row = t.NewRow()
            For i = 0 To rs.Names.Count - 1
                row(rs.Names(i)) = rs.Rows(rs.Pos)(i)
            Next
            t.Rows.Add(row)
            row.AcceptChanges()
            n += 1 : rs.Pos += 1
        Loop
        rs.Close()
        Return n
    End Function
End Class
