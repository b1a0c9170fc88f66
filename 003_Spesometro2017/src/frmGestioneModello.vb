' Loads a company's personal data from AB_AZIENDE into the form, checks it, saves it back, and
' lets the user choose the send type and data type that decide which AB_FRONTESPIZIO model opens
' next. On load, the row for CodAnaAzienda fills the fields, and existing AB_FRONTESPIZIO rows
' preselect or lock the data-type options. cmdSpesometro_Click runs ControllaDati, then
' SalvaDatiAnagrafici, then tells frmModello which columns to build and which model ID to load.
' The field frmDaAprire carries the next destination to the FormClosing handler. That handler
' shows frmInputAzienda or frmModello and disposes this form, so any path that sets the field to
' "frmModello" must do so before calling Close.
Imports System.Data.OleDb
Imports Janus.Windows.EditControls
Imports Janus.Windows.GridEX
Imports ADODB

Public Class frmGestioneModello
    ''' <summary>
    ''' Destination read by the closing handler. It keeps "frmInputAzienda" unless
    ''' cmdSpesometro_Click sets it to "frmModello" just before Me.Close, so closing by any other
    ''' route returns to company input.
    ''' </summary>
    Dim frmDaAprire As String = "frmInputAzienda"

    ''' <summary>
    ''' When going back to company input, an empty CodAnaAzienda is treated as unsaved input and the
    ''' user is asked whether to save it. Answering Yes with failing checks cancels the close. A
    ''' non-empty code saves without asking or checking. When going to frmModello nothing is saved
    ''' here, because cmdSpesometro_Click has already saved.
    ''' </summary>
    Private Sub frmGestioneModello_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If frmDaAprire = "frmInputAzienda" Then
            If CodAnaAzienda = "" Then
                If MsgBox("Salvare i dati anagrafici inseriti?", vbQuestion + vbYesNo + vbDefaultButton2) = vbYes Then
                    If ControllaDati() Then
                        SalvaDatiAnagrafici()
                    Else
                        ' Cancelling and leaving skips both Show and Dispose, so the form stays
                        ' open on the field that ControllaDati focused.
                        e.Cancel = True
                        Exit Sub
                    End If
                End If
            Else
                SalvaDatiAnagrafici()
            End If
            ' Each branch shows the next form before Dispose below, so the application always has
            ' a visible form during the switch.
            frmInputAzienda.Show()
        ElseIf frmDaAprire = "frmModello" Then
            frmModello.Show()
        End If
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Gathers every control value plus derived sex and role codes and passes them in one call to
    ''' SalvaAB_AZIENDE. Both sex codes start at "M" and become "F" only when the matching female
    ''' option is checked.
    ''' </summary>
    Private Sub SalvaDatiAnagrafici()
        Dim DDCodiceCarica As String = ""
        Dim PersonaFisica As String = "M"
        Dim PersonaGiuridica As String = "M"
        Dim TipoDeclaSost As String = "0"
        Dim Azione As String = "A"

        If optSessoF.Checked Then
            PersonaFisica = "F"
        End If

        If optDDSessoF.Checked Then
            PersonaGiuridica = "F"
        End If

        ' A legal-person taxpayer is saved with an empty sex, whatever the sex options show.
        If optPersona2.Checked Then
            PersonaFisica = ""
        End If

        ' With no DD fiscal code, every DD control is blanked before the call, so values typed
        ' earlier are not saved. With a fiscal code and a DD company name, the DD sex is sent
        ' empty instead of "M" or "F".
        If Microsoft.VisualBasic.Trim(txtDDCodiceFiscale.Text) = "" Then
            PersonaGiuridica = ""
            cmbDDCodiceCarica.SelectedValue = ""
            txtDDDataFine.Text = ""
            txtDDDataInizio.Text = ""
            txtDDCOGNOME.Text = ""
            txtDDCOMUNENASCITA.Text = ""
            txtDDDATANASCITA.Text = ""
            txtDDNOME.Text = ""
            txtDDPROVINCIANASCITA.Text = ""
            txtDDRS.Text = ""
        Else
            If Microsoft.VisualBasic.Trim(txtDDRS.Text) <> "" Then PersonaGiuridica = ""
        End If

        ' An unselected combo yields an empty string rather than Nothing for the save call.
        If cmbDDCodiceCarica.SelectedValue = Nothing Then
            DDCodiceCarica = ""
        Else
            DDCodiceCarica = CStr(cmbDDCodiceCarica.SelectedValue)
        End If

        ' Arguments are positional and must follow SalvaAB_AZIENDE's parameter order. The fourth
        ' from last is passed as an empty string.
        SalvaAB_AZIENDE(txtCF.Text, txtPARTITAIVA.Text, txtCODATTIVITA.Text,
                        txtEMAIL.Text, txtTELEFONO.Text, txtFAX.Text,
                        optPersona1.Checked, txtCOGNOME.Text, txtNOME.Text, PersonaFisica, txtDATANASCITA.Text, txtCOMUNENASCITA.Text, txtPROVINCIANASCITA.Text, txtRS.Text,
                        txtDDCodiceFiscale.Text, DDCodiceCarica, txtDDDataInizio.Text, txtDDDataFine.Text,
                        txtDDCOGNOME.Text, txtDDNOME.Text, PersonaGiuridica, txtDDDATANASCITA.Text, txtDDCOMUNENASCITA.Text, txtDDPROVINCIANASCITA.Text, txtDDRS.Text,
                        txtINTERMEDIARIOCF.Text, txtINTERMEDIARIONCAF.Text, txtINTERMEDIARIORS.Text, AziendaAbaco, "", AziendaGestionale, AziendaParcellazione)
    End Sub

    ''' <summary>
    ''' Does work only when CodAnaAzienda is non-empty. First it copies the AB_AZIENDE row into the
    ''' controls, then it probes AB_FRONTESPIZIO for existing declarations to set the data-type
    ''' options. Any runtime error jumps to L0.
    ''' </summary>
    Private Sub frmGestioneModello_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        On Error GoTo L0
        Dim Db_Locale As New Recordset
        If CodAnaAzienda <> "" Then
            ' Apostrophes in the code are doubled so the value stays inside the SQL literal, e.g.
            ' O'K becomes O''K.
            Db_Locale.Open("SELECT * FROM AB_AZIENDE WHERE CodiceAna='" & Replace(CodAnaAzienda, "'", "''") & "'", Base, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If Not Db_Locale.EOF Then
                If Not IsDBNull(Db_Locale.Fields("CF").Value) Then txtCF.Text = Db_Locale.Fields("CF").Value
                If Not IsDBNull(Db_Locale.Fields("PARTITAIVA").Value) Then txtPARTITAIVA.Text = Db_Locale.Fields("PARTITAIVA").Value
                ' Dots are stripped, so a stored value such as "47.11.10" shows as "471110", the
                ' same form cmdHelp3 writes into the field.
                If Not IsDBNull(Db_Locale.Fields("CODATTIVITA").Value) Then txtCODATTIVITA.Text = Replace(Db_Locale.Fields("CODATTIVITA").Value, ".", "")
                If Not IsDBNull(Db_Locale.Fields("EMAIL").Value) Then txtEMAIL.Text = Db_Locale.Fields("EMAIL").Value
                If Not IsDBNull(Db_Locale.Fields("TELEFONO").Value) Then txtTELEFONO.Text = Db_Locale.Fields("TELEFONO").Value
                If Not IsDBNull(Db_Locale.Fields("FAX").Value) Then txtFAX.Text = Db_Locale.Fields("FAX").Value
                ' Persona True selects the natural-person layout (surname, name, sex, birth data).
                ' False selects the legal-person layout with only RS. A null Persona leaves both
                ' options as they were. Any SESSO other than "M" checks female.
                If Not IsDBNull(Db_Locale.Fields("Persona").Value) Then
                    If Db_Locale.Fields("Persona").Value = True Then
                        optPersona1.Checked = True
                        If Not IsDBNull(Db_Locale.Fields("COGNOME").Value) Then txtCOGNOME.Text = Db_Locale.Fields("COGNOME").Value
                        If Not IsDBNull(Db_Locale.Fields("NOME").Value) Then txtNOME.Text = Db_Locale.Fields("NOME").Value
                        If Not IsDBNull(Db_Locale.Fields("SESSO").Value) Then
                            If Db_Locale.Fields("SESSO").Value = "M" Then
                                optSessoM.Checked = True
                            Else
                                optSessoF.Checked = True
                            End If
                        End If
                        If Not IsDBNull(Db_Locale.Fields("DATANASCITA").Value) Then txtDATANASCITA.Text = Db_Locale.Fields("DATANASCITA").Value
                        If Not IsDBNull(Db_Locale.Fields("COMUNENASCITA").Value) Then txtCOMUNENASCITA.Text = Db_Locale.Fields("COMUNENASCITA").Value
                        If Not IsDBNull(Db_Locale.Fields("PROVINCIANASCITA").Value) Then txtPROVINCIANASCITA.Text = Db_Locale.Fields("PROVINCIANASCITA").Value
                    Else
                        optPersona2.Checked = True
                        If Not IsDBNull(Db_Locale.Fields("RS").Value) Then txtRS.Text = Db_Locale.Fields("RS").Value
                    End If
                End If
            ' Still inside the EOF check. A non-null but empty DDCodiceCarica leaves the combo
            ' untouched instead of selecting an empty value.
            If Not IsDBNull(Db_Locale.Fields("DDCodiceFiscale").Value) Then txtDDCodiceFiscale.Text = Db_Locale.Fields("DDCodiceFiscale").Value
            If Not IsDBNull(Db_Locale.Fields("DDCodiceCarica").Value) Then
                If Db_Locale.Fields("DDCodiceCarica").Value <> "" Then cmbDDCodiceCarica.SelectedValue = Db_Locale.Fields("DDCodiceCarica").Value
            End If
            If Not IsDBNull(Db_Locale.Fields("DDDataInizio").Value) Then txtDDDataInizio.Text = Db_Locale.Fields("DDDataInizio").Value
            If Not IsDBNull(Db_Locale.Fields("DDDataFine").Value) Then txtDDDataFine.Text = Db_Locale.Fields("DDDataFine").Value
            If Not IsDBNull(Db_Locale.Fields("DDCOGNOME").Value) Then txtDDCOGNOME.Text = Db_Locale.Fields("DDCOGNOME").Value
            If Not IsDBNull(Db_Locale.Fields("DDNOME").Value) Then txtDDNOME.Text = Db_Locale.Fields("DDNOME").Value
            If Not IsDBNull(Db_Locale.Fields("DDSesso").Value) Then
                If Db_Locale.Fields("DDSesso").Value = "M" Then
                    optDDSessoM.Checked = True
                Else
                    optDDSessoF.Checked = True
                End If
            End If
            If Not IsDBNull(Db_Locale.Fields("DDDATANASCITA").Value) Then txtDDDATANASCITA.Text = Db_Locale.Fields("DDDATANASCITA").Value
            If Not IsDBNull(Db_Locale.Fields("DDCOMUNENASCITA").Value) Then txtDDCOMUNENASCITA.Text = Db_Locale.Fields("DDCOMUNENASCITA").Value
            If Not IsDBNull(Db_Locale.Fields("DDPROVINCIANASCITA").Value) Then txtDDPROVINCIANASCITA.Text = Db_Locale.Fields("DDPROVINCIANASCITA").Value
            If Not IsDBNull(Db_Locale.Fields("DDRS").Value) Then txtDDRS.Text = Db_Locale.Fields("DDRS").Value
            If Not IsDBNull(Db_Locale.Fields("INTERMEDIARIOCF").Value) Then txtINTERMEDIARIOCF.Text = Db_Locale.Fields("INTERMEDIARIOCF").Value
            If Not IsDBNull(Db_Locale.Fields("INTERMEDIARIONCAF").Value) Then txtINTERMEDIARIONCAF.Text = Db_Locale.Fields("INTERMEDIARIONCAF").Value
            If Not IsDBNull(Db_Locale.Fields("INTERMEDIARIORS").Value) Then txtINTERMEDIARIORS.Text = Db_Locale.Fields("INTERMEDIARIORS").Value
            End If
            Db_Locale.Close()

            ' The four probes run in the order D, A, BL, SE, and a later match overrides an
            ' earlier one. An existing D row checks analytic and disables aggregated; an A row
            ' does the reverse. If both exist, aggregated ends checked and both options end
            ' disabled.
            Db_Locale.Open("SELECT TIPO_DATI FROM [AB_FRONTESPIZIO] WHERE CodiceAna='" & Replace(CodAnaAzienda, "'", "''") & "' AND TIPO_DATI='D'", Base, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not Db_Locale.EOF Then
                optDATIANALITICI.Checked = True
                optDATIAGGREGATI.Checked = False
                optDATIAGGREGATI.Enabled = False
                lblNB.Visible = True
                lblNB.Text = "N.B.: E' presente una dichiarazione annuale di tipo Analitico"
            End If
            Db_Locale.Close()

            Db_Locale.Open("SELECT TIPO_DATI FROM [AB_FRONTESPIZIO] WHERE CodiceAna='" & Replace(CodAnaAzienda, "'", "''") & "' AND TIPO_DATI='A'", Base, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not Db_Locale.EOF Then
                optDATIAGGREGATI.Checked = True
                optDATIANALITICI.Checked = False
                optDATIANALITICI.Enabled = False
                lblNB.Visible = True
                lblNB.Text = "N.B.: E' presente una dichiarazione annuale di tipo Aggregato"
            End If
            Db_Locale.Close()

            ' A BL row checks optBL and unchecks the other three options. It leaves their Enabled
            ' state as set above.
            Db_Locale.Open("SELECT TIPO_DATI FROM [AB_FRONTESPIZIO] WHERE CodiceAna='" & Replace(CodAnaAzienda, "'", "''") & "' AND TIPO_DATI='BL'", Base, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not Db_Locale.EOF Then
                optBL.Checked = True
                optDATIAGGREGATI.Checked = False
                optDATIANALITICI.Checked = False
                optSE.Checked = False
            End If
            Db_Locale.Close()

            ' BL takes precedence, because SE is looked up only when no BL row was found.
            If Not optBL.Checked Then
                Db_Locale.Open("SELECT TIPO_DATI FROM [AB_FRONTESPIZIO] WHERE CodiceAna='" & Replace(CodAnaAzienda, "'", "''") & "' AND TIPO_DATI='SE'", Base, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Not Db_Locale.EOF Then
                    optSE.Checked = True
                    optDATIAGGREGATI.Checked = False
                    optDATIANALITICI.Checked = False
                    optBL.Checked = False
                End If
                Db_Locale.Close()
            End If
        End If

        Exit Sub
' Any return other than "N" from GestioneERRORE resumes at the statement after the failing one, so
' one bad field does not stop the rest of the load. "N" ends the handler.
L0:     If GestioneERRORE(Err.Number, Err.Description, Me.Text & " frmGestioneModello_Load", False) <> "N" Then Resume Next
    End Sub

    ''' <summary>
    ''' One handler serves both radio buttons. Natural-person fields are enabled only with
    ''' optPersona1 and RS only with optPersona2. Text already typed stays in place until
    ''' ControllaDati clears the unused set.
    ''' </summary>
    Private Sub optPersona_CheckedChanged(sender As Object, e As EventArgs) Handles optPersona1.CheckedChanged, optPersona2.CheckedChanged
        txtCOGNOME.Enabled = optPersona1.Checked
        txtNOME.Enabled = optPersona1.Checked
        txtCOMUNENASCITA.Enabled = optPersona1.Checked
        txtPROVINCIANASCITA.Enabled = optPersona1.Checked
        optSessoM.Enabled = optPersona1.Checked
        optSessoF.Enabled = optPersona1.Checked
        txtDATANASCITA.Enabled = optPersona1.Checked
        txtRS.Enabled = optPersona2.Checked
    End Sub

    ''' <summary>
    ''' Checks in a fixed order and stops at the first blocking problem, focusing the control at
    ''' fault. A format error in a fiscal code or VAT number can be forced by answering Yes, and
    ''' checking then continues. A missing mandatory field cannot be forced. It also clears the
    ''' fields of the unused person type, so it must run before SalvaDatiAnagrafici.
    ''' </summary>
    Private Function ControllaDati() As Boolean
        'True se i dati sono OK

        Dim Db_Locale As New Recordset
        ControllaDati = True
        If Microsoft.VisualBasic.Trim(txtCF.Text) = "" Then
            MsgBox("Campo codice fiscale obbligatorio.", vbOKOnly + vbExclamation, "Controllo")
            txtCF.Focus()
            ControllaDati = False
        Else
            ' A fiscal code made only of digits is checked as an Italian VAT number. One
            ' containing letters is checked as a personal fiscal code.
            If IsNumeric(txtCF.Text) Then 'Codice fiscale con numero: controllo Partita iva
                If Not CheckPartitaIVA(txtCF.Text, "IT") Then
                    If MsgBox("Campo 'codice fiscale' formalmente errato. Forzatura?", vbYesNo + vbQuestion + vbDefaultButton2, "Controllo") = vbNo Then
                        txtCF.Focus()
                        ControllaDati = False
                        Exit Function
                    End If
                End If
            Else    'Controllo codice fiscale
                If Not CheckCodFiscale(txtCF.Text) Then
                    If MsgBox("Campo 'codice fiscale' formalmente errato. Forzatura?", vbYesNo + vbQuestion + vbDefaultButton2, "Controllo") = vbNo Then
                        txtCF.Focus()
                        ControllaDati = False
                        Exit Function
                    End If
                End If
            End If
            ' An empty VAT number returns False, but skips the activity, name and protocol checks
            ' in the Else branch.
            If Microsoft.VisualBasic.Trim(txtPARTITAIVA.Text) = "" Then
                MsgBox("Campo partita iva obbligatorio.", vbOKOnly + vbExclamation, "Controllo")
                txtPARTITAIVA.Focus()
                ControllaDati = False
            Else
                If Not CheckPartitaIVA(txtPARTITAIVA.Text, "IT") Then
                    If MsgBox("Campo 'Partita IVA' formalmente errato. Forzatura?", vbYesNo + vbQuestion + vbDefaultButton2, "Controllo") = vbNo Then
                        txtPARTITAIVA.Focus()
                        ControllaDati = False
                        Exit Function
                    End If
                End If

                If Microsoft.VisualBasic.Trim(txtCODATTIVITA.Text) = "" Then
                    MsgBox("Campo codice attività obbligatorio.", vbOKOnly + vbExclamation, "Controllo")
                    txtCODATTIVITA.Focus()
                    ControllaDati = False
                Else
                    If optPersona1.Checked Then
                        If Microsoft.VisualBasic.Trim(txtCOGNOME.Text) = "" Then
                            MsgBox("Campo cognome obbligatorio.", vbOKOnly + vbExclamation, "Controllo")
                            txtCOGNOME.Focus()
                            ControllaDati = False
                            Exit Function
                        End If
                        If Microsoft.VisualBasic.Trim(txtNOME.Text) = "" Then
                            MsgBox("Campo nome obbligatorio.", vbOKOnly + vbExclamation, "Controllo")
                            txtNOME.Focus()
                            ControllaDati = False
                            Exit Function
                        End If
                        ' Clearing the other identity's fields here means only the natural-person
                        ' or only the legal-person data is saved.
                        txtRS.Text = ""
                    Else    'OK persona giuridica
                        If Microsoft.VisualBasic.Trim(txtRS.Text) = "" Then
                            MsgBox("Campo Denominazione/Ragione Sociale obbligatorio.", vbOKOnly + vbExclamation, "Controllo")
                            txtRS.Focus()
                            ControllaDati = False
                            Exit Function
                        End If
                        txtCOGNOME.Text = ""
                        txtNOME.Text = ""
                    End If

                    ' The intermediary block runs only when its fiscal code is filled in. It then
                    ' uses the same digits-or-letters check and requires the CAF number, where
                    ' 00000 stands in when there is no enrolment.
                    If Microsoft.VisualBasic.Trim(txtINTERMEDIARIOCF.Text) <> "" Then
                        If IsNumeric(txtINTERMEDIARIOCF.Text) Then 'Codice fiscale con numero: controllo Partita iva
                            If Not CheckPartitaIVA(txtINTERMEDIARIOCF.Text, "IT") Then
                                If MsgBox("Campo 'codice fiscale del delegato' formalmente errato. Forzatura?", vbYesNo + vbQuestion + vbDefaultButton2, "Controllo") = vbNo Then
                                    txtINTERMEDIARIOCF.Focus()
                                    ControllaDati = False
                                    Exit Function
                                End If
                            End If
                        Else    'Controllo codice fiscale
                            If Not CheckCodFiscale(txtINTERMEDIARIOCF.Text) Then
                                If MsgBox("Campo 'codice fiscale del delegato' formalmente errato. Forzatura?", vbYesNo + vbQuestion + vbDefaultButton2, "Controllo") = vbNo Then
                                    txtINTERMEDIARIOCF.Focus()
                                    ControllaDati = False
                                    Exit Function
                                End If
                            End If
                        End If
                        If Microsoft.VisualBasic.Trim(txtINTERMEDIARIONCAF.Text) = "" Then
                            MsgBox("Campo 'N. Iscrizione all'albo di C.A.F.' obbligatorio. Inserire 00000 in caso di assenza di iscrizione.", vbOKOnly + vbExclamation, "Controllo")
                            txtINTERMEDIARIONCAF.Focus()
                            ControllaDati = False
                            Exit Function
                        End If
                    End If

                    ' For send types other than 0, the annual protocol must be exactly 17
                    ' characters and the other protocol must be numerically non-zero. Val of
                    ' non-numeric text is 0, so text such as "abc" also fails.
                    If Not Me.optTipoInvio_0.Checked Then
                        If Len(txtPROTOCOLLO_SOST_ANN.Text) <> 17 Then
                            MsgBox("Campo protocollo telematico non corretto. Previsti 17 caratteri.", vbOKOnly + vbExclamation, "Controllo")
                            txtPROTOCOLLO_SOST_ANN.Focus()
                            ControllaDati = False
                        Else
                            If Val(txtPROTOCOLLO.Text) = 0 Then
                                MsgBox("Campo protocollo non corretto.", vbOKOnly + vbExclamation, "Controllo")
                                txtPROTOCOLLO.Focus()
                                ControllaDati = False
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Maps the checked options to codes: TipoInvio "0", "1" or "2", and TipoDati defaulting to
    ''' "A". Later checks override earlier ones, so D beats A, BL beats both and SE beats all. These
    ''' codes then pick the model to open.
    ''' </summary>
    Private Sub cmdSpesometro_Click(sender As Object, e As EventArgs) Handles cmdSpesometro.Click
        Dim TipoInvio As String = "0"
        Dim TipoDati As String = "A"
        If ControllaDati() Then
            SalvaDatiAnagrafici()
            If optTipoInvio_0.Checked Then TipoInvio = "0"
            If optTipoInvio_1.Checked Then TipoInvio = "1"
            If optTipoInvio_2.Checked Then TipoInvio = "2"
            If optDATIAGGREGATI.Checked Then TipoDati = "A"
            If optDATIANALITICI.Checked Then TipoDati = "D"
            If optBL.Checked Then TipoDati = "BL"
            If optSE.Checked Then TipoDati = "SE"
            Select Case TipoDati
                Case "A", "D", "BL"
                    Dim Db_Locale As New Recordset
                    ' For A, D and BL, looks for a frontispiece with the same company, send type
                    ' and data type. ModelloNuovo is True when none exists.
                    Db_Locale.Open("SELECT * FROM [AB_FRONTESPIZIO] WHERE CodiceAna='" & Replace(CodAnaAzienda, "'", "''") & "' AND TIPOINVIO='" & TipoInvio & "' AND TIPO_DATI='" & TipoDati & "'", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                    ModelloNuovo = Db_Locale.EOF
                    If ModelloNuovo Then
                        Db_Locale.Close()
                        frmModello.CreaColonne(TipoInvio, txtPROTOCOLLO_SOST_ANN.Text, txtPROTOCOLLO.Text, TipoDati)
                        ' A new corrective or cancelling model (type 1 or 2) loads the ordinary
                        ' type-0 model of the same data type with flag True, or ID 0 with True
                        ' when there is none. A new ordinary model passes 0 with False.
                        If TipoInvio <> "0" Then
                            Dim Db_Ordinario As New Recordset
                            Db_Ordinario.Open("SELECT * FROM [AB_FRONTESPIZIO] WHERE CodiceAna='" & Replace(CodAnaAzienda, "'", "''") & "' AND TIPOINVIO='0' AND TIPO_DATI='" & TipoDati & "'", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                            If Not Db_Ordinario.EOF Then
                                frmModello.RichiamaModelloEsistente(CLng(Db_Ordinario.Fields("ID").Value), True)
                            Else
                                frmModello.RichiamaModelloEsistente(0, True)
                            End If
                            Db_Ordinario.Close()
                        Else
                            frmModello.RichiamaModelloEsistente(0, False)
                        End If
                        ' Set before Close so the closing handler opens frmModello and skips the
                        ' save prompt.
                        frmDaAprire = "frmModello"
                        Me.Close()
                        Me.Dispose()
                    Else
                        ' For an existing model, the stored protocols replace the typed ones
                        ' before CreaColonne receives them.
                        If Not IsDBNull(Db_Locale.Fields("PROTOCOLLO_SOST_ANN").Value) Then txtPROTOCOLLO_SOST_ANN.Text = Db_Locale.Fields("PROTOCOLLO_SOST_ANN").Value
                        If Not IsDBNull(Db_Locale.Fields("PROTOCOLLO").Value) Then txtPROTOCOLLO.Text = Db_Locale.Fields("PROTOCOLLO").Value
                        frmModello.CreaColonne(TipoInvio, txtPROTOCOLLO_SOST_ANN.Text, txtPROTOCOLLO.Text, TipoDati)
                        frmModello.RichiamaModelloEsistente(CLng(Db_Locale.Fields("ID").Value), False)
                        frmDaAprire = "frmModello"
                        Db_Locale.Close()
                        Me.Close()
                        Me.Dispose()
                    End If
                ' For SE, frmSceltaModello decides between a new and an existing model, and
                ' ModelloNuovo is read after it closes. Cancel leaves this form open with the data
                ' already saved.
                Case "SE"
                    frmSceltaModello.SceltaModello(TipoInvio, TipoDati)
                    If frmSceltaModello.ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then Exit Sub
                    If ModelloNuovo Then
                        frmModello.CreaColonne(TipoInvio, txtPROTOCOLLO_SOST_ANN.Text, txtPROTOCOLLO.Text, TipoDati)
                        frmModello.RichiamaModelloEsistente(0, False)
                        frmDaAprire = "frmModello"
                        Me.Close()
                        Me.Dispose()
                    Else
                        frmRicerca.CortruisciRicerca("Modelli", TipoDati)
                        frmRicerca.ShowDialog()
                        ' A non-empty RisultatoRicerca is a model ID converted with CLng. With no
                        ' result, InserisciNuovo still closes toward frmModello, but without
                        ' calling CreaColonne or RichiamaModelloEsistente here. Otherwise the form
                        ' stays open.
                        If RisultatoRicerca <> "" Then
                            frmModello.CreaColonne(TipoInvio, txtPROTOCOLLO_SOST_ANN.Text, txtPROTOCOLLO.Text, TipoDati)
                            frmModello.RichiamaModelloEsistente(CLng(RisultatoRicerca), False)
                            frmDaAprire = "frmModello"
                            Me.Close()
                            Me.Dispose()
                        ElseIf InserisciNuovo Then
                            frmDaAprire = "frmModello"
                            Me.Close()
                            Me.Dispose()
                        End If
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Goes through FormClosing with frmDaAprire still at "frmInputAzienda", so the data is saved,
    ''' or the user is asked to save, before returning to company input.
    ''' </summary>
    Private Sub cmdCambioAzienda_Click(sender As Object, e As EventArgs) Handles cmdCambioAzienda.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs for both the option losing and the option gaining the check. Protocol fields are reset
    ''' and enabled only for send types 1 and 2. For those, the protocols come from the first
    ''' AB_FRONTESPIZIO row of this company with that send type, whatever its data type.
    ''' </summary>
    Private Sub optTipoInvio_CheckedChanged(sender As Object, e As EventArgs) Handles optTipoInvio_0.CheckedChanged, optTipoInvio_1.CheckedChanged, optTipoInvio_2.CheckedChanged
        ' The integer 0 becomes the text "0", which ControllaDati treats as zero through Val.
        txtPROTOCOLLO_SOST_ANN.Text = 0
        txtPROTOCOLLO.Text = 0
        Label15.Enabled = Not optTipoInvio_0.Checked
        Label18.Enabled = Not optTipoInvio_0.Checked
        txtPROTOCOLLO_SOST_ANN.Enabled = Not optTipoInvio_0.Checked
        txtPROTOCOLLO.Enabled = Not optTipoInvio_0.Checked
        Dim TipoInvio As String = "0"
        If optTipoInvio_0.Checked Then TipoInvio = "0"
        If optTipoInvio_1.Checked Then TipoInvio = "1"
        If optTipoInvio_2.Checked Then TipoInvio = "2"
        If TipoInvio <> "0" Then
            Dim Db_Locale As New Recordset
            Db_Locale.Open("SELECT * FROM [AB_FRONTESPIZIO] WHERE CodiceAna='" & Replace(CodAnaAzienda, "'", "''") & "' AND TIPOINVIO='" & TipoInvio & "'", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            If Not Db_Locale.EOF Then
                If Not IsDBNull(Db_Locale.Fields("PROTOCOLLO_SOST_ANN").Value) Then txtPROTOCOLLO_SOST_ANN.Text = Db_Locale.Fields("PROTOCOLLO_SOST_ANN").Value
                If Not IsDBNull(Db_Locale.Fields("PROTOCOLLO").Value) Then txtPROTOCOLLO.Text = Db_Locale.Fields("PROTOCOLLO").Value
            End If
            Db_Locale.Close()
        End If
    End Sub

    ''' <summary>
    ''' The cast requires sender to be a Button. The search result is written without dots, matching
    ''' how the load shows CODATTIVITA.
    ''' </summary>
    Private Sub cmdHelp3_Click(sender As Object, e As EventArgs) Handles cmdHelp3.Click
        Select Case CType(sender, System.Windows.Forms.Button).Name
            Case "cmdHelp3"
                frmRicerca.CortruisciRicerca("_CODICEATTIVITA", "")
                frmRicerca.ShowDialog()
                If RisultatoRicerca <> "" Then txtCODATTIVITA.Text = Replace(RisultatoRicerca, ".", "")
        End Select
    End Sub

    ''' <summary>
    ''' When any of the four masked date boxes loses focus with text IsDate rejects, such as partial
    ''' input, it is emptied so no invalid date reaches SalvaAB_AZIENDE. The cast requires sender to
    ''' be the Janus MaskedEditBox.
    ''' </summary>
    Private Sub txtDATA_LostFocus(sender As Object, e As EventArgs) Handles txtDDDATANASCITA.LostFocus, txtDATANASCITA.LostFocus, txtDDDataFine.LostFocus, txtDDDataInizio.LostFocus
        Select Case CType(sender, Janus.Windows.GridEX.EditControls.MaskedEditBox).Name
            Case "txtDATANASCITA"
                If Not IsDate(txtDATANASCITA.Text) Then txtDATANASCITA.Text = ""
            Case "txtDDDataFine"
                If Not IsDate(txtDDDataFine.Text) Then txtDDDataFine.Text = ""
            Case "txtDDDataInizio"
                If Not IsDate(txtDDDataInizio.Text) Then txtDDDataInizio.Text = ""
            Case "txtDDDATANASCITA"
                If Not IsDate(txtDDDATANASCITA.Text) Then txtDDDATANASCITA.Text = ""
        End Select
    End Sub

    Private Sub optDATIAGGREGATI_CheckedChanged(sender As Object, e As EventArgs) Handles optDATIAGGREGATI.CheckedChanged
    End Sub
End Class
