' Lists stored declaration headers (AB_FRONTESPIZIO rows joined to their AB_AZIENDE company) for
' one chosen sender tax code, as unchecked rows in a grid. Loading reads or seeds the per-file
' record limit and, only if any header exists, fills the code combo and possibly the grid. The two
' option buttons choose between intermediary codes and the codes of companies without an
' intermediary, and each click refills the combo through CompilaComboCF. RichiamaModelli then
' builds one grid row per matching header, and closing the form shows frmInputAzienda again.
Imports ADODB
Partial Public Class frmInvioTelematico
    Inherits System.Windows.Forms.Form

    Private Sub frmInvioTelematico_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        frmInputAzienda.Show()
    End Sub

    Private Sub frmInvioTelematico_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Any error goes to GestioneERRORE, and unless it answers "N", Resume Next carries on at
        ' the statement after the failing one.
        On Error GoTo ERRORE

        Dim RegNonTrasm As Recordset
        Dim RegTrasm As Recordset


        RegNonTrasm = New ADODB.Recordset
        RegTrasm = New ADODB.Recordset


        ' An empty value means the setting was never stored, so the default 40000 is both used and
        ' saved, and later loads read it back from the settings store.
        If GetSetting("Spesometro2017", "Costanti", "LimiteRecordXFile") = "" Then
            LimiteRecordXFile = 40000
            SaveSetting("Spesometro2017", "Costanti", "LimiteRecordXFile", "40000")
        Else
            LimiteRecordXFile = GetSetting("Spesometro2017", "Costanti", "LimiteRecordXFile")
        End If

        ' This query only tests whether any header exists, and with none the combo and grid stay
        ' unfilled.
        RegTrasm.Open("SELECT ID FROM AB_FRONTESPIZIO", Base, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
        If RegTrasm.EOF = False Then
            RegNonTrasm.Open("SELECT INTERMEDIARIOCF FROM AB_AZIENDE WHERE INTERMEDIARIOCF<>'' GROUP BY INTERMEDIARIOCF ORDER BY INTERMEDIARIOCF", Base, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)

            ' When no company has an intermediary code, the second option is selected so the combo
            ' will list company codes instead.
            If RegNonTrasm.EOF = True Then
                optIntermediario2.Checked = True
            End If

            RegNonTrasm.Close()

            CompilaComboCF()

            ' The grid loads here only if a code ended up selected, as when the combo held a
            ' single code.
            If Trim(cmbCF.SelectedValue) <> "" Then
                RichiamaModelli()
            End If
        End If

        RegTrasm.Close()

        Exit Sub

ERRORE:
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " frmInvioTelematico_Load", False) <> "N" Then
            Resume Next
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the combo from scratch with a blank first entry, then either intermediary codes
    ''' (first option) or codes of companies whose INTERMEDIARIOCF is empty.
    ''' </summary>
    Private Sub CompilaComboCF()

        Dim rs As Recordset

        rs = New ADODB.Recordset

        cmbCF.Items.Clear()
        cmbCF.Items.Add("", "")

        If optIntermediario1.Checked = True Then
            rs.Open("SELECT INTERMEDIARIOCF FROM AB_AZIENDE WHERE INTERMEDIARIOCF<>'' GROUP BY INTERMEDIARIOCF ORDER BY INTERMEDIARIOCF", Base, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            While rs.EOF = False
                ' The shown text is "code - name" and the item value is the bare code, which
                ' RichiamaModelli later filters on.
                cmbCF.Items.Add(rs("INTERMEDIARIOCF").Value & " - " & DenominazioneDaCF(rs("INTERMEDIARIOCF").Value, True), rs("INTERMEDIARIOCF").Value)
                rs.MoveNext()
            End While
            rs.Close()
        Else
            rs.Open("SELECT CF FROM AB_AZIENDE WHERE INTERMEDIARIOCF='' GROUP BY CF ORDER BY CF", Base, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            While rs.EOF = False
                cmbCF.Items.Add(rs("CF").Value & " - " & DenominazioneDaCF(rs("CF").Value, False), rs("CF").Value)
                rs.MoveNext()
            End While
            rs.Close()
        End If

        ' Rows in the grid belong to the previous selection, so they are dropped whenever the
        ' combo is rebuilt.
        rptcListaModelli.ClearItems()

        ' A count of 2 means the query found exactly one code besides the blank entry, so that
        ' code is selected and its grid is loaded.
        If cmbCF.Items.Count = 2 Then
            cmbCF.SelectedIndex = 1

            If Trim(cmbCF.SelectedValue) <> "" Then
                RichiamaModelli()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns "" when no row matches or the name fields are null; for intermediaries the first
    ''' matching row's INTERMEDIARIORS is used, for companies the Persona flag picks "COGNOME NOME"
    ''' or RS.
    ''' </summary>
    Private Function DenominazioneDaCF(ByVal CF As String, ByVal INTERMEDIARIO As Boolean)

        Dim rs As ADODB.Recordset

        rs = New ADODB.Recordset

        DenominazioneDaCF = ""

        If INTERMEDIARIO = True Then
            ' Apostrophes are doubled so a code containing one stays inside the SQL string
            ' literal.
            rs.Open("SELECT INTERMEDIARIORS FROM AB_AZIENDE WHERE INTERMEDIARIOCF='" & Replace(CF, "'", "''") & "'", Base, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            If rs.EOF = False Then
                If IsDBNull(rs("INTERMEDIARIORS").Value) = False Then
                    DenominazioneDaCF = rs("INTERMEDIARIORS").Value
                End If
            End If
            rs.Close()
        Else
            rs.Open("SELECT * FROM AB_AZIENDE WHERE CF='" & Replace(CF, "'", "''") & "'", Base, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            If rs.EOF = False Then

                If CBool(rs("Persona").Value) = True Then
                    If IsDBNull(rs("COGNOME").Value) = False Then
                        DenominazioneDaCF = rs("COGNOME").Value
                    End If
                    If IsDBNull(rs("NOME").Value) = False Then
                        DenominazioneDaCF = DenominazioneDaCF & " " & rs("NOME").Value
                    End If
                Else
                    If IsDBNull(rs("RS").Value) = False Then
                        DenominazioneDaCF = rs("RS").Value
                    End If
                End If
            End If
            rs.Close()
        End If

    End Function

    ''' <summary>
    ''' Needs a non-blank combo value; fills the grid from the join filtered by that code, the
    ''' option chosen and the sent-status checkbox.
    ''' </summary>
    Private Sub RichiamaModelli()

        On Error GoTo ERRORE

        Dim rscAtt As Recordset
        Dim rowElem As Janus.Windows.GridEX.GridEXRow
        Dim FiltroInviati As String = ""
        Dim TipoInvio As String = ""
        Dim TipoDati As String = ""
        Dim Periodo As String = ""

        rscAtt = New ADODB.Recordset

        rptcListaModelli.ClearItems()

        If Trim(cmbCF.SelectedValue) = "" Then
            MsgBox("Selezionare il codice fiscale del soggetto che invia.", vbExclamation, "Controllo")
            cmbCF.Focus()
            Exit Sub
        End If

        Cursor.Current = Cursors.WaitCursor

        ' With the checkbox cleared only headers with INVIATO=0 are listed; when ticked no filter
        ' is added and sent headers show too.
        If chkModelliInviati.Checked = False Then
            FiltroInviati = " AND AB_FRONTESPIZIO.INVIATO=0"
        End If

        ' The join on CodiceAna gives one row per header with its company's fields, filtered on
        ' INTERMEDIARIOCF or on the company's own CF according to the option.
        If optIntermediario1.Checked = True Then
            rscAtt.Open("SELECT AB_AZIENDE.*, AB_FRONTESPIZIO.* FROM AB_AZIENDE INNER JOIN AB_FRONTESPIZIO ON AB_AZIENDE.CodiceAna = AB_FRONTESPIZIO.CodiceAna WHERE AB_AZIENDE.INTERMEDIARIOCF='" & Replace(CStr(cmbCF.SelectedValue), "'", "''") & "'" & FiltroInviati & " ORDER BY AB_FRONTESPIZIO.CODICEANA", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Else
            rscAtt.Open("SELECT AB_AZIENDE.*, AB_FRONTESPIZIO.* FROM AB_AZIENDE INNER JOIN AB_FRONTESPIZIO ON AB_AZIENDE.CodiceAna = AB_FRONTESPIZIO.CodiceAna WHERE AB_AZIENDE.CF='" & Replace(CStr(cmbCF.SelectedValue), "'", "''") & "'" & FiltroInviati & " ORDER BY AB_FRONTESPIZIO.CODICEANA", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        End If

        While rscAtt.EOF = False
            rowElem = rptcListaModelli.AddItem()
            With rowElem
                .BeginEdit()
                .CheckState = Janus.Windows.GridEX.RowCheckState.Unchecked

                ' Cells 1 to 3 keep ID, TIPOINVIO and TIPO_DATI, with null defaults "0", "0" and
                ' "A", so a null send type reads as ordinary and a null data type as aggregated.
                If Not IsDBNull(rscAtt("ID").Value) Then
                    .Cells(1).Value = CStr(rscAtt("ID").Value)
                Else
                    .Cells(1).Value = "0"
                End If

                If Not IsDBNull(rscAtt("TIPOINVIO").Value) Then
                    .Cells(2).Value = rscAtt("TIPOINVIO").Value
                Else
                    .Cells(2).Value = "0"
                End If

                If Not IsDBNull(rscAtt("TIPO_DATI").Value) Then
                    .Cells(3).Value = rscAtt("TIPO_DATI").Value
                Else
                    .Cells(3).Value = "A"
                End If

                TipoInvio = ""

                ' Only codes 0, 1 and 2 get a label; any other leaves TipoInvio empty, and cell 4
                ' then starts with " - ".
                If .Cells(2).Value = "0" Then
                    TipoInvio = "Invio ordinario"
                Else
                    If .Cells(2).Value = "1" Then
                        TipoInvio = "Invio sostitutivo"
                    Else
                        If .Cells(2).Value = "2" Then
                            TipoInvio = "Annullamento"
                        End If
                    End If
                End If

                TipoDati = ""

                ' Every row starts with this yearly period, and only the "SE" type replaces it
                ' from Mese.
                Periodo = "ANNO " & Val(2016)

                Select Case .Cells(3).Value
                    Case "A"
                        TipoDati = "Dati aggregati"
                    Case "BL"
                        TipoDati = "Black List"
                    Case "D"
                        TipoDati = "Dati analitici"
                    Case "SE"
                        TipoDati = "San Marino"

                        If IsDBNull(rscAtt("Mese").Value) = False Then
                            ' A Mese starting with "T" is a quarter: "T3" gives "TRIMESTRE 3"
                            ' since only the second character is read, while "05" gives "MESE 05".
                            If Mid(rscAtt("Mese").Value, 1, 1) = "T" Then
                                Periodo = "TRIMESTRE " & Mid(rscAtt("Mese").Value, 2, 1)
                            Else
                                Periodo = "MESE " & rscAtt("Mese").Value
                            End If
                        End If
                End Select

                ' Cell 4 joins both labels, e.g. TIPOINVIO "1" with TIPO_DATI "BL" gives "Invio
                ' sostitutivo - Black List".
                .Cells(4).Value = TipoInvio & " - " & TipoDati

                If IsDBNull(rscAtt("CF").Value) = False Then
                    .Cells(5).Value = rscAtt("CF").Value
                Else
                    .Cells(5).Value = ""
                End If

                If CBool(rscAtt("Persona").Value) = True Then
                    If IsDBNull(rscAtt("COGNOME").Value) = False Then
                        .Cells(6).Value = rscAtt("COGNOME").Value
                    Else
                        .Cells(6).Value = ""
                    End If
                    If IsDBNull(rscAtt("NOME").Value) = False Then
                        ' Trim removes the leading space left when COGNOME was null and only NOME
                        ' is present.
                        .Cells(6).Value = Trim(.Cells(6).Value & " " & rscAtt("NOME").Value)
                    End If
                Else
                    If IsDBNull(rscAtt("RS").Value) = False Then
                        .Cells(6).Value = rscAtt("RS").Value
                    Else
                        .Cells(6).Value = ""
                    End If
                End If

                If IsDBNull(rscAtt("DDCodiceFiscale").Value) = False Then
                    .Cells(7).Value = rscAtt("DDCodiceFiscale").Value
                Else
                    .Cells(7).Value = ""
                End If

                .Cells(8).Value = Periodo

                .EndEdit()

            End With
            rscAtt.MoveNext()
        End While

        rscAtt.Close()

        ' The first row becomes current whenever at least one header was loaded.
        If rptcListaModelli.RowCount > 0 Then
            rptcListaModelli.Row = 0
        End If

        Cursor.Current = Cursors.Default
        Me.Enabled = True

        Exit Sub

ERRORE:
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " RichiamaModelli", False) <> "N" Then
            Resume Next
        End If

    End Sub

    Private Sub cmdRichiamaModelli_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRichiamaModelli.Click
        RichiamaModelli()
    End Sub

    ''' <summary>
    ''' Both option buttons share this handler, so switching sender kind always rebuilds the combo
    ''' and clears the grid.
    ''' </summary>
    Private Sub optIntermediario_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optIntermediario2.Click, optIntermediario1.Click
        CompilaComboCF()
    End Sub
End Class
