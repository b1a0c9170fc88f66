Imports ADODB

Partial Public Class clsModelloComunicazione2017

    ''' <summary>
    ''' Right-aligns Testo in a field of Larghezza characters, padding on the left with the first
    ''' character of Riempimento (a space when it is empty or left out). Longer text stays whole.
    ''' </summary>
    Private Function FormattaADestra(ByVal Testo As String, ByVal Larghezza As Integer, Optional ByVal Riempimento As String = " ") As String
        If Len(Riempimento) = 0 Then Riempimento = " "
        Return (Testo & "").PadLeft(Larghezza, Riempimento(0))
    End Function

    ''' <summary>
    ''' Prints the filing with AB_FRONTESPIZIO ID: cover page, one page set per section that has
    ''' rows (FA SA BL FE FR NE NR DF FN SE TU, in the order of the templates), the totals page, then
    ''' merges them after template 1 on the desktop. Needs InizializzaStampa first; closes the
    ''' progress window and the connection at the end.
    ''' </summary>
    Public Sub CreaStampa(ByVal ID As String)
        Try
            If Len(ID) = 0 OrElse ID = "0" OrElse Not ControlloEsistezaModelli() Then Exit Sub
            Dim rs As Recordset = Leggi("SELECT AB_AZIENDE.*, AB_FRONTESPIZIO.* FROM AB_AZIENDE INNER JOIN AB_FRONTESPIZIO ON AB_AZIENDE.CodiceAna = AB_FRONTESPIZIO.CodiceAna WHERE AB_FRONTESPIZIO.ID=?", CLng(ID))
            If rs.EOF Then
                MsgBox("Anagrafica non trovata", MsgBoxStyle.Information, "Controllo:")
                Exit Sub
            End If
            Dim CF As String = V(rs, "CF")
            Dim D(60) As String
            Dim s As String
            For Each s In Split("1:ANNO 2:MESE 23:CODATTIVITA 24:EMAIL 25:TELEFONO 26:FAX 27:COGNOME 28:NOME 34:COMUNENASCITA 35:PROVINCIANASCITA 36:RS 38:DDCodiceCarica 45:DDCOGNOME 46:DDNOME 52:DDCOMUNENASCITA 53:DDPROVINCIANASCITA 54:DDRS 56:TIPO_IMPEGNO 57:INTERMEDIARIONCAF")
                D(Val(s)) = V(rs, Split(s, ":")(1))
            Next
            For Each s In Split("31:DATANASCITA 39:DDDataInizio 42:DDDataFine 49:DDDATANASCITA 58:DATAIMPEGNO")
                Dt(D, Val(s), V(rs, Split(s, ":")(1)))
            Next
            Dim k As Integer = 10
            For Each s In Split("FA SA BL FE FR NE NR DF FN TU SE")
                D(k) = If(V(rs, s) = "True", "X", "")
                k += 1
            Next
            s = V(rs, "TIPOINVIO")
            If s = "0" Then D(3) = "X"
            If s = "1" Or s = "2" Then
                D(3 + Val(s)) = "X"
                D(6) = V(rs, "PROTOCOLLO_SOST_ANN")
                D(7) = V(rs, "PROTOCOLLO")
            End If
            D(If(V(rs, "TIPO_DATI") = "A" Or V(rs, "TIPO_DATI") = "BL", 8, 9)) = "X"
            For Each s In Split("29:SESSO 47:DDSesso")
                Select Case V(rs, Split(s, ":")(1))
                    Case "M" : D(Val(s)) = "X"
                    Case "F" : D(Val(s) + 1) = "X"
                End Select
            Next
            ScriviFoglio1(D, Spezza(CF), Spezza(V(rs, "PARTITAIVA")), Spezza(V(rs, "DDCodiceFiscale")), Spezza(V(rs, "INTERMEDIARIOCF")))

            Dim TA(16) As String
            k = 2
            For Each s In Split("FA001 SA002 BL003_1 BL003_2 BL003_3 FE004_1 FE004_2 FR005_1 FR005_2 NE006 NR007 DF008 FN009 SE010 TU011")
                TA(k) = V(rs, s)
                k += 1
            Next
            rs.Close()

            Const Anag As String = "COGNOME NOME @DATA_NASCITA COMUNE_NASCITA PROVINCIA_NASCITA "
            Const Sede As String = "DENOMINAZIONE CITTA_SEDE_LEGALE STATO_ESTERO_SEDE_LEGALE INDIRIZZO_SEDE_LEGALE "
            Quadro("FA", ID, CF, 3, 4, 16, "DOC_RIEPILOGATIVO N_ATTIVE N_PASSIVE NOLEGGIO_LEASING ATTIVE_IMPONIBILE ATTIVE_IMPOSTA ATTIVE_IVA_NO_ESPOSTA ATTIVE_NC ATTIVE_IMPOSTA_NC PASSIVE_IMPONIBILE PASSIVE_IMPOSTA PASSIVE_IVA_NO_ESPOSTA PASSIVE_NC PASSIVE_IMPOSTA_NC", "PIVA", "CF")
            Quadro("SA", ID, CF, 10, 3, 4, "N_OPERAZIONI IMPORTO NOLEGGIO_LEASING", "", "CF")
            Quadro("BL", ID, CF, 1, 2, 27, Anag & "STATO_ESTERO_DOMICILIO " & Sede & "- OP_BL OP_NO_RESIDENTI ACQ_SERVIZI_NO_RESIDENTI A_IMPONIBILE A_IMPOSTA A_IMPORTO_BENI A_IMPORTO_SERVIZI A_NC_IMPONIBILE A_NC_IMPOSTA P_IMPONIBILE P_IMPOSTA P_IMPORTO_NO_IVA P_NC_IMPONIBILE P_NC_IMPOSTA", "CODICE_IVA", "")
            Quadro("FE", ID, CF, 6, 4, 15, "DOC_RIEPILOGATIVO IVA_NON_ESPOSTA NOLEGGIO_LEASING AUTOFATTURA @DATA_DOC @DATA_REG N_DOC IMPORTO IMPOSTA", "PARTITA_IVA", "CODICE_FISCALE")
            Quadro("FR", ID, CF, 6, 3, 13, "DOC_RIEPILOGATIVO @DATA_DOC @DATA_REG IVA_NON_ESPOSTA OP_REV_CHARGE AUTOFATTURA IMPORTO IMPOSTA", "PARTITA_IVA", "")
            Quadro("NE", ID, CF, 10, 4, 11, "@DATA_DOC @DATA_REG N_DOC IMPORTO IMPOSTA", "PARTITA_IVA", "CODICE_FISCALE")
            Quadro("NR", ID, CF, 10, 3, 9, "@DATA_DOC @DATA_REG IMPORTO IMPOSTA", "PARTITA_IVA", "")
            Quadro("DF", ID, CF, 10, 3, 6, "@DATA_OP IMPORTO NOLEGGIO_LEASING", "", "CF")
            Quadro("FN", ID, CF, 3, 2, 22, Anag & "STATO_ESTERO_DOMICILIO " & Sede & "@DATA_DOC @DATA_REG N_DOC NOLEGGIO_LEASING IMPORTO IMPOSTA", "", "")
            Quadro("SE", ID, CF, 3, 2, 22, Anag & "STATO_ESTERO_DOMICILIO " & Sede & "CODICE_IVA @DATA_DOC @DATA_REG N_DOC IMPORTO IMPOSTA", "", "")
            Quadro("TU", ID, CF, 3, 2, 19, Anag & "CITTA_ESTERO_RESIDENZA STATO_ESTERO_RESIDENZA INDIRIZZO_RESIDENZA @DATA_DOC @DATA_REG N_DOC IMPORTO IMPOSTA", "", "")
            ScriviFoglio14(TA, CF, Spezza("00000001"))

            SalvaDocumento("Modello.pdf")
        Catch ex As Exception
            MsgBox("Errore " + ex.Message)
        Finally
            Try
                FormB.Close()
                Base.Close()
                Base = Nothing
            Catch ex As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Prints the rows of section table T, PerPag rows a page (NE: nine on template 8, the tenth on
    ''' template 9). Row r fills Dato from Primo + r * Passo with the columns in Campi, in order; "@"
    ''' marks a date (day, month, year slots) and "-" a skipped slot. ColP/ColC are the columns split
    ''' into boxes as VAT number / tax code. The module number is the page number in the section.
    ''' </summary>
    Private Sub Quadro(ByVal T As String, ByVal ID As String, ByVal CF As String, ByVal PerPag As Integer, ByVal Primo As Integer, ByVal Passo As Integer, ByVal Campi As String, ByVal ColP As String, ByVal ColC As String)
        Dim rs As Recordset = Leggi("SELECT * FROM " & T & " WHERE ID=? ORDER BY PROGRESSIVO", CLng(ID))
        Dim Pag As Integer
        Do Until rs.EOF
            Pag += 1
            Dim D(Primo + PerPag * Passo) As String
            Dim P(PerPag - 1)() As String, C(PerPag - 1)() As String
            Dim r As Integer
            For r = 0 To PerPag - 1
                P(r) = Spezza("")
                C(r) = Spezza("")
            Next
            r = 0
            Do While r < PerPag AndAlso Not rs.EOF
                If ColP <> "" Then P(r) = Spezza(V(rs, ColP))
                If ColC <> "" Then C(r) = Spezza(V(rs, ColC))
                Dim k As Integer = Primo + r * Passo
                For Each s As String In Split(Campi)
                    If s.StartsWith("@") Then
                        Dt(D, k, V(rs, s.Substring(1)))
                        k += 3
                    Else
                        If s <> "-" Then D(k) = V(rs, s)
                        k += 1
                    End If
                Next
                r += 1
                rs.MoveNext()
            Loop
            Dim N() As String = Spezza(Format(Pag, "00000000"))
            Select Case T
                Case "FA" : ScriviFoglio2(D, CF, N, P(0), C(0), P(1), C(1), P(2), C(2))
                Case "SA" : ScriviFoglio3(D, CF, N, C(0), C(1), C(2), C(3), C(4), C(5), C(6), C(7), C(8), C(9))
                Case "BL" : ScriviFoglio4(D, CF, N, P(0))
                Case "FE" : ScriviFoglio5(D, CF, N, P(0), P(1), P(2), P(3), P(4), P(5), C(0), C(1), C(2), C(3), C(4), C(5))
                Case "FR" : ScriviFoglio6(D, CF, N, P(0), P(1), P(2), P(3), P(4), P(5))
                Case "NE"
                    ScriviFoglio7(D, CF, N, P(0), P(1), P(2), P(3), P(4), P(5), P(6), P(7), P(8), C(0), C(1), C(2), C(3), C(4), C(5), C(6), C(7), C(8))
                    If r = 10 Then
                        Dim D10(Primo + Passo) As String
                        Array.Copy(D, Primo + 9 * Passo, D10, Primo, Passo)
                        ScriviFoglio8(D10, CF, N, P(9), P(1), P(2), P(3), P(4), P(5), P(6), P(7), P(8), C(9), C(1), C(2), C(3), C(4), C(5), C(6), C(7), C(8))
                    End If
                Case "NR" : ScriviFoglio9(D, CF, N, P(0), P(1), P(2), P(3), P(4), P(5), P(6), P(7), P(8), P(9))
                Case "DF" : ScriviFoglio10(D, CF, N, C(0), C(1), C(2), C(3), C(4), C(5), C(6), C(7), C(8), C(9))
                Case "FN" : ScriviFoglio11(D, CF, N)
                Case "SE" : ScriviFoglio12(D, CF, N)
                Case "TU" : ScriviFoglio13(D, CF, N)
            End Select
        Loop
        rs.Close()
    End Sub

    Private Function Leggi(ByVal Sql As String, ByVal ID As Long) As Recordset
        Dim Cmd As New Command
        Cmd.ActiveConnection = Base
        Cmd.CommandText = Sql
        Cmd.Parameters.Append(Cmd.CreateParameter("ID", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, ID))
        Leggi = New Recordset
        Leggi.Open(Cmd, , CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
    End Function

    Private Function V(ByVal rs As Recordset, ByVal Campo As String) As String
        Dim x As Object = rs.Fields(Campo).Value
        Return If(IsDBNull(x) OrElse x Is Nothing, "", CStr(x))
    End Function

    ''' <summary>One character per box, 16 boxes; missing ones stay Nothing.</summary>
    Private Function Spezza(ByVal s As String) As String()
        Dim a(15) As String
        For j As Integer = 0 To Math.Min(Len(s), 16) - 1
            a(j) = s(j)
        Next
        Return a
    End Function

    ''' <summary>Day, month and year of a date text into D(i) to D(i + 2); nothing if it is no date.</summary>
    Private Sub Dt(ByVal D() As String, ByVal i As Integer, ByVal s As String)
        Try
            Dim x As Date = CDate(s)
            D(i) = x.Day
            D(i + 1) = x.Month
            D(i + 2) = x.Year
        Catch ex As Exception
        End Try
    End Sub

End Class
