''' <summary>
''' Pairs the string SADato with the Long numbers SAModulo and SACampo; the constructor sets all
''' three public, writable fields.
''' </summary>
Public Class SA

    Public SAModulo As Long
    Public SACampo As Long
    Public SADato As String

    Public Sub New(newSAModulo As Long, newSACampo As Long, newSADato As String)

        SAModulo = newSAModulo
        SACampo = newSACampo
        SADato = newSADato

    End Sub

End Class
