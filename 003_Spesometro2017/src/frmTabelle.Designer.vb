<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTabelle
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Forms
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim rptcListaTabella_DesignTimeLayout As Janus.Windows.GridEX.GridEXLayout = New Janus.Windows.GridEX.GridEXLayout()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTabelle))
        Me.uiCommandManagerStandard = New Janus.Windows.UI.CommandBars.UICommandManager(Me.components)
        Me.BottomRebar1 = New Janus.Windows.UI.CommandBars.UIRebar()
        Me.UiCommandBarMenu = New Janus.Windows.UI.CommandBars.UICommandBar()
        Me.UiCommandBarMenuFile = New Janus.Windows.UI.CommandBars.UICommand("File")
        Me.UiCommandBarBottoni = New Janus.Windows.UI.CommandBars.UICommandBar()
        Me.UiCommandBarBottoniSalva = New Janus.Windows.UI.CommandBars.UICommand("cmdSalva")
        Me.UiCommandBarBottoniAnnulla = New Janus.Windows.UI.CommandBars.UICommand("cmdAnnulla")
        Me.UiCommandBarBottoniElimina = New Janus.Windows.UI.CommandBars.UICommand("cmdElimina")
        Me.UiCommandBarBottoniStampa = New Janus.Windows.UI.CommandBars.UICommand("cmdStampa")
        Me.UiCommandBarBottoniUscita = New Janus.Windows.UI.CommandBars.UICommand("cmdUscita")
        Me.MF = New Janus.Windows.UI.CommandBars.UICommand("File")
        Me.UiCommandBarMenuFileSalva = New Janus.Windows.UI.CommandBars.UICommand("cmdSalva")
        Me.UiCommandBarMenuFileAnnulla = New Janus.Windows.UI.CommandBars.UICommand("cmdAnnulla")
        Me.UiCommandBarMenuFileElimina = New Janus.Windows.UI.CommandBars.UICommand("cmdElimina")
        Me.UiCommandBarMenuFileStampa = New Janus.Windows.UI.CommandBars.UICommand("cmdStampa")
        Me.UiCommandBarMenuFileUscita = New Janus.Windows.UI.CommandBars.UICommand("cmdUscita")
        Me.cmdSalva = New Janus.Windows.UI.CommandBars.UICommand("cmdSalva")
        Me.cmdAnnulla = New Janus.Windows.UI.CommandBars.UICommand("cmdAnnulla")
        Me.cmdElimina = New Janus.Windows.UI.CommandBars.UICommand("cmdElimina")
        Me.cmdStampa = New Janus.Windows.UI.CommandBars.UICommand("cmdStampa")
        Me.cmdUscita = New Janus.Windows.UI.CommandBars.UICommand("cmdUscita")
        Me.smallImageListStandard = New System.Windows.Forms.ImageList(Me.components)
        Me.LeftRebar1 = New Janus.Windows.UI.CommandBars.UIRebar()
        Me.RightRebar1 = New Janus.Windows.UI.CommandBars.UIRebar()
        Me.TopRebar1 = New Janus.Windows.UI.CommandBars.UIRebar()
        Me.rptcListaTabella = New Janus.Windows.GridEX.GridEX()
        Me.UiGroupBox1 = New Janus.Windows.EditControls.UIGroupBox()
        Me.txtDato2 = New System.Windows.Forms.TextBox()
        Me.txtDato1 = New System.Windows.Forms.TextBox()
        Me.txtDato0 = New System.Windows.Forms.TextBox()
        Me.printDocument = New Janus.Windows.GridEX.GridEXPrintDocument()
        CType(Me.uiCommandManagerStandard, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BottomRebar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UiCommandBarMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UiCommandBarBottoni, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LeftRebar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RightRebar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TopRebar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TopRebar1.SuspendLayout()
        CType(Me.rptcListaTabella, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UiGroupBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UiGroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'uiCommandManagerStandard
        '
        Me.uiCommandManagerStandard.BottomRebar = Me.BottomRebar1
        Me.uiCommandManagerStandard.CommandBars.AddRange(New Janus.Windows.UI.CommandBars.UICommandBar() {Me.UiCommandBarMenu, Me.UiCommandBarBottoni})
        Me.uiCommandManagerStandard.Commands.AddRange(New Janus.Windows.UI.CommandBars.UICommand() {Me.MF, Me.cmdSalva, Me.cmdAnnulla, Me.cmdElimina, Me.cmdStampa, Me.cmdUscita})
        Me.uiCommandManagerStandard.ContainerControl = Me
        Me.uiCommandManagerStandard.EditContextMenu.Key = ""
        Me.uiCommandManagerStandard.Id = New System.Guid("a954a9b9-f7a5-4b1d-b682-7a2f90c2b978")
        Me.uiCommandManagerStandard.ImageList = Me.smallImageListStandard
        Me.uiCommandManagerStandard.LeftRebar = Me.LeftRebar1
        Me.uiCommandManagerStandard.RightRebar = Me.RightRebar1
        Me.uiCommandManagerStandard.TopRebar = Me.TopRebar1
        '
        'BottomRebar1
        '
        Me.BottomRebar1.CommandManager = Me.uiCommandManagerStandard
        Me.BottomRebar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomRebar1.Location = New System.Drawing.Point(0, 0)
        Me.BottomRebar1.Name = "BottomRebar1"
        Me.BottomRebar1.Size = New System.Drawing.Size(0, 0)
        '
        'UiCommandBarMenu
        '
        Me.UiCommandBarMenu.CommandBarType = Janus.Windows.UI.CommandBars.CommandBarType.Menu
        Me.UiCommandBarMenu.CommandManager = Me.uiCommandManagerStandard
        Me.UiCommandBarMenu.Commands.AddRange(New Janus.Windows.UI.CommandBars.UICommand() {Me.UiCommandBarMenuFile})
        Me.UiCommandBarMenu.Key = "Menu"
        Me.UiCommandBarMenu.Location = New System.Drawing.Point(0, 0)
        Me.UiCommandBarMenu.Name = "UiCommandBarMenu"
        Me.UiCommandBarMenu.RowIndex = 0
        Me.UiCommandBarMenu.Size = New System.Drawing.Size(535, 22)
        Me.UiCommandBarMenu.Text = "&File"
        Me.UiCommandBarMenu.VisualStyle = Janus.Windows.UI.VisualStyle.Office2007
        '
        'UiCommandBarMenuFile
        '
        Me.UiCommandBarMenuFile.Key = "File"
        Me.UiCommandBarMenuFile.Name = "UiCommandBarMenuFile"
        '
        'UiCommandBarBottoni
        '
        Me.UiCommandBarBottoni.AllowClose = Janus.Windows.UI.InheritableBoolean.[False]
        Me.UiCommandBarBottoni.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.UiCommandBarBottoni.CommandManager = Me.uiCommandManagerStandard
        Me.UiCommandBarBottoni.Commands.AddRange(New Janus.Windows.UI.CommandBars.UICommand() {Me.UiCommandBarBottoniSalva, Me.UiCommandBarBottoniAnnulla, Me.UiCommandBarBottoniElimina, Me.UiCommandBarBottoniStampa, Me.UiCommandBarBottoniUscita})
        Me.UiCommandBarBottoni.CommandsStyle = Janus.Windows.UI.CommandBars.CommandStyle.ImageOnly
        Me.UiCommandBarBottoni.Key = "Bottoni"
        Me.UiCommandBarBottoni.Location = New System.Drawing.Point(0, 22)
        Me.UiCommandBarBottoni.Name = "UiCommandBarBottoni"
        Me.UiCommandBarBottoni.RowIndex = 1
        Me.UiCommandBarBottoni.Size = New System.Drawing.Size(138, 28)
        Me.UiCommandBarBottoni.Text = "Bottoni"
        Me.UiCommandBarBottoni.VisualStyle = Janus.Windows.UI.VisualStyle.Office2007
        '
        'UiCommandBarBottoniSalva
        '
        Me.UiCommandBarBottoniSalva.Key = "cmdSalva"
        Me.UiCommandBarBottoniSalva.Name = "UiCommandBarBottoniSalva"
        Me.UiCommandBarBottoniSalva.ToolTipText = "Salva"
        '
        'UiCommandBarBottoniAnnulla
        '
        Me.UiCommandBarBottoniAnnulla.Key = "cmdAnnulla"
        Me.UiCommandBarBottoniAnnulla.Name = "UiCommandBarBottoniAnnulla"
        Me.UiCommandBarBottoniAnnulla.ToolTipText = "Annulla"
        '
        'UiCommandBarBottoniElimina
        '
        Me.UiCommandBarBottoniElimina.Key = "cmdElimina"
        Me.UiCommandBarBottoniElimina.Name = "UiCommandBarBottoniElimina"
        Me.UiCommandBarBottoniElimina.ToolTipText = "Elimina"
        '
        'UiCommandBarBottoniStampa
        '
        Me.UiCommandBarBottoniStampa.Key = "cmdStampa"
        Me.UiCommandBarBottoniStampa.Name = "UiCommandBarBottoniStampa"
        Me.UiCommandBarBottoniStampa.ToolTipText = "Stampa"
        '
        'UiCommandBarBottoniUscita
        '
        Me.UiCommandBarBottoniUscita.Key = "cmdUscita"
        Me.UiCommandBarBottoniUscita.Name = "UiCommandBarBottoniUscita"
        Me.UiCommandBarBottoniUscita.ToolTipText = "Esci"
        '
        'MF
        '
        Me.MF.Commands.AddRange(New Janus.Windows.UI.CommandBars.UICommand() {Me.UiCommandBarMenuFileSalva, Me.UiCommandBarMenuFileAnnulla, Me.UiCommandBarMenuFileElimina, Me.UiCommandBarMenuFileStampa, Me.UiCommandBarMenuFileUscita})
        Me.MF.CommandType = Janus.Windows.UI.CommandBars.CommandType.Normal
        Me.MF.Key = "File"
        Me.MF.Name = "MF"
        Me.MF.Text = "&File"
        '
        'UiCommandBarMenuFileSalva
        '
        Me.UiCommandBarMenuFileSalva.Key = "cmdSalva"
        Me.UiCommandBarMenuFileSalva.Name = "UiCommandBarMenuFileSalva"
        '
        'UiCommandBarMenuFileAnnulla
        '
        Me.UiCommandBarMenuFileAnnulla.Key = "cmdAnnulla"
        Me.UiCommandBarMenuFileAnnulla.Name = "UiCommandBarMenuFileAnnulla"
        '
        'UiCommandBarMenuFileElimina
        '
        Me.UiCommandBarMenuFileElimina.Key = "cmdElimina"
        Me.UiCommandBarMenuFileElimina.Name = "UiCommandBarMenuFileElimina"
        '
        'UiCommandBarMenuFileStampa
        '
        Me.UiCommandBarMenuFileStampa.Key = "cmdStampa"
        Me.UiCommandBarMenuFileStampa.Name = "UiCommandBarMenuFileStampa"
        '
        'UiCommandBarMenuFileUscita
        '
        Me.UiCommandBarMenuFileUscita.Key = "cmdUscita"
        Me.UiCommandBarMenuFileUscita.Name = "UiCommandBarMenuFileUscita"
        '
        'cmdSalva
        '
        Me.cmdSalva.ImageIndex = 0
        Me.cmdSalva.Key = "cmdSalva"
        Me.cmdSalva.Name = "cmdSalva"
        Me.cmdSalva.Shortcut = System.Windows.Forms.Shortcut.F5
        Me.cmdSalva.Text = "&Salva"
        '
        'cmdAnnulla
        '
        Me.cmdAnnulla.ImageIndex = 1
        Me.cmdAnnulla.Key = "cmdAnnulla"
        Me.cmdAnnulla.Name = "cmdAnnulla"
        Me.cmdAnnulla.Text = "&Annulla"
        '
        'cmdElimina
        '
        Me.cmdElimina.ImageIndex = 2
        Me.cmdElimina.Key = "cmdElimina"
        Me.cmdElimina.Name = "cmdElimina"
        Me.cmdElimina.Text = "&Elimina"
        '
        'cmdStampa
        '
        Me.cmdStampa.ImageIndex = 3
        Me.cmdStampa.Key = "cmdStampa"
        Me.cmdStampa.Name = "cmdStampa"
        Me.cmdStampa.Text = "&Stampa"
        '
        'cmdUscita
        '
        Me.cmdUscita.ImageIndex = 4
        Me.cmdUscita.Key = "cmdUscita"
        Me.cmdUscita.Name = "cmdUscita"
        Me.cmdUscita.Text = "&Uscita"
        '
        'smallImageListStandard
        '
        Me.smallImageListStandard.ImageStream = CType(resources.GetObject("smallImageListStandard.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.smallImageListStandard.TransparentColor = System.Drawing.Color.Transparent
        Me.smallImageListStandard.Images.SetKeyName(0, "save.ico")
        Me.smallImageListStandard.Images.SetKeyName(1, "undo.ico")
        Me.smallImageListStandard.Images.SetKeyName(2, "delete.ico")
        Me.smallImageListStandard.Images.SetKeyName(3, "print.ico")
        Me.smallImageListStandard.Images.SetKeyName(4, "exit.ico")
        Me.smallImageListStandard.Images.SetKeyName(5, "filter.ico")
        '
        'LeftRebar1
        '
        Me.LeftRebar1.CommandManager = Me.uiCommandManagerStandard
        Me.LeftRebar1.Dock = System.Windows.Forms.DockStyle.Left
        Me.LeftRebar1.Location = New System.Drawing.Point(0, 0)
        Me.LeftRebar1.Name = "LeftRebar1"
        Me.LeftRebar1.Size = New System.Drawing.Size(0, 0)
        '
        'RightRebar1
        '
        Me.RightRebar1.CommandManager = Me.uiCommandManagerStandard
        Me.RightRebar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.RightRebar1.Location = New System.Drawing.Point(0, 0)
        Me.RightRebar1.Name = "RightRebar1"
        Me.RightRebar1.Size = New System.Drawing.Size(0, 0)
        '
        'TopRebar1
        '
        Me.TopRebar1.CommandBars.AddRange(New Janus.Windows.UI.CommandBars.UICommandBar() {Me.UiCommandBarMenu, Me.UiCommandBarBottoni})
        Me.TopRebar1.CommandManager = Me.uiCommandManagerStandard
        Me.TopRebar1.Controls.Add(Me.UiCommandBarMenu)
        Me.TopRebar1.Controls.Add(Me.UiCommandBarBottoni)
        Me.TopRebar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopRebar1.Location = New System.Drawing.Point(0, 0)
        Me.TopRebar1.Name = "TopRebar1"
        Me.TopRebar1.Size = New System.Drawing.Size(535, 50)
        Me.TopRebar1.VisualStyle = Janus.Windows.UI.VisualStyle.Office2007
        '
        'rptcListaTabella
        '
        Me.rptcListaTabella.AllowEdit = Janus.Windows.GridEX.InheritableBoolean.[False]
        Me.rptcListaTabella.AlternatingColors = True
        Me.rptcListaTabella.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rptcListaTabella.BoundMode = Janus.Windows.GridEX.BoundMode.Bound
        Me.rptcListaTabella.ColumnAutoResize = True
        rptcListaTabella_DesignTimeLayout.LayoutString = resources.GetString("rptcListaTabella_DesignTimeLayout.LayoutString")
        Me.rptcListaTabella.DesignTimeLayout = rptcListaTabella_DesignTimeLayout
        Me.rptcListaTabella.FilterRowButtonStyle = Janus.Windows.GridEX.FilterRowButtonStyle.ConditionOperatorDropDown
        Me.rptcListaTabella.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.rptcListaTabella.GroupByBoxVisible = False
        Me.rptcListaTabella.Location = New System.Drawing.Point(0, 156)
        Me.rptcListaTabella.Name = "rptcListaTabella"
        Me.rptcListaTabella.RecordNavigator = True
        Me.rptcListaTabella.SettingsKey = "rptcListaTabella"
        Me.rptcListaTabella.Size = New System.Drawing.Size(535, 335)
        Me.rptcListaTabella.TabIndex = 1
        Me.rptcListaTabella.UseCompatibleTextRendering = True
        Me.rptcListaTabella.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007
        '
        'UiGroupBox1
        '
        Me.UiGroupBox1.Controls.Add(Me.txtDato2)
        Me.UiGroupBox1.Controls.Add(Me.txtDato1)
        Me.UiGroupBox1.Controls.Add(Me.txtDato0)
        Me.UiGroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.UiGroupBox1.Location = New System.Drawing.Point(0, 50)
        Me.UiGroupBox1.Name = "UiGroupBox1"
        Me.UiGroupBox1.Size = New System.Drawing.Size(535, 96)
        Me.UiGroupBox1.TabIndex = 2
        Me.UiGroupBox1.VisualStyle = Janus.Windows.UI.Dock.PanelVisualStyle.Office2007
        '
        'txtDato2
        '
        Me.txtDato2.Location = New System.Drawing.Point(85, 12)
        Me.txtDato2.MaxLength = 1
        Me.txtDato2.Name = "txtDato2"
        Me.txtDato2.Size = New System.Drawing.Size(162, 20)
        Me.txtDato2.TabIndex = 2
        Me.txtDato2.Visible = False
        '
        'txtDato1
        '
        Me.txtDato1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDato1.Location = New System.Drawing.Point(13, 38)
        Me.txtDato1.MaxLength = 255
        Me.txtDato1.Multiline = True
        Me.txtDato1.Name = "txtDato1"
        Me.txtDato1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDato1.Size = New System.Drawing.Size(457, 39)
        Me.txtDato1.TabIndex = 1
        '
        'txtDato0
        '
        Me.txtDato0.Location = New System.Drawing.Point(13, 12)
        Me.txtDato0.MaxLength = 8
        Me.txtDato0.Name = "txtDato0"
        Me.txtDato0.Size = New System.Drawing.Size(70, 20)
        Me.txtDato0.TabIndex = 0
        '
        'printDocument
        '
        Me.printDocument.GridEX = Me.rptcListaTabella
        Me.printDocument.PrintCellBackground = False
        '
        'frmTabelle
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(535, 491)
        Me.Controls.Add(Me.UiGroupBox1)
        Me.Controls.Add(Me.rptcListaTabella)
        Me.Controls.Add(Me.TopRebar1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmTabelle"
        Me.Text = "Tabella"
        CType(Me.uiCommandManagerStandard, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BottomRebar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UiCommandBarMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UiCommandBarBottoni, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LeftRebar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RightRebar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TopRebar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TopRebar1.ResumeLayout(False)
        CType(Me.rptcListaTabella, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UiGroupBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UiGroupBox1.ResumeLayout(False)
        Me.UiGroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents uiCommandManagerStandard As Janus.Windows.UI.CommandBars.UICommandManager
    Friend WithEvents smallImageListStandard As System.Windows.Forms.ImageList
    Friend WithEvents UiCommandBarMenu As Janus.Windows.UI.CommandBars.UICommandBar
    Friend WithEvents UiCommandBarMenuFile As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents UiCommandBarBottoni As Janus.Windows.UI.CommandBars.UICommandBar
    Friend WithEvents MF As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents UiCommandBarMenuFileSalva As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents UiCommandBarMenuFileAnnulla As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents UiCommandBarMenuFileElimina As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents UiCommandBarMenuFileStampa As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents UiCommandBarMenuFileUscita As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents cmdSalva As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents cmdAnnulla As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents cmdElimina As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents cmdStampa As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents cmdUscita As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents UiCommandBarBottoniSalva As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents UiCommandBarBottoniAnnulla As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents UiCommandBarBottoniElimina As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents UiCommandBarBottoniStampa As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents UiCommandBarBottoniUscita As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents BottomRebar1 As Janus.Windows.UI.CommandBars.UIRebar
    Friend WithEvents TopRebar1 As Janus.Windows.UI.CommandBars.UIRebar
    Friend WithEvents LeftRebar1 As Janus.Windows.UI.CommandBars.UIRebar
    Friend WithEvents RightRebar1 As Janus.Windows.UI.CommandBars.UIRebar
    Friend WithEvents rptcListaTabella As Janus.Windows.GridEX.GridEX
    Friend WithEvents UiGroupBox1 As Janus.Windows.EditControls.UIGroupBox
    Friend WithEvents txtDato0 As System.Windows.Forms.TextBox
    Friend WithEvents txtDato1 As System.Windows.Forms.TextBox
    Protected WithEvents printDocument As Janus.Windows.GridEX.GridEXPrintDocument
    Friend WithEvents txtDato2 As System.Windows.Forms.TextBox

End Class
