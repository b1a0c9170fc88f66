' Runs a formal check over the quadro tables loaded in the form in a fixed order (FA, SA, BL, FE,
' NE, DF, FR, NR, FN, TU, SE) and reports each anomaly through CreaLog, as a line naming the
' quadro and a 1-based record number. Each section runs only when its grid reports rows. It then
' walks its DataSet table row by row, skips deleted rows and advances a shared progress bar. The
' desktop log is removed and ControlloFormaleScrittoLog reset before any section runs, and that
' flag together with the file decides the closing message. TipoDati_A_D_BL_SE switches parts of
' the BL and SE checks, and one local lngImpposta holds the tax ceiling for several sections.
Imports DllModello2017.Modulo2017L2
Imports ZallaFenGestioneErrore.basGestioneerrore
Imports ADODB
Imports Chilkat


Partial Public Class frmModello
    Inherits System.Windows.Forms.Form


#Region "Controllo Formale"
    ''' <summary>
    ''' The method itself changes no row; it only collects messages. Every rule is tested
    ''' independently, so one record can receive several messages, even for the same field.
    ''' </summary>
    Public Sub ControlloFormale()
        ' Any runtime error jumps to errore, where GestioneERRORE decides whether to carry on with
        ' the next statement or stop.
        On Error GoTo errore

        ' Desktop folder path; the log file name is appended to it both when deleting the old log
        ' and when opening the new one at the end.
        Dim strConvPatat As String
        ' Holds the 22% ceiling of IMPORTO for FE, FR, FN, TU and SE. Each use assigns it before
        ' reading, so nothing carries over between rows or sections. Being a Long, the ceiling is
        ' always a whole number.
        Dim lngImpposta As Long

        ' The form stays disabled for the whole run. DoEvents is called after every row and would
        ' otherwise let the user click or edit while the tables are being read.
        Me.Cursor = Cursors.WaitCursor
        Me.Enabled = False
        ' Status panel and progress bar stay visible for the whole run and are hidden again after
        ' the final message.
        stbPanelLeftTempo.Visible = True
        pgbTempo.Visible = True

        strConvPatat = System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory)

        'elimino l'eventuale log
        If System.IO.File.Exists(strConvPatat & "\Logspesometro2017.txt") Then
            ' Removing a previous log means a file found at the end can only come from this run.
            System.IO.File.Delete(strConvPatat & "\Logspesometro2017.txt")
        End If


        lngImpposta = 0
        ' Cleared before any check, so a True value read at the end cannot be left over from an
        ' earlier run.
        ControlloFormaleScrittoLog = False

        '**************************************
        '*****    DATI DA INVIARE         *****
        '******************************************

        '====================================
        '    FA    
        '====================================
        If rptcFA.RowCount > 0 Then
            ' The bar's range is set per section to the table's full row count, deleted rows
            ' included. This matches the single increment made on every loop pass, so Value ends
            ' exactly at Maximum.
            pgbTempo.Maximum = dsFA.Tables("FA").Rows.Count
            pgbTempo.Value = pgbTempo.Minimum

            ' The guard above tests the grid's RowCount, but the loop runs over the DataSet table.
            ' Messages use intIdx0 + 1, so the third row is reported as record 3, and deleted rows
            ' still take a number.
            For intIdx0 As Integer = 0 To dsFA.Tables("FA").Rows.Count - 1
                With dsFA.Tables("FA").Rows(intIdx0)
                    ' Fields of a deleted DataRow cannot be read and would raise an exception, so
                    ' such rows jump straight to the progress step.
                    If .RowState = DataRowState.Deleted Then
                        GoTo ProxFA
                    End If

                    ' Identity checks apply only when DOC_RIEPILOGATIVO is empty. A row marked as
                    ' a summary document skips CF and PIVA entirely and goes straight to the
                    ' amount checks.
                    If .Item("DOC_RIEPILOGATIVO") = "" Then
                        'codice fiscale
                        If Trim(.Item("CF")) = "" And Trim(.Item("PIVA")) = "" Then
                            ' CF and PIVA are alternatives and exactly one must be filled after
                            ' trimming. Both blank is reported here; both filled is reported by
                            ' the next test.
                            CreaLog("FA record " & intIdx0 + 1 & " - " & "Campo 'Codice fiscale' o 'Partita iva' obbligatorio.")
                        End If

                        If Trim(.Item("CF")) <> "" And Trim(.Item("PIVA")) <> "" Then
                            CreaLog("FA record " & intIdx0 + 1 & " - " & "Indicare solo uno tra 'Codice fiscale' e 'Partita iva' (i campi sono alternativi).")
                        End If

                        'codice fiscale
                        If Trim(.Item("CF")) <> "" Then
                            ' The CF format is tested only when something was typed, so a blank CF
                            ' gets only the missing-field message above, never a format error.
                            If CheckCodFiscale(.Item("CF")) = False Then
                                CreaLog("FA record " & intIdx0 + 1 & " - " & "Campo 'Codice fiscale' formalmente errato.")
                            End If
                        End If

                        'partita iva
                        If Trim(.Item("PIVA")) <> "" Then
                            ' PIVA is checked as an Italian VAT number. If it passes, a first
                            ' digit of 8 or 9 is still reported with the same 'formalmente errato'
                            ' text, so the message alone does not tell which test failed.
                            If CheckPartitaIVA(.Item("PIVA"), "IT") = False Then
                                CreaLog("FA record " & intIdx0 + 1 & " - " & "Campo 'Partita IVA' formalmente errato.")
                            Else
                                ' Mid with start 1 and length 1 takes the first character. A PIVA
                                ' that fails CheckPartitaIVA never reaches this test, so each row
                                ' gets at most one PIVA format message.
                                If Mid(.Item("PIVA"), 1, 1) = "8" Or Mid(.Item("PIVA"), 1, 1) = "9" Then
                                    CreaLog("FA record " & intIdx0 + 1 & " - " & "Campo 'Partita IVA' formalmente errato.")
                                End If
                            End If
                        End If
                    End If

                    ' Active operations must match both ways. A nonzero N_ATTIVE needs a nonzero
                    ' total of the five active amount fields, and a nonzero total needs a nonzero
                    ' N_ATTIVE. For example, N_ATTIVE 3 with all amounts at 0 fails here, while
                    ' N_ATTIVE 0 with ATTIVE_IMPONIBILE 500 fails the next test.
                    If .Item("N_ATTIVE") <> 0 Then
                        ' The test uses the sum rather than each field, so amounts that cancel
                        ' out, such as 100 and -100, count as an empty section.
                        If .Item("ATTIVE_IMPONIBILE") + .Item("ATTIVE_IMPOSTA") + .Item("ATTIVE_IVA_NO_ESPOSTA") + .Item("ATTIVE_NC") + .Item("ATTIVE_IMPOSTA_NC") = 0 Then
                            CreaLog("FA record " & intIdx0 + 1 & "- " & "Se compilato il campo numero operazioni attive è obbligatoria la sezioni operazioni attive")
                        End If
                    End If

                    If .Item("ATTIVE_IMPONIBILE") + .Item("ATTIVE_IMPOSTA") + .Item("ATTIVE_IVA_NO_ESPOSTA") + .Item("ATTIVE_NC") + .Item("ATTIVE_IMPOSTA_NC") <> 0 Then
                        If .Item("N_ATTIVE") = 0 Then
                            CreaLog("FA record " & intIdx0 + 1 & "- " & "Se compilata  la sezioni operazioni attive è obbligatorio il campo numero operazioni attive")
                        End If
                    End If


                    ' Same two-way rule for the passive side, using N_PASSIVE and the five
                    ' PASSIVE_ amount fields.
                    If .Item("N_PASSIVE") <> 0 Then
                        If .Item("PASSIVE_IMPONIBILE") + .Item("PASSIVE_IMPOSTA") + .Item("PASSIVE_IVA_NO_ESPOSTA") + .Item("PASSIVE_NC") + .Item("PASSIVE_IMPOSTA_NC") = 0 Then
                            CreaLog("FA record " & intIdx0 + 1 & "- " & "Se compilato il campo numero operazioni passive è obbligatoria la sezioni operazioni passive")
                        End If
                    End If

                    If .Item("PASSIVE_IMPONIBILE") + .Item("PASSIVE_IMPOSTA") + .Item("PASSIVE_IVA_NO_ESPOSTA") + .Item("PASSIVE_NC") + .Item("PASSIVE_IMPOSTA_NC") <> 0 Then
                        If .Item("N_PASSIVE") = 0 Then
                            CreaLog("FA record " & intIdx0 + 1 & "- " & "Se compilata  la sezioni operazioni passive è obbligatorio il campo numero operazioni passive")
                        End If
                    End If


                    ' Independently of the rules above, a row with both counts at zero is
                    ' reported. Such a row with amounts filled gets this message on top of the
                    ' missing-count ones.
                    If (.Item("N_PASSIVE") = 0 And .Item("N_ATTIVE") = 0) Then
                        CreaLog("FA record " & intIdx0 + 1 & " - " & "E' necessario specificare almeno una tra operazioni attive e operazioni passive")
                    End If

                End With
