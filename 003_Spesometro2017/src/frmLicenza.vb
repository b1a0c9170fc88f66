''' <summary>
''' Message dialog whose label text TipoMessaggio picks from two flags; the OK button just closes
''' the form.
''' </summary>
Public Class frmLicenza

    ' Demo: the 15-day demo version; MultiAzienda: a single-company licence.
    Public Sub TipoMessaggio(ByVal Demo As Boolean, ByVal MultiAzienda As Boolean)
        ' Demo wins when both flags are set, and with neither set the label keeps whatever text it
        ' already had.
        If Demo Then
            lblMessaggio.Text = "Versione dimostrativa." & vbCrLf & "Con la versione demo non è possibile generare il file telematico né gestire più di un'azienda."
        ElseIf MultiAzienda Then
            lblMessaggio.Text = "Licenza monoaziendale." & vbCrLf & "La licenza non consente di inserire un'altra azienda: per gestirne più di una occorre la licenza multiaziendale."
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

End Class
