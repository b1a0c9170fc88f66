' Stand-in for the commercial Janus GridEX library: the enumerations and small helper types its callers use.
Public Enum InheritableBoolean
    [False]
    [True]
End Enum

Public Enum VisualStyle
    Office2003
    Office2007
    Office2010
End Enum

' Near, Center and Far keep the order of System.Drawing.StringAlignment (GridEXPrintDocument casts one to the other).
Public Enum TextAlignment
    Near
    Center
    Far
End Enum

Public Enum FormatMode
    Always
End Enum

Public Enum BoundMode
    Bound
End Enum

Public Enum RowCheckState
    Unchecked
    Checked
End Enum

Public Enum FilterRowUpdateMode
    WhenValueChanges
End Enum

Public Enum FilterRowButtonStyle
    ConditionOperatorDropDown
    ConditionalOperator
End Enum

Public Enum EnterKeyBehavior
    None
    NextCell
    ControlEnter
End Enum

Public Enum HideSelection
    Highlight
End Enum

Public Enum GridEXBuiltInText
    GroupByBoxInstruction
    NoDataToDisplay
End Enum

Public Enum FitColumnsMode
    FitPageWidth = 1
End Enum

Public Enum ConditionOperator
    Contains
End Enum

' Values outside these names (designers use CType(9, ...)) are treated as Long.
Public Enum NumericEditValueType
    Currency
    Int16
    [Short]
    Int32
    [UInteger]
    NonNegativeInteger
    [Long]
    LongInteger
End Enum

Public Class GridEXLayout
    Public Property LayoutString As String
End Class

Public Class RowActionEventArgs
    Inherits EventArgs
    Public ReadOnly Property Row As GridEXRow
    Public Sub New(row As GridEXRow)
        Me.Row = row
    End Sub
End Class

Public Class RowLoadEventArgs
    Inherits EventArgs
    Public ReadOnly Property Row As GridEXRow
    Public Sub New(row As GridEXRow)
        Me.Row = row
    End Sub
End Class