' Every pass lands here, deleted rows included, so the bar advances exactly once per table row.
ProxFA:
                pgbTempo.Value += 1
                ' Lets the form repaint the progress bar between rows; user input stays blocked
                ' because the form was disabled at the start.
                System.Windows.Forms.Application.DoEvents()
            Next
        End If

        '####################################
        '    SA    
        '####################################
        If rptcSA.RowCount > 0 Then
            ' Each section restarts the bar from Minimum with its own row count, so the bar shows
            ' progress within the current quadro, not across the whole run.
            pgbTempo.Maximum = dsSA.Tables("SA").Rows.Count
            pgbTempo.Value = pgbTempo.Minimum

            For intIdx0 As Integer = 0 To dsSA.Tables("SA").Rows.Count - 1
                With dsSA.Tables("SA").Rows(intIdx0)
                    If .RowState = DataRowState.Deleted Then
                        GoTo ProxSA
                    End If

                    'codice fiscale
                    If Trim(.Item("CF")) = "" Then
                        ' SA has no PIVA alternative: CF is mandatory, and the format test that
                        ' follows runs on every row, blank or not.
                        CreaLog("SA record " & intIdx0 + 1 & " - " & "Campo 'Codice Fiscale' obbligatorio.")
                    End If

                    If CheckCodFiscale(.Item("CF")) = False Then
                        CreaLog("SA record " & intIdx0 + 1 & " - " & "Campo 'Codice Fiscale' formalmente errato.")
                    End If

                    ' IMPORTO must reach the threshold: 3600 passes, while 3599.99 is reported.
                    If .Item("IMPORTO") < 3600 Then
                        CreaLog("SA record " & intIdx0 + 1 & " - " & "Inserire un importo maggiore o uguale a 3.600 euro.")
                    End If

                End With
