' Startup splash form that fades itself out, prepares the Access database connection, waits for
' the licence check, runs the database conversions and then hands over to frmInputAzienda. Startup
' runs in EseguiProgramma, started either by Timer1 or by a click on the form, its logos or its
' labels. It first turns off both timers and the form, so it is not started a second time. The
' shared globals CartellaDtb, ConnessioneVista and Base are set here before any later form uses
' the database.
Imports System.IO, System.Threading

Public NotInheritable Class frmStart
    Private Sub frmStart_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Sets the Italian culture and its separators on the UI thread, so numbers and dates are
        ' formatted and parsed with a comma for decimals and slashes in dates.
        Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("it-IT")
        Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalSeparator = ","
        Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyGroupSeparator = "."
        Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = ","
        Thread.CurrentThread.CurrentCulture.NumberFormat.NumberGroupSeparator = "."
        Thread.CurrentThread.CurrentCulture.DateTimeFormat.DateSeparator = "/"
        Thread.CurrentThread.CurrentCulture.DateTimeFormat.TimeSeparator = ":"
        Version.Text = "Versione: " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor
        Timer1.Enabled = True
        Timer2.Enabled = True
        ' Full opacity is the starting point that Timer2 counts down from.
        ValoreOP = 1
    End Sub

    Private Sub Form_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick, Version.MouseClick, ApplicationTitle.MouseClick, PictureBoxLogo.MouseClick
        EseguiProgramma()
    End Sub

    Private Sub EseguiProgramma()

        ' Errors from access logging are ignored here. Error handling is then reset and pointed at
        ' errorHandler for the rest of the method.
        On Error Resume Next
        LanciaLogDiAccesso()
        On Error GoTo 0

        On Error GoTo errorHandler

        Timer1.Enabled = False
        Timer2.Enabled = False
        Me.Enabled = False
        Cursor.Current = Cursors.WaitCursor
        'salvo la versione nel registry
        SaveSetting("Spesometro2017", "Costanti", "Rel", My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor)

        'se esiste path nel registry lo salvo nella variabile globale
        CartellaDtb = GetSetting("Spesometro2017", "Costanti", "Connessione", "")
        ' On first run there is no stored path, so it uses Dati2017.mdb under the common
        ' application data folder and saves that path for later runs.
        If Trim(CartellaDtb) = "" Then
            CartellaDtb = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            CartellaDtb = CartellaDtb & "\ZallaFen\Spesometro2017\Dati2017.mdb"
            SaveSetting("Spesometro2017", "Costanti", "Connessione", CartellaDtb)
        End If

        If File.Exists(CartellaDtb) Then
            ConnessioneVista = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & CartellaDtb & ";Mode=ReadWrite|Share Deny None;Persist Security Info=False;Jet OLEDB:Database Password=<DB_PASSWORD>;"
            Base.ConnectionString = ConnessioneVista
        Else
            Me.Enabled = True
            openfiledialogDatabase.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            openfiledialogDatabase.ShowDialog()
            ' The program ends only when the dialog's FileName is exactly the bare name
            ' Dati2017.mdb. Any other value is saved as the database path and used for the
            ' connection.
            If Not openfiledialogDatabase.FileName = "Dati2017.mdb" Then
                SaveSetting("Spesometro2017", "Costanti", "Connessione", openfiledialogDatabase.FileName)
                CartellaDtb = openfiledialogDatabase.FileName
                ConnessioneVista = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & CartellaDtb & ";Mode=ReadWrite|Share Deny None;Persist Security Info=False;Jet OLEDB:Database Password=<DB_PASSWORD>;"
                Base.ConnectionString = ConnessioneVista
            Else
                End
            End If
        End If

        'attendo l'attivazione prima di aprire frmInputAzienda, lo scarico anche se vince sta il paprika
        PrimoControlloLicenza()

        ' The cursor location has to be set on Base before Open so that recordsets opened on this
        ' connection use client-side cursors.
        Base.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Base.Open()

        'begin 1.6 conversioni sul dtb dati, qui si è già associato con la classe

        lblConversioni.Visible = True
        ' The program moves on to frmInputAzienda only when Conversioni returns True. Otherwise
        ' the method simply exits.
        If Conversioni() = True Then
            lblConversioni.Visible = False
            Cursor.Current = Cursors.Default
            Me.Enabled = True
            frmInputAzienda.Show()
            Me.Close()
            Me.Dispose()
        End If
        Exit Sub

errorHandler:
        ' If GestioneERRORE returns "N", execution continues at the statement after the one that
        ' failed. Any other result leaves the method.
        If GestioneERRORE(Err.Number, Err.Description, "EseguiProgramma", False) = "N" Then
            Resume Next
        End If

    End Sub

    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' When paprika.cfg is found beside the executable, the alternate logo is shown in place of
        ' the default one and the wave picture.
        If File.Exists(Application.StartupPath & "\paprika.cfg") Then
            PictureBoxOnda.Visible = False
            PictureBoxLogo.Visible = False
            PictureBoxLogoPaprika.Visible = True
        End If
        ' Aggiungere il codice di inizializzazione dopo la chiamata a InitializeComponent
    End Sub

    ''' <summary>
    ''' Starts the activation check, then pumps UI messages in a loop until FinitoAttivazione turns
    ''' true. If no licence is present afterwards, the whole application ends.
    ''' </summary>
    Private Sub PrimoControlloLicenza()

        Dim Registrazione As New RegistrazioneSpesometro207.clsRegistrazioneSpesometro2017

        Registrazione.ControlloAttivazione(False, System.Windows.Forms.Application.StartupPath)

        Cursor.Current = Cursors.Default
        While Registrazione.FinitoAttivazione = False
            Application.DoEvents()
        End While

        If Registrazione.PresenzaLicenza = False Then
            End
        End If

        Registrazione = Nothing

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        EseguiProgramma()
    End Sub

    Private Sub MainLayoutPanel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)

    End Sub

    Private ValoreOP As Double
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        ' Each tick lowers the opacity by 0.05, so starting from 1 the form is fully transparent
        ' after 20 ticks unless EseguiProgramma stops the timer first.
        ValoreOP = ValoreOP - 0.05
        Me.Opacity = ValoreOP
    End Sub
End Class
