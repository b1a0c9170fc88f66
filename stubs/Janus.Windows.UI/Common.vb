' Stand-in for the commercial Janus Windows UI controls: shared enums, a small collection type, tooltips.
Imports System.Windows.Forms

Public Enum VisualStyle
    Office2003
    OfficeXP
    VS2005
    Office2007
    Office2010
    VS2012
End Enum

Public Enum InheritableBoolean
    [Default]
    [True]
    [False]
End Enum

Public Enum DropDownAnimation
    Fade
End Enum

Public Class UICollection(Of T)
    Friend ReadOnly L As New List(Of T)
    Private ReadOnly onAdd As Action(Of T)
    Friend Sub New()
    End Sub
    Friend Sub New(a As Action(Of T))
        onAdd = a
    End Sub
    Public Sub AddRange(items As T())
        For Each i In items
            L.Add(i)
            If onAdd IsNot Nothing Then onAdd(i)
        Next
    End Sub
    Default Public ReadOnly Property Item(index As Integer) As T
        Get
            Return L(index)
        End Get
    End Property
End Class

Friend Module Tips
    Private tt As ToolTip
    Friend Sub SetTip(c As Control, s As String)
        If tt Is Nothing Then tt = New ToolTip
        tt.SetToolTip(c, s)
    End Sub
End Module
