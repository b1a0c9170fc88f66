' Stand-in for the commercial Janus edit controls (Janus.Windows.EditControls): WinForms controls underneath.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports VS = Janus.Windows.UI.VisualStyle

Namespace Global.Janus.Windows.EditControls
    Public Enum ComboStyle
        Combo
        DropDownList
    End Enum

    Public Enum TextAlignment
        Near
        Center
        Far
    End Enum

    Public Class UIButton
        Inherits Button
        Private tip As String
        Public Sub New()
            TextImageRelation = TextImageRelation.ImageBeforeText
        End Sub
        ''' <summary>
        ''' VisualStyle is only stored here, so the button keeps the plain WinForms look, whereas in
        ''' Janus this property picks how the control is drawn.
        ''' </summary>
        Public Property VisualStyle As VS
        Public Property ToolTipText As String
            Get
                Return tip
            End Get
            Set(v As String)
                tip = v
                Janus.Windows.UI.Tips.SetTip(Me, v)
            End Set
        End Property
        Public Property TextHorizontalAlignment As TextAlignment
            Get
                Return If(TextAlign = ContentAlignment.MiddleRight, TextAlignment.Far, If(TextAlign = ContentAlignment.MiddleLeft, TextAlignment.Near, TextAlignment.Center))
            End Get
            Set(v As TextAlignment)
                TextAlign = {ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight}(v)
            End Set
        End Property
    End Class

    Public Class UICheckBox
        Inherits CheckBox
        Public Property VisualStyle As VS
    End Class

    Public Class UIRadioButton
        Inherits RadioButton
        Private tip As String
        Public Property VisualStyle As VS
        Public Property ToolTipText As String
            Get
                Return tip
            End Get
            Set(v As String)
                tip = v
                Janus.Windows.UI.Tips.SetTip(Me, v)
            End Set
        End Property
    End Class

    Public Class UIGroupBox
        Inherits GroupBox
        Implements ISupportInitialize
        Public Property VisualStyle As Janus.Windows.UI.Dock.PanelVisualStyle
        ''' <summary>
        ''' TextAlignment is only stored, so the caption stays where GroupBox puts it, whereas Janus
        ''' aligns the group box caption by this value.
        ''' </summary>
        Public Property TextAlignment As TextAlignment
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class UITrackBar
        Inherits TrackBar
    End Class

    Public Class UIProgressBar
        Inherits ProgressBar
        Public Property VisualStyle As VS
    End Class

    Public Class FormatStyle
        Public Property Alpha As Integer
    End Class

    Public Class UIComboBoxItem
        Public Property Text As String = ""
        Public Property Value As Object
        ''' <summary>
        ''' IsSeparator is only stored, so a separator item appears and can be picked like any other
        ''' entry, unlike Janus, which draws it as a divider line.
        ''' </summary>
        Public Property IsSeparator As Boolean
        Public ReadOnly Property FormatStyle As New FormatStyle
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    Public Class UIComboBoxItemCollection
        Private ReadOnly b As ComboBox.ObjectCollection
        Friend Sub New(o As ComboBox.ObjectCollection)
            b = o
        End Sub
        Public Sub Add(text As String, value As Object)
            b.Add(New UIComboBoxItem With {.Text = text, .Value = value})
        End Sub
        Public Sub AddRange(items As UIComboBoxItem())
            b.AddRange(items)
        End Sub
        Public Sub Clear()
            b.Clear()
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return b.Count
            End Get
        End Property
    End Class

    Public Class UIComboBox
        Inherits ComboBox
        Public Sub New()
            Items = New UIComboBoxItemCollection(MyBase.Items)
        End Sub
        Public Property VisualStyle As VS
        Public Shadows ReadOnly Property Items As UIComboBoxItemCollection
        Public Property ComboStyle As ComboStyle
            Get
                Return If(DropDownStyle = ComboBoxStyle.DropDownList, ComboStyle.DropDownList, ComboStyle.Combo)
            End Get
            Set(v As ComboStyle)
                DropDownStyle = If(v = ComboStyle.DropDownList, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            End Set
        End Property
        ''' <summary>Value of the selected item; setting it selects the first item with that value, or none.</summary>
        Public Shadows Property SelectedValue As Object
            Get
                Dim i = TryCast(SelectedItem, UIComboBoxItem)
                Return If(i Is Nothing, Nothing, i.Value)
            End Get
            Set(v As Object)
                For n = 0 To MyBase.Items.Count - 1
                    Dim x = DirectCast(MyBase.Items(n), UIComboBoxItem).Value
                    If Equals(x, v) OrElse (x IsNot Nothing AndAlso v IsNot Nothing AndAlso x.ToString() = v.ToString()) Then
                        SelectedIndex = n
                        Return
                    End If
                Next
                SelectedIndex = -1
            End Set
        End Property
    End Class
End Namespace
