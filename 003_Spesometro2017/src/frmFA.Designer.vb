<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFA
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

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFA))
        Dim UiComboBoxItem4 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem()
        Dim UiComboBoxItem5 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem()
        Dim UiComboBoxItem6 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem()
        Dim UiComboBoxItem7 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem()
        Dim UiComboBoxItem8 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem()
        Dim UiComboBoxItem9 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem()
        Me.cmdCancel = New Janus.Windows.EditControls.UIButton()
        Me.cmdOK = New Janus.Windows.EditControls.UIButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtPIVA = New Janus.Windows.GridEX.EditControls.EditBox()
        Me.txtCF = New Janus.Windows.GridEX.EditControls.EditBox()
        Me.txtN_ATTIVE = New Janus.Windows.GridEX.EditControls.NumericEditBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtN_PASSIVE = New Janus.Windows.GridEX.EditControls.NumericEditBox()
        Me.UiGroupBox1 = New Janus.Windows.EditControls.UIGroupBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtATTIVE_IMPOSTA_NC = New Janus.Windows.GridEX.EditControls.NumericEditBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtATTIVE_NC = New Janus.Windows.GridEX.EditControls.NumericEditBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtATTIVE_IVA_NO_ESPOSTA = New Janus.Windows.GridEX.EditControls.NumericEditBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtATTIVE_IMPOSTA = New Janus.Windows.GridEX.EditControls.NumericEditBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtATTIVE_IMPONIBILE = New Janus.Windows.GridEX.EditControls.NumericEditBox()
        Me.UiGroupBox2 = New Janus.Windows.EditControls.UIGroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtPASSIVE_IMPOSTA_NC = New Janus.Windows.GridEX.EditControls.NumericEditBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtPASSIVE_NC = New Janus.Windows.GridEX.EditControls.NumericEditBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtPASSIVE_IVA_NO_ESPOSTA = New Janus.Windows.GridEX.EditControls.NumericEditBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtPASSIVE_IMPOSTA = New Janus.Windows.GridEX.EditControls.NumericEditBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtPASSIVE_IMPONIBILE = New Janus.Windows.GridEX.EditControls.NumericEditBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.chkDOC_RIEPILOGATIVO = New Janus.Windows.EditControls.UICheckBox()
        Me.cmbNOLEGGIO = New Janus.Windows.EditControls.UIComboBox()
        CType(Me.UiGroupBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UiGroupBox1.SuspendLayout()
        CType(Me.UiGroupBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UiGroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.VisualStyle = Janus.Windows.UI.VisualStyle.VS2012
        '
        'cmdOK
        '
        resources.ApplyResources(Me.cmdOK, "cmdOK")
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.VisualStyle = Janus.Windows.UI.VisualStyle.VS2012
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.Name = "Label2"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.Name = "Label1"
        '
        'txtPIVA
        '
        resources.ApplyResources(Me.txtPIVA, "txtPIVA")
        Me.txtPIVA.MaxLength = 11
        Me.txtPIVA.Name = "txtPIVA"
        Me.txtPIVA.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007
        '
        'txtCF
        '
        resources.ApplyResources(Me.txtCF, "txtCF")
        Me.txtCF.MaxLength = 16
        Me.txtCF.Name = "txtCF"
        Me.txtCF.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007
        '
        'txtN_ATTIVE
        '
        Me.txtN_ATTIVE.DecimalDigits = 0
        resources.ApplyResources(Me.txtN_ATTIVE, "txtN_ATTIVE")
        Me.txtN_ATTIVE.Name = "txtN_ATTIVE"
        Me.txtN_ATTIVE.Value = CType(0, Short)
        Me.txtN_ATTIVE.ValueType = Janus.Windows.GridEX.NumericEditValueType.Int16
        Me.txtN_ATTIVE.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.BackColor = System.Drawing.Color.White
        Me.Label6.Name = "Label6"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.BackColor = System.Drawing.Color.White
        Me.Label7.Name = "Label7"
        '
        'txtN_PASSIVE
        '
        Me.txtN_PASSIVE.DecimalDigits = 0
        resources.ApplyResources(Me.txtN_PASSIVE, "txtN_PASSIVE")
        Me.txtN_PASSIVE.Name = "txtN_PASSIVE"
        Me.txtN_PASSIVE.Value = CType(0, Short)
        Me.txtN_PASSIVE.ValueType = Janus.Windows.GridEX.NumericEditValueType.Int16
        Me.txtN_PASSIVE.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007
        '
        'UiGroupBox1
        '
        Me.UiGroupBox1.Controls.Add(Me.Label11)
        Me.UiGroupBox1.Controls.Add(Me.txtATTIVE_IMPOSTA_NC)
        Me.UiGroupBox1.Controls.Add(Me.Label10)
        Me.UiGroupBox1.Controls.Add(Me.txtATTIVE_NC)
        Me.UiGroupBox1.Controls.Add(Me.Label9)
        Me.UiGroupBox1.Controls.Add(Me.txtATTIVE_IVA_NO_ESPOSTA)
        Me.UiGroupBox1.Controls.Add(Me.Label5)
        Me.UiGroupBox1.Controls.Add(Me.txtATTIVE_IMPOSTA)
        Me.UiGroupBox1.Controls.Add(Me.Label8)
        Me.UiGroupBox1.Controls.Add(Me.txtATTIVE_IMPONIBILE)
        resources.ApplyResources(Me.UiGroupBox1, "UiGroupBox1")
        Me.UiGroupBox1.Name = "UiGroupBox1"
        Me.UiGroupBox1.TextAlignment = Janus.Windows.EditControls.TextAlignment.Center
        Me.UiGroupBox1.VisualStyle = Janus.Windows.UI.Dock.PanelVisualStyle.OutlookMailBar
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'txtATTIVE_IMPOSTA_NC
        '
        Me.txtATTIVE_IMPOSTA_NC.DecimalDigits = 0
        resources.ApplyResources(Me.txtATTIVE_IMPOSTA_NC, "txtATTIVE_IMPOSTA_NC")
        Me.txtATTIVE_IMPOSTA_NC.Name = "txtATTIVE_IMPOSTA_NC"
        Me.txtATTIVE_IMPOSTA_NC.Value = 0
        Me.txtATTIVE_IMPOSTA_NC.ValueType = Janus.Windows.GridEX.NumericEditValueType.Int32
        Me.txtATTIVE_IMPOSTA_NC.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'txtATTIVE_NC
        '
        Me.txtATTIVE_NC.DecimalDigits = 0
        resources.ApplyResources(Me.txtATTIVE_NC, "txtATTIVE_NC")
        Me.txtATTIVE_NC.Name = "txtATTIVE_NC"
        Me.txtATTIVE_NC.Value = 0
        Me.txtATTIVE_NC.ValueType = Janus.Windows.GridEX.NumericEditValueType.Int32
        Me.txtATTIVE_NC.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'txtATTIVE_IVA_NO_ESPOSTA
        '
        Me.txtATTIVE_IVA_NO_ESPOSTA.DecimalDigits = 0
        resources.ApplyResources(Me.txtATTIVE_IVA_NO_ESPOSTA, "txtATTIVE_IVA_NO_ESPOSTA")
        Me.txtATTIVE_IVA_NO_ESPOSTA.Name = "txtATTIVE_IVA_NO_ESPOSTA"
        Me.txtATTIVE_IVA_NO_ESPOSTA.Value = 0
        Me.txtATTIVE_IVA_NO_ESPOSTA.ValueType = Janus.Windows.GridEX.NumericEditValueType.Int32
        Me.txtATTIVE_IVA_NO_ESPOSTA.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'txtATTIVE_IMPOSTA
        '
        Me.txtATTIVE_IMPOSTA.DecimalDigits = 0
        resources.ApplyResources(Me.txtATTIVE_IMPOSTA, "txtATTIVE_IMPOSTA")
        Me.txtATTIVE_IMPOSTA.Name = "txtATTIVE_IMPOSTA"
        Me.txtATTIVE_IMPOSTA.Value = 0
        Me.txtATTIVE_IMPOSTA.ValueType = Janus.Windows.GridEX.NumericEditValueType.Int32
        Me.txtATTIVE_IMPOSTA.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'txtATTIVE_IMPONIBILE
        '
        Me.txtATTIVE_IMPONIBILE.DecimalDigits = 0
        resources.ApplyResources(Me.txtATTIVE_IMPONIBILE, "txtATTIVE_IMPONIBILE")
        Me.txtATTIVE_IMPONIBILE.Name = "txtATTIVE_IMPONIBILE"
        Me.txtATTIVE_IMPONIBILE.Value = 0
        Me.txtATTIVE_IMPONIBILE.ValueType = Janus.Windows.GridEX.NumericEditValueType.Int32
        Me.txtATTIVE_IMPONIBILE.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007
        '
        'UiGroupBox2
        '
        Me.UiGroupBox2.Controls.Add(Me.Label3)
        Me.UiGroupBox2.Controls.Add(Me.txtPASSIVE_IMPOSTA_NC)
        Me.UiGroupBox2.Controls.Add(Me.Label4)
        Me.UiGroupBox2.Controls.Add(Me.txtPASSIVE_NC)
        Me.UiGroupBox2.Controls.Add(Me.Label12)
        Me.UiGroupBox2.Controls.Add(Me.txtPASSIVE_IVA_NO_ESPOSTA)
        Me.UiGroupBox2.Controls.Add(Me.Label13)
        Me.UiGroupBox2.Controls.Add(Me.txtPASSIVE_IMPOSTA)
        Me.UiGroupBox2.Controls.Add(Me.Label14)
        Me.UiGroupBox2.Controls.Add(Me.txtPASSIVE_IMPONIBILE)
        resources.ApplyResources(Me.UiGroupBox2, "UiGroupBox2")
        Me.UiGroupBox2.Name = "UiGroupBox2"
        Me.UiGroupBox2.TextAlignment = Janus.Windows.EditControls.TextAlignment.Center
        Me.UiGroupBox2.VisualStyle = Janus.Windows.UI.Dock.PanelVisualStyle.OutlookMailBar
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'txtPASSIVE_IMPOSTA_NC
        '
        Me.txtPASSIVE_IMPOSTA_NC.DecimalDigits = 0
        resources.ApplyResources(Me.txtPASSIVE_IMPOSTA_NC, "txtPASSIVE_IMPOSTA_NC")
        Me.txtPASSIVE_IMPOSTA_NC.Name = "txtPASSIVE_IMPOSTA_NC"
        Me.txtPASSIVE_IMPOSTA_NC.Value = 0
        Me.txtPASSIVE_IMPOSTA_NC.ValueType = Janus.Windows.GridEX.NumericEditValueType.Int32
        Me.txtPASSIVE_IMPOSTA_NC.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'txtPASSIVE_NC
        '
        Me.txtPASSIVE_NC.DecimalDigits = 0
        resources.ApplyResources(Me.txtPASSIVE_NC, "txtPASSIVE_NC")
        Me.txtPASSIVE_NC.Name = "txtPASSIVE_NC"
        Me.txtPASSIVE_NC.Value = 0
        Me.txtPASSIVE_NC.ValueType = Janus.Windows.GridEX.NumericEditValueType.Int32
        Me.txtPASSIVE_NC.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'txtPASSIVE_IVA_NO_ESPOSTA
        '
        Me.txtPASSIVE_IVA_NO_ESPOSTA.DecimalDigits = 0
        resources.ApplyResources(Me.txtPASSIVE_IVA_NO_ESPOSTA, "txtPASSIVE_IVA_NO_ESPOSTA")
        Me.txtPASSIVE_IVA_NO_ESPOSTA.Name = "txtPASSIVE_IVA_NO_ESPOSTA"
        Me.txtPASSIVE_IVA_NO_ESPOSTA.Value = 0
        Me.txtPASSIVE_IVA_NO_ESPOSTA.ValueType = Janus.Windows.GridEX.NumericEditValueType.Int32
        Me.txtPASSIVE_IVA_NO_ESPOSTA.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'txtPASSIVE_IMPOSTA
        '
        Me.txtPASSIVE_IMPOSTA.DecimalDigits = 0
        resources.ApplyResources(Me.txtPASSIVE_IMPOSTA, "txtPASSIVE_IMPOSTA")
        Me.txtPASSIVE_IMPOSTA.Name = "txtPASSIVE_IMPOSTA"
        Me.txtPASSIVE_IMPOSTA.Value = 0
        Me.txtPASSIVE_IMPOSTA.ValueType = Janus.Windows.GridEX.NumericEditValueType.Int32
        Me.txtPASSIVE_IMPOSTA.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        '
        'txtPASSIVE_IMPONIBILE
        '
        Me.txtPASSIVE_IMPONIBILE.DecimalDigits = 0
        resources.ApplyResources(Me.txtPASSIVE_IMPONIBILE, "txtPASSIVE_IMPONIBILE")
        Me.txtPASSIVE_IMPONIBILE.Name = "txtPASSIVE_IMPONIBILE"
        Me.txtPASSIVE_IMPONIBILE.Value = 0
        Me.txtPASSIVE_IMPONIBILE.ValueType = Janus.Windows.GridEX.NumericEditValueType.Int32
        Me.txtPASSIVE_IMPONIBILE.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.BackColor = System.Drawing.Color.White
        Me.Label15.Name = "Label15"
        '
        'chkDOC_RIEPILOGATIVO
        '
        resources.ApplyResources(Me.chkDOC_RIEPILOGATIVO, "chkDOC_RIEPILOGATIVO")
        Me.chkDOC_RIEPILOGATIVO.Name = "chkDOC_RIEPILOGATIVO"
        Me.chkDOC_RIEPILOGATIVO.VisualStyle = Janus.Windows.UI.VisualStyle.VS2012
        '
        'cmbNOLEGGIO
        '
        Me.cmbNOLEGGIO.ComboStyle = Janus.Windows.EditControls.ComboStyle.DropDownList
        UiComboBoxItem4.FormatStyle.Alpha = 0
        UiComboBoxItem4.IsSeparator = False
        resources.ApplyResources(UiComboBoxItem4, "UiComboBoxItem1")
        UiComboBoxItem5.FormatStyle.Alpha = 0
        UiComboBoxItem5.IsSeparator = False
        resources.ApplyResources(UiComboBoxItem5, "UiComboBoxItem2")
        UiComboBoxItem6.FormatStyle.Alpha = 0
        UiComboBoxItem6.IsSeparator = False
        resources.ApplyResources(UiComboBoxItem6, "UiComboBoxItem3")
        UiComboBoxItem7.FormatStyle.Alpha = 0
        UiComboBoxItem7.IsSeparator = False
        resources.ApplyResources(UiComboBoxItem7, "UiComboBoxItem4")
        UiComboBoxItem8.FormatStyle.Alpha = 0
        UiComboBoxItem8.IsSeparator = False
        resources.ApplyResources(UiComboBoxItem8, "UiComboBoxItem5")
        UiComboBoxItem9.FormatStyle.Alpha = 0
        UiComboBoxItem9.IsSeparator = False
        resources.ApplyResources(UiComboBoxItem9, "UiComboBoxItem6")
        Me.cmbNOLEGGIO.Items.AddRange(New Janus.Windows.EditControls.UIComboBoxItem() {UiComboBoxItem4, UiComboBoxItem5, UiComboBoxItem6, UiComboBoxItem7, UiComboBoxItem8, UiComboBoxItem9})
        resources.ApplyResources(Me.cmbNOLEGGIO, "cmbNOLEGGIO")
        Me.cmbNOLEGGIO.Name = "cmbNOLEGGIO"
        Me.cmbNOLEGGIO.VisualStyle = Janus.Windows.UI.VisualStyle.VS2012
        '
        'frmFA
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.cmdCancel
        resources.ApplyResources(Me, "$this")
        Me.ControlBox = False
        Me.Controls.Add(Me.cmbNOLEGGIO)
        Me.Controls.Add(Me.chkDOC_RIEPILOGATIVO)
        Me.Controls.Add(Me.UiGroupBox2)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.UiGroupBox1)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtN_PASSIVE)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtN_ATTIVE)
        Me.Controls.Add(Me.txtCF)
        Me.Controls.Add(Me.txtPIVA)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmFA"
        CType(Me.UiGroupBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UiGroupBox1.ResumeLayout(False)
        Me.UiGroupBox1.PerformLayout()
        CType(Me.UiGroupBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UiGroupBox2.ResumeLayout(False)
        Me.UiGroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdCancel As Janus.Windows.EditControls.UIButton
    Friend WithEvents cmdOK As Janus.Windows.EditControls.UIButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtPIVA As Janus.Windows.GridEX.EditControls.EditBox
    Friend WithEvents txtCF As Janus.Windows.GridEX.EditControls.EditBox
    Friend WithEvents txtN_ATTIVE As Janus.Windows.GridEX.EditControls.NumericEditBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtN_PASSIVE As Janus.Windows.GridEX.EditControls.NumericEditBox
    Friend WithEvents UiGroupBox1 As Janus.Windows.EditControls.UIGroupBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtATTIVE_IMPOSTA_NC As Janus.Windows.GridEX.EditControls.NumericEditBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtATTIVE_NC As Janus.Windows.GridEX.EditControls.NumericEditBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtATTIVE_IVA_NO_ESPOSTA As Janus.Windows.GridEX.EditControls.NumericEditBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtATTIVE_IMPOSTA As Janus.Windows.GridEX.EditControls.NumericEditBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtATTIVE_IMPONIBILE As Janus.Windows.GridEX.EditControls.NumericEditBox
    Friend WithEvents UiGroupBox2 As Janus.Windows.EditControls.UIGroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtPASSIVE_IMPOSTA_NC As Janus.Windows.GridEX.EditControls.NumericEditBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtPASSIVE_NC As Janus.Windows.GridEX.EditControls.NumericEditBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtPASSIVE_IVA_NO_ESPOSTA As Janus.Windows.GridEX.EditControls.NumericEditBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtPASSIVE_IMPOSTA As Janus.Windows.GridEX.EditControls.NumericEditBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtPASSIVE_IMPONIBILE As Janus.Windows.GridEX.EditControls.NumericEditBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents chkDOC_RIEPILOGATIVO As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents cmbNOLEGGIO As Janus.Windows.EditControls.UIComboBox
End Class
