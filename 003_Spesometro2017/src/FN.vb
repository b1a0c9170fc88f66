''' <summary>
''' Plain holder of a FNModulo and FNCampo number and a FNDato text, all set by the constructor.
''' </summary>
Public Class FN

    Public FNModulo As Long
    Public FNCampo As Long
    Public FNDato As String

    Public Sub New(newFNModulo As Long, newFNCampo As Long, newFNDato As String)

        FNModulo = newFNModulo
        FNCampo = newFNCampo
        FNDato = newFNDato

    End Sub

End Class
