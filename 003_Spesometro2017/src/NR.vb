''' <summary>
''' Plain holder of a NRModulo and NRCampo number and a NRDato text, all set by the constructor.
''' </summary>
Public Class NR

    Public NRModulo As Long
    Public NRCampo As Long
    Public NRDato As String

    Public Sub New(newNRModulo As Long, newNRCampo As Long, newNRDato As String)

        NRModulo = newNRModulo
        NRCampo = newNRCampo
        NRDato = newNRDato

    End Sub

End Class
