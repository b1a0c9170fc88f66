''' <summary>
''' Imports a fixed-width text file into the database. Importa reads the file line by line and acts
''' on the first character of each line. A B line passes company fields to SalvaAB_AZIENDE, removes
''' an earlier header with the same owner, year, period and type, and appends an AB_FRONTESPIZIO row
''' whose ID links every row that follows. C and D lines only collect their 24-character entries
''' into the form-level collections. The E line then writes totals into that header and turns each
''' collected module into one row through the Scrivi routines, so a group must run B, then C or D
''' lines, then E.
''' </summary>
Public Class frmImportaFile
    ''' <summary>
    ''' One collection per section holds the values taken from C and D records, with the number of
    ''' modules seen so far for that section. They are kept at form level because the records that
    ''' fill them come before the E record that writes them out; each B record empties them. Module
    ''' numbers start at 1, so a count of 0 means the section had no values.
    ''' </summary>
    Dim NquadroFA As New Collection, keyNquadroFA As Integer = 0
    ''' <summary>
    ''' Items are added without a key, so each Collection is only an ordered list. The E branch
    ''' finds the values of module m by scanning every item and keeping those whose module number
    ''' equals m, which costs one full pass over the collection for each module.
    ''' </summary>
    Dim NquadroSA As New Collection, keyNquadroSA As Integer = 0
    Dim NquadroBL As New Collection, keyNquadroBL As Integer = 0
    Dim NquadroFE As New Collection, keyNquadroFE As Integer = 0
    Dim NquadroFR As New Collection, keyNquadroFR As Integer = 0
    Dim NquadroNE As New Collection, keyNquadroNE As Integer = 0
    Dim NquadroNR As New Collection, keyNquadroNR As Integer = 0
    Dim NquadroDF As New Collection, keyNquadroDF As Integer = 0
    Dim NquadroFN As New Collection, keyNquadroFN As Integer = 0
    Dim NquadroSE As New Collection, keyNquadroSE As Integer = 0
    Dim NquadroTU As New Collection, keyNquadroTU As Integer = 0
    ''' <summary>
    ''' The import replaces stored data for the same owner, year, period and type (see the Elimina
    ''' routines), so the user is asked first. With vbDefaultButton2 the focused answer is No, so
    ''' pressing Enter cancels.
    ''' </summary>
    Private Sub txtImporta_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdImporta.Click
        Dim risp As MsgBoxResult _
    = MsgBox("Attenzione! Se la comunicazione da importare è già presente in archivio, questa verrà sovrascritta. Confermi?", vbQuestion + vbYesNo + vbDefaultButton2, Me.Text)
        If risp = vbNo Then
            Exit Sub
        End If

        Importa()

    End Sub
    ''' <summary>
    ''' Checks the chosen file before Importa touches the database. It returns False, after showing
    ''' its own message, when the first line read does not start with the fixed 20-character header,
    ''' or when opening or reading the file throws. Importa just returns on False. On True no
    ''' message is shown.
    ''' </summary>
    Private Function ProvaLetturaFile(ByVal NF As String) As Boolean
        Dim rit As Boolean = True
        Dim strAPP As String = ""
        Dim PrimoRecord As Boolean = True
        Try
            Using sr As New System.IO.StreamReader(NF)
                Do
                    strAPP = sr.ReadLine
                    If strAPP Is Nothing Then
                        Exit Do
                    Else
                        If Trim(strAPP) <> "" Then
                            ' Only the first line read is compared. PrimoRecord is cleared at the
                            ' end of that first pass, so later lines are just read to the end,
                            ' which still lets a read error reach the Catch.
                            If Mid(strAPP, 1, 20) <> CStr("A              NSP00") Then
                                If PrimoRecord = True Then
                                    rit = False
                                    MsgBox("Il file non è un flusso di tipo corretto.", vbExclamation + vbOKOnly, "Controllo file")
                                    Exit Do
                                End If
                            End If
                        End If
                    End If
                    PrimoRecord = False
                Loop
                sr.Close()
            End Using
        Catch ex As Exception
            rit = False
            MsgBox("Errore durante la lettura del file. " & ex.Message, vbExclamation + vbOKOnly, "Controllo file")
        End Try
        Return rit
    End Function
    ''' <summary>
    ''' Runs the whole import on the UI thread. Header state (IDFrontespizio, CodAnaAzienda and the
    ''' ID_* last field numbers) lives in locals that carry across lines, while collected values
    ''' live in form fields, so groups are handled strictly in file order. On success it shows a
    ''' message and closes the form. On an exception it shows the error, re-enables the form and
    ''' leaves it open, and rows already written by earlier steps are kept.
    ''' </summary>
    Private Sub Importa()

        Dim nomeFile As String = ""
        Dim AbilitaAzione As Boolean = False

        Dim Tipo_Spesometro As String = ""

        ' Set by the first C line and never cleared, so it stays True for later groups too. What
        ' keeps a later E line from rewriting earlier data is that each B line empties the
        ' collections and zeroes their counters.
        Dim D1 As Boolean = False
        ' Holds the 75 entries of 24 characters each, cut from a C, D or E line starting at column
        ' 90, so such a line spans columns 90 to 1889. Index 0 is never used.
        Dim ArrayRF(75) As String

        ' The section buffers are filled from index 1 by field number, one module at a time. Index
        ' 0 stays Nothing, and the Scrivi routines turn it into "" without ever reading it.
        Dim ArrayA(16) As String
        Dim ArrayB(25) As String
        Dim ArrayC(4) As String

        Dim CFCED As String = ""

        Dim IDFrontespizio As Long

        ' Last field number stored for each section. The next entry's field number is compared
        ' with it to see where a new module begins. Because it survives from one line to the next
        ' within a group, a module may continue onto the following C or D line.
        Dim ID_FA As Long = 0
        Dim ID_BL As Long = 0
        Dim ID_SA As Long = 0

        ' After each module is written, its buffer is reset to Nothing. Without that, a module
        ' lacking a field would inherit the previous module's value, and the joined fields would
        ' keep growing from one module to the next.
        Dim ArrayFE(12) As String
        Dim ArrayFR(10) As String
        Dim ArrayNE(8) As String
        Dim ArrayNR(6) As String
        Dim ArrayFN(17) As String
        Dim ArrayTU(14) As String
        Dim ArraySE(17) As String
        Dim ArrayDF(5) As String

        Dim ID_FE As Long = 0
        Dim ID_NE As Long = 0
        Dim ID_FR As Long = 0
        Dim ID_DF As Long = 0
        Dim ID_NR As Long = 0
        Dim ID_FN As Long = 0
        Dim ID_TU As Long = 0
        Dim ID_SE As Long = 0


        ' The result of ShowDialog is not checked. Clearing FileName first is what makes a
        ' cancelled dialog leave it empty, so the import below is skipped.
        OpenFileDialog.FileName = ""
        OpenFileDialog.Title = "Importa file"
        OpenFileDialog.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        OpenFileDialog.ShowDialog()
        nomeFile = OpenFileDialog.FileName
        If nomeFile <> "" Then
            ' When ProvaLetturaFile returns False it has already shown its own message, so nothing
            ' more is reported here.
            If ProvaLetturaFile(nomeFile) = False Then Exit Sub
            lblAttesa.Visible = True
            ' Refresh paints the wait label before the long loop starts. The loop runs on the UI
            ' thread and would otherwise keep the label from showing until the end.
            Me.Refresh()
            Me.Cursor = Cursors.WaitCursor
            ' Disabling the form blocks further clicks while the import runs. The success path,
            ' the two licence exits in the B branch and the Catch each re-enable it.
            Me.Enabled = False

            Dim strAPP As String = ""
            Try
                Using sr As New System.IO.StreamReader(nomeFile)
                    Dim RsAPP As New ADODB.Recordset
                    Dim RsAPP1 As New ADODB.Recordset
                    ' Scratch fields for one line, indexed to match the cuts in the B branch;
                    ' index 1 holds the record type. They are cleared at the start of every line,
                    ' so no value from an earlier line leaks into a later one.
                    Dim txtRec(56) As String
                    Dim DatoFR(2) As String

                    Dim DatiFEEliminati As Boolean = False
                    Dim itx As Integer


                    Do
                        strAPP = sr.ReadLine
                        If strAPP Is Nothing Then Exit Do
                        ' Blank lines are skipped before AbilitaAzione is set, so a file holding
                        ' only blank lines ends with the "no record" message.
                        If Trim(strAPP) = "" Then Continue Do
                        For itx = 0 To 56
                            txtRec(itx) = ""
                        Next
                        ' Any non-blank line counts as found data, whatever its type. A line whose
                        ' first character is not A to E falls through the Select Case with no
                        ' effect.
                        AbilitaAzione = True


                        txtRec(1) = Trim(Mid(strAPP, 1, 1))
                        Select Case CStr(txtRec(1))
                            Case "A" 'record A
                                ' Columns 21-22 of the A line decide TIPO_IMPEGNO on the header
                                ' written by the next B line, so an A line must come before it. If
                                ' none does, Tipo_Spesometro is empty and TIPO_IMPEGNO becomes
                                ' "1". CFCED takes columns 13-28.
                                Tipo_Spesometro = Trim(Mid(strAPP, 21, 2))
                                CFCED = Trim(Mid(strAPP, 13, 16))
                            Case "B" 'record B
                                For itx = 2 To 56
                                    txtRec(itx) = ""
                                Next
                                ' A B record starts a new group: what an earlier group collected was
                                ' written by its own E record, or lost with an error, and is dropped.
                                NquadroFA.Clear() : keyNquadroFA = 0 : ID_FA = 0
                                NquadroSA.Clear() : keyNquadroSA = 0 : ID_SA = 0
                                NquadroBL.Clear() : keyNquadroBL = 0 : ID_BL = 0
                                NquadroFE.Clear() : keyNquadroFE = 0 : ID_FE = 0
                                NquadroFR.Clear() : keyNquadroFR = 0 : ID_FR = 0
                                NquadroNE.Clear() : keyNquadroNE = 0 : ID_NE = 0
                                NquadroNR.Clear() : keyNquadroNR = 0 : ID_NR = 0
                                NquadroDF.Clear() : keyNquadroDF = 0 : ID_DF = 0
                                NquadroFN.Clear() : keyNquadroFN = 0 : ID_FN = 0
                                NquadroSE.Clear() : keyNquadroSE = 0 : ID_SE = 0
                                NquadroTU.Clear() : keyNquadroTU = 0 : ID_TU = 0

                                ' Columns 2-17 hold the CF used to find the company. The other
                                ' cuts follow fixed columns and are kept as trimmed text. Mid
                                ' returns "" when the start lies past the end of the line, so a
                                ' short line gives empty fields rather than an error.
                                txtRec(2) = Trim(Mid(strAPP, 2, 16))

                                txtRec(8) = Trim(Mid(strAPP, 90, 1))
                                txtRec(9) = Trim(Mid(strAPP, 91, 1))
                                txtRec(10) = Trim(Mid(strAPP, 92, 1))
                                txtRec(11) = Trim(Mid(strAPP, 93, 17))
                                txtRec(12) = Trim(Mid(strAPP, 110, 6))
                                txtRec(13) = Trim(Mid(strAPP, 116, 1))
                                txtRec(14) = Trim(Mid(strAPP, 117, 1))

                                txtRec(15) = Trim(Mid(strAPP, 118, 1))
                                txtRec(16) = Trim(Mid(strAPP, 119, 1))
                                txtRec(17) = Trim(Mid(strAPP, 120, 1))
                                txtRec(18) = Trim(Mid(strAPP, 121, 1))
                                txtRec(19) = Trim(Mid(strAPP, 122, 1))
                                txtRec(20) = Trim(Mid(strAPP, 123, 1))
                                txtRec(21) = Trim(Mid(strAPP, 124, 1))
                                txtRec(22) = Trim(Mid(strAPP, 125, 1))
                                txtRec(23) = Trim(Mid(strAPP, 126, 1))
                                txtRec(24) = Trim(Mid(strAPP, 127, 1))
                                txtRec(25) = Trim(Mid(strAPP, 128, 1))
                                txtRec(26) = Trim(Mid(strAPP, 129, 1))

                                txtRec(27) = Trim(Mid(strAPP, 130, 11))
                                txtRec(28) = Trim(Mid(strAPP, 141, 6))
                                txtRec(29) = Trim(Mid(strAPP, 147, 12))
                                txtRec(30) = Trim(Mid(strAPP, 159, 12))
                                txtRec(31) = Trim(Mid(strAPP, 171, 50))
                                txtRec(32) = Trim(Mid(strAPP, 221, 24))

                                txtRec(33) = Trim(Mid(strAPP, 245, 20))
                                txtRec(34) = Trim(Mid(strAPP, 265, 1))
                                txtRec(35) = Trim(Mid(strAPP, 266, 8))
                                txtRec(36) = Trim(Mid(strAPP, 274, 40))

                                txtRec(37) = Trim(Mid(strAPP, 314, 2))
                                txtRec(38) = Trim(Mid(strAPP, 316, 60))
                                txtRec(39) = Trim(Mid(strAPP, 376, 4))
                                txtRec(40) = Trim(Mid(strAPP, 380, 2))

                                txtRec(41) = Trim(Mid(strAPP, 382, 16))
                                txtRec(42) = Trim(Mid(strAPP, 398, 2))
                                txtRec(43) = Trim(Mid(strAPP, 400, 8))
                                txtRec(44) = Trim(Mid(strAPP, 408, 8))
                                txtRec(45) = Trim(Mid(strAPP, 416, 24))
                                txtRec(46) = Trim(Mid(strAPP, 440, 20))

                                txtRec(47) = Trim(Mid(strAPP, 460, 1))
                                txtRec(48) = Trim(Mid(strAPP, 461, 8))
                                txtRec(49) = Trim(Mid(strAPP, 469, 40))
                                txtRec(50) = Trim(Mid(strAPP, 509, 2))
                                txtRec(51) = Trim(Mid(strAPP, 511, 60))
                                txtRec(52) = Trim(Mid(strAPP, 571, 16))
                                txtRec(53) = Trim(Mid(strAPP, 587, 5))
                                txtRec(54) = Trim(Mid(strAPP, 592, 1))
                                txtRec(56) = Trim(Mid(strAPP, 594, 8))


                                Dim cbIntermediario As Boolean = True

                                ' The intermediary flag passed below is on whenever columns
                                ' 221-244 hold anything but blanks.
                                If txtRec(32) = "" Then cbIntermediario = False


                                ' Cleared before the lookup so that the value found for an earlier
                                ' B line is not reused when this CF has no match.
                                CodAnaAzienda = ""
                                Dim CmdAzienda As New ADODB.Command
                                CmdAzienda.ActiveConnection = Base
                                CmdAzienda.CommandText = "SELECT * FROM AB_AZIENDE WHERE CF= ?"
                                ' The CF is sent as a bound parameter of up to 255 wide characters
                                ' rather than being joined into the SQL text.
                                CmdAzienda.Parameters.Append(CmdAzienda.CreateParameter("CF", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, txtRec(2)))
                                RsAPP.Open(CmdAzienda, , ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
                                If Not RsAPP.EOF Then
                                    If IsDBNull(RsAPP.Fields("CodiceAna").Value) = False Then CodAnaAzienda = RsAPP.Fields("CodiceAna").Value
                                Else
                                    RsAPP1 = New ADODB.Recordset

                                    ' Reached when the CF is not in AB_AZIENDE. If the table
                                    ' already holds some company, demo and non-multi-company
                                    ' builds close the readers and the form and leave. Nothing of
                                    ' this group is written, while groups read before it stay. An
                                    ' empty table lets the first company through in any build.
                                    RsAPP1.Open("SELECT CF FROM AB_AZIENDE", Base, ADODB.CursorTypeEnum.adOpenUnspecified, ADODB.LockTypeEnum.adLockReadOnly, ADODB.CommandTypeEnum.adCmdText)
                                    If Not RsAPP1.EOF Then
                                        If VersioneDemo() = True Then
                                            RsAPP.Close()
                                            sr.Close()
                                            RsAPP1.Close()
                                            Me.Cursor = Cursors.Default
                                            Me.Enabled = True
                                            Me.Close()
                                            Exit Sub
                                        ElseIf VersioneMultiaziendale() = False Then
                                            RsAPP.Close()
                                            sr.Close()
                                            RsAPP1.Close()
                                            Me.Cursor = Cursors.Default
                                            Me.Enabled = True
                                            Me.Close()
                                            Exit Sub
                                        End If
                                    End If

                                End If

                                RsAPP.Close()

                                ' Each date column goes through csData. "00000000" or non-digit
                                ' text arrives as "", and eight digits arrive split two, two and
                                ' four with slashes. The other cut fields are passed exactly as
                                ' read.
                                SalvaAB_AZIENDE(txtRec(2), txtRec(27), txtRec(28), txtRec(31), txtRec(29), txtRec(30), cbIntermediario, txtRec(32), txtRec(33), txtRec(34), csData(txtRec(35)), txtRec(36), txtRec(37), txtRec(38), txtRec(41), txtRec(42), csData(txtRec(43)), csData(txtRec(44)), txtRec(45), txtRec(46), txtRec(47), csData(txtRec(48)), txtRec(49), txtRec(50), txtRec(51), txtRec(52), txtRec(53), "", False, CStr(False), False, False)

                                Dim TipoDati As String = ""
                                ' Year 2016 selects the codes "A" or "D" and deletion by year. Any
                                ' other year selects "BL" or "SE" and deletion by year and month.
                                ' Column 117 is tested after column 116, so if both hold "1" the
                                ' second code wins. If neither does, TipoDati stays "" and that
                                ' empty value drives both the deletion and the header.
                                If txtRec(39) = CStr(2016) Then
                                    If txtRec(13) = "1" Then
                                        TipoDati = "A"
                                    End If
                                    If txtRec(14) = "1" Then
                                        TipoDati = "D"
                                    End If
                                    'Elimino un modello anno e periodo che ha gli stessi parametri
                                    EliminaModelloAnnualeEsistente(CodAnaAzienda, txtRec(39), TipoDati)
                                Else

                                    If txtRec(13) = "1" Then
                                        TipoDati = "BL"
                                    End If
                                    If txtRec(14) = "1" Then
                                        TipoDati = "SE"
                                    End If

                                    'Elimino un modello anno e periodo che ha gli stessi parametri
                                    EliminaModelloPeriodicoEsistente(CodAnaAzienda, txtRec(39), txtRec(40), TipoDati)

                                End If

                                'SALVO FRONTESPIZIO
                                RsAPP.Open("SELECT * FROM AB_FRONTESPIZIO", Base, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                                ' The table is opened with a keyset cursor and optimistic locking
                                ' so that AddNew and Update can append a row and its generated ID
                                ' can be read back after Update.
                                RsAPP.AddNew()

                                RsAPP.Fields("CodiceAna").Value = CodAnaAzienda
                                ' For 2016, ANNO is stored as the number 2016 with MESE empty,
                                ' which matches the deletion by year. Otherwise ANNO and MESE take
                                ' the text of columns 376-379 and 380-381.
                                If txtRec(39) = CStr(2016) Then
                                    RsAPP.Fields("ANNO").Value = 2016L
                                    RsAPP.Fields("MESE").Value = ""
                                Else
                                    RsAPP.Fields("ANNO").Value = txtRec(39)
                                    RsAPP.Fields("MESE").Value = txtRec(40)
                                End If
                                Dim TIPOINVIO As String = "0"

                                ' The three flags are tested in order and the last one set wins.
                                ' For example, columns 90 and 92 both "1" give "2", and none set
                                ' leaves "0".
                                If txtRec(8) = "1" Then TIPOINVIO = "0"
                                If txtRec(9) = "1" Then TIPOINVIO = "1"
                                If txtRec(10) = "1" Then TIPOINVIO = "2"
                                RsAPP.Fields("TIPOINVIO").Value = TIPOINVIO

                                RsAPP.Fields("PROTOCOLLO_SOST_ANN").Value = txtRec(11)
                                RsAPP.Fields("PROTOCOLLO").Value = txtRec(12)

                                RsAPP.Fields("TIPO_DATI").Value = TipoDati
                                RsAPP.Fields("DATAIMPEGNO").Value = csData(txtRec(56))

                                Dim TIPO_IMPEGNO As String = "1"
                                ' Only "10" gives "2"; "01", an empty value or anything else
                                ' leaves "1".
                                If Tipo_Spesometro = "01" Then TIPO_IMPEGNO = "1"
                                If Tipo_Spesometro = "10" Then TIPO_IMPEGNO = "2"

                                RsAPP.Fields("TIPO_IMPEGNO").Value = TIPO_IMPEGNO

                                ' Every imported header is stored as send 1 of 1 and, further
                                ' down, as already sent.
                                RsAPP.Fields("PROGRESSIVO_INVIO").Value = 1

                                RsAPP.Fields("TOT_INVII").Value = 1

                                ' Each of the 11 section flags is True unless its column is
                                ' exactly "0", so a blank column, as on a short line, also gives
                                ' True. Column 129 is cut into txtRec(26) but not stored here.
                                If txtRec(15) = "0" Then
                                    RsAPP.Fields("FA").Value = False
                                Else
                                    RsAPP.Fields("FA").Value = True
                                End If

                                If txtRec(16) = "0" Then
                                    RsAPP.Fields("SA").Value = False
                                Else
                                    RsAPP.Fields("SA").Value = True
                                End If
                                If txtRec(17) = "0" Then
                                    RsAPP.Fields("BL").Value = False
                                Else
                                    RsAPP.Fields("BL").Value = True
                                End If
                                If txtRec(18) = "0" Then
                                    RsAPP.Fields("FE").Value = False
                                Else
                                    RsAPP.Fields("FE").Value = True
                                End If
                                If txtRec(19) = "0" Then
                                    RsAPP.Fields("FR").Value = False
                                Else
                                    RsAPP.Fields("FR").Value = True
                                End If
                                If txtRec(20) = "0" Then
                                    RsAPP.Fields("NE").Value = False
                                Else
                                    RsAPP.Fields("NE").Value = True
                                End If
                                If txtRec(21) = "0" Then
                                    RsAPP.Fields("NR").Value = False
                                Else
                                    RsAPP.Fields("NR").Value = True
                                End If
                                If txtRec(22) = "0" Then
                                    RsAPP.Fields("DF").Value = False
                                Else
                                    RsAPP.Fields("DF").Value = True
                                End If
                                If txtRec(23) = "0" Then
                                    RsAPP.Fields("FN").Value = False
                                Else
                                    RsAPP.Fields("FN").Value = True
                                End If
                                If txtRec(24) = "0" Then
                                    RsAPP.Fields("SE").Value = False
                                Else
                                    RsAPP.Fields("SE").Value = True
                                End If
                                If txtRec(25) = "0" Then
                                    RsAPP.Fields("TU").Value = False
                                Else
                                    RsAPP.Fields("TU").Value = True
                                End If

                                RsAPP.Fields("INVIATO").Value = True

                                RsAPP.Update()

                                ' IDFrontespizio is read after Update, once the new row carries
                                ' its generated ID. It is the only link between this header, the
                                ' totals of the E line and every row the Scrivi routines add.
                                IDFrontespizio = CLng(RsAPP.Fields("ID").Value)
                                RsAPP.Close()

                            Case "E" 'RECORD 7 FRONTESPIZIO SEGUE

                                ' The E line reopens the header created by the latest B line.
                                ' IDFrontespizio keeps the Long default 0 until a B line has run.
                                RsAPP.Open("SELECT * FROM AB_FRONTESPIZIO WHERE ID=" & IDFrontespizio & "", Base, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                                If Not RsAPP.EOF Then
                                    Dim StartPos As Integer = 90
                                    Dim iFor As Integer = 1
                                    For iFor = 1 To 75
                                        ArrayRF(iFor) = Trim(Mid(strAPP, StartPos, 24))
                                        StartPos = StartPos + 24
                                    Next
                                    ' The first 8 characters of an entry name a total, and
                                    ' characters 9-24 hold its value, converted with CLng. A
                                    ' non-numeric value throws and ends the import through the
                                    ' outer Catch. Unlisted names are ignored, and a name repeated
                                    ' later in the line overwrites the earlier value.
                                    For iFor = 1 To 75
                                        'ID FA
                                        If Trim(Mid(ArrayRF(iFor), 1, 8)) = "TA001001" Then RsAPP.Fields("FA001").Value = CLng(Trim(Mid(ArrayRF(iFor), 9, 16)))
                                        If Trim(Mid(ArrayRF(iFor), 1, 8)) = "TA002001" Then RsAPP.Fields("SA002").Value = CLng(Trim(Mid(ArrayRF(iFor), 9, 16)))
                                        If Trim(Mid(ArrayRF(iFor), 1, 8)) = "TA003001" Then RsAPP.Fields("BL003_1").Value = CLng(Trim(Mid(ArrayRF(iFor), 9, 16)))
                                        If Trim(Mid(ArrayRF(iFor), 1, 8)) = "TA003002" Then RsAPP.Fields("BL003_2").Value = CLng(Trim(Mid(ArrayRF(iFor), 9, 16)))
                                        If Trim(Mid(ArrayRF(iFor), 1, 8)) = "TA003003" Then RsAPP.Fields("BL003_3").Value = CLng(Trim(Mid(ArrayRF(iFor), 9, 16)))
                                        If Trim(Mid(ArrayRF(iFor), 1, 8)) = "TA004001" Then RsAPP.Fields("FE004_1").Value = CLng(Trim(Mid(ArrayRF(iFor), 9, 16)))
                                        If Trim(Mid(ArrayRF(iFor), 1, 8)) = "TA004002" Then RsAPP.Fields("FE004_2").Value = CLng(Trim(Mid(ArrayRF(iFor), 9, 16)))
                                        If Trim(Mid(ArrayRF(iFor), 1, 8)) = "TA005001" Then RsAPP.Fields("FR005_1").Value = CLng(Trim(Mid(ArrayRF(iFor), 9, 16)))
                                        If Trim(Mid(ArrayRF(iFor), 1, 8)) = "TA005002" Then RsAPP.Fields("FR005_2").Value = CLng(Trim(Mid(ArrayRF(iFor), 9, 16)))
                                        If Trim(Mid(ArrayRF(iFor), 1, 8)) = "TA006001" Then RsAPP.Fields("NE006").Value = CLng(Trim(Mid(ArrayRF(iFor), 9, 16)))
                                        If Trim(Mid(ArrayRF(iFor), 1, 8)) = "TA007001" Then RsAPP.Fields("NR007").Value = CLng(Trim(Mid(ArrayRF(iFor), 9, 16)))
                                        If Trim(Mid(ArrayRF(iFor), 1, 8)) = "TA008001" Then RsAPP.Fields("DF008").Value = CLng(Trim(Mid(ArrayRF(iFor), 9, 16)))
                                        If Trim(Mid(ArrayRF(iFor), 1, 8)) = "TA009001" Then RsAPP.Fields("FN009").Value = CLng(Trim(Mid(ArrayRF(iFor), 9, 16)))
                                        If Trim(Mid(ArrayRF(iFor), 1, 8)) = "TA010001" Then RsAPP.Fields("SE010").Value = CLng(Trim(Mid(ArrayRF(iFor), 9, 16)))
                                        If Trim(Mid(ArrayRF(iFor), 1, 8)) = "TA011001" Then RsAPP.Fields("TU011").Value = CLng(Trim(Mid(ArrayRF(iFor), 9, 16)))

                                    Next

                                End If
                                ' The totals are saved on the header before the module rows below
                                ' are written.
                                RsAPP.Update()
                                RsAPP.Close()

                                'SALVO I DATI DI FA, SA E BL
                                If D1 = True Then

                                    ' For each module m from 1 to the counter, every stored item
                                    ' whose module equals m puts its value into ArrayA at its
                                    ' field number, and then one FA row is written. With items
                                    ' (module, field, value) (1,1,a), (1,2,b) and (2,1,c) and a
                                    ' counter of 2, two rows are written: [a, b] and [c]. Field
                                    ' numbers above 16 are dropped.
                                    If keyNquadroFA > 0 Then
                                        For iSchedaFA As Integer = 1 To keyNquadroFA
                                            For Each ElementoFA As FA In Me.NquadroFA
                                                If ElementoFA.FAModulo = iSchedaFA Then

                                                    For iFa As Integer = 1 To UBound(ArrayA)
                                                        If ElementoFA.FACampo = iFa Then
                                                            ArrayA(iFa) = ElementoFA.FADato

                                                        End If
                                                    Next

                                                End If

                                            Next

                                            ' ScriviFA receives ArrayA itself, and the loop below
                                            ' clears it before the next module is gathered.
                                            ScriviFA(IDFrontespizio, CodAnaAzienda, ArrayA)

                                            'azzero matrice dati FA
                                            For i As Integer = 1 To UBound(ArrayA)
                                                ArrayA(i) = Nothing
                                            Next i

                                        Next
                                    End If

                                    ' Same gathering as for FA, into ArrayC with fields 1 to 4.
                                    If keyNquadroSA > 0 Then
                                        For iSchedaSA As Integer = 1 To keyNquadroSA
                                            For Each ElementoSA As SA In Me.NquadroSA
                                                If ElementoSA.SAModulo = iSchedaSA Then
                                                    For iSA As Integer = 1 To UBound(ArrayC)
                                                        If ElementoSA.SACampo = iSA Then
                                                            ArrayC(iSA) = ElementoSA.SADato

                                                        End If
                                                    Next
                                                End If

                                            Next

                                            ScriviSA(IDFrontespizio, CodAnaAzienda, ArrayC)
                                            'azzero matrice dati SA
                                            For i As Integer = 1 To UBound(ArrayC)
                                                ArrayC(i) = Nothing
                                            Next i

                                        Next
                                    End If

                                    ' BL items carry six-digit field codes, so this block maps
                                    ' each code to a buffer slot one by one instead of using the
                                    ' field number as the index.
                                    If keyNquadroBL > 0 Then
                                        For iSchedaBL As Integer = 1 To keyNquadroBL
                                            For Each ElementoBL As BL In Me.NquadroBL
                                                If ElementoBL.BLModulo = iSchedaBL Then


                                                    ' For codes 1001, 1002, 1004, 1007, 1008 and 1010,
                                                    ' the value is appended with every "+" removed, so a
                                                    ' value split over entries, such as "ABC" then
                                                    ' "+DEF", is rebuilt as "ABCDEF". The other codes
                                                    ' overwrite, so the last entry wins.
                                                    If ElementoBL.BLCampo = 1001 Then ArrayB(1) = ArrayB(1) + Replace(ElementoBL.BLDato, "+", "")
                                                    If ElementoBL.BLCampo = 1002 Then ArrayB(2) = ArrayB(2) + Replace(ElementoBL.BLDato, "+", "")


                                                    If ElementoBL.BLCampo = 1003 Then ArrayB(3) = ElementoBL.BLDato
                                                    If ElementoBL.BLCampo = 1004 Then ArrayB(4) = ArrayB(4) + Replace(ElementoBL.BLDato, "+", "")
                                                    If ElementoBL.BLCampo = 1005 Then ArrayB(5) = ElementoBL.BLDato
                                                    If ElementoBL.BLCampo = 1006 Then ArrayB(6) = ElementoBL.BLDato
                                                    If ElementoBL.BLCampo = 1007 Then ArrayB(7) = ArrayB(7) + Replace(ElementoBL.BLDato, "+", "")
                                                    If ElementoBL.BLCampo = 1008 Then ArrayB(8) = ArrayB(8) + Replace(ElementoBL.BLDato, "+", "")

                                                    If ElementoBL.BLCampo = 1009 Then ArrayB(9) = ElementoBL.BLDato
                                                    If ElementoBL.BLCampo = 1010 Then ArrayB(10) = ArrayB(10) + Replace(ElementoBL.BLDato, "+", "")

                                                    ' Codes 2001-2004 go to slots 11-14, 3001-3002 to
                                                    ' 15-16, 4001-4002 to 17-18, 5001-5002 to 19-20,
                                                    ' 6001-6002 to 21-22, 7001 to 23 and 8001-8002 to
                                                    ' 24-25. Any other code is dropped.
                                                    If ElementoBL.BLCampo = 2001 Then ArrayB(11) = ElementoBL.BLDato
                                                    If ElementoBL.BLCampo = 2002 Then ArrayB(12) = ElementoBL.BLDato
                                                    If ElementoBL.BLCampo = 2003 Then ArrayB(13) = ElementoBL.BLDato
                                                    If ElementoBL.BLCampo = 2004 Then ArrayB(14) = ElementoBL.BLDato

                                                    If ElementoBL.BLCampo = 3001 Then ArrayB(15) = ElementoBL.BLDato
                                                    If ElementoBL.BLCampo = 3002 Then ArrayB(16) = ElementoBL.BLDato

                                                    If ElementoBL.BLCampo = 4001 Then ArrayB(17) = ElementoBL.BLDato
                                                    If ElementoBL.BLCampo = 4002 Then ArrayB(18) = ElementoBL.BLDato

                                                    If ElementoBL.BLCampo = 5001 Then ArrayB(19) = ElementoBL.BLDato

                                                    If ElementoBL.BLCampo = 5002 Then ArrayB(20) = ElementoBL.BLDato

                                                    If ElementoBL.BLCampo = 6001 Then ArrayB(21) = ElementoBL.BLDato
                                                    If ElementoBL.BLCampo = 6002 Then ArrayB(22) = ElementoBL.BLDato

                                                    If ElementoBL.BLCampo = 7001 Then ArrayB(23) = ElementoBL.BLDato


                                                    If ElementoBL.BLCampo = 8001 Then ArrayB(24) = ElementoBL.BLDato
                                                    If ElementoBL.BLCampo = 8002 Then ArrayB(25) = ElementoBL.BLDato

                                                End If
                                            Next

                                            ScriviBL(IDFrontespizio, CodAnaAzienda, ArrayB)
                                            'azzero matrice dati BL
                                            For i As Integer = 1 To UBound(ArrayB)
                                                ArrayB(i) = Nothing
                                            Next i

                                        Next
                                    End If

                                End If

                                'SALVO I DATI DI FE, NE, DF, FR, NR, FN, TU E SE
                                If DatiFEEliminati = True Then

                                    ' FE modules are gathered by field number into ArrayFE, fields
                                    ' 1 to 12. This block and the seven after it run only once a D
                                    ' line has set DatiFEEliminati.
                                    If keyNquadroFE > 0 Then
                                        For iSchedaFE As Integer = 1 To keyNquadroFE
                                            For Each ElementoFE As FE In Me.NquadroFE
                                                If ElementoFE.FEModulo = iSchedaFE Then
                                                    For iFE As Integer = 1 To UBound(ArrayFE)
                                                        If ElementoFE.FECampo = iFE Then
                                                            ArrayFE(iFE) = ElementoFE.FEDato

                                                        End If
                                                    Next
                                                End If

                                            Next
                                            ScriviFE(IDFrontespizio, CodAnaAzienda, ArrayFE)
                                            'azzero matrice dati FE
                                            For i As Integer = 1 To UBound(ArrayFE)
                                                ArrayFE(i) = Nothing
                                            Next i
                                        Next
                                    End If

                                    ' NE uses fields 1 to 8. A field number above 8 never matches
                                    ' the inner loop and is dropped.
                                    If keyNquadroNE > 0 Then
                                        For iSchedaNE As Integer = 1 To keyNquadroNE
                                            For Each ElementoNE As NE In Me.NquadroNE
                                                If ElementoNE.NEModulo = iSchedaNE Then
                                                    For iNE As Integer = 1 To UBound(ArrayNE)
                                                        If ElementoNE.NECampo = iNE Then
                                                            ArrayNE(iNE) = ElementoNE.NEDato

                                                        End If
                                                    Next
                                                End If

                                            Next
                                            ScriviNE(IDFrontespizio, CodAnaAzienda, ArrayNE)
                                            'azzero matrice dati NE
                                            For i As Integer = 1 To UBound(ArrayNE)
                                                ArrayNE(i) = Nothing
                                            Next i
                                        Next
                                    End If

                                    ' DF uses fields 1 to 5. Its buffer is cleared after each
                                    ' module, like the others, so a module without a field writes
                                    ' "" for it.
                                    If keyNquadroDF > 0 Then
                                        For iSchedaDF As Integer = 1 To keyNquadroDF
                                            For Each ElementoDF As DF In Me.NquadroDF
                                                If ElementoDF.DFModulo = iSchedaDF Then
                                                    For iDF As Integer = 1 To UBound(ArrayDF)
                                                        If ElementoDF.DFCampo = iDF Then
                                                            ArrayDF(iDF) = ElementoDF.DFDato

                                                        End If
                                                    Next
                                                End If

                                            Next
                                            ScriviDF(IDFrontespizio, CodAnaAzienda, ArrayDF)
                                            For i As Integer = 1 To UBound(ArrayDF)
                                                ArrayDF(i) = Nothing
                                            Next i
                                        Next
                                    End If

                                    ' FR uses fields 1 to 10, each overwritten by the last
                                    ' matching item of the module.
                                    If keyNquadroFR > 0 Then
                                        For iSchedaFR As Integer = 1 To keyNquadroFR
                                            For Each ElementoFR As FR In Me.NquadroFR
                                                If ElementoFR.FRModulo = iSchedaFR Then
                                                    For iFR As Integer = 1 To UBound(ArrayFR)
                                                        If ElementoFR.FRCampo = iFR Then
                                                            ArrayFR(iFR) = ElementoFR.FRDato

                                                        End If
                                                    Next
                                                End If

                                            Next

                                            ScriviFR(IDFrontespizio, CodAnaAzienda, ArrayFR)
                                            'azzero matrice dati FR
                                            For i As Integer = 1 To UBound(ArrayFR)
                                                ArrayFR(i) = Nothing
                                            Next i
                                        Next
                                    End If

                                    ' NR uses fields 1 to 6. An NR module with no stored items
                                    ' still writes one row of empty values, because each module
                                    ' number up to the counter is written.
                                    If keyNquadroNR > 0 Then
                                        For iSchedaNR As Integer = 1 To keyNquadroNR
                                            For Each ElementoNR As NR In Me.NquadroNR
                                                If ElementoNR.NRModulo = iSchedaNR Then
                                                    For iNR As Integer = 1 To UBound(ArrayNR)
                                                        If ElementoNR.NRCampo = iNR Then
                                                            ArrayNR(iNR) = ElementoNR.NRDato

                                                        End If
                                                    Next

                                                End If

                                            Next
                                            ScriviNR(IDFrontespizio, CodAnaAzienda, ArrayNR)
                                            'azzero matrice dati NR
                                            For i As Integer = 1 To UBound(ArrayNR)
                                                ArrayNR(i) = Nothing
                                            Next i
                                        Next
                                    End If

                                    ' FN uses fields 1 to 17 and mixes joined and overwritten
                                    ' fields, as selected below.
                                    If keyNquadroFN > 0 Then
                                        For iSchedaFN As Integer = 1 To keyNquadroFN
                                            For Each ElementoFN As FN In Me.NquadroFN
                                                If ElementoFN.FNModulo = iSchedaFN Then
                                                    For iFN As Integer = 1 To UBound(ArrayFN)
                                                        If ElementoFN.FNCampo = iFN Then
                                                            Select Case iFN
                                                                ' Fields 1, 2, 4, 7, 8 and 10 are the text columns
                                                                ' that ScriviFN caps with Mid. They are joined with
                                                                ' "+" removed, so "AB" then "+CD" give "ABCD"; the
                                                                ' other fields keep the last value.
                                                                Case 1, 2, 4, 7, 8, 10
                                                                    ArrayFN(iFN) = ArrayFN(iFN) + Replace(ElementoFN.FNDato, "+", "")
                                                                Case Else
                                                                    ArrayFN(iFN) = ElementoFN.FNDato
                                                            End Select
                                                        End If
                                                    Next
                                                End If

                                            Next
                                            ScriviFN(IDFrontespizio, CodAnaAzienda, ArrayFN)
                                            'azzero matrice dati FN
                                            For i As Integer = 1 To UBound(ArrayFN)
                                                ArrayFN(i) = Nothing
                                            Next i
                                        Next
                                    End If

                                    ' TU uses fields 1 to 14 and joins a different set of fields
                                    ' than FN and SE.
                                    If keyNquadroTU > 0 Then
                                        For iSchedaTU As Integer = 1 To keyNquadroTU
                                            For Each ElementoTU As TU In Me.NquadroTU
                                                If ElementoTU.TUModulo = iSchedaTU Then
                                                    For iTU As Integer = 1 To UBound(ArrayTU)
                                                        If ElementoTU.TUCampo = iTU Then
                                                            Select Case iTU
                                                                ' The joined fields here are 1, 2, 4, 6 and 8, which
                                                                ' ScriviTU stores as COGNOME, NOME, COMUNE_NASCITA,
                                                                ' CITTA_ESTERO_RESIDENZA and INDIRIZZO_RESIDENZA.
                                                                Case 1, 2, 4, 6, 8
                                                                    ArrayTU(iTU) = ArrayTU(iTU) + Replace(ElementoTU.TUDato, "+", "")
                                                                Case Else
                                                                    ArrayTU(iTU) = ElementoTU.TUDato

                                                            End Select
                                                        End If
                                                    Next
                                                End If

                                            Next
                                            ScriviTU(IDFrontespizio, CodAnaAzienda, ArrayTU)
                                            For i As Integer = 1 To UBound(ArrayTU)
                                                ArrayTU(i) = Nothing
                                            Next i
                                        Next
                                    End If

                                    ' SE uses fields 1 to 17 and joins the same fields as FN.
                                    If keyNquadroSE > 0 Then
                                        For iSchedaSE As Integer = 1 To keyNquadroSE
                                            For Each ElementoSE As SE In Me.NquadroSE
                                                If ElementoSE.SEModulo = iSchedaSE Then
                                                    For iSE As Integer = 1 To UBound(ArraySE)
                                                        If ElementoSE.SECampo = iSE Then

                                                            Select Case iSE
                                                                Case 1, 2, 4, 7, 8, 10
                                                                    ArraySE(iSE) = ArraySE(iSE) + Replace(ElementoSE.SEDato, "+", "")
                                                                Case Else
                                                                    ArraySE(iSE) = ElementoSE.SEDato
                                                            End Select

                                                        End If

                                                    Next
                                                End If

                                            Next
                                            ScriviSE(IDFrontespizio, CodAnaAzienda, ArraySE)
                                            'azzero matrice dati SE
                                            For i As Integer = 1 To UBound(ArraySE)
                                                ArraySE(i) = Nothing
                                            Next i
                                        Next
                                    End If
                                End If

                            ' A C line only collects. Each entry whose first two characters are
                            ' FA, SA or BL is stored with its module and field number, and any
                            ' other code is skipped. Nothing is written until the E line.
                            Case "C"
                                D1 = True
                                Dim StartPos As Integer = 90
                                Dim iFor As Integer = 1
                                For iFor = 1 To 75
                                    ArrayRF(iFor) = Trim(Mid(strAPP, StartPos, 24))
                                    StartPos = StartPos + 24
                                Next

                                For iFor = 1 To 75

                                    Select Case Trim(Mid(ArrayRF(iFor), 1, 2))
                                        Case "FA"

                                            ' The counter becomes 1 at the group's first FA entry.
                                            ' A new module starts when a field number does not
                                            ' rise above the last one: fields 1, 2, 16 and then 1
                                            ' fall into modules 1, 1, 1 and 2. Because ID_FA
                                            ' survives between lines, a line ending at field 10
                                            ' followed by one starting at field 11 stays in one
                                            ' module.
                                            If keyNquadroFA = 0 Then keyNquadroFA = 1

                                            If ID_FA <> 0 Then
                                                If CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) <> 0 Then
                                                    If ID_FA >= CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) Then keyNquadroFA += 1
                                                End If
                                            End If

                                            ' The field number comes from characters 6-8 of the
                                            ' entry and the value from characters 9-24. Field 0 is
                                            ' neither stored nor remembered. A non-numeric field
                                            ' number makes CLng throw and ends the import through
                                            ' the Catch.
                                            If CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) <> 0 Then
                                                NquadroFA.Add(New FA(keyNquadroFA, CLng(Trim(Mid(ArrayRF(iFor), 6, 3))), Trim(Mid(ArrayRF(iFor), 9, 16))))
                                                ID_FA = CLng(Trim(Mid(ArrayRF(iFor), 6, 3)))
                                            End If

                                        Case "SA"

                                            ' SA follows the same module rule as FA, with field
                                            ' numbers from characters 6-8.
                                            If keyNquadroSA = 0 Then keyNquadroSA = 1
                                            If ID_SA <> 0 Then
                                                If CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) <> 0 Then
                                                    If ID_SA >= CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) Then keyNquadroSA += 1
                                                End If
                                            End If

                                            If CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) <> 0 Then
                                                NquadroSA.Add(New SA(keyNquadroSA, CLng(Trim(Mid(ArrayRF(iFor), 6, 3))), Trim(Mid(ArrayRF(iFor), 9, 16))))
                                                ID_SA = CLng(Trim(Mid(ArrayRF(iFor), 6, 3)))
                                            End If

                                        Case "BL"

                                            ' BL field codes are read from characters 3-8, so
                                            ' "001001" gives 1001, and codes rise from 1001 to
                                            ' 8002 within a module. An entry whose value starts
                                            ' with "+" never opens a module, even when its code
                                            ' repeats. For example, 1001 "ABC" followed by 1001
                                            ' "+DEF" stay in one module and are joined when
                                            ' written.
                                            If keyNquadroBL = 0 Then keyNquadroBL = 1
                                            If ID_BL <> 0 Then
                                                If CLng(Trim(Mid(ArrayRF(iFor), 3, 6))) <> 0 Then
                                                    If ID_BL >= CLng(Trim(Mid(ArrayRF(iFor), 3, 6))) Then
                                                        If Trim(Mid(ArrayRF(iFor), 9, 1)) <> "+" Then
                                                            keyNquadroBL += 1
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            If CLng(Trim(Mid(ArrayRF(iFor), 3, 6))) <> 0 Then
                                                NquadroBL.Add(New BL(keyNquadroBL, CLng(Trim(Mid(ArrayRF(iFor), 3, 6))), Trim(Mid(ArrayRF(iFor), 9, 16))))
                                                ID_BL = CLng(Trim(Mid(ArrayRF(iFor), 3, 6)))
                                            End If

                                    End Select
                                    Continue For
                                Next

                                Continue Do

                            ' A D line does the same for the FE, NE, DF, FR, NR, FN, TU and SE
                            ' entries, and sets DatiFEEliminati, the flag the E branch checks.
                            ' Like D1, this flag is never cleared.
                            Case "D"
                                DatiFEEliminati = True
                                Dim StartPos As Integer = 90
                                Dim iFor As Integer = 1

                                For iFor = 1 To 75
                                    ArrayRF(iFor) = Trim(Mid(strAPP, StartPos, 24))
                                    StartPos = StartPos + 24
                                Next


                                For iFor = 1 To 75
                                    Select Case Trim(Mid(ArrayRF(iFor), 1, 2))

                                        Case "FE"

                                            ' FE, NE, DF, FR and NR use the FA rule: a field
                                            ' number that is not above the previous one opens a
                                            ' new module.
                                            If keyNquadroFE = 0 Then keyNquadroFE = 1
                                            If ID_FE <> 0 Then
                                                If CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) <> 0 Then
                                                    If ID_FE >= CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) Then keyNquadroFE += 1
                                                End If
                                            End If

                                            If CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) <> 0 Then
                                                NquadroFE.Add(New FE(keyNquadroFE, CLng(Trim(Mid(ArrayRF(iFor), 6, 3))), Trim(Mid(ArrayRF(iFor), 9, 16))))
                                                ID_FE = CLng(Trim(Mid(ArrayRF(iFor), 6, 3)))
                                            End If

                                        Case "NE"

                                            If keyNquadroNE = 0 Then keyNquadroNE = 1
                                            If ID_NE <> 0 Then
                                                If CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) <> 0 Then
                                                    If ID_NE >= CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) Then keyNquadroNE += 1
                                                End If
                                            End If

                                            If CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) <> 0 Then
                                                NquadroNE.Add(New NE(keyNquadroNE, CLng(Trim(Mid(ArrayRF(iFor), 6, 3))), Trim(Mid(ArrayRF(iFor), 9, 16))))
                                                ID_NE = CLng(Trim(Mid(ArrayRF(iFor), 6, 3)))
                                            End If
                                        Case "DF"

                                            If keyNquadroDF = 0 Then keyNquadroDF = 1
                                            If ID_DF <> 0 Then
                                                If CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) <> 0 Then
                                                    If ID_DF >= CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) Then keyNquadroDF += 1
                                                End If
                                            End If

                                            If CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) <> 0 Then
                                                NquadroDF.Add(New DF(keyNquadroDF, CLng(Trim(Mid(ArrayRF(iFor), 6, 3))), Trim(Mid(ArrayRF(iFor), 9, 16))))
                                                ID_DF = CLng(Trim(Mid(ArrayRF(iFor), 6, 3)))
                                            End If
                                        Case "FR"

                                            If keyNquadroFR = 0 Then keyNquadroFR = 1
                                            If ID_FR <> 0 Then
                                                If CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) <> 0 Then
                                                    If ID_FR >= CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) Then keyNquadroFR += 1
                                                End If
                                            End If

                                            If CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) <> 0 Then
                                                NquadroFR.Add(New FR(keyNquadroFR, CLng(Trim(Mid(ArrayRF(iFor), 6, 3))), Trim(Mid(ArrayRF(iFor), 9, 16))))
                                                ID_FR = CLng(Trim(Mid(ArrayRF(iFor), 6, 3)))
                                            End If
                                        Case "NR"

                                            If keyNquadroNR = 0 Then keyNquadroNR = 1
                                            If ID_NR <> 0 Then
                                                If CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) <> 0 Then
                                                    If ID_NR >= CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) Then keyNquadroNR += 1
                                                End If
                                            End If

                                            If CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) <> 0 Then
                                                NquadroNR.Add(New NR(keyNquadroNR, CLng(Trim(Mid(ArrayRF(iFor), 6, 3))), Trim(Mid(ArrayRF(iFor), 9, 16))))
                                                ID_NR = CLng(Trim(Mid(ArrayRF(iFor), 6, 3)))
                                            End If
                                        Case "FN"

                                            ' FN, TU and SE add the BL rule for values starting
                                            ' with "+", but read their field numbers from
                                            ' characters 6-8.
                                            If keyNquadroFN = 0 Then keyNquadroFN = 1
                                            If ID_FN <> 0 Then
                                                If CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) <> 0 Then
                                                    If ID_FN >= CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) Then
                                                        If Trim(Mid(ArrayRF(iFor), 9, 1)) <> "+" Then
                                                            keyNquadroFN += 1
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            If CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) <> 0 Then
                                                NquadroFN.Add(New FN(keyNquadroFN, CLng(Trim(Mid(ArrayRF(iFor), 6, 3))), Trim(Mid(ArrayRF(iFor), 9, 16))))
                                                ID_FN = CLng(Trim(Mid(ArrayRF(iFor), 6, 3)))
                                            End If
                                        Case "TU"

                                            If keyNquadroTU = 0 Then keyNquadroTU = 1
                                            If ID_TU <> 0 Then
                                                If CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) <> 0 Then
                                                    If ID_TU >= CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) Then
                                                        If Trim(Mid(ArrayRF(iFor), 9, 1)) <> "+" Then
                                                            keyNquadroTU += 1
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            If CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) <> 0 Then
                                                NquadroTU.Add(New TU(keyNquadroTU, CLng(Trim(Mid(ArrayRF(iFor), 6, 3))), Trim(Mid(ArrayRF(iFor), 9, 16))))
                                                ID_TU = CLng(Trim(Mid(ArrayRF(iFor), 6, 3)))
                                            End If

                                        Case "SE"

                                            If keyNquadroSE = 0 Then keyNquadroSE = 1
                                            If ID_SE <> 0 Then
                                                If CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) <> 0 Then
                                                    If ID_SE >= CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) Then
                                                        If Trim(Mid(ArrayRF(iFor), 9, 1)) <> "+" Then
                                                            keyNquadroSE += 1
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            If CLng(Trim(Mid(ArrayRF(iFor), 6, 3))) <> 0 Then
                                                NquadroSE.Add(New SE(keyNquadroSE, CLng(Trim(Mid(ArrayRF(iFor), 6, 3))), Trim(Mid(ArrayRF(iFor), 9, 16))))
                                                ID_SE = CLng(Trim(Mid(ArrayRF(iFor), 6, 3)))
                                            End If
                                    End Select
                                Next

                        End Select
                    Loop Until strAPP Is Nothing
                    sr.Close()


                    ' AbilitaAzione only tells whether a non-blank line was read, not whether any
                    ' row was written.
                    If AbilitaAzione = True Then
                        MsgBox("Importazione file terminata.", vbInformation + vbOKOnly, Me.Text)
                    Else
                        MsgBox("Nessun record trovato nel file.", vbExclamation + vbOKOnly, Me.Text)
                    End If

                    Me.Cursor = Cursors.Default
                    Me.Enabled = True
                    ' On success the form closes itself, which through FormClosed also disposes
                    ' it.
                    Me.Close()
                End Using
            Catch ex As Exception
                ' Any exception thrown while reading or saving ends up here. The form is
                ' re-enabled and left open, and rows saved before the failure are kept.
                MsgBox("Errore durante la lettura del file. " & ex.Message, vbExclamation + vbOKOnly, "Controllo file scambi,cee")
                Me.Cursor = Cursors.Default
                Me.Enabled = True
                Exit Sub
            End Try
        End If
    End Sub

    Private Sub cmdAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnnulla.Click
        Me.Close()
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ApriLink("http://www.softwarehouse.example/prodotti/spesometro/faq.aspx#15")
    End Sub

    Private Sub frmImportaFile_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Disposing on close frees the form whether Importa or cmdAnnulla closed it.
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Appends one row to FA for header ID. PROGRESSIVO is the number of rows already stored for
    ''' that ID plus one, so successive modules of a group are numbered 1, 2, 3 and so on. Dato is
    ''' read from index 1, as the caller filled it.
    ''' </summary>
    Private Sub ScriviFA(ByVal ID As Long, ByVal CodiceAna As String, ByVal ParamArray Dato() As String)
        On Error GoTo errScriviFE
        Dim RsFE As New ADODB.Recordset
        Dim LastID As Long = 0
        ' ID in the filter is the header ID, not a row key. All rows of one header share it, and
        ' PROGRESSIVO tells them apart.
        RsFE.Open("SELECT * FROM FA WHERE ID=" & ID & "", Base, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not RsFE.EOF Then
            ' MoveLast and then MoveFirst make the provider visit every row, so RecordCount holds
            ' the full count. With 2 rows already stored for this ID the new row gets PROGRESSIVO
            ' 3; with none, LastID stays 0 and it gets 1.
            RsFE.MoveLast()
            RsFE.MoveFirst()
            LastID = RsFE.RecordCount

        End If
        ' An array passed to a ParamArray parameter is used as it is, so this loop also replaces
        ' Nothing in the caller's buffer. Afterwards Mid, csLong and csX always receive a string.
        For i As Integer = LBound(Dato) To UBound(Dato)
            If IsNothing(Dato(i)) Then Dato(i) = ""
        Next i

        RsFE.AddNew()
        RsFE.Fields("ID").Value = ID
        RsFE.Fields("CodiceAna").Value = CodiceAna
        RsFE.Fields("PROGRESSIVO").Value = LastID + 1

        ' Mid caps each text value at its column width, 11 characters here and 16 for CF. Shorter
        ' values pass through unchanged.
        RsFE.Fields("PIVA").Value = Mid(Dato(1), 1, 11)
        RsFE.Fields("CF").Value = Mid(Dato(2), 1, 16)
        RsFE.Fields("DOC_RIEPILOGATIVO").Value = csX(Dato(3))

        RsFE.Fields("N_ATTIVE").Value = csLong(Dato(4))

        RsFE.Fields("N_PASSIVE").Value = csLong(Dato(5))

        RsFE.Fields("NOLEGGIO_LEASING").Value = Dato(6)

        RsFE.Fields("ATTIVE_IMPONIBILE").Value = csLong(Dato(7))

        RsFE.Fields("ATTIVE_IMPOSTA").Value = csLong(Dato(8))

        RsFE.Fields("ATTIVE_IVA_NO_ESPOSTA").Value = csLong(Dato(9))

        RsFE.Fields("ATTIVE_NC").Value = csLong(Dato(10))

        RsFE.Fields("ATTIVE_IMPOSTA_NC").Value = csLong(Dato(11))

        RsFE.Fields("PASSIVE_IMPONIBILE").Value = csLong(Dato(12))

        RsFE.Fields("PASSIVE_IMPOSTA").Value = csLong(Dato(13))

        RsFE.Fields("PASSIVE_IVA_NO_ESPOSTA").Value = csLong(Dato(14))

        RsFE.Fields("PASSIVE_NC").Value = csLong(Dato(15))

        RsFE.Fields("PASSIVE_IMPOSTA_NC").Value = csLong(Dato(16))

        RsFE.Update()
        RsFE.Close()
        Exit Sub
errScriviFE:
        ' When GestioneERRORE answers "N", Resume Next continues with the statement after the one
        ' that failed, so a bad field is skipped and Update is still reached. Any other answer
        ' goes to End Sub without calling Update.
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " " & "ScriviFA", False) = "N" Then Resume Next
    End Sub
    ''' <summary>
    ''' Writes one SA row from four values. NOLEGGIO_LEASING keeps only the first character of the
    ''' value, and an empty value stays "".
    ''' </summary>
    Private Sub ScriviSA(ByVal ID As Long, ByVal CodiceAna As String, ByVal ParamArray Dato() As String)
        On Error GoTo errScriviFE
        Dim RsFE As New ADODB.Recordset
        Dim LastID As Long = 0
        RsFE.Open("SELECT * FROM SA WHERE ID=" & ID & "", Base, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not RsFE.EOF Then
            RsFE.MoveLast()
            RsFE.MoveFirst()
            LastID = RsFE.RecordCount

        End If
        For i As Integer = LBound(Dato) To UBound(Dato)
            If IsNothing(Dato(i)) Then Dato(i) = ""
        Next i

        RsFE.AddNew()
        RsFE.Fields("ID").Value = ID
        RsFE.Fields("CodiceAna").Value = CodiceAna
        RsFE.Fields("PROGRESSIVO").Value = LastID + 1

        RsFE.Fields("CF").Value = Mid(Dato(1), 1, 16)
        RsFE.Fields("N_OPERAZIONI").Value = csLong(Dato(2))
        RsFE.Fields("IMPORTO").Value = csLong(Dato(3))
        ' The same PROGRESSIVO counting and error handling as ScriviFA apply to this and every
        ' later Scrivi routine.
        RsFE.Fields("NOLEGGIO_LEASING").Value = Mid(Dato(4), 1, 1)

        RsFE.Update()
        RsFE.Close()
        Exit Sub
errScriviFE:
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " " & "ScriviSA", False) = "N" Then Resume Next
    End Sub

    ''' <summary>
    ''' Writes one BL row from the 25 slots filled by the code mapping in Importa. Slots 1, 2, 4, 7,
    ''' 8 and 10 arrive already joined, and Mid caps them here.
    ''' </summary>
    Private Sub ScriviBL(ByVal ID As Long, ByVal CodiceAna As String, ByVal ParamArray Dato() As String)
        On Error GoTo errScrivi
        Dim RsFE As New ADODB.Recordset
        Dim LastID As Long = 0
        RsFE.Open("SELECT * FROM BL WHERE ID=" & ID & "", Base, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not RsFE.EOF Then
            RsFE.MoveLast()
            RsFE.MoveFirst()
            LastID = RsFE.RecordCount

        End If
        For i As Integer = LBound(Dato) To UBound(Dato)
            If IsNothing(Dato(i)) Then Dato(i) = ""
        Next i
        RsFE.AddNew()
        RsFE.Fields("ID").Value = ID
        RsFE.Fields("CodiceAna").Value = CodiceAna
        RsFE.Fields("PROGRESSIVO").Value = LastID + 1

        RsFE.Fields("COGNOME").Value = Mid(Dato(1), 1, 24)
        RsFE.Fields("NOME").Value = Mid(Dato(2), 1, 20)
        ' A birth date of "00000000" or non-digit text is stored as ""; eight digits are stored
        ' with slashes added.
        RsFE.Fields("DATA_NASCITA").Value = csData(Dato(3))
        RsFE.Fields("COMUNE_NASCITA").Value = Mid(Dato(4), 1, 40)

        RsFE.Fields("PROVINCIA_NASCITA").Value = Dato(5)
        RsFE.Fields("STATO_ESTERO_DOMICILIO").Value = Dato(6)
        RsFE.Fields("DENOMINAZIONE").Value = Mid(Dato(7), 1, 60)
        RsFE.Fields("CITTA_SEDE_LEGALE").Value = Mid(Dato(8), 1, 40)
        RsFE.Fields("STATO_ESTERO_SEDE_LEGALE").Value = Dato(9)
        RsFE.Fields("INDIRIZZO_SEDE_LEGALE").Value = Mid(Dato(10), 1, 40)
        RsFE.Fields("CODICE_IVA").Value = Mid(Dato(11), 1, 16)


        RsFE.Fields("OP_BL").Value = csX(Dato(12))
        RsFE.Fields("OP_NO_RESIDENTI").Value = csX(Dato(13))
        RsFE.Fields("ACQ_SERVIZI_NO_RESIDENTI").Value = csX(Dato(14))
        RsFE.Fields("A_IMPONIBILE").Value = csLong(Dato(15))
        RsFE.Fields("A_IMPOSTA").Value = csLong(Dato(16))
        RsFE.Fields("A_IMPORTO_BENI").Value = csLong(Dato(17))
        RsFE.Fields("A_IMPORTO_SERVIZI").Value = csLong(Dato(18))
        RsFE.Fields("A_NC_IMPONIBILE").Value = csLong(Dato(19))
        RsFE.Fields("A_NC_IMPOSTA").Value = csLong(Dato(20))
        RsFE.Fields("P_IMPONIBILE").Value = csLong(Dato(21))
        RsFE.Fields("P_IMPOSTA").Value = csLong(Dato(22))
        RsFE.Fields("P_IMPORTO_NO_IVA").Value = csLong(Dato(23))
        RsFE.Fields("P_NC_IMPONIBILE").Value = csLong(Dato(24))
        RsFE.Fields("P_NC_IMPOSTA").Value = csLong(Dato(25))
        ' ID_ANA is always set to 0 for imported rows.
        RsFE.Fields("ID_ANA").Value = 0


        RsFE.Update()
        RsFE.Close()
        Exit Sub
errScrivi:
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " " & "ScriviBL", False) = "N" Then Resume Next
    End Sub
    ''' <summary>
    ''' Writes one FE row from 12 fields. The flag fields go through csX, so only "1" stores "X".
    ''' </summary>
    Private Sub ScriviFE(ByVal ID As Long, ByVal CodiceAna As String, ByVal ParamArray Dato() As String)
        On Error GoTo errScriviFE
        Dim RsFE As New ADODB.Recordset
        Dim LastID As Long = 0
        RsFE.Open("SELECT * FROM FE WHERE ID=" & ID & "", Base, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not RsFE.EOF Then
            RsFE.MoveLast()
            RsFE.MoveFirst()
            LastID = RsFE.RecordCount

        End If
        For i As Integer = LBound(Dato) To UBound(Dato)
            If IsNothing(Dato(i)) Then Dato(i) = ""
        Next i

        RsFE.AddNew()
        RsFE.Fields("ID").Value = ID
        RsFE.Fields("CodiceAna").Value = CodiceAna
        RsFE.Fields("PROGRESSIVO").Value = LastID + 1

        RsFE.Fields("PARTITA_IVA").Value = Mid(Dato(1), 1, 11)
        RsFE.Fields("CODICE_FISCALE").Value = Mid(Dato(2), 1, 16)
        RsFE.Fields("DOC_RIEPILOGATIVO").Value = csX(Dato(3))
        RsFE.Fields("IVA_NON_ESPOSTA").Value = csX(Dato(4))
        ' NOLEGGIO_LEASING is stored without a Mid cap, unlike in ScriviSA and ScriviFN.
        RsFE.Fields("NOLEGGIO_LEASING").Value = Dato(5)
        RsFE.Fields("AUTOFATTURA").Value = csX(Dato(6))
        RsFE.Fields("DATA_DOC").Value = csData(Dato(7))
        RsFE.Fields("DATA_REG").Value = csData(Dato(8))
        RsFE.Fields("N_DOC").Value = Mid(Dato(9), 1, 16)
        RsFE.Fields("IMPORTO").Value = csLong(Dato(10))
        RsFE.Fields("IMPOSTA").Value = csLong(Dato(11))
        RsFE.Fields("CONFERMA_IMPORTO").Value = csX(Dato(12))

        RsFE.Update()
        RsFE.Close()
        Exit Sub
errScriviFE:
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " " & "ScriviFE", False) = "N" Then Resume Next
    End Sub
    ''' <summary>
    ''' Writes one NE row from 8 fields: two identifiers capped at 11 and 16 characters, two dates,
    ''' a document number, two amounts and a flag.
    ''' </summary>
    Private Sub ScriviNE(ByVal ID As Long, ByVal CodiceAna As String, ByVal ParamArray Dato() As String)
        On Error GoTo errScrivi
        Dim RsFE As New ADODB.Recordset
        Dim LastID As Long = 0
        RsFE.Open("SELECT * FROM NE WHERE ID=" & ID & "", Base, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not RsFE.EOF Then
            RsFE.MoveLast()
            RsFE.MoveFirst()
            LastID = RsFE.RecordCount

        End If
        For i As Integer = LBound(Dato) To UBound(Dato)
            If IsNothing(Dato(i)) Then Dato(i) = ""
        Next i
        RsFE.AddNew()
        RsFE.Fields("ID").Value = ID
        RsFE.Fields("CodiceAna").Value = CodiceAna
        RsFE.Fields("PROGRESSIVO").Value = LastID + 1

        RsFE.Fields("PARTITA_IVA").Value = Mid(Dato(1), 1, 11)
        RsFE.Fields("CODICE_FISCALE").Value = Mid(Dato(2), 1, 16)

        RsFE.Fields("DATA_DOC").Value = csData(Dato(3))
        RsFE.Fields("DATA_REG").Value = csData(Dato(4))
        RsFE.Fields("N_DOC").Value = Mid(Dato(5), 1, 16)
        RsFE.Fields("IMPORTO").Value = csLong(Dato(6))
        RsFE.Fields("IMPOSTA").Value = csLong(Dato(7))
        RsFE.Fields("CONFERMA_IMPORTO").Value = csX(Dato(8))

        RsFE.Update()
        RsFE.Close()
        Exit Sub
errScrivi:
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " " & "ScriviNE", False) = "N" Then Resume Next
    End Sub
    ''' <summary>
    ''' Writes one DF row from 5 fields: CF, operation date, amount, NOLEGGIO_LEASING as read and a
    ''' flag.
    ''' </summary>
    Private Sub ScriviDF(ByVal ID As Long, ByVal CodiceAna As String, ByVal ParamArray Dato() As String)
        On Error GoTo errScrivi
        Dim RsFE As New ADODB.Recordset
        Dim LastID As Long = 0
        RsFE.Open("SELECT * FROM DF WHERE ID=" & ID & "", Base, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not RsFE.EOF Then
            RsFE.MoveLast()
            RsFE.MoveFirst()
            LastID = RsFE.RecordCount

        End If
        For i As Integer = LBound(Dato) To UBound(Dato)
            If IsNothing(Dato(i)) Then Dato(i) = ""
        Next i
        RsFE.AddNew()
        RsFE.Fields("ID").Value = ID
        RsFE.Fields("CodiceAna").Value = CodiceAna
        RsFE.Fields("PROGRESSIVO").Value = LastID + 1

        RsFE.Fields("CF").Value = Mid(Dato(1), 1, 16)
        RsFE.Fields("DATA_OP").Value = csData(Dato(2))
        RsFE.Fields("IMPORTO").Value = csLong(Dato(3))
        RsFE.Fields("NOLEGGIO_LEASING").Value = Dato(4)
        RsFE.Fields("CONFERMA_IMPORTO").Value = csX(Dato(5))

        RsFE.Update()
        RsFE.Close()
        Exit Sub
errScrivi:
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " " & "ScriviDF", False) = "N" Then Resume Next
    End Sub

    ''' <summary>
    ''' Writes one FR row from 10 fields. Fields 2, 5, 6, 7 and 10 are flags, turned into "X" or ""
    ''' by csX.
    ''' </summary>
    Private Sub ScriviFR(ByVal ID As Long, ByVal CodiceAna As String, ByVal ParamArray Dato() As String)
        On Error GoTo errScrivi
        Dim RsFE As New ADODB.Recordset
        Dim LastID As Long = 0
        RsFE.Open("SELECT * FROM FR WHERE ID=" & ID & "", Base, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not RsFE.EOF Then
            RsFE.MoveLast()
            RsFE.MoveFirst()
            LastID = RsFE.RecordCount

        End If
        For i As Integer = LBound(Dato) To UBound(Dato)
            If IsNothing(Dato(i)) Then Dato(i) = ""
        Next i

        RsFE.AddNew()
        RsFE.Fields("ID").Value = ID
        RsFE.Fields("CodiceAna").Value = CodiceAna
        RsFE.Fields("PROGRESSIVO").Value = LastID + 1

        RsFE.Fields("PARTITA_IVA").Value = Mid(Dato(1), 1, 11)
        RsFE.Fields("DOC_RIEPILOGATIVO").Value = csX(Dato(2))
        RsFE.Fields("DATA_DOC").Value = csData(Dato(3))
        RsFE.Fields("DATA_REG").Value = csData(Dato(4))
        RsFE.Fields("IVA_NON_ESPOSTA").Value = csX(Dato(5))
        RsFE.Fields("OP_REV_CHARGE").Value = csX(Dato(6))
        RsFE.Fields("AUTOFATTURA").Value = csX(Dato(7))
        RsFE.Fields("IMPORTO").Value = csLong(Dato(8))
        RsFE.Fields("IMPOSTA").Value = csLong(Dato(9))
        RsFE.Fields("CONFERMA_IMPORTO").Value = csX(Dato(10))

        RsFE.Update()
        RsFE.Close()
        Exit Sub
errScrivi:
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " " & "ScriviFR", False) = "N" Then Resume Next
    End Sub

    ''' <summary>
    ''' Writes one NR row from 6 fields. A missing amount is stored as 0 by csLong rather than left
    ''' empty.
    ''' </summary>
    Private Sub ScriviNR(ByVal ID As Long, ByVal CodiceAna As String, ByVal ParamArray Dato() As String)
        On Error GoTo errScrivi
        Dim RsFE As New ADODB.Recordset
        Dim LastID As Long = 0
        RsFE.Open("SELECT * FROM NR WHERE ID=" & ID & "", Base, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not RsFE.EOF Then
            RsFE.MoveLast()
            RsFE.MoveFirst()
            LastID = RsFE.RecordCount

        End If
        For i As Integer = LBound(Dato) To UBound(Dato)
            If IsNothing(Dato(i)) Then Dato(i) = ""
        Next i
        RsFE.AddNew()
        RsFE.Fields("ID").Value = ID
        RsFE.Fields("CodiceAna").Value = CodiceAna
        RsFE.Fields("PROGRESSIVO").Value = LastID + 1


        RsFE.Fields("PARTITA_IVA").Value = Mid(Dato(1), 1, 11)
        RsFE.Fields("DATA_DOC").Value = csData(Dato(2))
        RsFE.Fields("DATA_REG").Value = csData(Dato(3))
        RsFE.Fields("IMPORTO").Value = csLong(Dato(4))
        RsFE.Fields("IMPOSTA").Value = csLong(Dato(5))
        RsFE.Fields("CONFERMA_IMPORTO").Value = csX(Dato(6))

        RsFE.Update()
        RsFE.Close()
        Exit Sub
errScrivi:
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " " & "ScriviNR", False) = "N" Then Resume Next
    End Sub

    ''' <summary>
    ''' Writes one FN row from 17 fields. Province and state codes are capped at 2 and 3 characters.
    ''' </summary>
    Private Sub ScriviFN(ByVal ID As Long, ByVal CodiceAna As String, ByVal ParamArray Dato() As String)
        On Error GoTo errScrivi
        Dim RsFE As New ADODB.Recordset
        Dim LastID As Long = 0
        RsFE.Open("SELECT * FROM FN WHERE ID=" & ID & "", Base, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not RsFE.EOF Then
            RsFE.MoveLast()
            RsFE.MoveFirst()
            LastID = RsFE.RecordCount

        End If
        For i As Integer = LBound(Dato) To UBound(Dato)
            If IsNothing(Dato(i)) Then Dato(i) = ""
        Next i
        RsFE.AddNew()
        RsFE.Fields("ID").Value = ID
        RsFE.Fields("CodiceAna").Value = CodiceAna
        RsFE.Fields("PROGRESSIVO").Value = LastID + 1

        RsFE.Fields("COGNOME").Value = Mid(Dato(1), 1, 24)
        RsFE.Fields("NOME").Value = Mid(Dato(2), 1, 20)
        RsFE.Fields("DATA_NASCITA").Value = csData(Dato(3))
        RsFE.Fields("COMUNE_NASCITA").Value = Mid(Dato(4), 1, 40)
        RsFE.Fields("PROVINCIA_NASCITA").Value = Mid(Dato(5), 1, 2)
        RsFE.Fields("STATO_ESTERO_DOMICILIO").Value = Mid(Dato(6), 1, 3)
        RsFE.Fields("DENOMINAZIONE").Value = Mid(Dato(7), 1, 60)
        RsFE.Fields("CITTA_SEDE_LEGALE").Value = Mid(Dato(8), 1, 40)
        RsFE.Fields("STATO_ESTERO_SEDE_LEGALE").Value = Mid(Dato(9), 1, 3)
        RsFE.Fields("INDIRIZZO_SEDE_LEGALE").Value = Mid(Dato(10), 1, 40)

        RsFE.Fields("DATA_DOC").Value = csData(Dato(11))
        RsFE.Fields("DATA_REG").Value = csData(Dato(12))
        RsFE.Fields("N_DOC").Value = Mid(Dato(13), 1, 16)
        RsFE.Fields("NOLEGGIO_LEASING").Value = Mid(Dato(14), 1, 1)
        RsFE.Fields("IMPORTO").Value = csLong(Dato(15))
        RsFE.Fields("IMPOSTA").Value = csLong(Dato(16))
        RsFE.Fields("CONFERMA_IMPORTO").Value = csX(Dato(17))

        RsFE.Update()
        RsFE.Close()
        Exit Sub
errScrivi:
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " " & "ScriviFN", False) = "N" Then Resume Next
    End Sub

    ''' <summary>
    ''' Writes one TU row from 14 fields, with residence columns in place of the registered-office
    ''' columns of ScriviFN.
    ''' </summary>
    Private Sub ScriviTU(ByVal ID As Long, ByVal CodiceAna As String, ByVal ParamArray Dato() As String)
        On Error GoTo errScrivi
        Dim RsFE As New ADODB.Recordset
        Dim LastID As Long = 0
        RsFE.Open("SELECT * FROM TU WHERE ID=" & ID & "", Base, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not RsFE.EOF Then
            RsFE.MoveLast()
            RsFE.MoveFirst()
            LastID = RsFE.RecordCount

        End If
        For i As Integer = LBound(Dato) To UBound(Dato)
            If IsNothing(Dato(i)) Then Dato(i) = ""
        Next i

        RsFE.AddNew()
        RsFE.Fields("ID").Value = ID
        RsFE.Fields("CodiceAna").Value = CodiceAna
        RsFE.Fields("PROGRESSIVO").Value = LastID + 1

        RsFE.Fields("COGNOME").Value = Mid(Dato(1), 1, 24)
        RsFE.Fields("NOME").Value = Mid(Dato(2), 1, 20)
        RsFE.Fields("DATA_NASCITA").Value = csData(Dato(3))
        RsFE.Fields("COMUNE_NASCITA").Value = Mid(Dato(4), 1, 40)
        RsFE.Fields("PROVINCIA_NASCITA").Value = Mid(Dato(5), 1, 2)
        RsFE.Fields("CITTA_ESTERO_RESIDENZA").Value = Mid(Dato(6), 1, 40)
        RsFE.Fields("STATO_ESTERO_RESIDENZA").Value = Mid(Dato(7), 1, 3)
        RsFE.Fields("INDIRIZZO_RESIDENZA").Value = Mid(Dato(8), 1, 40)
        RsFE.Fields("DATA_DOC").Value = csData(Dato(9))
        RsFE.Fields("DATA_REG").Value = csData(Dato(10))
        RsFE.Fields("N_DOC").Value = Mid(Dato(11), 1, 16)
        RsFE.Fields("IMPORTO").Value = csLong(Dato(12))
        RsFE.Fields("IMPOSTA").Value = csLong(Dato(13))
        RsFE.Fields("CONFERMA_IMPORTO").Value = csX(Dato(14))

        RsFE.Update()
        RsFE.Close()
        Exit Sub
errScrivi:
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " " & "ScriviTU", False) = "N" Then Resume Next
    End Sub

    ''' <summary>
    ''' Writes one SE row from 17 fields: the FN layout plus CODICE_IVA at slot 11, which shifts the
    ''' later fields by one. ID_ANA is set to 0, as in ScriviBL.
    ''' </summary>
    Private Sub ScriviSE(ByVal ID As Long, ByVal CodiceAna As String, ByVal ParamArray Dato() As String)
        On Error GoTo errScrivi
        Dim RsFE As New ADODB.Recordset
        Dim LastID As Long = 0
        RsFE.Open("SELECT * FROM SE WHERE ID=" & ID & "", Base, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not RsFE.EOF Then
            RsFE.MoveLast()
            RsFE.MoveFirst()
            LastID = RsFE.RecordCount

        End If
        For i As Integer = LBound(Dato) To UBound(Dato)
            If IsNothing(Dato(i)) Then Dato(i) = ""
        Next i

        RsFE.AddNew()
        RsFE.Fields("ID").Value = ID
        RsFE.Fields("CodiceAna").Value = CodiceAna
        RsFE.Fields("PROGRESSIVO").Value = LastID + 1

        RsFE.Fields("COGNOME").Value = Mid(Dato(1), 1, 24)
        RsFE.Fields("NOME").Value = Mid(Dato(2), 1, 20)
        RsFE.Fields("DATA_NASCITA").Value = csData(Dato(3))
        RsFE.Fields("COMUNE_NASCITA").Value = Mid(Dato(4), 1, 40)
        RsFE.Fields("PROVINCIA_NASCITA").Value = Mid(Dato(5), 1, 2)
        RsFE.Fields("STATO_ESTERO_DOMICILIO").Value = Mid(Dato(6), 1, 3)
        RsFE.Fields("DENOMINAZIONE").Value = Mid(Dato(7), 1, 60)
        RsFE.Fields("CITTA_SEDE_LEGALE").Value = Mid(Dato(8), 1, 40)
        RsFE.Fields("STATO_ESTERO_SEDE_LEGALE").Value = Mid(Dato(9), 1, 3)
        RsFE.Fields("INDIRIZZO_SEDE_LEGALE").Value = Mid(Dato(10), 1, 40)
        RsFE.Fields("CODICE_IVA").Value = Mid(Dato(11), 1, 16)

        RsFE.Fields("DATA_DOC").Value = csData(Dato(12))
        RsFE.Fields("DATA_REG").Value = csData(Dato(13))
        RsFE.Fields("N_DOC").Value = Mid(Dato(14), 1, 16)
        RsFE.Fields("IMPORTO").Value = csLong(Dato(15))
        RsFE.Fields("IMPOSTA").Value = csLong(Dato(16))
        RsFE.Fields("CONFERMA_IMPORTO").Value = csX(Dato(17))
        RsFE.Fields("ID_ANA").Value = 0

        RsFE.Update()
        RsFE.Close()
        Exit Sub
errScrivi:
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " " & "ScriviSE", False) = "N" Then Resume Next
    End Sub

    ''' <summary>
    ''' Turns a flag column into its stored form: exactly "1" becomes "X", and anything else,
    ''' including "" or "0", becomes "".
    ''' </summary>
    Private Function csX(ByVal val As String) As String
        Dim ritornoX As String = ""
        If val = "1" Then
            ritornoX = "X"
        End If
        Return ritornoX
    End Function

    ''' <summary>
    ''' Blank or non-numeric text becomes 0 instead of throwing. Otherwise CLng converts it, so
    ''' "+0000123" gives 123 and "-45" gives -45.
    ''' </summary>
    Private Function csLong(ByVal val As String) As Long
        Dim ritornoX As Long = 0
        If Trim(val) = "" Then val = "0"
        If IsNumeric(val) = False Then val = "0"
        ritornoX = CLng(val)
        Return ritornoX
    End Function

    ''' <summary>
    ''' "00000000", "" and non-numeric text all give "". Eight digits such as "31122017" become
    ''' "31/12/2017". Numeric text of any other length, such as "2017", is returned unchanged.
    ''' </summary>
    Private Function csData(ByVal val As String) As String
        Dim ritornoX As String = ""
        If Trim(val) = "00000000" Then val = ""
        If IsNumeric(val) = False Then val = ""
        If Len(val) = 8 Then
            val = Mid(val, 1, 2) & "/" & Mid(val, 3, 2) & "/" & Mid(val, 5, 4)
        End If
        ritornoX = val
        Return ritornoX
    End Function


    ''' <summary>
    ''' Finds a header with the same owner, year and type, and deletes it together with every row in
    ''' the 11 section tables that carries its ID. Only the ID of the first matching row is read.
    ''' Nothing is removed when no header matches.
    ''' </summary>
    Private Sub EliminaModelloAnnualeEsistente(ByVal CodiceAna As String, ByVal AnnoDaCancellare As String, ByVal TipoDatiDaCancellare As String)
        On Error GoTo err_elimina

        Dim RsEliminazioneFront As New ADODB.Recordset

        Dim CmdEliminazione As New ADODB.Command
        CmdEliminazione.ActiveConnection = Base
        CmdEliminazione.CommandText = "SELECT ID FROM AB_FRONTESPIZIO WHERE CodiceAna=? AND ANNO=? AND TIPO_DATI=?"
        ' The owner filter takes CodAnaAzienda, which Importa sets during the B line just before
        ' calling this routine.
        CmdEliminazione.Parameters.Append(CmdEliminazione.CreateParameter("CodiceAna", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, CodAnaAzienda))
        CmdEliminazione.Parameters.Append(CmdEliminazione.CreateParameter("ANNO", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, AnnoDaCancellare))
        CmdEliminazione.Parameters.Append(CmdEliminazione.CreateParameter("TIPO_DATI", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, TipoDatiDaCancellare))
        RsEliminazioneFront.Open(CmdEliminazione, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsEliminazioneFront.EOF = False Then
            Dim IDFH As Long = RsEliminazioneFront.Fields("ID").Value
            RsEliminazioneFront.Close()

            ' The section rows are deleted before the header, so that no row that points to an
            ' existing header ID is ever left behind.
            Base.Execute("DELETE * FROM FA WHERE ID=" & IDFH & "")
            Base.Execute("DELETE * FROM SA WHERE ID=" & IDFH & "")
            Base.Execute("DELETE * FROM BL WHERE ID=" & IDFH & "")
            Base.Execute("DELETE * FROM FE WHERE ID=" & IDFH & "")
            Base.Execute("DELETE * FROM NE WHERE ID=" & IDFH & "")
            Base.Execute("DELETE * FROM DF WHERE ID=" & IDFH & "")
            Base.Execute("DELETE * FROM FR WHERE ID=" & IDFH & "")
            Base.Execute("DELETE * FROM NR WHERE ID=" & IDFH & "")
            Base.Execute("DELETE * FROM FN WHERE ID=" & IDFH & "")
            Base.Execute("DELETE * FROM TU WHERE ID=" & IDFH & "")
            Base.Execute("DELETE * FROM SE WHERE ID=" & IDFH & "")
            Base.Execute("DELETE * FROM AB_FRONTESPIZIO WHERE ID=" & IDFH & "")

        Else
            RsEliminazioneFront.Close()

        End If

        Exit Sub
err_elimina:
        ' With an answer of "N", Resume Next carries on with the next statement, so one failed
        ' DELETE does not stop the ones after it.
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " " & "EliminaModelloAnnualeEsistente", False) = "N" Then Resume Next
    End Sub

    ''' <summary>
    ''' Same as the yearly deletion, but it also matches Mese, passed as text, so only the header of
    ''' the same year and month is removed along with its section rows.
    ''' </summary>
    Private Sub EliminaModelloPeriodicoEsistente(ByVal CodiceAna As String, ByVal AnnoDaCancellare As String, ByVal PeridoDaCancellare As String, ByVal TipoDatiDaCancellare As String)
        On Error GoTo err_elimina

        Dim RsEliminazioneFront As New ADODB.Recordset
        Dim CmdEliminazione As New ADODB.Command
        CmdEliminazione.ActiveConnection = Base
        CmdEliminazione.CommandText = "SELECT ID FROM AB_FRONTESPIZIO WHERE CodiceAna=? AND ANNO=? AND Mese=? AND TIPO_DATI=?"
        CmdEliminazione.Parameters.Append(CmdEliminazione.CreateParameter("CodiceAna", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, CodAnaAzienda))
        CmdEliminazione.Parameters.Append(CmdEliminazione.CreateParameter("ANNO", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, AnnoDaCancellare))
        ' The month is compared as text, so "01" and "1" are different values.
        CmdEliminazione.Parameters.Append(CmdEliminazione.CreateParameter("Mese", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, PeridoDaCancellare))
        CmdEliminazione.Parameters.Append(CmdEliminazione.CreateParameter("TIPO_DATI", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, TipoDatiDaCancellare))
        RsEliminazioneFront.Open(CmdEliminazione, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsEliminazioneFront.EOF = False Then
            Dim IDFH As Long = RsEliminazioneFront.Fields("ID").Value
            RsEliminazioneFront.Close()

            Base.Execute("DELETE * FROM FA WHERE ID=" & IDFH & "")
            Base.Execute("DELETE * FROM SA WHERE ID=" & IDFH & "")
            Base.Execute("DELETE * FROM BL WHERE ID=" & IDFH & "")
            Base.Execute("DELETE * FROM FE WHERE ID=" & IDFH & "")
            Base.Execute("DELETE * FROM NE WHERE ID=" & IDFH & "")
            Base.Execute("DELETE * FROM DF WHERE ID=" & IDFH & "")
            Base.Execute("DELETE * FROM FR WHERE ID=" & IDFH & "")
            Base.Execute("DELETE * FROM NR WHERE ID=" & IDFH & "")
            Base.Execute("DELETE * FROM FN WHERE ID=" & IDFH & "")
            Base.Execute("DELETE * FROM TU WHERE ID=" & IDFH & "")
            Base.Execute("DELETE * FROM SE WHERE ID=" & IDFH & "")
            Base.Execute("DELETE * FROM AB_FRONTESPIZIO WHERE ID=" & IDFH & "")

        Else
            RsEliminazioneFront.Close()

        End If

        Exit Sub
err_elimina:
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " " & "EliminaModelloAnnualeEsistente", False) = "N" Then Resume Next
    End Sub

End Class
