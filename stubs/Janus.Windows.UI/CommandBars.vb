' Stand-in for the commercial Janus command bars (Janus.Windows.UI.CommandBars): a command manager whose
' commands, found by Key, appear as ToolStrip items on rebars, menus and context menus.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace CommandBars
    Public Enum CommandType
        Normal
        Separator
        Popup
    End Enum

    Public Enum CommandStyle
        [Default]
        ImageOnly
    End Enum

    Public Enum CommandBarType
        [Default]
        Menu
    End Enum

    Public Enum View
        [Default]
    End Enum

    Public Class CommandEventArgs
        Inherits EventArgs
        Friend Sub New(c As UICommand)
            Command = c
        End Sub
        Public ReadOnly Property Command As UICommand
    End Class

    Public Class UICommandCollection
        Inherits UICollection(Of UICommand)
        Default Public Overloads ReadOnly Property Item(key As String) As UICommand
            Get
                Return L.Find(Function(c) c.Key = key)
            End Get
        End Property
    End Class

    ''' <summary>A command; one placed on a bar or in another command is a link to the manager's command of the same Key.</summary>
    Public Class UICommand
        Friend Event Changed As EventHandler
        Private en, vi As InheritableBoolean
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Public Property Key As String
        Public Property Name As String
        Public Property Text As String
        Public Property ToolTipText As String
        Public Property ImageIndex As Integer = -1
        Public Property CommandType As CommandType
        Public Property Shortcut As Shortcut
        Public ReadOnly Property Commands As New UICommandCollection
        Public Property Enabled As InheritableBoolean
            Get
                Return en
            End Get
            Set(v As InheritableBoolean)
                en = v
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
        Public Property Visible As InheritableBoolean
            Get
                Return vi
            End Get
            Set(v As InheritableBoolean)
                vi = v
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
        Public Property IsEnabled As Boolean
            Get
                Return en <> InheritableBoolean.False
            End Get
            Set(v As Boolean)
                Enabled = If(v, InheritableBoolean.True, InheritableBoolean.False)
            End Set
        End Property
    End Class

    Friend Module Builder
        ''' <summary>Makes the ToolStrip item for a link; it follows later Enabled/Visible changes and calls raise on click.</summary>
        Friend Function Make(m As UICommandManager, link As UICommand, menu As Boolean, imageOnly As Boolean, raise As Action(Of UICommand)) As ToolStripItem
            Dim master = If(m?.Commands(link.Key), link)
            Dim type = If(link.CommandType <> CommandType.Normal, link.CommandType, master.CommandType)
            If type = CommandType.Separator Then Return New ToolStripSeparator
            Dim subs = If(link.Commands.L.Count > 0, link.Commands, master.Commands).L
            Dim it As ToolStripItem
            If menu Then
                it = New ToolStripMenuItem
            ElseIf subs.Count > 0 OrElse type = CommandType.Popup Then
                it = New ToolStripDropDownButton
            Else
                it = New ToolStripButton
            End If
            For Each c In subs
                DirectCast(it, ToolStripDropDownItem).DropDownItems.Add(Make(m, c, True, False, raise))
            Next
            it.Text = If(link.Text <> "", link.Text, master.Text)
            it.ToolTipText = If(link.ToolTipText <> "", link.ToolTipText, master.ToolTipText)
            Dim ix = If(link.ImageIndex >= 0, link.ImageIndex, master.ImageIndex)
            Dim il = m?.ImageList
            If il IsNot Nothing AndAlso ix >= 0 AndAlso ix < il.Images.Count Then it.Image = il.Images(ix)
            it.DisplayStyle = If(imageOnly AndAlso it.Image IsNot Nothing, ToolStripItemDisplayStyle.Image, ToolStripItemDisplayStyle.ImageAndText)
            Dim sk = CType(If(link.Shortcut <> Shortcut.None, link.Shortcut, master.Shortcut), Keys)
            If menu AndAlso ToolStripManager.IsValidShortcut(sk) Then DirectCast(it, ToolStripMenuItem).ShortcutKeys = sk
            Dim upd As EventHandler = Sub()
                                          it.Enabled = link.Enabled <> InheritableBoolean.False AndAlso master.Enabled <> InheritableBoolean.False
                                          it.Visible = link.Visible <> InheritableBoolean.False AndAlso master.Visible <> InheritableBoolean.False
                                      End Sub
            upd(Nothing, Nothing)
            AddHandler link.Changed, upd
            If master IsNot link Then AddHandler master.Changed, upd
            If subs.Count = 0 Then AddHandler it.Click, Sub() raise(master)
            Return it
        End Function
    End Module

    Public Class UICommandManager
        Inherits Component
        Implements ISupportInitialize
        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub
        Public ReadOnly Property Commands As New UICommandCollection
        Public ReadOnly Property CommandBars As New UICollection(Of UICommandBar)
        Public ReadOnly Property ContextMenus As New UICollection(Of UIContextMenu)
        Public ReadOnly Property EditContextMenu As New UIContextMenu
        Public Property TopRebar As UIRebar
        Public Property BottomRebar As UIRebar
        Public Property LeftRebar As UIRebar
        Public Property RightRebar As UIRebar
        Public Property ContainerControl As Control
        Public Property ImageList As ImageList
        Public Property Id As Guid
        Public Property BuiltInTextsData As String
        Public Property VisualStyle As VisualStyle
        Public Sub SetContextMenu(c As Control, menu As UIContextMenu)
            c.ContextMenuStrip = menu.Strip
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class UIContextMenu
        Inherits Component
        Implements ISupportInitialize
        Public Event CommandClick As EventHandler(Of CommandEventArgs)
        Friend ReadOnly Strip As New ContextMenuStrip
        Public ReadOnly Property Commands As New UICommandCollection
        Public Property CommandManager As UICommandManager
        Public Property Key As String
        Public Property View As View
        Public Property VisualStyle As VisualStyle
        Private Sub Raise(c As UICommand)
            RaiseEvent CommandClick(Me, New CommandEventArgs(c))
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Strip.Items.Clear()
            For Each c In Commands.L
                Strip.Items.Add(Make(CommandManager, c, True, False, AddressOf Raise))
            Next
        End Sub
    End Class

    ''' <summary>A toolbar, or a menu bar when CommandBarType is Menu; items are built at EndInit.</summary>
    Public Class UICommandBar
        Inherits ToolStrip
        Implements ISupportInitialize
        Public Event CommandClick As EventHandler(Of CommandEventArgs)
        Public Sub New()
            MyBase.New()
            GripStyle = ToolStripGripStyle.Hidden
            Dock = DockStyle.None
        End Sub
        Public ReadOnly Property Commands As New UICommandCollection
        Public Property CommandManager As UICommandManager
        Public Property CommandBarType As CommandBarType
        Public Property CommandsStyle As CommandStyle
        Public Property Key As String
        Public Property RowIndex As Integer
        Public Property FullRow As Boolean
        ''' <summary>
        ''' AllowClose, ShowAddRemoveButton and ShowCustomizeButton are only stored in this stub,
        ''' which draws no close, add-or-remove or customize button, unlike the Janus command bar,
        ''' which shows them when they are set.
        ''' </summary>
        Public Property AllowClose As InheritableBoolean
        Public Property Animation As DropDownAnimation
        Public Property LockCommandBar As InheritableBoolean
        Public Property ShowAddRemoveButton As InheritableBoolean
        Public Property ShowCustomizeButton As InheritableBoolean
        Public Property VisualStyle As VisualStyle
        Public Property ShowToolTips As InheritableBoolean
            Get
                Return If(ShowItemToolTips, InheritableBoolean.True, InheritableBoolean.False)
            End Get
            Set(v As InheritableBoolean)
                ShowItemToolTips = v <> InheritableBoolean.False
            End Set
        End Property
        Private Sub Raise(c As UICommand)
            RaiseEvent CommandClick(Me, New CommandEventArgs(c))
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        ''' <summary>
        ''' The bar's items are built only here in this stub, so commands added to Commands after
        ''' EndInit stay off the bar until EndInit runs again, unlike the Janus command bar, which
        ''' shows added commands without that call.
        ''' </summary>
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Items.Clear()
            For Each c In Commands.L
                Items.Add(Make(CommandManager, c, CommandBarType = CommandBarType.Menu, CommandsStyle = CommandStyle.ImageOnly, AddressOf Raise))
            Next
        End Sub
    End Class

    ''' <summary>Holds command bars in rows by RowIndex and takes their height.</summary>
    Public Class UIRebar
        Inherits Panel
        Implements ISupportInitialize
        Public ReadOnly Property CommandBars As New UICollection(Of UICommandBar)
        Public Property CommandManager As UICommandManager
        Public Property VisualStyle As VisualStyle
        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            If CommandBars.L.Count = 0 Then Return
            Dim x = 0, y = 0, h = 0, r = Integer.MinValue
            For Each b In CommandBars.L.OrderBy(Function(c) c.RowIndex)
                If b.RowIndex <> r Then y += h : x = 0 : h = 0 : r = b.RowIndex
                If b.FullRow Then b.AutoSize = False : b.Size = New Size(ClientSize.Width - x, b.PreferredSize.Height)
                b.Location = New Point(x, y)
                x += b.Width : h = Math.Max(h, b.Height)
            Next
            Height = y + h
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