ProxSA:
                pgbTempo.Value += 1
                System.Windows.Forms.Application.DoEvents()
            Next
        End If
        '===========================================
        '    BL    
        '===========================================
        If rptcBL.RowCount > 0 Then
            pgbTempo.Maximum = dsBL.Tables("BL").Rows.Count
            pgbTempo.Value = pgbTempo.Minimum

            For intIdx0 As Integer = 0 To dsBL.Tables("BL").Rows.Count - 1
                With dsBL.Tables("BL").Rows(intIdx0)
                    If .RowState = DataRowState.Deleted Then
                        GoTo ProxBL
                    End If

                    ' Two groups are compared by concatenating and trimming their fields: personal
                    ' data (COGNOME through STATO_ESTERO_DOMICILIO) and entity data (DENOMINAZIONE
                    ' through STATO_ESTERO_SEDE_LEGALE). A group counts as filled when any of its
                    ' fields holds a non-space character, and exactly one group must be filled.
                    If Trim(.Item("COGNOME") + .Item("NOME") + .Item("DATA_NASCITA") + .Item("COMUNE_NASCITA") + .Item("PROVINCIA_NASCITA") + .Item("STATO_ESTERO_DOMICILIO")) <> "" And
                        Trim(.Item("DENOMINAZIONE") + .Item("CITTA_SEDE_LEGALE") + .Item("INDIRIZZO_SEDE_LEGALE") + .Item("STATO_ESTERO_SEDE_LEGALE")) <> "" Then
                        CreaLog("BL record " & intIdx0 + 1 & " - " & "Indicare o solo i dati della persona fisica o solo i dati della persona giuridica (i campi sono alternativi).")
                    End If

                    ' Neither group filled is reported separately from both groups filled, so a BL
                    ' row gets at most one of these two messages.
                    If Trim(.Item("COGNOME") + .Item("NOME") + .Item("DATA_NASCITA") + .Item("COMUNE_NASCITA") + .Item("PROVINCIA_NASCITA") + .Item("STATO_ESTERO_DOMICILIO")) = "" And
                        Trim(.Item("DENOMINAZIONE") + .Item("CITTA_SEDE_LEGALE") + .Item("INDIRIZZO_SEDE_LEGALE") + .Item("STATO_ESTERO_SEDE_LEGALE")) = "" Then
                        CreaLog("BL record " & intIdx0 + 1 & " - " & "Indicare i dati della persona fisica o i dati della persona giuridica (i campi sono alternativi).")
                    End If

                    ' Once a group counts as filled, every field in it is required. For example, a
                    ' row with only COGNOME filled passes the group test and then logs five
                    ' messages, one each for NOME, DATA_NASCITA, COMUNE_NASCITA, PROVINCIA_NASCITA
                    ' and STATO_ESTERO_DOMICILIO.
                    If Trim(.Item("COGNOME") + .Item("NOME") + .Item("DATA_NASCITA") + .Item("COMUNE_NASCITA") + .Item("PROVINCIA_NASCITA") + .Item("STATO_ESTERO_DOMICILIO")) <> "" Then
                        If Trim(.Item("COGNOME")) = "" Then
                            CreaLog("BL record " & intIdx0 + 1 & " - " & "Campo 'Cognome' obbligatorio.")
                        End If
                        If Trim(.Item("NOME")) = "" Then
                            CreaLog("BL record " & intIdx0 + 1 & " - " & "Campo 'Nome' obbligatorio.")
                        End If
                        If Trim(.Item("DATA_NASCITA")) = "" Then
                            CreaLog("BL record " & intIdx0 + 1 & " - " & "Campo 'Data nascita' obbligatorio.")
                        End If
                        If Trim(.Item("COMUNE_NASCITA")) = "" Then
                            CreaLog("BL record " & intIdx0 + 1 & " - " & "Campo 'Comune nascita' obbligatorio.")
                        End If
                        If Trim(.Item("PROVINCIA_NASCITA")) = "" Then
                            CreaLog("BL record " & intIdx0 + 1 & " - " & "Campo 'Provincia nascita' obbligatorio.")
                        End If
                        If Trim(.Item("STATO_ESTERO_DOMICILIO")) = "" Then
                            CreaLog("BL record " & intIdx0 + 1 & " - " & "Campo 'Stato estero domicilio' obbligatorio.")
                        End If
                    End If

                    ' Same all-or-nothing rule for the four entity fields. If both groups are
                    ' partly filled, both blocks run and their messages add to the
                    ' alternative-fields message above.
                    If Trim(.Item("DENOMINAZIONE") + .Item("CITTA_SEDE_LEGALE") + .Item("INDIRIZZO_SEDE_LEGALE") + .Item("STATO_ESTERO_SEDE_LEGALE")) <> "" Then
                        If Trim(.Item("DENOMINAZIONE")) = "" Then
                            CreaLog("BL record " & intIdx0 + 1 & " - " & "Campo 'Denominazione' obbligatorio.")
                        End If

                        If Trim(.Item("CITTA_SEDE_LEGALE")) = "" Then
                            CreaLog("BL record " & intIdx0 + 1 & " - " & "Campo 'Città sede legale' obbligatorio.")
                        End If

                        If Trim(.Item("INDIRIZZO_SEDE_LEGALE")) = "" Then
                            CreaLog("BL record " & intIdx0 + 1 & " - " & "Campo 'Indirizzo sede legale' obbligatorio.")
                        End If
                        If Trim(.Item("STATO_ESTERO_SEDE_LEGALE")) = "" Then
                            CreaLog("BL record " & intIdx0 + 1 & " - " & "Campo 'Stato estero sede legale' obbligatorio.")
                        End If

                    End If
                    ' The operation-amount checks are skipped entirely when TipoDati_A_D_BL_SE is
                    ' "BL". In other modes they run only for rows whose OP_BL is empty.
                    If TipoDati_A_D_BL_SE <> "BL" Then
                        If .Item("OP_BL") = "" Then
                            ' OP_NO_RESIDENTI and ACQ_SERVIZI_NO_RESIDENTI are compared only with
                            ' "" and "X". Any other value matches neither branch, and the related
                            ' amounts go unchecked.
                            If .Item("OP_NO_RESIDENTI") = "" Then
                                ' Without the non-resident flag no active amount is allowed, so
                                ' the six A_ fields must total zero.
                                If .Item("A_IMPONIBILE") + .Item("A_IMPORTO_BENI") + .Item("A_IMPORTO_SERVIZI") + .Item("A_IMPOSTA") + .Item("A_NC_IMPONIBILE") + .Item("A_NC_IMPOSTA") <> 0 Then
                                    CreaLog("BL record " & intIdx0 + 1 & " - " & "Non è possibile indicare un importo nelle operazioni attive se non è un'operazione con soggetti non residenti.")
                                End If

                            End If
                            If .Item("OP_NO_RESIDENTI") = "X" Then
                                ' With the flag set, only A_IMPONIBILE and A_IMPOSTA may carry an
                                ' amount, and the other four active fields must total zero. For
                                ' example, A_IMPONIBILE 1000 with A_IMPORTO_BENI 50 is reported.
                                If .Item("A_IMPORTO_BENI") + .Item("A_IMPORTO_SERVIZI") + .Item("A_NC_IMPONIBILE") + .Item("A_NC_IMPOSTA") <> 0 Then
                                    CreaLog("BL record " & intIdx0 + 1 & " - " & "Non è possibile indicare un importo nelle sezioni 4.1, 4.2, 5.1 o 5.2 per operazione con soggetti non residenti.")
                                End If

                            End If


                            If .Item("ACQ_SERVIZI_NO_RESIDENTI") = "" Then
                                ' The passive side mirrors the active one. Without
                                ' ACQ_SERVIZI_NO_RESIDENTI the five P_ fields must total zero;
                                ' with "X" only P_IMPONIBILE and P_IMPOSTA may be filled.
                                If .Item("P_IMPONIBILE") + .Item("P_IMPORTO_NO_IVA") + .Item("P_IMPOSTA") + .Item("P_NC_IMPONIBILE") + .Item("P_NC_IMPOSTA") <> 0 Then
                                    CreaLog("BL record " & intIdx0 + 1 & " - " & "Non è possibile indicare un importo nelle operazioni passive se non è un acquisto di servizi da non residenti.")
                                End If
                            End If

                            If .Item("ACQ_SERVIZI_NO_RESIDENTI") = "X" Then
                                If .Item("P_IMPORTO_NO_IVA") + .Item("P_NC_IMPONIBILE") + .Item("P_NC_IMPOSTA") <> 0 Then
                                    CreaLog("BL record " & intIdx0 + 1 & " - " & "Non è possibile indicare un importo nelle sezioni 7.1, 8.1 e 8.2 per acquisti di servizi da non residenti.")
                                End If
                            End If

                        End If
                    End If
                End With
