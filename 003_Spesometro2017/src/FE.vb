''' <summary>
''' Plain holder of a FEModulo and FECampo number and a FEDato text, all set by the constructor.
''' </summary>
Public Class FE

    Public FEModulo As Long
    Public FECampo As Long
    Public FEDato As String

    Public Sub New(newFEModulo As Long, newFECampo As Long, newFEDato As String)

        FEModulo = newFEModulo
        FECampo = newFECampo
        FEDato = newFEDato

    End Sub

End Class
