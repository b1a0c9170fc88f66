' Designer-side declarations for the frmModello form: command-bar commands for importing, CSV
' export and deleting a quadro, a grid exporter, two period radio buttons, month and quarter
' pickers, and two string fields.
Imports System.Data.OleDb

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmModello
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods in this class attach handlers through Handles clauses, and
    ''' reassigning a field moves those handlers to the new object.
    ''' </summary>
    Friend WithEvents cmdImportDaAbaco As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents optTIPO_IMPEGNO_1 As Janus.Windows.EditControls.UIRadioButton
    Friend WithEvents Separator2 As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents cmdImportDaAbaco1 As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents cmdExportCSV As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents cmdExportCSV1 As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents cmdEliminaQuadro1 As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents Separator6 As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents cmdEliminaQuadro As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents GridEXExporterQuadro As Janus.Windows.GridEX.Export.GridEXExporter
    Friend WithEvents Separator7 As Janus.Windows.UI.CommandBars.UICommand
    Friend WithEvents optPeriodo2 As Janus.Windows.EditControls.UIRadioButton
    Friend WithEvents optPeriodo1 As Janus.Windows.EditControls.UIRadioButton
    ''' <summary>
    ''' A DomainUpDown steps through a list of string items, so the chosen value is read as text,
    ''' not as a number.
    ''' </summary>
    Friend WithEvents udMese As DomainUpDown
    Friend WithEvents udTrimestre As DomainUpDown

    ''' <summary>
    ''' Dim at class level makes this field Private, and it starts as Nothing until something
    ''' assigns it.
    ''' </summary>
    Dim TipoModello As String
    Dim TipoDati_A_D_BL_SE As String

    'Dichiarazione variabili per DATASET

End Class
