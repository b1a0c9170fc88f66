''' <summary>
''' Plain holder of a NEModulo and NECampo number and a NEDato text, all set by the constructor.
''' </summary>
Public Class NE

    Public NEModulo As Long
    Public NECampo As Long
    Public NEDato As String

    Public Sub New(newNEModulo As Long, newNECampo As Long, newNEDato As String)

        NEModulo = newNEModulo
        NECampo = newNECampo
        NEDato = newNEDato

    End Sub

End Class
