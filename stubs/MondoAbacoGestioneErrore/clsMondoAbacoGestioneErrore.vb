' Stand-in for MondoAbacoGestioneErrore (the maker's client that sent each error report to its
' server): the report is appended to MondoAbacoGestioneErrore.log in the user's temp folder
' (Path.GetTempPath) and answered "Y" as a report that went through; "N" if it cannot be written.
Public Class clsMondoAbacoGestioneErrore
    Public Function GestioneErroreRest_Y_N(ByVal Report As String) As String
        Try
            IO.File.AppendAllText(IO.Path.Combine(IO.Path.GetTempPath(), "MondoAbacoGestioneErrore.log"), Now.ToString("s") & vbCrLf & Report & vbCrLf & vbCrLf)
            Return "Y"
        Catch
            Return "N"
        End Try
    End Function
End Class