ProxBL:
                pgbTempo.Value += 1
                System.Windows.Forms.Application.DoEvents()
            Next
        End If
        '====================================
        'Fe
        '====================================
        If rptcFE.RowCount > 0 Then
            pgbTempo.Maximum = dsFE.Tables("FE").Rows.Count
            pgbTempo.Value = pgbTempo.Minimum

            For intIdx0 As Integer = 0 To dsFE.Tables("FE").Rows.Count - 1
                With dsFE.Tables("FE").Rows(intIdx0)
                    If .RowState = DataRowState.Deleted Then
                        GoTo ProxFE
                    End If

                    ' Same summary-document gate and CF/PIVA rules as FA, applied to the
                    ' CODICE_FISCALE and PARTITA_IVA columns.
                    If .Item("DOC_RIEPILOGATIVO") = "" Then
                        'codice fiscale
                        If Trim(.Item("CODICE_FISCALE")) = "" And Trim(.Item("PARTITA_IVA")) = "" Then
                            CreaLog("FE record " & intIdx0 + 1 & " - " & "Campo 'Codice fiscale' o 'Partita iva' obbligatorio.")
                        End If

                        If Trim(.Item("CODICE_FISCALE")) <> "" And Trim(.Item("PARTITA_IVA")) <> "" Then
                            CreaLog("FE record " & intIdx0 + 1 & " - " & "Indicare solo uno tra 'Codice fiscale' e 'Partita iva' (i campi sono alternativi).")
                        End If

                        'codice fiscale
                        If Trim(.Item("CODICE_FISCALE")) <> "" Then
                            If CheckCodFiscale(.Item("CODICE_FISCALE")) = False Then
                                CreaLog("FE record " & intIdx0 + 1 & " - " & "Campo 'Codice fiscale' formalmente errato.")
                            End If
                        End If

                        'partita iva
                        If Trim(.Item("PARTITA_IVA")) <> "" Then
                            If CheckPartitaIVA(.Item("PARTITA_IVA"), "IT") = False Then
                                CreaLog("FE record " & intIdx0 + 1 & " - " & "Campo 'Partita IVA' formalmente errato.")
                            Else
                                If Mid(.Item("PARTITA_IVA"), 1, 1) = "8" Or Mid(.Item("PARTITA_IVA"), 1, 1) = "9" Then
                                    CreaLog("FE record " & intIdx0 + 1 & " - " & "Campo 'Partita IVA' formalmente errato.")
                                End If
                            End If
                        End If
                    End If

                    ' N_DOC is required on every FE row, summary documents included, because this
                    ' test sits outside the DOC_RIEPILOGATIVO block.
                    If Trim(.Item("N_DOC")) = "" Then
                        CreaLog("FE record " & intIdx0 + 1 & " - " & "Campo 'Numero documento' obbligatorio.")
                    End If

                    ' DATA_REG is optional. When present, it must parse as a date under the
                    ' current culture and fall in 2016. A valid date in another year reports the
                    ' year; text that does not parse reports the format.
                    If .Item("DATA_REG") <> "" Then
                        If IsDate(.Item("DATA_REG")) Then
                            If Year(.Item("DATA_REG")) <> 2016 Then
                                CreaLog("FE record " & intIdx0 + 1 & " - " & "Anno registrazione differente dall'anno di riferimento del modello (2016).")
                            End If
                        Else
                            CreaLog("FE record " & intIdx0 + 1 & " - " & "Formato data errato.")
                        End If
                    End If

                    ' Negative IMPORTO and IMPOSTA are each reported, and their sum must also be
                    ' positive. A row with both at 0 gets a single message, from the sum test.
                    If .Item("IMPORTO") < 0 Then
                        CreaLog("FE record " & intIdx0 + 1 & " - " & "Campo 'Importo' deve essere maggiore o uguale a 0.")
                    End If

                    If .Item("IMPOSTA") < 0 Then
                        CreaLog("FE record " & intIdx0 + 1 & " - " & "Campo 'Imposta' deve essere maggiore o uguale a 0.")
                    End If

                    If .Item("IMPORTO") + .Item("IMPOSTA") <= 0 Then
                        CreaLog("FE record " & intIdx0 + 1 & " - " & "Campo 'Importo o Imposta' devono essere maggiori o diversi da 0.")
                    End If

                    ' The ceiling is 22% of IMPORTO, and IMPOSTA may exceed it by at most 1. With
                    ' IMPORTO 1000 the ceiling is 220: IMPOSTA 221 passes because 221 - 220 = 1 is
                    ' not greater than 1, while 221.5 or 222 is reported.
                    If .Item("IMPORTO") <> 0 Then
                        ' Dividing by 100 yields a Double, and storing it in the Long rounds it:
                        ' IMPORTO 105 gives 23.1, kept as 23.
                        lngImpposta = (.Item("IMPORTO") * 22) / 100

                        If (.Item("IMPOSTA") - lngImpposta > 1) Then
                            CreaLog("FE record " & intIdx0 + 1 & " - " & "L'imposta non può essere superiore all'aliquota massima dell'importo.")
                        End If
                    End If

                End With
