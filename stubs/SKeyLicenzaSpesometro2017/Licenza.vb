' Stand-in for the outside licence library SKeyLicenzaSpesometro2017 (class Licenza), which tells the
' program whether it runs as the 15-day demo and whether more than one company is allowed.
' It reads and accepts no licence: the answer is always unlicensed (demo, single company).
Public Class Licenza
    Private mDemo As Boolean = True
    Private mMultiAzienda As Boolean = False

    Public Sub RecuperaLicenza()
    End Sub

    Public Sub ControlloLicenza()
        mDemo = True
        mMultiAzienda = False
    End Sub

    Public Function RestuisciM15GG() As Boolean
        Return mDemo
    End Function

    Public Function RestuisciMultiAzienda() As Boolean
        Return mMultiAzienda
    End Function
End Class
