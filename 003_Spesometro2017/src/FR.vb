''' <summary>
''' Plain holder of a FRModulo and FRCampo number and a FRDato text, all set by the constructor.
''' </summary>
Public Class FR

    Public FRModulo As Long
    Public FRCampo As Long
    Public FRDato As String

    Public Sub New(newFRModulo As Long, newFRCampo As Long, newFRDato As String)

        FRModulo = newFRModulo
        FRCampo = newFRCampo
        FRDato = newFRDato

    End Sub

End Class