ProxFE:
                pgbTempo.Value += 1
                System.Windows.Forms.Application.DoEvents()
            Next
        End If

        '====================================
        'NE
        '====================================
        If rptcNE.RowCount > 0 Then
            pgbTempo.Maximum = dsNE.Tables("NE").Rows.Count
            pgbTempo.Value = pgbTempo.Minimum

            For intIdx0 As Integer = 0 To dsNE.Tables("NE").Rows.Count - 1
                With dsNE.Tables("NE").Rows(intIdx0)
                    If .RowState = DataRowState.Deleted Then
                        GoTo ProxNE
                    End If

                    'codice fiscale
                    If Trim(.Item("CODICE_FISCALE")) = "" And Trim(.Item("PARTITA_IVA")) = "" Then
                        ' NE applies the CF/PIVA alternative rules on every row, with no
                        ' DOC_RIEPILOGATIVO gate.
                        CreaLog("NE record " & intIdx0 + 1 & " - " & "Campo 'Codice fiscale' o 'Partita iva' obbligatorio.")
                    End If

                    If Trim(.Item("CODICE_FISCALE")) <> "" And Trim(.Item("PARTITA_IVA")) <> "" Then
                        CreaLog("NE record " & intIdx0 + 1 & " - " & "Indicare solo uno tra 'Codice fiscale' e 'Partita iva' (i campi sono alternativi).")
                    End If

                    'codice fiscale
                    If Trim(.Item("CODICE_FISCALE")) <> "" Then
                        If CheckCodFiscale(.Item("CODICE_FISCALE")) = False Then
                            CreaLog("NE record " & intIdx0 + 1 & " - " & "Campo 'Codice fiscale' formalmente errato.")
                        End If
                    End If

                    'partita iva
                    If Trim(.Item("PARTITA_IVA")) <> "" Then
                        If CheckPartitaIVA(.Item("PARTITA_IVA"), "IT") = False Then
                            CreaLog("NE record " & intIdx0 + 1 & " - " & "Campo 'Partita IVA' formalmente errato.")
                        Else
                            If Mid(.Item("PARTITA_IVA"), 1, 1) = "8" Or Mid(.Item("PARTITA_IVA"), 1, 1) = "9" Then
                                CreaLog("NE record " & intIdx0 + 1 & " - " & "Campo 'Partita IVA' formalmente errato.")
                            End If
                        End If
                    End If

                    If Trim(.Item("N_DOC")) = "" Then
                        CreaLog("NE record " & intIdx0 + 1 & " - " & "Campo 'Numero documento' obbligatorio.")
                    End If

                    If .Item("DATA_REG") <> "" Then
                        If IsDate(.Item("DATA_REG")) Then
                            If Year(.Item("DATA_REG")) <> 2016 Then
                                CreaLog("NE record " & intIdx0 + 1 & " - " & "Anno registrazione differente dall'anno di riferimento del modello (2016).")
                            End If
                        Else
                            CreaLog("NE record " & intIdx0 + 1 & " - " & "Formato data errato.")
                        End If
                    End If

                    ' Negative amounts are allowed here; only a zero total is reported, unlike FE,
                    ' where the total must be positive.
                    If .Item("IMPORTO") + .Item("IMPOSTA") = 0 Then
                        CreaLog("NE record " & intIdx0 + 1 & " - " & "Campo 'Importo o Imposta' devono essere diversi da 0.")
                    End If

                    ' A zero IMPORTO gets its own message even when IMPOSTA makes the total
                    ' nonzero, so that row is reported once. With both fields at zero, the row is
                    ' reported twice.
                    If .Item("IMPORTO") = 0 Then
                        CreaLog("NE record " & intIdx0 + 1 & " - " & "Campo 'Importo' uguale a 0.")
                    End If

                    ' The ceiling compares magnitudes, so negative rows are checked like positive
                    ' ones. IMPORTO -500 and IMPOSTA -112 become 500 and 112; the ceiling is 110,
                    ' and the difference of 2 is reported.
                    If .Item("IMPORTO") <> 0 Then
                        Dim lngImp As Long
                        Dim lngIva As Long
                        Dim lngImpAliquota As Long

                        ' Reading the amounts into Long rounds away any decimals before the
                        ' comparison, so IMPORTO 100.4 is treated as 100.
                        lngImp = .Item("IMPORTO")
                        lngIva = .Item("IMPOSTA")

                        If lngImp < 0 Then
                            lngImp = lngImp * -1
                        End If

                        If lngIva < 0 Then
                            lngIva = lngIva * -1
                        End If

                        lngImpAliquota = (lngImp * 22) / 100

                        If lngIva - lngImpAliquota > 1 Then
                            CreaLog("NE record " & intIdx0 + 1 & " - " & "L'imposta non può essere superiore all'aliquota massima dell'importo.")
                        End If
                    End If

                End With
ProxNE:
                pgbTempo.Value += 1
                System.Windows.Forms.Application.DoEvents()
            Next
        End If


        '===================================
        '    DF    
        '===================================
        If rptcDF.RowCount > 0 Then
            pgbTempo.Maximum = dsDF.Tables("DF").Rows.Count
            pgbTempo.Value = pgbTempo.Minimum

            For intIdx0 As Integer = 0 To dsDF.Tables("DF").Rows.Count - 1
                With dsDF.Tables("DF").Rows(intIdx0)
                    If .RowState = DataRowState.Deleted Then
                        GoTo ProxDF
                    End If

                    ' DF has no PIVA alternative; CF is required, and its format is tested only
                    ' when it is filled.
                    If Trim(.Item("CF")) = "" Then
                        CreaLog("DF record " & intIdx0 + 1 & " - " & "Campo 'Codice Fiscale' obbligatorio.")
                    End If

                    If Trim(.Item("CF")) <> "" Then
                        If CheckCodFiscale(.Item("CF")) = False Then
                            CreaLog("DF record " & intIdx0 + 1 & " - " & "Campo 'Codice fiscale' formalmente errato.")
                        End If
                    End If

                    ' An empty DATA_OP is reported here and again as a format error, because
                    ' IsDate of an empty string is False and the test below is not gated on a
                    ' value. A missing date therefore yields two messages.
                    If .Item("DATA_OP") = "" Then
                        CreaLog("DF record " & intIdx0 + 1 & " - " & "Data obbligatoria.")
                    End If

                    ' Unlike the DATA_REG sections, the date here is always parsed, and a valid
                    ' one must fall in 2016.
                    If IsDate(.Item("DATA_OP")) Then
                        If Year(.Item("DATA_OP")) <> 2016 Then
                            CreaLog("DF record " & intIdx0 + 1 & " - " & "Anno emissione nota differente dall'anno di riferimento del modello (2016).")
                        End If
                    Else
                        CreaLog("DF record " & intIdx0 + 1 & " - " & "Formato data errato.")
                    End If


                    ' Same 3600 threshold as SA.
                    If .Item("IMPORTO") < 3600 Then
                        CreaLog("DF record " & intIdx0 + 1 & " - " & "Inserire un importo maggiore o uguale a 3.600 euro")
                    End If

                End With
