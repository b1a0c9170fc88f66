' Companies: the list at start, master data, activity code lookup, open, delete, import.
Public Class Aziende

    Private Shared Sub NuovaAzienda(ByVal CF As String, ByVal RS As String)
        CodAnaAzienda = ""
        SalvaAB_AZIENDE(CF, CF, "62.01.00", "", "", "", False, "", "", "", "", "", "", RS, "", "", "", "", "", "", "", "", "", "", "", "", "", "", False, "", False, False)
    End Sub

    <Fact>
    Public Sub ElencoAllAvvio()
        NuovaBase()
        NuovaAzienda("01234567897", "Alfa srl")
        NuovaAzienda("00000010215", "Beta spa")
        Dim f As New frmInputAzienda
        f.Show()
        Attendi()
        Dim CF = f.rptcLista.GetDataRows().Select(Function(r) CStr(r.Cells(0).Value)).ToList()
        Assert.Equal({"00000010215", "01234567897"}, CF)
        Assert.Equal(CStr(Valore("SELECT descrizione FROM _COSTANTI WHERE CODICE='AGGIORNAMENTO'")), CStr(CDate(FormatDateTime(Now, DateFormat.ShortDate))))
        f.Close()
    End Sub
End Class
