' Builds the fixed-width text records of a telematic submission file and checks the model grid
' before sending. RecordAdiTesta and RecordZdiCoda assemble a head record and a tail record of
' 1898 characters each. They fill their fields through FormattaStringaCPosizionali, which pads,
' truncates or zero-fills a value according to a type code; FormattaStringaCNonPosizionali does
' the same at a fixed width of 16. ContaRecord counts rows for the checked models and sets
' ProgrInvio and TotInvii, which RecordAdiTesta writes, so it must run first for the head record
' to reflect any split. Controlladati and ContaRecord both walk the grid by moving its current row
' and reading the first selected item.
Imports System
Imports System.IO
Imports Janus.Windows.GridEX
Imports System.Windows.Forms

Partial Public Class frmInvioTelematico
    Inherits System.Windows.Forms.Form

    'Variabili per la suddivisione del file telematico (record T)

    Private Function RecordZdiCoda(ByVal zNRModuloB As Long, _
                                    ByVal zNRModuloC As Long, _
                                    ByVal zNRModuloD As Long, _
                                    ByVal zNRModuloE As Long _
                                    ) As String

        ' The tail record adds up to 1 + 14 + 4×9 + 1846 + 1 = 1898 characters, the same length as
        ' the head record, so any field change must keep that sum.
        Dim zTesto As String
        zTesto = ""
        zTesto = "Z"
        zTesto = zTesto + Space(14)
        ' Each count becomes a 9-digit zero-filled number through the "NU" case, e.g. 12 becomes
        ' "000000012"; the Long argument is converted implicitly to the String parameter.
        zTesto = zTesto + (FormattaStringaCPosizionali(zNRModuloB, 9, "NU"))
        zTesto = zTesto + (FormattaStringaCPosizionali(zNRModuloC, 9, "NU"))
        zTesto = zTesto + (FormattaStringaCPosizionali(zNRModuloD, 9, "NU"))
        zTesto = zTesto + (FormattaStringaCPosizionali(zNRModuloE, 9, "NU"))
        zTesto = zTesto + Space(1846)
        zTesto = zTesto + "A"
        RecordZdiCoda = zTesto

    End Function

    ''' <summary>
    ''' Head record of 1898 characters: 1 + 14 + 5 + 2 + 16 + 483 + 4 + 4 + 100 + 1068 + 200 + 1.
    ''' The two 4-digit fields read ProgrInvio and TotInvii, which ContaRecord sets, so call it only
    ''' after ContaRecord; with no split both come out as "0000".
    ''' </summary>
    Private Function RecordAdiTesta(ByVal CFrA As String)

        Dim zTesto
        zTesto = "A"
        zTesto = zTesto + Space(14)
        zTesto = zTesto + "NSP00"
        ' The two-character code depends only on which intermediary radio button is checked: "10"
        ' for optIntermediario1, "01" otherwise.
        If optIntermediario1.Checked = True Then
            zTesto = zTesto + "10"
        Else
            zTesto = zTesto + "01"
        End If
        ' The fiscal code is left-aligned and space-padded to 16, or cut to its first 16
        ' characters.
        zTesto = zTesto + (FormattaStringaCPosizionali(CFrA, 16, "AN"))
        zTesto = zTesto + Space(483)
        zTesto = zTesto + (FormattaStringaCPosizionali(ProgrInvio, 4, "NU"))
        zTesto = zTesto + (FormattaStringaCPosizionali(TotInvii, 4, "NU"))
        zTesto = zTesto + Space(100)
        zTesto = zTesto + Space(1068)
        zTesto = zTesto + Space(200)
        zTesto = zTesto + "A"
        RecordAdiTesta = zTesto

    End Function

    ''' <summary>
    ''' Valid dates lose their "/" and "." separators but keep their digit order, so "31/12/2017"
    ''' gives "31122017"; blank or invalid input gives "00000000".
    ''' </summary>
    Private Function FormattaData(ByVal DData As String) As String

        Dim FFData As String

        If Trim(DData) <> "" Then
            'controllo se la data è valida
            If IsDate(DData) Then
                FFData = Replace(DData, "/", "")
                FFData = Replace(FFData, ".", "")
            Else
                FFData = "00000000"
            End If
        Else
            FFData = "00000000"
        End If

        FormattaData = FFData

    End Function

    ''' <summary>
    ''' Unlike FormattaData, this rebuilds the date as year, two-digit month and two-digit day, so
    ''' "31/12/2017" (parsed with the current culture) gives "20171231"; blank or invalid input
    ''' gives "00000000".
    ''' </summary>
    Private Function FormattaDataFile(ByVal DData As String) As String


        If Trim(DData) <> "" Then
            'controllo se la data è valida
            If IsDate(DData) Then
                FormattaDataFile = Year(DData) & Format(Month(DData), "00") & Format(DateAndTime.Day(DData), "00")
            Else
                FormattaDataFile = "00000000"
            End If
        Else
            FormattaDataFile = "00000000"
        End If
    End Function

    ''' <summary>
    ''' Returns False, after a warning, when the grid is empty or no row has its first cell checked.
    ''' The scan leaves the grid's current row on the last row.
    ''' </summary>
    Private Function Controlladati() As Boolean

        Dim rTempRow As GridEXRow
        Dim zTrovato As Boolean

        Controlladati = True
        If rptcListaModelli.RecordCount = 0 Then
            MsgBox("Non esistono modelli in elenco.", MsgBoxStyle.Exclamation, "Controllo")
            Controlladati = False
            Exit Function
        End If
        zTrovato = False
        Dim i As Integer
        For i = 0 To rptcListaModelli.RowCount - 1
            ' Setting Row moves the selection, so SelectedItems(0) is the row being visited;
            ' reading it directly by index would not go through this path.
            rptcListaModelli.Row = i
            rTempRow = rptcListaModelli.SelectedItems(0).GetRow
            If rTempRow.Cells(0).Value = True Then
                zTrovato = True
            End If

        Next
        If zTrovato = False Then
            MsgBox("Non è stato selezionato nessun modello in elenco.", MsgBoxStyle.Exclamation, "Controllo")
            Controlladati = False
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' Closes and disposes the form, so nothing on it may be used after this handler runs.
    ''' </summary>
    Private Sub cmdCambioAzienda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCambioAzienda.Click

        Me.Close()
        Me.Dispose()

    End Sub

    ''' <summary>
    ''' Page header and document name come from the form caption, and the footer carries today's
    ''' short date.
    ''' </summary>
    Private Sub cmdStampa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStampa.Click

        printDocument.DocumentName = Me.Text
        printDocument.PageHeaderCenter = Me.Text
        printDocument.PageFooterCenter = FormatDateTime(Now, DateFormat.ShortDate)

        Dim frmPP As New frmPrintPreview()
        frmPP.Show(printDocument, Me, Me.Text)

    End Sub

    ''' <summary>
    ''' Formats a value to a fixed width by type code. "AN" and "PN" cut to Lung characters; "CF"
    ''' cuts to 16. "PI" and "DA" ignore Lung and always give 11 and 4 zero-filled digits. An
    ''' unknown code shows a message and returns an empty string.
    ''' </summary>
    Private Function FormattaStringaCPosizionali(ByVal Stringa As String, ByVal Lung As Integer, ByVal Tipo As String) As String

        Dim ZDSpaziDx As Integer
        Dim ZDStringaOut As String
        Dim i As Integer
        Dim zStringaPos As String

        ZDSpaziDx = 0
        ZDStringaOut = ""

        Select Case Tipo
            Case "AN" 'Lettere maiuscole e minuscole, numeri e caratteri speciali allineato a sx (e Sx non ammessi)
                'lunghezza massima
                If Len(Stringa) > Lung Then Stringa = Strings.Left(Stringa, Lung)
                'se più piccola riempie gli spazi vuoti con spazi
                ZDSpaziDx = Lung - Len(Stringa)
                ' Left-aligned with trailing spaces: "ABC" at Lung 16 gives "ABC" plus 13 spaces.
                ZDStringaOut = Stringa & Space(ZDSpaziDx)
                If Not Len(ZDStringaOut) = Lung And Len(ZDStringaOut) = 0 Then
                    ZDStringaOut = Space(Lung)
                End If

            Case "CF"
                'lunghezza massima
                If Len(Stringa) > 16 Then Stringa = Strings.Left(Stringa, 16)
                'se più piccola riempie gli spazi vuoti con spazi
                ZDSpaziDx = Lung - Len(Stringa)
                'genera la stringa che finisce nella variabile ZDStringaOut
                ZDStringaOut = Stringa & Space(ZDSpaziDx)
                If Not Len(ZDStringaOut) = Lung And Len(ZDStringaOut) = 0 Then
                    ZDStringaOut = Space(Lung)
                End If

            Case "PI"

                ' Blank input becomes 0, then the value is zero-filled to 11 digits: "123" gives
                ' "00000000123". Input that CLng cannot convert raises an error here.
                If Trim(Stringa) = "" Then Stringa = "0"
                zStringaPos = ""
                For i = 1 To 11
                    zStringaPos = zStringaPos & "0"
                Next
                ZDStringaOut = Format(CLng(Stringa), zStringaPos)

            Case "DT"

                ' An invalid date is replaced by "00000000"; a valid one loses its separators,
                ' keeps at most 8 characters and is right-aligned with leading spaces to Lung.
                If Not IsDate(Stringa) Then Stringa = "00000000"
                Stringa = Replace(Stringa, "/", "")
                Stringa = Replace(Stringa, ".", "")

                If Len(Stringa) > 8 Then Stringa = Strings.Left(Stringa, 8)
                'se più piccola riempie gli spazi vuoti con spazi
                ZDSpaziDx = Lung - Len(Stringa)
                'genera la stringa che finisce nella variabile ZDStringaOut
                ZDStringaOut = Space(ZDSpaziDx) & Stringa
                If Not Len(ZDStringaOut) = Lung And Len(ZDStringaOut) = 0 Then
                    ZDStringaOut = Space(Lung)
                End If

            Case "DA"

                If Trim(Stringa) = "" Then Stringa = "0"
                zStringaPos = ""
                For i = 1 To 4
                    zStringaPos = zStringaPos & "0"
                Next
                ' Always 4 digits: "7" gives "0007".
                ZDStringaOut = Format(CLng(Stringa), zStringaPos)

            Case "NU" 'Solo numeri e allineati a dx riempiento il resto a sinistra
                ' Blank becomes 0. When the text is longer than Lung only its rightmost Lung
                ' characters are kept before zero-filling, so with Lung 4 "123456" gives "3456"
                ' and "42" gives "0042".
                If Trim(Stringa) = "" Then Stringa = "0"
                If Len(Stringa) > Lung Then Stringa = Strings.Right(Stringa, Lung)
                zStringaPos = ""
                For i = 1 To Lung
                    zStringaPos = zStringaPos & "0"
                Next
                ZDStringaOut = Format(CLng(Stringa), zStringaPos)

            Case "PN" 'Stringa con segno da utilizzare in credito compensato e altro
                ' Signed values keep their text as typed, cut to Lung from the left and
                ' right-aligned with leading spaces: "-15" at Lung 6 gives three spaces then
                ' "-15".
                If Len(Stringa) > Lung Then Stringa = Strings.Left(Stringa, Lung)
                ZDSpaziDx = Lung - Len(Stringa)
                'genera la stringa che finisce nella variabile ZDStringaOut
                ZDStringaOut = Space(ZDSpaziDx) & Stringa
                If Not Len(ZDStringaOut) = Lung And Len(ZDStringaOut) = 0 Then
                    ZDStringaOut = Space(Lung)
                End If

            Case "CB" 'Check Box
                ' Only an exact uppercase "X" counts as checked and gives "1"; anything else,
                ' including "x" or blank, gives "0".
                If Stringa = "X" Then
                    Stringa = "1"
                Else
                    Stringa = "0"
                End If
                If Stringa <> "0" Then
                    If Stringa <> "1" Then Stringa = "0"
                End If
                ZDStringaOut = Stringa

            Case Else
                MsgBox("Casistica non prevista")
        End Select

        FormattaStringaCPosizionali = ZDStringaOut

    End Function

    ''' <summary>
    ''' Same type codes as FormattaStringaCPosizionali, but every result is 16 characters wide. The
    ''' output starts as 16 spaces, so an unknown code still returns 16 spaces after its message.
    ''' </summary>
    Private Function FormattaStringaCNonPosizionali(ByVal Stringa As String, ByVal Tipo As String) As String

        Dim ZDSpaziDx As Integer
        Dim ZDStringaOut As String
        Dim zLung As Integer

        ZDSpaziDx = 0
        zLung = 16
        ZDStringaOut = Space(zLung)

        Select Case Tipo
            ' These codes are left-aligned with trailing spaces; "PN" below is handled the same
            ' way.
            Case "AN", "CF", "PI" 'Lettere maiuscole e minuscole, numeri e caratteri speciali allineato a sx (e Sx non ammessi)
                'lunghezza massima
                If Len(Stringa) > zLung Then Stringa = Strings.Left(Stringa, zLung)
                'se più piccola riempie gli spazi vuoti con spazi
                ZDSpaziDx = zLung - Len(Stringa)
                'genera la stringa che finisce nella variabile ZDStringaOut
                ZDStringaOut = Stringa & Space(ZDSpaziDx)
                If Not Len(ZDStringaOut) = zLung And Len(ZDStringaOut) = 0 Then
                    ZDStringaOut = Space(zLung)
                End If

            Case "PN"
                'lunghezza massima
                If Len(Stringa) > zLung Then Stringa = Strings.Left(Stringa, zLung)
                'se più piccola riempie gli spazi vuoti con spazi
                ZDSpaziDx = zLung - Len(Stringa)
                'genera la stringa che finisce nella variabile ZDStringaOut
                ZDStringaOut = Stringa & Space(ZDSpaziDx)
                If Not Len(ZDStringaOut) = zLung And Len(ZDStringaOut) = 0 Then
                    ZDStringaOut = Space(zLung)
                End If

            ' Numeric codes are right-aligned with leading spaces, not zeros: "42" gives 14 spaces
            ' then "42". Text longer than 16 keeps its leftmost 16 characters.
            Case "NU", "NP", "DA" 'Solo numeri e allineati a dx riempiento il resto a sinistra
                'lunghezza massima
                If Len(Stringa) > zLung Then Stringa = Strings.Left(Stringa, zLung)
                'se più piccola riempie gli spazi vuoti con spazi
                ZDSpaziDx = zLung - Len(Stringa)
                'genera la stringa che finisce nella variabile ZDStringaOut
                ZDStringaOut = Space(ZDSpaziDx) & Stringa
                If Not Len(ZDStringaOut) = zLung And Len(ZDStringaOut) = 0 Then
                    ZDStringaOut = Space(zLung)
                End If

            Case "DT"

                If Not IsDate(Stringa) Then Stringa = "00000000"
                Stringa = Replace(Stringa, "/", "")
                Stringa = Replace(Stringa, ".", "")

                If Len(Stringa) > zLung Then Stringa = Strings.Left(Stringa, zLung)
                'se più piccola riempie gli spazi vuoti con spazi
                ZDSpaziDx = zLung - Len(Stringa)
                'genera la stringa che finisce nella variabile ZDStringaOut
                ZDStringaOut = Space(ZDSpaziDx) & Stringa
                If Not Len(ZDStringaOut) = zLung And Len(ZDStringaOut) = 0 Then
                    ZDStringaOut = Space(zLung)
                End If
            Case "CB" 'Check Box
                If Stringa = "X" Then
                    Stringa = "1"
                Else
                    Stringa = "0"
                End If
                If Stringa <> "0" Then
                    If Stringa <> "1" Then Stringa = "0"
                End If
                'genera la stringa che finisce nella variabile ZDStringaOut
                ZDSpaziDx = zLung - Len(Stringa)
                ' The flag is right-aligned, so a checked box gives 15 spaces then "1".
                ZDStringaOut = Space(ZDSpaziDx) & Stringa
                If Not Len(ZDStringaOut) = zLung And Len(ZDStringaOut) = 0 Then
                    ZDStringaOut = Space(zLung)
                End If

            Case Else
                MsgBox("Casistica non prevista")
        End Select

        FormattaStringaCNonPosizionali = ZDStringaOut

    End Function

    ''' <summary>
    ''' Counts the checked models first; the per-table line estimate is computed only when exactly
    ''' one model is checked, so with zero or several checked the total stays 0 and no split is set.
    ''' </summary>
    Private Sub ContaRecord()

        Dim myRs As New ADODB.Recordset
        Dim NRecord As Long
        Dim NRecordDIV10 As Double
        Dim rTempRow As GridEXRow
        Dim i As Integer

        'conta tutti i record dei modelli selezionati che dovrebbero andare in invio al server
        'naturalmente a per partire conto le BL
        NRecord = 0
        NRecordDIV10 = 0

        For i = 0 To rptcListaModelli.RowCount - 1
            rptcListaModelli.Row = i
            rTempRow = rptcListaModelli.SelectedItems(0).GetRow
            If rTempRow.Cells(0).Value = True Then
                NRecord = NRecord + 1
            End If
        Next


        'Controlla se è selezionato solo un modello
        If NRecord = 1 Then
            For i = 0 To rptcListaModelli.RowCount - 1
                rptcListaModelli.Row = i
                rTempRow = rptcListaModelli.SelectedItems(0).GetRow
                If rTempRow.Cells(0).Value = True Then
                    Dim sSql As String
                    Dim zID As Long

                    zID = CLng(rTempRow.Cells(1).Value)

                    sSql = "SELECT COUNT (PROGRESSIVO) FROM BL WHERE ID=" & zID & ""
                    ' Cursor type 1 and lock type 1 are ADO's keyset cursor and read-only lock.
                    ' Each Open is paired with a Close, because the same Recordset cannot be
                    ' reopened while open.
                    myRs.Open(sSql, Base, 1, 1)
                    If myRs.Fields(0).Value > 0 Then
                        ' Rows of this table count one each, since dividing by 1 leaves the count
                        ' unchanged.
                        NRecordDIV10 = NRecordDIV10 + CLng(myRs.Fields(0).Value / 1)
                    End If
                    myRs.Close()

                    sSql = "SELECT COUNT (PROGRESSIVO) FROM DF WHERE ID=" & zID & ""
                    myRs.Open(sSql, Base, 1, 1)
                    If myRs.Fields(0).Value > 0 Then
                        ' Each table's count is divided by the records-per-line factor used for
                        ' that table, and rounding up makes a partial group count as one: 30
                        ' rows give 3, 31 rows give 4.
                        NRecordDIV10 = NRecordDIV10 + CLng(Math.Ceiling(CDbl(myRs.Fields(0).Value) / 10))
                    End If
                    myRs.Close()

                    sSql = "SELECT COUNT (PROGRESSIVO) FROM FA WHERE ID=" & zID & ""
                    myRs.Open(sSql, Base, 1, 1)
                    If myRs.Fields(0).Value > 0 Then
                        ' Here the divisor is 3: 7 rows give Ceiling(7/3) = 3.
                        NRecordDIV10 = NRecordDIV10 + CLng(Math.Ceiling(CDbl(myRs.Fields(0).Value) / 3))
                    End If
                    myRs.Close()

                    sSql = "SELECT COUNT (PROGRESSIVO) FROM FE WHERE ID=" & zID & ""
                    myRs.Open(sSql, Base, 1, 1)
                    If myRs.Fields(0).Value > 0 Then
                        ' Divisor 6: 13 rows give Ceiling(13/6) = 3.
                        NRecordDIV10 = NRecordDIV10 + CLng(Math.Ceiling(CDbl(myRs.Fields(0).Value) / 6))
                    End If
                    myRs.Close()

                    sSql = "SELECT COUNT (PROGRESSIVO) FROM FN WHERE ID=" & zID & ""
                    myRs.Open(sSql, Base, 1, 1)
                    If myRs.Fields(0).Value > 0 Then
                        NRecordDIV10 = NRecordDIV10 + CLng(Math.Ceiling(CDbl(myRs.Fields(0).Value) / 3))
                    End If
                    myRs.Close()

                    sSql = "SELECT COUNT (PROGRESSIVO) FROM FR WHERE ID=" & zID & ""
                    myRs.Open(sSql, Base, 1, 1)
                    If myRs.Fields(0).Value > 0 Then
                        NRecordDIV10 = NRecordDIV10 + CLng(Math.Ceiling(CDbl(myRs.Fields(0).Value) / 6))
                    End If
                    myRs.Close()

                    sSql = "SELECT COUNT (PROGRESSIVO) FROM NE WHERE ID=" & zID & ""
                    myRs.Open(sSql, Base, 1, 1)
                    If myRs.Fields(0).Value > 0 Then
                        NRecordDIV10 = NRecordDIV10 + CLng(Math.Ceiling(CDbl(myRs.Fields(0).Value) / 10))
                    End If
                    myRs.Close()

                    sSql = "SELECT COUNT (PROGRESSIVO) FROM NR WHERE ID=" & zID & ""
                    myRs.Open(sSql, Base, 1, 1)
                    If myRs.Fields(0).Value > 0 Then
                        NRecordDIV10 = NRecordDIV10 + CLng(Math.Ceiling(CDbl(myRs.Fields(0).Value) / 10))
                    End If
                    myRs.Close()

                    sSql = "SELECT COUNT (PROGRESSIVO) FROM SA WHERE ID=" & zID & ""
                    myRs.Open(sSql, Base, 1, 1)
                    If myRs.Fields(0).Value > 0 Then
                        NRecordDIV10 = NRecordDIV10 + CLng(Math.Ceiling(CDbl(myRs.Fields(0).Value) / 10))
                    End If
                    myRs.Close()

                    sSql = "SELECT COUNT (PROGRESSIVO) FROM SE WHERE ID=" & zID & ""
                    myRs.Open(sSql, Base, 1, 1)
                    If myRs.Fields(0).Value > 0 Then
                        NRecordDIV10 = NRecordDIV10 + CLng(Math.Ceiling(CDbl(myRs.Fields(0).Value) / 3))
                    End If
                    myRs.Close()

                    sSql = "SELECT COUNT (PROGRESSIVO) FROM TU WHERE ID=" & zID & ""
                    myRs.Open(sSql, Base, 1, 1)
                    If myRs.Fields(0).Value > 0 Then
                        NRecordDIV10 = NRecordDIV10 + CLng(Math.Ceiling(CDbl(myRs.Fields(0).Value) / 3))
                    End If
                    myRs.Close()

                End If
            Next
        End If
        'se il totale record è maggiore del limite record allora il file verrà splittato
        If NRecordDIV10 > LimiteRecordXFile Then
            ' Splitting happens only when the estimate exceeds LimiteRecordXFile. The first
            ' quotient estimates the number of files, two records per file are added to the total,
            ' and the quotient is taken again plus 0.5. With 2000 lines and a limit of 1000: 2,
            ' then 2004, then 2.504 before it is stored in TotInvii.
            TotInvii = NRecordDIV10 / LimiteRecordXFile
            NRecordDIV10 = (TotInvii * 2) + NRecordDIV10
            TotInvii = NRecordDIV10 / LimiteRecordXFile + 0.5
            ' Numbering starts at the first file whenever a split is set.
            ProgrInvio = 1
        Else
            ' Zero in both values means a single, unsplit file; the head record then writes "0000"
            ' twice.
            TotInvii = 0
            ProgrInvio = 0
        End If

    End Sub

    Private Sub chkModelliInviati_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkModelliInviati.CheckedChanged

        ' The model list reloads only when the combo holds a non-blank value; a blank selection
        ' leaves the grid as it is.
        If Trim(cmbCF.SelectedValue) = "" Then
        Else
            RichiamaModelli()
        End If

    End Sub

    Private Sub cmbCF_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCF.SelectedIndexChanged

        ' Same guard as the checkbox handler, so a blank selection does not reload the list.
        If Trim(cmbCF.SelectedValue) = "" Then
        Else
            RichiamaModelli()
        End If

    End Sub

    Private Sub optIntermediario_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optIntermediario2.CheckedChanged, optIntermediario1.CheckedChanged
        ' Both radio buttons are handled here, and switching raises CheckedChanged on the one
        ' losing and the one gaining the check, so the combo is refilled twice per switch.
        CompilaComboCF()
    End Sub

End Class