ProxDF:
                pgbTempo.Value += 1

                System.Windows.Forms.Application.DoEvents()

            Next
        End If

        '===================================
        '    FR    
        '===================================
        If rptcFR.RowCount > 0 Then
            pgbTempo.Maximum = dsFR.Tables("FR").Rows.Count
            pgbTempo.Value = pgbTempo.Minimum

            For intIdx0 As Integer = 0 To dsFR.Tables("FR").Rows.Count - 1
                With dsFR.Tables("FR").Rows(intIdx0)
                    If .RowState = DataRowState.Deleted Then
                        GoTo ProxFR
                    End If

                    ' FR identifies the counterpart by PARTITA_IVA only. Its requirement and
                    ' format checks apply only when DOC_RIEPILOGATIVO is empty, while the date and
                    ' amount rules below apply to every row.
                    If .Item("DOC_RIEPILOGATIVO") = "" Then
                        'partita iva
                        If Trim(.Item("PARTITA_IVA")) = "" Then
                            CreaLog("FR record " & intIdx0 + 1 & " - " & "Campo 'Partita IVA' obbligatorio.")
                        End If

                        If Trim(.Item("PARTITA_IVA")) <> "" Then
                            If CheckPartitaIVA(.Item("PARTITA_IVA"), "IT") = False Then
                                CreaLog("FR record " & intIdx0 + 1 & " - " & "Campo 'Partita IVA' formalmente errato")
                            Else
                                If Mid(.Item("PARTITA_IVA"), 1, 1) = "8" Or Mid(.Item("PARTITA_IVA"), 1, 1) = "9" Then
                                    CreaLog("FR record " & intIdx0 + 1 & " - " & "Campo 'Partita IVA' formalmente errato.")
                                End If
                            End If
                        End If
                    End If
                    If .Item("DATA_REG") <> "" Then
                        If IsDate(.Item("DATA_REG")) Then
                            If Year(.Item("DATA_REG")) <> 2016 Then
                                CreaLog("FR record " & intIdx0 + 1 & " - " & "Anno registrazione differente dall'anno di riferimento del modello (2016).")
                            End If
                        Else
                            CreaLog("FR record " & intIdx0 + 1 & " - " & "Formato data errato.")
                        End If
                    End If

                    ' Amount rules match FE: both fields non-negative, a positive total, and the
                    ' 22% ceiling with a tolerance of 1.
                    If .Item("IMPORTO") < 0 Then
                        CreaLog("FR record " & intIdx0 + 1 & " - " & "Campo 'Importo' deve essere maggiore o uguale a 0.")
                    End If

                    If .Item("IMPOSTA") < 0 Then
                        CreaLog("FR record " & intIdx0 + 1 & " - " & "Campo 'Imposta' deve essere maggiore o uguale a 0.")
                    End If

                    If .Item("IMPORTO") + .Item("IMPOSTA") <= 0 Then
                        CreaLog("FR record " & intIdx0 + 1 & " - " & "Campo 'Importo o Imposta' devono essere maggiori o diversi da 0.")
                    End If

                    If .Item("IMPORTO") <> 0 Then
                        lngImpposta = (.Item("IMPORTO") * 22) / 100

                        If (.Item("IMPOSTA") - lngImpposta > 1) Then
                            CreaLog("FR record " & intIdx0 + 1 & " - " & "L'imposta non può essere superiore all'aliquota massima dell'importo.")
                        End If
                    End If
                End With
ProxFR:
                pgbTempo.Value += 1

                System.Windows.Forms.Application.DoEvents()
            Next
        End If

        '===================================
        '    NR    
        '===================================
        If rptcNR.RowCount > 0 Then
            pgbTempo.Maximum = dsNR.Tables("NR").Rows.Count
            pgbTempo.Value = pgbTempo.Minimum

            For intIdx0 As Integer = 0 To dsNR.Tables("NR").Rows.Count - 1
                With dsNR.Tables("NR").Rows(intIdx0)
                    If .RowState = DataRowState.Deleted Then
                        GoTo ProxNR
                    End If

                    'partita iva
                    If Trim(.Item("PARTITA_IVA")) = "" Then
                        ' NR always requires PARTITA_IVA, with no summary-document gate and no CF
                        ' alternative.
                        CreaLog("NR record " & intIdx0 + 1 & " - " & "Campo 'Partita IVA' obbligatorio.")
                    End If

                    If Trim(.Item("PARTITA_IVA")) <> "" Then

                        If CheckPartitaIVA(.Item("PARTITA_IVA"), "IT") = False Then
                            CreaLog("NR record " & intIdx0 + 1 & " - " & "Campo 'Partita IVA' formalmente errato.")
                        Else
                            If Mid(.Item("PARTITA_IVA"), 1, 1) = "8" Or Mid(.Item("PARTITA_IVA"), 1, 1) = "9" Then
                                CreaLog("NR record " & intIdx0 + 1 & " - " & "Campo 'Partita IVA' formalmente errato.")
                            End If
                        End If
                    End If
                    If .Item("DATA_REG") <> "" Then
                        If IsDate(.Item("DATA_REG")) Then
                            If Year(.Item("DATA_REG")) <> 2016 Then
                                CreaLog("NR record " & intIdx0 + 1 & " - " & "Anno registrazione differente dall'anno di riferimento del modello (2016).")
                            End If
                        Else
                            CreaLog("NR record " & intIdx0 + 1 & " - " & "Formato data errato.")
                        End If
                    End If

                    ' Amount rules follow NE: a nonzero total, a nonzero IMPORTO, and a ceiling
                    ' compared on absolute values.
                    If .Item("IMPORTO") + .Item("IMPOSTA") = 0 Then
                        CreaLog("NR record " & intIdx0 + 1 & " - " & "Campo 'Importo o Imposta' devono essere diversi da 0.")
                    End If

                    If .Item("IMPORTO") = 0 Then
                        CreaLog("NR record " & intIdx0 + 1 & " - " & "Campo 'Importo' uguale a 0.")
                    End If

                    If .Item("IMPORTO") <> 0 Then
                        Dim lngImp As Long
                        Dim lngIva As Long
                        Dim lngImpAliquota As Long

                        lngImp = .Item("IMPORTO")
                        lngIva = .Item("IMPOSTA")

                        If lngImp < 0 Then
                            lngImp = lngImp * -1
                        End If

                        If lngIva < 0 Then
                            lngIva = lngIva * -1
                        End If

                        lngImpAliquota = (lngImp * 22) / 100

                        If lngIva - lngImpAliquota > 1 Then
                            CreaLog("NR record " & intIdx0 + 1 & " - " & "L'imposta non può essere superiore all'aliquota massima dell'importo.")
                        End If
                    End If

                End With
