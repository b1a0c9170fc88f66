Imports System.Threading

' Licence check at start: asks the activation web service, on a background thread, whether the
' customer GUID saved for this installation holds a licence. A refusal, an error or a timeout means no licence.
Public Class clsRegistrazioneSpesometro2017

    Private mFinito As Boolean

    Public ReadOnly Property FinitoAttivazione As Boolean
        Get
            Return Volatile.Read(mFinito)
        End Get
    End Property

    Public ReadOnly Property PresenzaLicenza As Boolean
        Get
            Return FinitoAttivazione AndAlso LicenzaCorretta
        End Get
    End Property

    Public Sub ControlloAttivazione(ByVal Forzato As Boolean, ByVal Percorso As String)
        AppPath = Percorso
        LicenzaCorretta = False
        mFinito = False
        Dim t As New Thread(AddressOf Verifica) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub Verifica()
        Try
            Using ws As New WebServiceServizioAttivazioni.ServizioAttivazioniSpesometro2017 With {.Timeout = 15000}
                LicenzaCorretta = ws.VerificaLicenza(GetSetting("Spesometro2017", "Licenza", "GUID", ""))
            End Using
        Catch
            LicenzaCorretta = False
        End Try
        Uscita = Not LicenzaCorretta
        Volatile.Write(mFinito, True)
    End Sub

End Class
