' Stand-in for the commercial Janus GridEX grid: a UserControl hosting a DataGridView. Rows are unbound
' (AddItem) or the live rows of the DataTable given to SetDataBinding; columns come from code or from
' DesignTimeLayout, whose LayoutString is
' <GridEXLayoutData><RootTable><Columns><Column Key=".." Caption=".." DataMember=".." Width="120" Visible="True"
' ColumnType="CheckBox" />...</Columns><GroupCondition /></RootTable></GridEXLayoutData>.
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Linq
Imports System.Windows.Forms
Imports System.Xml

Public Class GridEX
    Inherits UserControl
    Implements ISupportInitialize

    Public Event RowDoubleClick(sender As Object, e As RowActionEventArgs)
    Public Event FormattingRow(sender As Object, e As RowLoadEventArgs)

    Public ReadOnly Property RootTable As GridEXTable
    Public Property BoundMode As BoundMode
    Public Property AllowEdit As InheritableBoolean
    ' Accepted for the designers; they change nothing here.
    Public Property AllowDelete As InheritableBoolean
    Public Property ColumnSetHeaders As InheritableBoolean
    Public Property AcceptsEscape As Boolean
    Public Property AllowColumnDrag As Boolean
    Public Property CenterSingleCard As Boolean
    Public Property DynamicFiltering As Boolean
    ''' <summary>
    ''' GroupByBoxVisible, RecordNavigator and the other plain properties down to VisualStyle are
    ''' only stored in this stub, which draws no group-by box or record navigator, unlike GridEX,
    ''' which shows them when they are set.
    ''' </summary>
    Public Property GroupByBoxVisible As Boolean
    Public Property RecordNavigator As Boolean
    Public Property UseCompatibleTextRendering As Boolean
    Public Property SettingsKey As String
    Public Property BuiltInTextsData As String
    Public Property EnterKeyBehavior As EnterKeyBehavior
    Public Property FilterRowButtonStyle As FilterRowButtonStyle
    Public Property FilterRowUpdateMode As FilterRowUpdateMode
    Public Property HideSelection As HideSelection
    Public Property VisualStyle As VisualStyle

    Private WithEvents _view As New DataGridView
    Private ReadOnly _unbound As New List(Of GridEXRow)
    Private ReadOnly _texts As New Dictionary(Of GridEXBuiltInText, String)
    Private _table As DataTable
    Private _items As List(Of GridEXRow)
    Private _row As Integer = -1
    Private _busy, _pending As Boolean
    Private _layout As GridEXLayout

    Public Sub New()
        RootTable = New GridEXTable(Me)
        With _view
            .Dock = DockStyle.Fill
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeRows = False
            .RowHeadersVisible = False
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False
            .BackgroundColor = SystemColors.Window
        End With
        Controls.Add(_view)
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub

    Public Property DesignTimeLayout As GridEXLayout
        Get
            Return _layout
        End Get
        Set(value As GridEXLayout)
            _layout = value
            RootTable.Columns.Clear()
            If value Is Nothing OrElse String.IsNullOrEmpty(value.LayoutString) Then Return
            Dim d As New XmlDocument
            d.LoadXml(value.LayoutString)
            ' Only the Column elements of the layout are read in this stub, so other parts such as
            ' the GroupCondition are dropped and rows are never grouped, whereas GridEX applies
            ' the grouping a layout describes.
            For Each x As XmlElement In d.SelectNodes("/GridEXLayoutData/RootTable/Columns/Column")
                Dim c = RootTable.Columns.Add(x.GetAttribute("Key"))
                If x.HasAttribute("Caption") Then c.Caption = x.GetAttribute("Caption")
                If x.HasAttribute("DataMember") Then c.DataMember = x.GetAttribute("DataMember")
                If x.HasAttribute("Width") Then c.Width = Integer.Parse(x.GetAttribute("Width"))
                c.Visible = x.GetAttribute("Visible") <> "False"
                c.IsCheck = x.GetAttribute("ColumnType") = "CheckBox"
            Next
        End Set
    End Property

    Public Property ColumnAutoResize As Boolean
        Get
            Return _view.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        End Get
        Set(value As Boolean)
            _view.AutoSizeColumnsMode = If(value, DataGridViewAutoSizeColumnsMode.Fill, DataGridViewAutoSizeColumnsMode.None)
        End Set
    End Property

    Public Property AlternatingColors As Boolean
        Get
            Return Not _view.AlternatingRowsDefaultCellStyle.BackColor.IsEmpty
        End Get
        Set(value As Boolean)
            _view.AlternatingRowsDefaultCellStyle.BackColor = If(value, Color.FromArgb(238, 243, 250), Color.Empty)
        End Set
    End Property

    Public Property BuiltInTexts(key As GridEXBuiltInText) As String
        Get
            Return If(_texts.ContainsKey(key), _texts(key), "")
        End Get
        Set(value As String)
            _texts(key) = value
        End Set
    End Property

    ' Visible rows: the unbound ones or the bound table's current rows, through RootTable.FilterCondition.
    Friend ReadOnly Property Items As List(Of GridEXRow)
        Get
            If _items Is Nothing Then
                Dim src As IEnumerable(Of GridEXRow) = _unbound
                If _table IsNot Nothing Then src = From r As DataRow In _table.Rows
                                                   Where r.RowState <> DataRowState.Deleted AndAlso r.RowState <> DataRowState.Detached
                                                   Select New GridEXRow(Me, r)
                Dim f = RootTable.FilterCondition
                _items = If(f Is Nothing, src.ToList(), src.Where(AddressOf f.Matches).ToList())
                _row = Math.Min(_row, _items.Count - 1)
                If _row < 0 AndAlso _items.Count > 0 Then _row = 0
            End If
            Return _items
        End Get
    End Property

    Friend Function VisibleColumns() As List(Of GridEXColumn)
        Return RootTable.Columns.All.Where(Function(c) c.Visible).ToList()
    End Function

    Public ReadOnly Property RowCount As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Public ReadOnly Property RecordCount As Integer
        Get
            Return Items.Count
        End Get
    End Property

    ' The current row's index; setting it moves the selection, so SelectedItems(0) is that row.
    Public Property Row As Integer
        Get
            Return If(Items.Count = 0, -1, _row)
        End Get
        Set(value As Integer)
            If value < 0 OrElse value >= Items.Count Then Return
            _row = value
            If Not _pending Then ShowRow()
        End Set
    End Property

    Public ReadOnly Property SelectedItems As GridEXSelectedItemCollection
        Get
            Return New GridEXSelectedItemCollection(Me)
        End Get
    End Property

    Public Function GetDataRows() As GridEXRow()
        Return Items.ToArray()
    End Function

    Public Sub ClearItems()
        _unbound.Clear()
        _row = -1
        Changed()
    End Sub

    Public Function AddItem() As GridEXRow
        Dim r As New GridEXRow(Me, Nothing)
        _unbound.Add(r)
        Changed()
        Return r
    End Function

    Friend Sub RemoveItem(r As GridEXRow)
        _unbound.Remove(r)
        Changed()
    End Sub

    Public Sub Refetch()
        Changed()
    End Sub

    Public Sub SetDataBinding(dataSource As Object, dataMember As String)
        If _table IsNot Nothing Then
            RemoveHandler _table.RowChanged, AddressOf TableRowChanged
            RemoveHandler _table.RowDeleted, AddressOf TableRowChanged
            RemoveHandler _table.TableCleared, AddressOf TableCleared
        End If
        Dim ds = TryCast(dataSource, DataSet)
        _table = If(ds IsNot Nothing, ds.Tables(dataMember), TryCast(dataSource, DataTable))
        If _table IsNot Nothing Then
            AddHandler _table.RowChanged, AddressOf TableRowChanged
            AddHandler _table.RowDeleted, AddressOf TableRowChanged
            AddHandler _table.TableCleared, AddressOf TableCleared
        End If
        _row = -1
        Changed()
    End Sub

    Private Sub TableRowChanged(sender As Object, e As DataRowChangeEventArgs)
        Changed()
    End Sub

    Private Sub TableCleared(sender As Object, e As DataTableClearEventArgs)
        Changed()
    End Sub

    ' Model changed: drop the row cache and redraw once the current work is done.
    Friend Sub Changed()
        _items = Nothing
        If _busy OrElse _pending OrElse Not IsHandleCreated Then Return
        _pending = True
        BeginInvoke(New MethodInvoker(Sub() If _pending AndAlso Not IsDisposed Then SyncView()))
    End Sub

    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)
        SyncView()
    End Sub

    Private Sub SyncView()
        _pending = False
        _busy = True
        Dim top = _view.FirstDisplayedScrollingRowIndex
        _view.Rows.Clear()
        _view.Columns.Clear()
        Dim cols = VisibleColumns()
        For Each c In cols
            Dim vc As DataGridViewColumn = If(c.IsCheck, New DataGridViewCheckBoxColumn(), New DataGridViewTextBoxColumn())
            vc.HeaderText = c.Caption
            vc.Width = Math.Max(c.Width, 5)
            vc.FillWeight = Math.Max(c.Width, 1)
            vc.Tag = c
            ' Clicking a header never sorts in this stub, unlike GridEX, which sorts by a column
            ' when its header is clicked.
            vc.SortMode = DataGridViewColumnSortMode.NotSortable
            vc.ReadOnly = Not c.IsCheck AndAlso AllowEdit <> InheritableBoolean.True
            vc.DefaultCellStyle.Alignment = CellAlign(c.TextAlignment)
            _view.Columns.Add(vc)
        Next
        With _view.ColumnHeadersDefaultCellStyle
            .Alignment = CellAlign(RootTable.HeaderFormatStyle.TextAlignment)
            .WrapMode = DataGridViewTriState.True
        End With
        _view.ColumnHeadersHeight = Math.Max(1, RootTable.HeaderLines) * Font.Height + 8
        If cols.Count > 0 Then
            For Each r In Items
                RaiseEvent FormattingRow(Me, New RowLoadEventArgs(r))
                _view.Rows.Add(cols.Select(Function(c) If(c.IsCheck, New GridEXCell(r, c).Value, New GridEXCell(r, c).Text)).ToArray())
            Next
        End If
        If top >= 0 AndAlso top < _view.Rows.Count Then _view.FirstDisplayedScrollingRowIndex = top
        _busy = False
        ShowRow()
    End Sub

    Private Sub ShowRow()
        If _busy OrElse _row < 0 OrElse _row >= _view.Rows.Count OrElse _view.Columns.Count = 0 Then Return
        _busy = True
        _view.CurrentCell = _view(0, _row)
        _busy = False
    End Sub

    Private Shared Function CellAlign(a As TextAlignment) As DataGridViewContentAlignment
        Return If(a = TextAlignment.Far, DataGridViewContentAlignment.MiddleRight,
               If(a = TextAlignment.Center, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleLeft))
    End Function

    Private Sub View_SelectionChanged(sender As Object, e As EventArgs) Handles _view.SelectionChanged
        If Not _busy AndAlso _view.CurrentRow IsNot Nothing Then _row = _view.CurrentRow.Index
    End Sub

    Private Sub View_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles _view.CellDoubleClick
        If e.RowIndex < 0 OrElse e.RowIndex >= Items.Count Then Return
        _row = e.RowIndex
        RaiseEvent RowDoubleClick(Me, New RowActionEventArgs(Items(e.RowIndex)))
    End Sub

    Private Sub View_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles _view.CurrentCellDirtyStateChanged
        If _view.IsCurrentCellDirty AndAlso TypeOf _view.CurrentCell Is DataGridViewCheckBoxCell Then _view.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    ' A user's tick or (with AllowEdit) typed text goes back to the row without rebuilding the view.
    Private Sub View_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles _view.CellValueChanged
        If _busy OrElse e.RowIndex < 0 OrElse e.RowIndex >= Items.Count Then Return
        _busy = True
        Dim cell As New GridEXCell(Items(e.RowIndex), CType(_view.Columns(e.ColumnIndex).Tag, GridEXColumn))
        cell.Value = _view(e.ColumnIndex, e.RowIndex).Value
        _busy = False
    End Sub
End Class