ProxNR:
                pgbTempo.Value += 1

                System.Windows.Forms.Application.DoEvents()
            Next
        End If

        '===================================
        '    FN    
        '===================================
        If rptcFN.RowCount > 0 Then
            pgbTempo.Maximum = dsFN.Tables("FN").Rows.Count
            pgbTempo.Value = pgbTempo.Minimum

            For intIdx0 As Integer = 0 To dsFN.Tables("FN").Rows.Count - 1
                With dsFN.Tables("FN").Rows(intIdx0)
                    If .RowState = DataRowState.Deleted Then
                        GoTo ProxFN
                    End If
                    ' FN has no identity or document-number checks. The total must be positive,
                    ' but unlike FE the two fields are not tested for sign on their own.
                    If .Item("IMPORTO") + .Item("IMPOSTA") <= 0 Then
                        CreaLog("FN record " & intIdx0 + 1 & " - " & "Campo 'Importo o Imposta' devono essere maggiori o diversi da 0.")
                    End If

                    If .Item("DATA_REG") <> "" Then
                        If IsDate(.Item("DATA_REG")) Then
                            If Year(.Item("DATA_REG")) <> 2016 Then
                                CreaLog("FN record " & intIdx0 + 1 & " - " & "Anno registrazione differente dall'anno di riferimento del modello (2016).")
                            End If
                        Else
                            CreaLog("FN record " & intIdx0 + 1 & " - " & "Formato data errato.")
                        End If
                    End If

                    If .Item("IMPORTO") = 0 Then
                        CreaLog("FN record " & intIdx0 + 1 & " - " & "Campo 'Importo' uguale a 0")
                    End If

                    ' The ceiling is compared on signed values, as in FE, not on magnitudes as in
                    ' NE and NR.
                    If .Item("IMPORTO") <> 0 Then
                        lngImpposta = (.Item("IMPORTO") * 22) / 100

                        If (.Item("IMPOSTA") - lngImpposta > 1) Then
                            CreaLog("FN record " & intIdx0 + 1 & " - " & "L'imposta non può essere superiore all'aliquota massima dell'importo.")
                        End If
                    End If

                End With
ProxFN:
                pgbTempo.Value += 1

                System.Windows.Forms.Application.DoEvents()
            Next
        End If


        '===================================
        '    TU    
        '===================================
        If rptcTU.RowCount > 0 Then
            pgbTempo.Maximum = dsTU.Tables("TU").Rows.Count
            pgbTempo.Value = pgbTempo.Minimum

            For intIdx0 As Integer = 0 To dsTU.Tables("TU").Rows.Count - 1
                With dsTU.Tables("TU").Rows(intIdx0)
                    If .RowState = DataRowState.Deleted Then
                        GoTo ProxTU
                    End If

                    ' N_DOC is required on every TU row; TU has no identity checks.
                    If Trim(.Item("N_DOC")) = "" Then
                        CreaLog("TU record " & intIdx0 + 1 & " - " & "Campo 'Numero Fattura' obbligatorio.")
                    End If

                    If .Item("DATA_REG") <> "" Then
                        If IsDate(.Item("DATA_REG")) Then
                            If Year(.Item("DATA_REG")) <> 2016 Then
                                CreaLog("TU record " & intIdx0 + 1 & " - " & "Anno registrazione differente dall'anno di riferimento del modello (2016).")
                            End If
                        Else
                            CreaLog("TU record " & intIdx0 + 1 & " - " & "Formato data errato.")
                        End If
                    End If

                    ' A negative total is allowed as long as it is not zero, but the ceiling below
                    ' uses signed values.
                    If .Item("IMPORTO") + .Item("IMPOSTA") = 0 Then
                        CreaLog("TU record " & intIdx0 + 1 & " - " & "Campo 'Importo o Imposta' devono essere diversi da 0.")
                    End If

                    If .Item("IMPORTO") = 0 Then
                        CreaLog("TU record " & intIdx0 + 1 & " - " & "Campo 'Importo' uguale a 0.")
                    End If

                    If .Item("IMPORTO") <> 0 Then
                        lngImpposta = (.Item("IMPORTO") * 22) / 100

                        If (.Item("IMPOSTA") - lngImpposta > 1) Then
                            CreaLog("TU record " & intIdx0 + 1 & " - " & "L'imposta non può essere superiore all'aliquota massima dell'importo.")
                        End If
                    End If
                End With
