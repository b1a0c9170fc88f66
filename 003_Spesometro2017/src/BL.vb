''' <summary>
''' Plain holder of a BLModulo and BLCampo number and a BLDato text, all set by the constructor.
''' </summary>
Public Class BL

    Public BLModulo As Long
    Public BLCampo As Long
    Public BLDato As String

    Public Sub New(newBLModulo As Long, newBLCampo As Long, newBLDato As String)

        BLModulo = newBLModulo
        BLCampo = newBLCampo
        BLDato = newBLDato

    End Sub

End Class
