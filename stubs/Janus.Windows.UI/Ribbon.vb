' Stand-in for the commercial Janus ribbon status bar (Janus.Windows.Ribbon): a StatusStrip with left and right panels.
Imports System.Windows.Forms
Imports Janus.Windows.UI

Namespace Global.Janus.Windows.Ribbon
    Public MustInherit Class CommandBase
        Friend Item As ToolStripItem
        Public Property Key As String
        Public Property Name As String
    End Class

    Public Class LabelCommand
        Inherits CommandBase
        Public Sub New()
            Item = New ToolStripStatusLabel
        End Sub
        Public Property Text As String
            Get
                Return Item.Text
            End Get
            Set(v As String)
                Item.Text = v
            End Set
        End Property
        Public Property ImageKey As String
            Get
                Return Item.ImageKey
            End Get
            Set(v As String)
                Item.ImageKey = v
            End Set
        End Property
    End Class

    ''' <summary>Shows a control (docked to fill) in a status bar panel ControlWidth wide.</summary>
    Public Class ContainerControlCommand
        Inherits CommandBase
        Private ReadOnly box As New Panel With {.Size = New System.Drawing.Size(100, 16)}
        Public Sub New()
            Item = New ToolStripControlHost(box) With {.AutoSize = False}
        End Sub
        Public Property Control As Control
            Get
                Return If(box.Controls.Count > 0, box.Controls(0), Nothing)
            End Get
            Set(v As Control)
                box.Controls.Clear()
                v.Dock = DockStyle.Fill
                box.Controls.Add(v)
            End Set
        End Property
        Public Property ControlWidth As Integer
            Get
                Return Item.Width
            End Get
            Set(v As Integer)
                Item.Width = v
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return Item.Visible
            End Get
            Set(v As Boolean)
                Item.Visible = v
            End Set
        End Property
    End Class

    Public Class SuperTipComponent
        ''' <summary>
        ''' Both values are only stored and no super tips are shown, whereas the Janus
        ''' SuperTipComponent displays rich tooltips.
        ''' </summary>
        Public Property AutoPopDelay As Integer
        Public Property ImageList As ImageList
    End Class

    Public Class RibbonStatusBar
        Inherits StatusStrip
        Private ReadOnly gap As New ToolStripStatusLabel With {.Spring = True}
        Public Sub New()
            Items.Add(gap)
            LeftPanelCommands = New UICollection(Of CommandBase)(Sub(c) Items.Insert(Items.IndexOf(gap), c.Item))
            RightPanelCommands = New UICollection(Of CommandBase)(Sub(c) Items.Add(c.Item))
        End Sub
        Public ReadOnly Property LeftPanelCommands As UICollection(Of CommandBase)
        Public ReadOnly Property RightPanelCommands As UICollection(Of CommandBase)
        Public ReadOnly Property SuperTipComponent As New SuperTipComponent
        ''' <summary>
        ''' UseCompatibleTextRendering is only stored, so text is drawn the same either way, unlike
        ''' WinForms controls, where this property switches between GDI+ and GDI text rendering.
        ''' </summary>
        Public Property UseCompatibleTextRendering As Boolean
        Public Property ShowToolTips As Boolean
            Get
                Return ShowItemToolTips
            End Get
            Set(v As Boolean)
                ShowItemToolTips = v
            End Set
        End Property
    End Class
End Namespace
