' Stand-in for the commercial Janus GridEX edit controls (EditBox, MaskedEditBox, NumericEditBox): TextBoxes.
Imports System.Globalization
Imports System.Windows.Forms

Namespace EditControls

    Public Class EditBox
        Inherits TextBox
        ''' <summary>
        ''' In this stub the value is only stored and changes nothing about how the box is drawn,
        ''' unlike Janus, where VisualStyle sets the control's look; the same holds for the other
        ''' two boxes.
        ''' </summary>
        Public Property VisualStyle As VisualStyle
    End Class

    ' Holds the text as typed; with Numeric only digits and the Mask's literals can be typed.
    Public Class MaskedEditBox
        Inherits TextBox
        Public Property VisualStyle As VisualStyle
        Public Property Mask As String = ""
        Public Property Numeric As Boolean

        Public Property TextAlignment As TextAlignment
            Get
                Return ToAlignment(TextAlign)
            End Get
            Set(value As TextAlignment)
                TextAlign = ToHorizontal(value)
            End Set
        End Property

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            If Numeric AndAlso Not Char.IsControl(e.KeyChar) AndAlso Not Char.IsDigit(e.KeyChar) AndAlso Mask.IndexOf(e.KeyChar) < 0 Then e.Handled = True
            MyBase.OnKeyPress(e)
        End Sub
    End Class

    ' Value is the text read as a number of ValueType; setting it (or leaving the box) writes the text
    ' through FormatString, or with DecimalDigits decimals when there is none.
    Public Class NumericEditBox
        Inherits TextBox
        Public Property VisualStyle As VisualStyle
        Public Property DecimalDigits As Integer = 2
        Public Property FormatString As String = ""
        Public Property ValueType As NumericEditValueType = NumericEditValueType.Currency

        Public Property TextAlignment As TextAlignment
            Get
                Return ToAlignment(TextAlign)
            End Get
            Set(value As TextAlignment)
                TextAlign = ToHorizontal(value)
            End Set
        End Property

        Public Property Value As Object
            Get
                Dim d As Decimal
                Decimal.TryParse(Text, NumberStyles.Any, CultureInfo.CurrentCulture, d)
                d = Math.Round(d, Math.Min(DecimalDigits, 28))
                Select Case ValueType
                    Case NumericEditValueType.Currency : Return d
                    Case NumericEditValueType.Int16, NumericEditValueType.Short : Return CShort(d)
                    Case NumericEditValueType.Int32 : Return CInt(d)
                    Case NumericEditValueType.UInteger, NumericEditValueType.NonNegativeInteger : Return CUInt(Math.Max(d, 0))
                    Case Else : Return CLng(d)
                End Select
            End Get
            Set(v As Object)
                Dim d = If(v Is Nothing OrElse IsDBNull(v) OrElse CStr(v) = "", 0D, CDec(v))
                Text = d.ToString(If(FormatString = "", "F" & DecimalDigits, FormatString))
            End Set
        End Property

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            Dim c = e.KeyChar
            If Not (Char.IsControl(c) OrElse Char.IsDigit(c) OrElse c = "-"c OrElse
                    (DecimalDigits > 0 AndAlso CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator.IndexOf(c) >= 0)) Then e.Handled = True
            MyBase.OnKeyPress(e)
        End Sub

        Protected Overrides Sub OnLeave(e As EventArgs)
            Value = Value
            MyBase.OnLeave(e)
        End Sub
    End Class

    Friend Module Align
        Friend Function ToHorizontal(a As TextAlignment) As HorizontalAlignment
            Return If(a = TextAlignment.Far, HorizontalAlignment.Right, If(a = TextAlignment.Center, HorizontalAlignment.Center, HorizontalAlignment.Left))
        End Function

        Friend Function ToAlignment(h As HorizontalAlignment) As TextAlignment
            Return If(h = HorizontalAlignment.Right, TextAlignment.Far, If(h = HorizontalAlignment.Center, TextAlignment.Center, TextAlignment.Near))
        End Function
    End Module
End Namespace
