''' <summary>
''' Preview window for a Janus GridEX print document. Show puts the document into a
''' PrintPreviewControl that fills the form and opens the form non-modally over its owner. The
''' Stampa toolbar button opens a PrintDialog on the same document and prints only when the user
''' confirms with OK.
''' </summary>
Public Class frmPrintPreview
    Inherits Form

    Private ReadOnly ppc As New PrintPreviewControl With {.Dock = DockStyle.Fill, .UseAntiAlias = True}

    Public Sub New()
        Dim ts As New ToolStrip, cmd As New ToolStripButton("Stampa")
        AddHandler cmd.Click, Sub()
                                  Using d As New PrintDialog With {.Document = ppc.Document}
                                      If d.ShowDialog(Me) = DialogResult.OK Then ppc.Document.Print()
                                  End Using
                              End Sub
        ts.Items.Add(cmd)
        ' The preview goes in before the toolbar, so docking lays the toolbar along the top and
        ' the preview fills the rest.
        Controls.Add(ppc)
        Controls.Add(ts)
        Size = New Size(900, 700)
        StartPosition = FormStartPosition.CenterParent
    End Sub

    Public Overloads Sub Show(doc As Janus.Windows.GridEX.GridEXPrintDocument, owner As IWin32Window, title As String)
        Text = title
        ppc.Document = doc
        MyBase.Show(owner)
    End Sub

End Class
