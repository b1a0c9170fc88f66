Imports System.IO
Imports ZallaFenGestioneErrore
Imports RegistrazioneSpesometro207

Public Class frmAbout
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The check runs only at construction, so a marker file added later takes effect the next
        ' time the form opens.
        If File.Exists(Application.StartupPath & "\paprika.cfg") = True Then
            PictureBoxOnda.Visible = False
            PictureBoxLogo.Visible = False
            PictureBoxLogoPaprika.Visible = True
            lblLinkLabel1.Visible = False
            LinkLabel1.Visible = False
            lblLinkLabel2.Visible = False
            LinkLabel2.Visible = False
            cmdInformazioni.Visible = False
        End If
    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim stringa As String

        If sldPriorita.Visible = True Then
            stringa = InputBox("Chiave attivazione priorità", "Priorità aggiornamenti")

            ' The match is exact and case-sensitive; any other entry, including Cancel (which
            ' returns an empty string), saves nothing, but the form still closes.
            If stringa = "LIVEUPDATE" Then
                SaveSetting("MondoAbacoLiveUpdate", "Spesometro2017", "Priorità", CStr(sldPriorita.Value))
                MsgBox("Variazione priorità accettata", MsgBoxStyle.Information, "Priorità")
            Else
                MsgBox("Variazione priorità NON accettata", MsgBoxStyle.Exclamation, "Priorità")
            End If
        End If

        Me.Close()
        Me.Dispose()
    End Sub
    Private Sub frmAbout_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

        If e.KeyCode = Keys.F10 Then
            ' Each F10 release flips the slider, and its visibility decides whether OK asks for
            ' the key at all.
            If sldPriorita.Visible = False Then
                sldPriorita.Visible = True
            Else
                sldPriorita.Visible = False
            End If
        End If

    End Sub
    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim priorita As String

        priorita = GetSetting("MondoAbacoLiveUpdate", "Spesometro2017", "Priorità")

        ' GetSetting gives an empty string when the key is missing, so a first run shows level 10.
        If priorita = "" Then
            priorita = "10"
        End If

        sldPriorita.Value = CInt(priorita)

        Version.Text = "Versione: " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor
        Version.Text = Version.Text & " - Livello: " & priorita

        Copyright.Text = My.Application.Info.Copyright

    End Sub
    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        basModulo.ApriLink("http://www.zallafen.it")
    End Sub
    Private Sub LinkLabel2_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        basModulo.ApriLink("mailto:info@zallafen.it")
    End Sub
    Private Sub cmdInformazioni_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInformazioni.Click
        basModulo.ApriLink("http://www.zallafen.it")
    End Sub
End Class