ProxTU:
                pgbTempo.Value += 1
                System.Windows.Forms.Application.DoEvents()
            Next
        End If
        ' ========================================================
        '    SE   - ( integrazione e dichiarazione sostitutiva )  
        ' ========================================================
        If rptcSE.RowCount > 0 Then
            pgbTempo.Maximum = dsSE.Tables("SE").Rows.Count
            pgbTempo.Value = pgbTempo.Minimum

            For intIdx0 As Integer = 0 To dsSE.Tables("SE").Rows.Count - 1
                With dsSE.Tables("SE").Rows(intIdx0)
                    If .RowState = DataRowState.Deleted Then
                        GoTo ProxSE
                    End If
                    ' N_DOC is required on every SE row.
                    If Trim(.Item("N_DOC")) = "" Then
                        CreaLog("SE record " & intIdx0 + 1 & " - " & "Campo 'Numero Fattura' obbligatorio.")
                    End If

                    If .Item("DATA_REG") <> "" Then
                        If IsDate(.Item("DATA_REG")) Then
                            ' The reference year depends on the mode: with TipoDati_A_D_BL_SE
                            ' equal to "SE" DATA_REG must fall in 2017, in any other mode in 2016.
                            If TipoDati_A_D_BL_SE = "SE" Then
                                If Year(.Item("DATA_REG")) <> 2017 Then
                                    CreaLog("SE record " & intIdx0 + 1 & " - " & "Anno registrazione differente dall'anno di riferimento del modello (2017).")
                                End If
                            Else
                                If Year(.Item("DATA_REG")) <> 2016 Then
                                    CreaLog("SE record " & intIdx0 + 1 & " - " & "Anno registrazione differente dall'anno di riferimento del modello (2016).")
                                End If
                            End If
                        Else
                            CreaLog("SE record " & intIdx0 + 1 & " - " & "Formato data errato.")
                        End If
                    End If


                    ' Amount rules match FN: a positive total, a nonzero IMPORTO, and a signed 22%
                    ' ceiling with a tolerance of 1.
                    If .Item("IMPORTO") + .Item("IMPOSTA") <= 0 Then
                        CreaLog("SE record " & intIdx0 + 1 & " - " & "Campo 'Importo o Imposta' devono essere maggiori o diversi da 0.")
                    End If

                    If .Item("IMPORTO") = 0 Then
                        CreaLog("SE record " & intIdx0 + 1 & " - " & "Campo 'Importo' uguale a 0.")
                    End If

                    If .Item("IMPORTO") <> 0 Then
                        lngImpposta = (.Item("IMPORTO") * 22) / 100

                        If (.Item("IMPOSTA") - lngImpposta > 1) Then
                            CreaLog("SE record " & intIdx0 + 1 & " - " & "L'imposta non può essere superiore all'aliquota massima dell'importo.")
                        End If
                    End If

                    ' Person and entity groups follow the same rules as BL, without BL's checks on
                    ' operation flags.
                    If Trim(.Item("COGNOME") + .Item("NOME") + .Item("DATA_NASCITA") + .Item("COMUNE_NASCITA") + .Item("PROVINCIA_NASCITA") + .Item("STATO_ESTERO_DOMICILIO")) <> "" And
                        Trim(.Item("DENOMINAZIONE") + .Item("CITTA_SEDE_LEGALE") + .Item("INDIRIZZO_SEDE_LEGALE") + .Item("STATO_ESTERO_SEDE_LEGALE")) <> "" Then
                        CreaLog("SE record " & intIdx0 + 1 & " - " & "Indicare o solo i dati della persona fisica o solo i dati della persona giuridica (i campi sono alternativi).")
                    End If

                    If Trim(.Item("COGNOME") + .Item("NOME") + .Item("DATA_NASCITA") + .Item("COMUNE_NASCITA") + .Item("PROVINCIA_NASCITA") + .Item("STATO_ESTERO_DOMICILIO")) = "" And
                        Trim(.Item("DENOMINAZIONE") + .Item("CITTA_SEDE_LEGALE") + .Item("INDIRIZZO_SEDE_LEGALE") + .Item("STATO_ESTERO_SEDE_LEGALE")) = "" Then
                        CreaLog("SE record " & intIdx0 + 1 & " - " & "Indicare i dati della persona fisica o i dati della persona giuridica (i campi sono alternativi).")
                    End If


                    If Trim(.Item("COGNOME") + .Item("NOME") + .Item("DATA_NASCITA") + .Item("COMUNE_NASCITA") + .Item("PROVINCIA_NASCITA") + .Item("STATO_ESTERO_DOMICILIO")) <> "" Then
                        If Trim(.Item("COGNOME")) = "" Then
                            CreaLog("SE record " & intIdx0 + 1 & " - " & "Campo 'Cognome' obbligatorio.")
                        End If
                        If Trim(.Item("NOME")) = "" Then
                            CreaLog("SE record " & intIdx0 + 1 & " - " & "Campo 'Nome' obbligatorio.")
                        End If
                        If Trim(.Item("DATA_NASCITA")) = "" Then
                            CreaLog("SE record " & intIdx0 + 1 & " - " & "Campo 'Data nascita' obbligatorio.")
                        End If



                        If Trim(.Item("COMUNE_NASCITA")) = "" Then
                            CreaLog("SE record " & intIdx0 + 1 & " - " & "Campo 'Comune nascita' obbligatorio.")
                        End If
                        If Trim(.Item("PROVINCIA_NASCITA")) = "" Then
                            CreaLog("SE record " & intIdx0 + 1 & " - " & "Campo 'Provincia nascita' obbligatorio.")
                        End If
                        If Trim(.Item("STATO_ESTERO_DOMICILIO")) = "" Then
                            CreaLog("SE record " & intIdx0 + 1 & " - " & "Campo 'Stato estero domicilio' obbligatorio.")
                        End If
                    End If

                    If Trim(.Item("DENOMINAZIONE") + .Item("CITTA_SEDE_LEGALE") + .Item("INDIRIZZO_SEDE_LEGALE") + .Item("STATO_ESTERO_SEDE_LEGALE")) <> "" Then
                        If Trim(.Item("DENOMINAZIONE")) = "" Then
                            CreaLog("SE record " & intIdx0 + 1 & " - " & "Campo 'Denominazione' obbligatorio.")
                        End If

                        If Trim(.Item("CITTA_SEDE_LEGALE")) = "" Then
                            CreaLog("SE record " & intIdx0 + 1 & " - " & "Campo 'Città sede legale' obbligatorio.")
                        End If

                        If Trim(.Item("INDIRIZZO_SEDE_LEGALE")) = "" Then
                            CreaLog("SE record " & intIdx0 + 1 & " - " & "Campo 'Indirizzo sede legale' obbligatorio.")
                        End If
                        If Trim(.Item("STATO_ESTERO_SEDE_LEGALE")) = "" Then
                            CreaLog("SE record " & intIdx0 + 1 & " - " & "Campo 'Stato estero sede legale' obbligatorio.")
                        End If
                    End If
                End With
ProxSE:
                pgbTempo.Value += 1
                System.Windows.Forms.Application.DoEvents()
            Next
        End If

        ' The anomaly report opens only when the flag is set and the log file exists. A set flag
        ' with no file on the desktop shows neither message, while a clear flag always shows the
        ' all-clear message.
        If ControlloFormaleScrittoLog = True Then
            If System.IO.File.Exists(strConvPatat & "\Logspesometro2017.txt") Then
                ' MsgBox is modal, so the log is opened only after the user dismisses the warning.
                MsgBox("Riscontrate anomalie nei quadri. Verrà visualizzato un elenco delle anomalie", vbExclamation + vbOKOnly, "Controllo formale")
                ApriLink(strConvPatat & "\Logspesometro2017.txt")
            End If
        Else
            MsgBox("Controllo formale terminato, nessuna anomalia riscontrata.", vbInformation + vbOKOnly, "Controllo formale")
        End If
        ' Restores the UI state set at the start; only the normal path reaches these lines.
        stbPanelLeftTempo.Visible = False
        pgbTempo.Visible = False
        Me.Cursor = Cursors.Default
        Me.Enabled = True
        ' Keeps normal completion from falling into the error handler below.
        Exit Sub
errore:
        ' GestioneERRORE receives the error number, its text and a context string built from the
        ' form caption. Any answer other than "N" resumes at the statement after the one that
        ' failed, so one bad value does not end the run.
        If GestioneERRORE(Err.Number, Err.Description, Me.Text & " ControlloFormule", False) <> "N" Then
            Resume Next
        End If
        ' When the handler answers "N", the method stops here, restoring the default cursor and
        ' re-enabling the form.
        Me.Cursor = Cursors.Default
        Me.Enabled = True

    End Sub
#End Region

End Class
