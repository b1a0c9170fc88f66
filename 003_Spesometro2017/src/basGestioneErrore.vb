''' <summary>
''' Decides whether a caller continues after an error, returning "Y" to resume or "N" to stop. For
''' one error number it only shows a message (unless SenzaMessaggio) and returns "N". Any other
''' error is reported through clsMondoAbacoGestioneErrore. The reply to that report sets the result.
''' </summary>
Module basGestioneErrore

    'Descrizione : Genrica gestione degli atacc ed errori

    Public Function GestioneERRORE(ByVal Numero As Integer, ByVal Descrizione As String, ByVal Dadove As String, Optional ByVal SenzaMessaggio As Boolean = False) As String

        Dim GestioneEr As String = "N"
        Dim MyPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\MondoAbaco\Spesometro2017\"
        Dim Mess As String
        Dim AbacoErrore As MondoAbacoGestioneErrore.clsMondoAbacoGestioneErrore
        Dim DaInviare As String
        Dim EsitoInvio As String

        Try

            ' This number is not reported; the caller gets "N" after the optional warning.
            If Numero = -2147467259 Then
                Mess = "Attenzione il server dati non è più in linea. Il programma verrà chiuso. (" & Dadove & " " & Descrizione & ")."
                If Not SenzaMessaggio Then MsgBox(Mess, MsgBoxStyle.Exclamation, "Errore di rete o disco")
                GestioneEr = "N"


            Else
                AbacoErrore = New MondoAbacoGestioneErrore.clsMondoAbacoGestioneErrore

                ' Lines are separated by Chr(13). The release comes from the registry and defaults
                ' to "1.0.0".
                DaInviare = "Programma: " + "Spesometro 2017 " + Chr(13) _
                            + "Rel.: " + GetSetting("Spesometro2017", "Costanti", "Rel", "1.0.0") + Chr(13) _
                            + "GestioneErrore: " + Dadove + Chr(13) _
                            + "Errore: " + CStr(Numero) + ", " + Descrizione + ""

                EsitoInvio = AbacoErrore.GestioneErroreRest_Y_N(DaInviare)
                ' A "N" reply ends the whole program through End, so the caller never gets a value
                ' back.
                If EsitoInvio = "N" Then
                    'BRUTTA SITUAZIONE
                    GestioneEr = "N"
                    End
                Else
                    GestioneEr = "Y"
                End If


            End If




        Catch ex As Exception
            ' After this optional message the "N" default is returned.
            If Not SenzaMessaggio Then MsgBox("Errore imprevisto.", vbCritical, "Controllo:")
        End Try

        ' Any exception inside the Try returns "N" after the optional message.
        GestioneERRORE = GestioneEr
    End Function


End Module
