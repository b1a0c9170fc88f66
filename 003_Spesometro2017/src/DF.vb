''' <summary>
''' Plain holder of a DFModulo and DFCampo number and a DFDato text, all set by the constructor.
''' </summary>
Public Class DF

    Public DFModulo As Long
    Public DFCampo As Long
    Public DFDato As String

    Public Sub New(newDFModulo As Long, newDFCampo As Long, newDFDato As String)

        DFModulo = newDFModulo
        DFCampo = newDFCampo
        DFDato = newDFDato

    End Sub

End Class
