' Stand-in for the commercial Janus tab, status bar and panel types (Janus.Windows.UI.Tab/.StatusBar/.Dock).
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace Dock
    Public Enum PanelVisualStyle
        Office2003
        Office2007
        Office2010
        OutlookMailBar
    End Enum
End Namespace

Namespace Tab
    Public Enum TabVisualStyle
        Office2007
    End Enum

    Public Class TabEventArgs
        Inherits EventArgs
    End Class

    Public Class UITabPageCollection
        Inherits UICollection(Of UITabPage)
        Friend Sub New(a As Action(Of UITabPage))
            MyBase.New(a)
        End Sub
        Default Public Overloads ReadOnly Property Item(key As String) As UITabPage
            Get
                Return L.Find(Function(p) p.Key = key)
            End Get
        End Property
    End Class

    Public Class UITabPage
        Inherits TabPage
        Public Property Key As String
        Public Property Selected As Boolean
            Get
                Return Parent IsNot Nothing AndAlso DirectCast(Parent, TabControl).SelectedTab Is Me
            End Get
            Set(v As Boolean)
                If v AndAlso Parent IsNot Nothing Then DirectCast(Parent, TabControl).SelectedTab = Me
            End Set
        End Property
    End Class

    ''' <summary>Tab control whose disabled pages cannot be selected.</summary>
    Public Class UITab
        Inherits TabControl
        Implements ISupportInitialize
        Public Event SelectedTabChanged As EventHandler(Of TabEventArgs)
        Public Sub New()
            TabPages = New UITabPageCollection(AddressOf AddPage)
        End Sub
        Private Sub AddPage(p As UITabPage)
            MyBase.TabPages.Add(p)
        End Sub
        Public Shadows ReadOnly Property TabPages As UITabPageCollection
        ''' <summary>
        ''' VisualStyle is only stored, so the pages draw as plain TabControl tabs, whereas Janus
        ''' uses this value to choose the tab look.
        ''' </summary>
        Public Property VisualStyle As TabVisualStyle
        Protected Overrides Sub OnSelecting(e As TabControlCancelEventArgs)
            If e.TabPage IsNot Nothing AndAlso Not e.TabPage.Enabled Then e.Cancel = True
            MyBase.OnSelecting(e)
        End Sub
        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaiseEvent SelectedTabChanged(Me, New TabEventArgs)
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace

Namespace StatusBar
    Public Enum StatusBarPanelType
        Text
        ProgressBar
    End Enum

    Public Class UIStatusBar
        Inherits StatusStrip
        Public Sub New()
            Panels = New UICollection(Of UIStatusBarPanel)(Sub(p) Items.Add(p))
        End Sub
        Public ReadOnly Property Panels As UICollection(Of UIStatusBarPanel)
        Public Property VisualStyle As VisualStyle
    End Class

    ''' <summary>A text panel, or a progress bar drawn in the panel when PanelType is ProgressBar.</summary>
    Public Class UIStatusBarPanel
        Inherits ToolStripStatusLabel
        Private pt As StatusBarPanelType, pv, pmin As Integer, pmax As Integer = 100
        Public Property Key As String
        Public Property BorderColor As Color
        ''' <summary>
        ''' Any value other than Spring is kept only as Spring = False, so setting Contents reads
        ''' back as None.
        ''' </summary>
        Public Shadows Property AutoSize As StatusBarPanelAutoSize
            Get
                Return If(Spring, StatusBarPanelAutoSize.Spring, StatusBarPanelAutoSize.None)
            End Get
            Set(v As StatusBarPanelAutoSize)
                Spring = v = StatusBarPanelAutoSize.Spring
            End Set
        End Property
        Public Property PanelType As StatusBarPanelType
            Get
                Return pt
            End Get
            Set(v As StatusBarPanelType)
                pt = v
                If v = StatusBarPanelType.ProgressBar Then MyBase.AutoSize = False : Width = 100
            End Set
        End Property
        Public Property ProgressBarValue As Integer
            Get
                Return pv
            End Get
            Set(v As Integer)
                pv = v : Invalidate()
            End Set
        End Property
        Public Property ProgressBarMinValue As Integer
            Get
                Return pmin
            End Get
            Set(v As Integer)
                pmin = v : Invalidate()
            End Set
        End Property
        Public Property ProgressBarMaxValue As Integer
            Get
                Return pmax
            End Get
            Set(v As Integer)
                pmax = v : Invalidate()
            End Set
        End Property
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If pt <> StatusBarPanelType.ProgressBar OrElse pmax <= pmin Then Return
            Dim r As New Rectangle(1, 3, Width - 3, Height - 7)
            e.Graphics.DrawRectangle(SystemPens.ControlDark, r)
            r.Width = CInt(r.Width * Math.Min(1, Math.Max(0, (pv - pmin) / (pmax - pmin))))
            e.Graphics.FillRectangle(SystemBrushes.Highlight, r)
        End Sub
    End Class
End Namespace
