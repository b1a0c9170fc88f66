''' <summary>
''' Pairs the string TUDato with the Long numbers TUModulo and TUCampo; the constructor sets all
''' three public, writable fields.
''' </summary>
Public Class TU

    Public TUModulo As Long
    Public TUCampo As Long
    Public TUDato As String

    Public Sub New(newTUModulo As Long, newTUCampo As Long, newTUDato As String)

        TUModulo = newTUModulo
        TUCampo = newTUCampo
        TUDato = newTUDato

    End Sub

End Class
