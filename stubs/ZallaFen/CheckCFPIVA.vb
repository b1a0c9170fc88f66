' Stand-in for ZallaFen.CheckCFPIVA (the maker's tax-code library, not available): formal checks of
' an Italian codice fiscale and partita IVA, check character included.
Imports System.Text.RegularExpressions

Public Module CheckCFPIVA
    ' Personal code: letters, digits (or omocodia letters LMNPQRSTUV), month letter, check letter.
    ' An 11-digit code (a company's) follows the VAT-number rule.
    Public Function CheckCodFiscale(ByVal CodFiscale As String) As Boolean
        Dim s = UCase(Trim(CodFiscale))
        If Regex.IsMatch(s, "^[0-9]{11}$") Then Return CheckPartitaIVA(s, "IT")
        Const n = "[0-9LMNPQRSTUV]"
        If Not Regex.IsMatch(s, "^[A-Z]{6}" & n & "{2}[ABCDEHLMPRST]" & n & "{2}[A-Z]" & n & "{3}[A-Z]$") Then Return False
        Dim dispari = {1, 0, 5, 7, 9, 13, 15, 17, 19, 21, 2, 4, 18, 20, 11, 3, 6, 8, 12, 14, 16, 10, 22, 25, 24, 23}
        Dim t = 0
        For i = 0 To 14
            Dim v = AscW(s(i)) - If(Char.IsDigit(s(i)), 48, 65)
            t += If(i Mod 2 = 0, dispari(v), v)
        Next
        Return s(15) = ChrW(65 + t Mod 26)
    End Function

    ' Italian numbers: 11 digits whose Luhn sum (every second digit doubled) ends in 0.
    ' The callers pass "IT" only; numbers of other countries are not checked here.
    Public Function CheckPartitaIVA(ByVal PartitaIVA As String, ByVal Nazione As String) As Boolean
        Dim s = Trim(PartitaIVA)
        If UCase(Trim(Nazione)) <> "IT" Then Return True
        If Not Regex.IsMatch(s, "^[0-9]{11}$") Then Return False
        Dim t = 0
        For i = 0 To 10
            Dim d = AscW(s(i)) - 48
            If i Mod 2 = 1 Then d = If(d > 4, d * 2 - 9, d * 2)
            t += d
        Next
        Return t Mod 10 = 0
    End Function
End Module
