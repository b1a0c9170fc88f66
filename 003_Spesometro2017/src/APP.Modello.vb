' Holds the form's state as three Boolean flags and eleven adapter-and-dataset pairs, one pair per
' two-letter code, all created empty when the form is constructed.
Imports ADODB

Partial Public Class frmModello
    Inherits System.Windows.Forms.Form

#Region "Commands"

#Region "VARIABILI STANDARD"

    Private ControllaUscita As Boolean = True
    Private InviaFile As Boolean = False
    Private ControlloFormaleScrittoLog As Boolean = False


    ''' <summary>
    ''' Each adapter goes with the DataSet declared just after it; field initializers run before the
    ''' constructor body, so every pair exists before InitializeComponent.
    ''' </summary>
    Dim daBL As New OleDbDataAdapter
    Dim dsBL As New DataSet

    Dim daDF As New OleDbDataAdapter
    Dim dsDF As New DataSet

    Dim daFA As New OleDbDataAdapter
    Dim dsFA As New DataSet

    Dim daFE As New OleDbDataAdapter
    Dim dsFE As New DataSet

    Dim daFN As New OleDbDataAdapter
    Dim dsFN As New DataSet

    Dim daFR As New OleDbDataAdapter
    Dim dsFR As New DataSet


    Dim daNE As New OleDbDataAdapter
    Dim dsNE As New DataSet

    Dim daNR As New OleDbDataAdapter
    Dim dsNR As New DataSet

    Dim daSA As New OleDbDataAdapter
    Dim dsSA As New DataSet

    Dim daSE As New OleDbDataAdapter
    Dim dsSE As New DataSet

    Dim daTU As New OleDbDataAdapter
    Dim dsTU As New DataSet

#End Region


#End Region ' Commands

    ''' <summary>
    ''' InitializeComponent creates the designer-defined controls, so no control can be used before
    ''' this call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
