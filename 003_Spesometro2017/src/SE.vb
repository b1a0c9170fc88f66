''' <summary>
''' Pairs the string SEDato with the Long numbers SEModulo and SECampo; the constructor sets all
''' three public, writable fields.
''' </summary>
Public Class SE

    Public SEModulo As Long
    Public SECampo As Long
    Public SEDato As String

    Public Sub New(newSEModulo As Long, newSECampo As Long, newSEDato As String)

        SEModulo = newSEModulo
        SECampo = newSECampo
        SEDato = newSEDato

    End Sub

End Class
