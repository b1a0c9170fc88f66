<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSA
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
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim UIComboBoxItem2 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem
        Dim UIComboBoxItem3 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem
        Dim UIComboBoxItem4 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem
        Dim UIComboBoxItem5 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem
        Dim UIComboBoxItem6 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem
        Dim UIComboBoxItem1 As Janus.Windows.EditControls.UIComboBoxItem = New Janus.Windows.EditControls.UIComboBoxItem
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSA))
        Me.cmdCancel = New Janus.Windows.EditControls.UIButton
        Me.cmdOK = New Janus.Windows.EditControls.UIButton
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtIMPORTO = New Janus.Windows.GridEX.EditControls.NumericEditBox
        Me.txtN_OPERAZIONI = New Janus.Windows.GridEX.EditControls.NumericEditBox
        Me.txtCF = New Janus.Windows.GridEX.EditControls.EditBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmbNOLEGGIO = New Janus.Windows.EditControls.UIComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(109, 51)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(91, 21)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "&Annulla"
        Me.cmdCancel.VisualStyle = Janus.Windows.UI.VisualStyle.Office2003
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(12, 51)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(91, 21)
        Me.cmdOK.TabIndex = 8
        Me.cmdOK.Text = "&Ok"
        Me.cmdOK.VisualStyle = Janus.Windows.UI.VisualStyle.Office2003
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.White
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(257, 9)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(126, 12)
        Me.Label11.TabIndex = 4
        Me.Label11.Text = "3 - Importo compl."
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.White
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(177, 9)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(62, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "2 - N. Oper."
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtIMPORTO
        '
        Me.txtIMPORTO.DecimalDigits = 0
        Me.txtIMPORTO.Location = New System.Drawing.Point(260, 24)
        Me.txtIMPORTO.Name = "txtIMPORTO"
        Me.txtIMPORTO.Size = New System.Drawing.Size(104, 20)
        Me.txtIMPORTO.TabIndex = 5
        Me.txtIMPORTO.Text = "0"
        Me.txtIMPORTO.Value = 0
        Me.txtIMPORTO.ValueType = Janus.Windows.GridEX.NumericEditValueType.UInteger
        Me.txtIMPORTO.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007
        '
        'txtN_OPERAZIONI
        '
        Me.txtN_OPERAZIONI.DecimalDigits = 0
        Me.txtN_OPERAZIONI.Location = New System.Drawing.Point(180, 25)
        Me.txtN_OPERAZIONI.Name = "txtN_OPERAZIONI"
        Me.txtN_OPERAZIONI.Size = New System.Drawing.Size(74, 20)
        Me.txtN_OPERAZIONI.TabIndex = 3
        Me.txtN_OPERAZIONI.Text = "0"
        Me.txtN_OPERAZIONI.Value = CType(0, Short)
        Me.txtN_OPERAZIONI.ValueType = Janus.Windows.GridEX.NumericEditValueType.Short
        Me.txtN_OPERAZIONI.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007
        '
        'txtCF
        '
        Me.txtCF.Location = New System.Drawing.Point(15, 25)
        Me.txtCF.MaxLength = 16
        Me.txtCF.Name = "txtCF"
        Me.txtCF.Size = New System.Drawing.Size(159, 20)
        Me.txtCF.TabIndex = 1
        Me.txtCF.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2007
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(139, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "1 - Codice fiscale del cliente"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbNOLEGGIO
        '
        Me.cmbNOLEGGIO.ComboStyle = Janus.Windows.EditControls.ComboStyle.DropDownList
        UIComboBoxItem2.FormatStyle.Alpha = 0
        UIComboBoxItem2.IsSeparator = False
        UIComboBoxItem2.Text = ""
        UIComboBoxItem3.FormatStyle.Alpha = 0
        UIComboBoxItem3.IsSeparator = False
        UIComboBoxItem3.Text = "A=AUTO"
        UIComboBoxItem3.Value = "A"
        UIComboBoxItem4.FormatStyle.Alpha = 0
        UIComboBoxItem4.IsSeparator = False
        UIComboBoxItem4.Text = "B=CARAVAN"
        UIComboBoxItem4.Value = "B"
        UIComboBoxItem5.FormatStyle.Alpha = 0
        UIComboBoxItem5.IsSeparator = False
        UIComboBoxItem5.Text = "C=ALTRI"
        UIComboBoxItem5.Value = "C"
        UIComboBoxItem6.FormatStyle.Alpha = 0
        UIComboBoxItem6.IsSeparator = False
        UIComboBoxItem6.Text = "D=UNITA' DIPORTO"
        UIComboBoxItem6.Value = "D"
        UIComboBoxItem1.FormatStyle.Alpha = 0
        UIComboBoxItem1.IsSeparator = False
        UIComboBoxItem1.Text = "E=AEROBOBILI"
        UIComboBoxItem1.Value = "E"
        Me.cmbNOLEGGIO.Items.AddRange(New Janus.Windows.EditControls.UIComboBoxItem() {UIComboBoxItem2, UIComboBoxItem3, UIComboBoxItem4, UIComboBoxItem5, UIComboBoxItem6, UIComboBoxItem1})
        Me.cmbNOLEGGIO.Location = New System.Drawing.Point(370, 24)
        Me.cmbNOLEGGIO.Name = "cmbNOLEGGIO"
        Me.cmbNOLEGGIO.Size = New System.Drawing.Size(117, 20)
        Me.cmbNOLEGGIO.TabIndex = 7
        Me.cmbNOLEGGIO.VisualStyle = Janus.Windows.UI.VisualStyle.Office2003
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(367, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "4 - Noleggio Leasing"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmSA
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(515, 98)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmbNOLEGGIO)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtIMPORTO)
        Me.Controls.Add(Me.txtN_OPERAZIONI)
        Me.Controls.Add(Me.txtCF)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSA"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "SA - Operazioni senza fattura esposte in forma aggregata"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdCancel As Janus.Windows.EditControls.UIButton
    Friend WithEvents cmdOK As Janus.Windows.EditControls.UIButton
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtIMPORTO As Janus.Windows.GridEX.EditControls.NumericEditBox
    Friend WithEvents txtN_OPERAZIONI As Janus.Windows.GridEX.EditControls.NumericEditBox
    Friend WithEvents txtCF As Janus.Windows.GridEX.EditControls.EditBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbNOLEGGIO As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
