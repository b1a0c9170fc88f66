' Stand-in for the commercial Janus GridEX library: root table, columns, rows, cells, selection and filter.
Imports System.Data

Public Class GridEXTable
    Public ReadOnly Property Columns As GridEXColumnCollection
    Public Property HeaderLines As Integer = 1
    Public ReadOnly Property HeaderFormatStyle As New GridEXFormatStyle
    Private ReadOnly _grid As GridEX
    Private _filter As GridEXFilterCondition

    Friend Sub New(grid As GridEX)
        _grid = grid
        Columns = New GridEXColumnCollection(grid)
    End Sub

    Public Property FilterCondition As GridEXFilterCondition
        Get
            Return _filter
        End Get
        Set(value As GridEXFilterCondition)
            _filter = value
            _grid.Changed()
        End Set
    End Property
End Class

Public Class GridEXFormatStyle
    Public Property TextAlignment As TextAlignment
End Class

Public Class GridEXColumn
    Friend ReadOnly Property Key As String
    Friend Property Caption As String
    Public Property DataMember As String
    Public Property Width As Integer = 100
    Public Property Visible As Boolean = True
    Public Property TextAlignment As TextAlignment
    Public Property FormatMode As FormatMode
    Public Property FormatString As String = ""
    Friend IsCheck As Boolean

    Friend Sub New(key As String)
        Me.Key = key
        Caption = key
        DataMember = key
    End Sub
End Class

Public Class GridEXColumnCollection
    Private ReadOnly _grid As GridEX
    Friend ReadOnly All As New List(Of GridEXColumn)

    Friend Sub New(grid As GridEX)
        _grid = grid
    End Sub

    Public Function Add(key As String) As GridEXColumn
        Dim c As New GridEXColumn(key)
        All.Add(c)
        _grid.Changed()
        Return c
    End Function

    Public Sub Clear()
        All.Clear()
        _grid.Changed()
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return All.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(index As Integer) As GridEXColumn
        Get
            Return All(index)
        End Get
    End Property

    Default Public ReadOnly Property Item(key As String) As GridEXColumn
        Get
            Return All.Find(Function(c) c.Key = key)
        End Get
    End Property
End Class

' A row is either unbound (values kept here) or wraps a DataRow of the bound table.
Public Class GridEXRow
    Friend ReadOnly Grid As GridEX
    Friend ReadOnly DataRow As DataRow
    Private ReadOnly _values As New Dictionary(Of GridEXColumn, Object)
    Private _check As RowCheckState

    Friend Sub New(grid As GridEX, dataRow As DataRow)
        Me.Grid = grid
        Me.DataRow = dataRow
    End Sub

    Public ReadOnly Property Cells As New GridEXCellCollection(Me)

    Public Property CheckState As RowCheckState
        Get
            Return _check
        End Get
        Set(value As RowCheckState)
            _check = value
            Grid.Changed()
        End Set
    End Property

    Public Sub BeginEdit()
        If DataRow IsNot Nothing Then DataRow.BeginEdit()
    End Sub

    Public Sub EndEdit()
        If DataRow IsNot Nothing Then DataRow.EndEdit() Else Grid.Changed()
    End Sub

    Public Sub Delete()
        If DataRow IsNot Nothing Then DataRow.Delete() Else Grid.RemoveItem(Me)
    End Sub

    Friend Function GetValue(c As GridEXColumn) As Object
        If c.IsCheck Then Return _check = RowCheckState.Checked
        If DataRow Is Nothing Then
            Dim v As Object = Nothing
            _values.TryGetValue(c, v)
            Return v
        End If
        Return If(DataRow.Table.Columns.Contains(c.DataMember), DataRow(c.DataMember), Nothing)
    End Function

    Friend Sub SetValue(c As GridEXColumn, v As Object)
        If c.IsCheck Then
            CheckState = If(CBool(v), RowCheckState.Checked, RowCheckState.Unchecked)
        ElseIf DataRow Is Nothing Then
            _values(c) = v
            Grid.Changed()
        ElseIf DataRow.Table.Columns.Contains(c.DataMember) Then
            DataRow(c.DataMember) = If(v, DBNull.Value)
        End If
    End Sub
End Class

Public Class GridEXCellCollection
    Private ReadOnly _row As GridEXRow

    Friend Sub New(row As GridEXRow)
        _row = row
    End Sub

    Default Public ReadOnly Property Item(index As Integer) As GridEXCell
        Get
            Return New GridEXCell(_row, _row.Grid.RootTable.Columns(index))
        End Get
    End Property

    Default Public ReadOnly Property Item(key As String) As GridEXCell
        Get
            Return New GridEXCell(_row, _row.Grid.RootTable.Columns(key))
        End Get
    End Property
End Class

Public Class GridEXCell
    Private ReadOnly _row As GridEXRow
    Private ReadOnly _col As GridEXColumn

    Friend Sub New(row As GridEXRow, col As GridEXColumn)
        If col Is Nothing Then Throw New ArgumentException("No such column")
        _row = row
        _col = col
    End Sub

    Public Property Value As Object
        Get
            Return _row.GetValue(_col)
        End Get
        Set(v As Object)
            _row.SetValue(_col, v)
        End Set
    End Property

    ' The value as shown: check cells give "X" or "", FormatString is a composite ("{0:#,###}") or a plain pattern.
    Public ReadOnly Property Text As String
        Get
            Dim v = Value
            If v Is Nothing OrElse IsDBNull(v) Then Return ""
            If _col.IsCheck Then Return If(CBool(v), "X", "")
            Dim f = _col.FormatString
            If String.IsNullOrEmpty(f) Then Return CStr(v)
            If f.Contains("{") Then Return String.Format(f, v)
            Dim fm = TryCast(v, IFormattable)
            Return If(fm Is Nothing, CStr(v), fm.ToString(f, Nothing))
        End Get
    End Property
End Class

Public Class GridEXSelectedItemCollection
    Private ReadOnly _grid As GridEX

    Friend Sub New(grid As GridEX)
        _grid = grid
    End Sub

    Default Public ReadOnly Property Item(index As Integer) As GridEXSelectedItem
        Get
            Dim rows = _grid.Items
            ' Only index 0, the current row, can be read in this stub, and any other index throws,
            ' whereas GridEX's collection holds every selected row.
            If index <> 0 OrElse _grid.Row < 0 Then Throw New ArgumentOutOfRangeException(NameOf(index))
            Return New GridEXSelectedItem(rows(_grid.Row))
        End Get
    End Property
End Class

Public Class GridEXSelectedItem
    Private ReadOnly _row As GridEXRow

    Friend Sub New(row As GridEXRow)
        _row = row
    End Sub

    Public Function GetRow() As GridEXRow
        Return _row
    End Function
End Class

Public Class GridEXFilterCondition
    Private ReadOnly _col As GridEXColumn
    Private ReadOnly _value As String

    ''' <summary>
    ''' conditionOperator is ignored in this stub: every condition keeps the rows whose displayed
    ''' text contains value1 in any case, whereas GridEX applies the operator it is given.
    ''' </summary>
    Public Sub New(column As GridEXColumn, conditionOperator As ConditionOperator, value1 As Object)
        _col = column
        _value = Convert.ToString(value1)
    End Sub

    Friend Function Matches(r As GridEXRow) As Boolean
        Return New GridEXCell(r, _col).Text.IndexOf(_value, StringComparison.CurrentCultureIgnoreCase) >= 0
    End Function
End Class
