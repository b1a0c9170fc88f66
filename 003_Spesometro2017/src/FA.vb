''' <summary>
''' Plain holder of a FAModulo and FACampo number and a FADato text, all set by the constructor.
''' </summary>
Public Class FA

    Public FAModulo As Long
    Public FACampo As Long
    Public FADato As String

    Public Sub New(newFAModulo As Long, newFACampo As Long, newFADato As String)

        FAModulo = newFAModulo
        FACampo = newFACampo
        FADato = newFADato

    End Sub

End Class
