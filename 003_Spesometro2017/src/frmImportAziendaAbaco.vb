''' <summary>
''' Lists companies from three sources in a grid and copies the ticked ones into the local company
''' table through SalvaAB_AZIENDE. On load, each source whose opener (ApriDBAbaco, ApriDBMondoAbaco,
''' ApriDBMondoAbacoParcellazione) returns True adds its rows, and an "X" in cell 4, 5 or 6 records
''' which source listed the row. Importa then makes one pass per source in the same order, reopening
''' that connection, re-reading each ticked row's record by the code in cell 3 and saving it. Every
''' pass closes its shared connection object at the end, and the shared CodAnaAzienda is cleared
''' before each save.
''' </summary>
Public Class frmImportAziendaAbaco

    ''' <summary>
    ''' Grid columns used here are 0 checkbox, 1 tax code, 2 name, 3 CodiceAna, and 4 to 6 the
    ''' source marker. A source that cannot be opened is skipped, and the others still load.
    ''' </summary>
    Private Sub frmImportAziendaAbaco_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If ApriDBAbaco() = True Then
            ' The grid is cleared only here, and the later sources append to it.
            rptcListaAziende.ClearItems()
            Dim RegAziende As New ADODB.Recordset
            Dim RegAnagrafiche As New ADODB.Recordset
            ' The company coded 'BASE' is left out. Each other company is matched to Anagrafiche
            ' by CodiceAz = CodiceAna, and a company with no match adds no row.
            RegAziende.Open("SELECT * FROM Aziende WHERE CodiceAz<>'BASE'", BaseAbaco, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            While RegAziende.EOF = False
                ' Quotes are doubled so a code like O'B becomes O''B inside the literal, and the &
                ' "" turns a null code into an empty string.
                RegAnagrafiche.Open("SELECT * FROM Anagrafiche WHERE CodiceAna='" & Replace(RegAziende.Fields("CodiceAz").Value & "", "'", "''") & "'", BaseAbaco, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
                If RegAnagrafiche.EOF = False Then
                    Dim Riga As Janus.Windows.GridEX.GridEXRow
                    Riga = rptcListaAziende.AddItem
                    Riga.BeginEdit()
                    ' Rows start unticked, and Importa handles only rows whose cell 0 is True.
                    Riga.CheckState = Janus.Windows.GridEX.RowCheckState.Unchecked
                    ' A null field becomes "" so the grid never holds DBNull.
                    If IsDBNull(RegAnagrafiche.Fields("CodiceFiscale").Value) = False Then
                        Riga.Cells(1).Value = RegAnagrafiche.Fields("CodiceFiscale").Value
                    Else
                        Riga.Cells(1).Value = ""
                    End If
                    If IsDBNull(RegAnagrafiche.Fields("RagioneSociale").Value) = False Then
                        Riga.Cells(2).Value = RegAnagrafiche.Fields("RagioneSociale").Value
                    Else
                        Riga.Cells(2).Value = ""
                    End If
                    If IsDBNull(RegAnagrafiche.Fields("CodiceAna").Value) = False Then
                        Riga.Cells(3).Value = RegAnagrafiche.Fields("CodiceAna").Value
                    Else
                        Riga.Cells(3).Value = ""
                    End If
                    ' The "X" in cell 4 marks the first source, and the first pass of Importa
                    ' checks only this column.
                    Riga.Cells(4).Value = "X"
                    Riga.Cells(5).Value = ""
                    Riga.Cells(6).Value = ""
                    Riga.EndEdit()

                End If
                ' The same recordset object is reused for every company, so it must be closed
                ' before the next Open.
                RegAnagrafiche.Close()
                RegAziende.MoveNext()
            End While

            RegAziende.Close()
            ' The shared connection is closed here, and Importa opens it again through
            ' ApriDBAbaco.
            BaseAbaco.Close()
        End If
        If ApriDBMondoAbaco() = True Then
            Dim RegAziende As New ADODB.Recordset
            Dim RegAnagrafiche As New ADODB.Recordset
            ' This source's Aziende table already holds the tax code, name and CodiceAna, so no
            ' lookup in Anagrafiche is done and no company is excluded.
            RegAziende.Open("SELECT * FROM Aziende", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            While RegAziende.EOF = False
                Dim Riga As Janus.Windows.GridEX.GridEXRow
                Riga = rptcListaAziende.AddItem
                Riga.BeginEdit()
                Riga.CheckState = Janus.Windows.GridEX.RowCheckState.Unchecked
                If IsDBNull(RegAziende.Fields("CodiceFiscale").Value) = False Then
                    Riga.Cells(1).Value = RegAziende.Fields("CodiceFiscale").Value
                Else
                    Riga.Cells(1).Value = ""
                End If
                If IsDBNull(RegAziende.Fields("RagioneSociale").Value) = False Then
                    Riga.Cells(2).Value = RegAziende.Fields("RagioneSociale").Value
                Else
                    Riga.Cells(2).Value = ""
                End If
                If IsDBNull(RegAziende.Fields("CodiceAna").Value) = False Then
                    Riga.Cells(3).Value = RegAziende.Fields("CodiceAna").Value
                Else
                    Riga.Cells(3).Value = ""
                End If
                Riga.Cells(4).Value = ""
                ' The "X" in cell 5 routes this row to the second pass of Importa.
                Riga.Cells(5).Value = "X"
                Riga.Cells(6).Value = ""
                Riga.EndEdit()
                RegAziende.MoveNext()
            End While

            RegAziende.Close()
            BaseMondoAbacoFatturazione.Close()
        End If
        If ApriDBMondoAbacoParcellazione() = True Then
            Dim RegAziende As New ADODB.Recordset
            Dim RegAnagrafiche As New ADODB.Recordset
            RegAziende.Open("SELECT * FROM Aziende", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            While RegAziende.EOF = False
                Dim Riga As Janus.Windows.GridEX.GridEXRow
                Riga = rptcListaAziende.AddItem
                Riga.BeginEdit()
                Riga.CheckState = Janus.Windows.GridEX.RowCheckState.Unchecked
                If IsDBNull(RegAziende.Fields("CodiceFiscale").Value) = False Then
                    Riga.Cells(1).Value = RegAziende.Fields("CodiceFiscale").Value
                Else
                    Riga.Cells(1).Value = ""
                End If
                If IsDBNull(RegAziende.Fields("RagioneSociale").Value) = False Then
                    Riga.Cells(2).Value = RegAziende.Fields("RagioneSociale").Value
                Else
                    Riga.Cells(2).Value = ""
                End If
                If IsDBNull(RegAziende.Fields("CodiceAna").Value) = False Then
                    Riga.Cells(3).Value = RegAziende.Fields("CodiceAna").Value
                Else
                    Riga.Cells(3).Value = ""
                End If
                Riga.Cells(4).Value = ""
                Riga.Cells(5).Value = ""
                ' The "X" in cell 6 routes this row to the third pass of Importa.
                Riga.Cells(6).Value = "X"
                Riga.EndEdit()
                RegAziende.MoveNext()
            End While

            RegAziende.Close()
            BaseMondoAbacoParcellazione.Close()
        End If
    End Sub
    ''' <summary>
    ''' Each pass scans every grid row but acts only on rows that are ticked and carry its own
    ''' marker. A row is therefore saved once, from the source that listed it.
    ''' </summary>
    Private Sub Importa()

        ' Any runtime error jumps to L0, where GestioneERRORE decides whether to go on.
        On Error GoTo L0
        Dim RegAnagraficheImportr As New ADODB.Recordset
        Dim RigaSelezionata As Janus.Windows.GridEX.GridEXRow
        Dim Indice As Integer
        If ApriDBAbaco() = True Then
            For Indice = 0 To rptcListaAziende.RowCount - 1
                ' Setting Row moves the current row to Indice, and the row is then read back
                ' through SelectedItems(0). The loop depends on that assignment selecting the row.
                rptcListaAziende.Row = Indice
                RigaSelezionata = rptcListaAziende.SelectedItems(0).GetRow
                If RigaSelezionata.Cells.Item(0).Value = True Then
                    If RigaSelezionata.Cells.Item(4).Value = "X" Then
                        ' The record is loaded again from Anagrafiche by the code in cell 3, with
                        ' quotes doubled as in the load handler.
                        RegAnagraficheImportr.Open("SELECT * FROM Anagrafiche WHERE CodiceAna='" & Replace(RigaSelezionata.Cells(3).Value & "", "'", "''") & "'", BaseAbaco, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

                        'Analizzo il tipo di soggetto
                        Dim PersonaFisica As Boolean = False
                        ' A null Persona leaves PersonaFisica False, so the subject is treated as
                        ' a company.
                        If IsDBNull(RegAnagraficheImportr.Fields("Persona").Value) = False Then
                            PersonaFisica = CBool(RegAnagraficheImportr.Fields("Persona").Value)
                        End If
                        Dim Cognome As String = ""
                        Dim Nome As String = ""
                        Dim RagioneSociale As String = ""
                        If PersonaFisica = True Then
                            ' For a person, RagioneSociale holds the surname in characters 1 to 60
                            ' and the name from 61 on. For example, a 75-character value gives a
                            ' 60-character surname and a 15-character name, both uppercased.
                            Cognome = UCase(Mid(RegAnagraficheImportr.Fields("RagioneSociale").Value, 1, 60))
                            Nome = UCase(Mid(RegAnagraficheImportr.Fields("RagioneSociale").Value, 61, Len(RegAnagraficheImportr.Fields("RagioneSociale").Value)))
                        Else
                            RagioneSociale = UCase(RegAnagraficheImportr.Fields("RagioneSociale").Value)
                        End If


                        ' The shared CodAnaAzienda is emptied before every SalvaAB_AZIENDE call in
                        ' all three passes.
                        CodAnaAzienda = ""
                        Dim CodiceFiscale As String = ""
                        ' Here and below, a null field is passed to the save as "".
                        If IsDBNull(RegAnagraficheImportr.Fields("CodiceFiscale").Value) = False Then
                            CodiceFiscale = RegAnagraficheImportr.Fields("CodiceFiscale").Value
                        End If
                        Dim PartitaIva As String = ""
                        If IsDBNull(RegAnagraficheImportr.Fields("PartitaIVA").Value) = False Then
                            PartitaIva = RegAnagraficheImportr.Fields("PartitaIVA").Value
                        End If
                        Dim email As String = ""
                        If IsDBNull(RegAnagraficheImportr.Fields("Email").Value) = False Then
                            email = RegAnagraficheImportr.Fields("Email").Value
                        End If
                        Dim Telefono As String = ""
                        If IsDBNull(RegAnagraficheImportr.Fields("Telefono1").Value) = False Then
                            Telefono = RegAnagraficheImportr.Fields("Telefono1").Value
                        End If
                        Dim Fax As String = ""
                        If IsDBNull(RegAnagraficheImportr.Fields("Fax").Value) = False Then
                            Fax = RegAnagraficheImportr.Fields("Fax").Value
                        End If
                        'Salvo
                        SalvaAB_AZIENDE(CodiceFiscale, PartitaIva, "", email, Telefono, Fax, PersonaFisica, Cognome, Nome, "", "", "", "",
                                        RagioneSociale, "", "", "", "", "", "", "", "", "", "", "", "", "", "",
                                        True, RegAnagraficheImportr.Fields("CodiceAna").Value, False, False)
                        RegAnagraficheImportr.Close()
                    End If
                End If
            Next
            BaseAbaco.Close()
        End If
        If ApriDBMondoAbaco() = True Then
            For Indice = 0 To rptcListaAziende.RowCount - 1
                rptcListaAziende.Row = Indice
                RigaSelezionata = rptcListaAziende.SelectedItems(0).GetRow
                If RigaSelezionata.Cells.Item(0).Value = True Then
                    If RigaSelezionata.Cells.Item(5).Value = "X" Then
                        Dim RegistrazioneImportaFatture As New ADODB.Recordset
                        ' In this database the code is numeric. Val turns cell 3 into a number, so
                        ' "12" gives 12 and non-numeric text gives 0, and the value goes into the
                        ' query unquoted.
                        RegistrazioneImportaFatture.Open("SELECT * FROM AZIENDE WHERE CodiceAna=" & Val(RigaSelezionata.Cells(3).Value) & "", BaseMondoAbacoFatturazione, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
                        ' If no record has that code, nothing is saved, but the recordset is still
                        ' closed below.
                        If RegistrazioneImportaFatture.EOF = False Then
                            Dim RagioneSociale As String = ""
                            RagioneSociale = UCase(RegistrazioneImportaFatture.Fields("RagioneSociale").Value)
                            CodAnaAzienda = ""
                            ' Fields here go to the save directly, without the DBNull-to-empty
                            ' conversion used in the first pass. A person is never assumed, so the
                            ' surname and name are passed empty.
                            SalvaAB_AZIENDE(RegistrazioneImportaFatture.Fields("CodiceFiscale").Value, RegistrazioneImportaFatture.Fields("PartitaIVA").Value, "", RegistrazioneImportaFatture.Fields("Email").Value,
                                            RegistrazioneImportaFatture.Fields("Telefono1").Value, RegistrazioneImportaFatture.Fields("Fax").Value, False, "", "", "", "", "", "",
                                            RagioneSociale, "", "", "", "", "", "", "", "", "", "", "", "", "", "",
                                            False, RegistrazioneImportaFatture.Fields("CodiceAna").Value, True, False)
                        End If
                        RegistrazioneImportaFatture.Close()
                        ' A new recordset is declared for each row, so this one is released once
                        ' its row is done.
                        RegistrazioneImportaFatture = Nothing
                    End If
                End If
            Next
            BaseMondoAbacoFatturazione.Close()
        End If
        If ApriDBMondoAbacoParcellazione() = True Then
            For Indice = 0 To rptcListaAziende.RowCount - 1
                rptcListaAziende.Row = Indice
                RigaSelezionata = rptcListaAziende.SelectedItems(0).GetRow
                If RigaSelezionata.Cells.Item(0).Value = True Then
                    If RigaSelezionata.Cells.Item(6).Value = "X" Then
                        Dim RegistrazioneImportaFatture As New ADODB.Recordset
                        ' This pass repeats the second one against the other connection, with the
                        ' same numeric lookup by Val.
                        RegistrazioneImportaFatture.Open("SELECT * FROM AZIENDE WHERE CodiceAna=" & Val(RigaSelezionata.Cells(3).Value) & "", BaseMondoAbacoParcellazione, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
                        If RegistrazioneImportaFatture.EOF = False Then
                            Dim RagioneSociale As String = ""
                            RagioneSociale = UCase(RegistrazioneImportaFatture.Fields("RagioneSociale").Value)
                            CodAnaAzienda = ""
                            ' Only the last flag is True, so the save knows the record came from
                            ' the third source.
                            SalvaAB_AZIENDE(RegistrazioneImportaFatture.Fields("CodiceFiscale").Value, RegistrazioneImportaFatture.Fields("PartitaIVA").Value, "", RegistrazioneImportaFatture.Fields("Email").Value,
                                            RegistrazioneImportaFatture.Fields("Telefono1").Value, RegistrazioneImportaFatture.Fields("Fax").Value, False, "", "", "", "", "", "",
                                            RagioneSociale, "", "", "", "", "", "", "", "", "", "", "", "", "", "",
                                            False, RegistrazioneImportaFatture.Fields("CodiceAna").Value, False, True)
                        End If
                        RegistrazioneImportaFatture.Close()
                        RegistrazioneImportaFatture = Nothing
                    End If
                End If
            Next
            ' The third connection is closed once every row has been checked.
            BaseMondoAbacoParcellazione.Close()
        End If
        Exit Sub
L0:
        ' Any answer other than "N" from GestioneERRORE resumes at the statement after the failing
        ' one, so the import goes on. An answer of "N" falls through to the cleanup below.
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " Importa", False) <> "N" Then
            Resume Next
        End If
        ' Cleanup closes the first-pass recordset and any of the three connections that are still
        ' open, checking for Nothing and for an open state first.
        If RegAnagraficheImportr.State = ADODB.ObjectStateEnum.adStateOpen Then RegAnagraficheImportr.Close()
        If BaseAbaco IsNot Nothing AndAlso BaseAbaco.State = ADODB.ObjectStateEnum.adStateOpen Then BaseAbaco.Close()
        If BaseMondoAbacoFatturazione IsNot Nothing AndAlso BaseMondoAbacoFatturazione.State = ADODB.ObjectStateEnum.adStateOpen Then BaseMondoAbacoFatturazione.Close()
        If BaseMondoAbacoParcellazione IsNot Nothing AndAlso BaseMondoAbacoParcellazione.State = ADODB.ObjectStateEnum.adStateOpen Then BaseMondoAbacoParcellazione.Close()
    End Sub

    ''' <summary>
    ''' Runs the import and then closes the form, whatever the outcome.
    ''' </summary>
    Private Sub cmdCreaNuova_Click(sender As Object, e As EventArgs) Handles cmdCreaNuova.Click

        Importa()
        ' The form closes even when errors were handled at L0 and the import stopped early.
        Me.Close()
    End Sub
End Class
