' Holds the program's shared state (open ADO connections, the current company code and flags) and
' helpers the rest of the program calls. Company and customer/supplier records are saved as
' upserts through the shared Base connection, which must already be open. Other databases are
' opened from registry settings, and licence checks and external update and access-log tools are
' started from here. Numbers, dates and SQL text are formatted here, and grid rows are looked up.
' Several methods use On Error GoTo and let GestioneERRORE's answer decide whether execution
' resumes after the failing statement.
Imports System.Environment
Imports System.IO
Imports ADODB
Module basModulo
    ''' <summary>
    ''' Current company code. SalvaAB_AZIENDE fills it only while it is empty, so once set it is
    ''' reused by every later save until something clears it.
    ''' </summary>
    Public CodAnaAzienda$
    Public AziendaAbaco As Boolean
    Public AziendaGestionale As Boolean
    Public AziendaParcellazione As Boolean
    ''' <summary>
    ''' Separate ADO connections, replaced and opened by ApriDBMondoAbaco and
    ''' ApriDBMondoAbacoParcellazione.
    ''' </summary>
    Public BaseMondoAbacoFatturazione As New Connection
    Public BaseMondoAbacoParcellazione As New Connection
    Public RisultatoRicerca As String
    Public RisultatoRicerca1 As String
    Public RisultatoRicerca2 As String
    Public RisultatoRicerca3 As String
    ''' <summary>
    ''' Opened by ApriDBAbaco from the registry-configured Access or SQL Server settings.
    ''' </summary>
    Public BaseAbaco As New Connection


    ''' <summary>
    ''' Ends with a backslash so file names can be appended directly.
    ''' </summary>
    Public strAppPath As String = My.Application.Info.DirectoryPath & "\"
    Public CartellaDtb$
    Public ConnessioneVista$

    ''' <summary>
    ''' Main connection used by the save, code-generation and update-check methods; they assume it
    ''' is already open.
    ''' </summary>
    Public Base As New Connection
    Public Dato(26)
    Public TipoFileTelematico As Boolean = True
    Public ModelloNuovo As Boolean = True
    Public InserisciNuovo As Boolean = False
    Public InsRigoDaImportazione As Boolean = False
    Public Const ImportoMassimo As Long = 3000
    Public Const AnnoModello As Long = 2016
    ''' <summary>
    ''' Inserts or updates the AB_AZIENDE row keyed by CodAnaAzienda, copying every argument into
    ''' its column; the three origin flags are stored as well as used to choose the code.
    ''' </summary>
    Public Sub SalvaAB_AZIENDE(ByVal CF As String, ByVal PARTITAIVA As String, ByVal CODATTIVITA As String, ByVal EMAIL As String, ByVal TELEFONO As String, ByVal FAX As String, ByVal Persona As Boolean, _
                               ByVal COGNOME As String, ByVal NOME As String, ByVal SESSO As String, ByVal DATANASCITA As String, ByVal COMUNENASCITA As String, ByVal PROVINCIANASCITA As String, ByVal RS As String, _
                               ByVal DDCodiceFiscale As String, ByVal DDCodiceCarica As String, ByVal DDDataInizio As String, ByVal DDDataFine As String, ByVal DDCOGNOME As String, ByVal DDNOME As String, ByVal DDSesso As String, _
                               ByVal DDDATANASCITA As String, ByVal DDCOMUNENASCITA As String, ByVal DDPROVINCIANASCITA As String, ByVal DDRS As String, ByVal INTERMEDIARIOCF As String, ByVal INTERMEDIARIONCAF As String, ByVal INTERMEDIARIORS As String, _
                               ByVal ABACO As Boolean, ByVal CodiceAnaABACO As String, ByVal GESTIONALE As Boolean, ByVal Parcellazione As Boolean)

        ' On any failure, GestioneERRORE is consulted; unless it returns "N", Resume Next
        ' continues with the statement after the one that failed, so a partly filled record may
        ' still reach Update.
        On Error GoTo Errore

        Dim RsAzienda As New Recordset

        ' The code is chosen only once. If any of the three flags is set the supplied external
        ' code is used, otherwise a fresh numeric code is generated.
        If CodAnaAzienda = "" Then
            If ABACO = True Then
                CodAnaAzienda = CodiceAnaABACO
            Else
                If GESTIONALE = True Then
                    CodAnaAzienda = CodiceAnaABACO
                Else
                    If Parcellazione = True Then
                        CodAnaAzienda = CodiceAnaABACO
                    Else
                        CodAnaAzienda = CreaCodiceAzienda()
                    End If

                End If
            End If
        End If

        ' Quotes are doubled so a code containing an apostrophe still forms a valid literal; a
        ' keyset/optimistic cursor is needed so the row can be edited.
        RsAzienda.Open("SELECT * FROM AB_AZIENDE WHERE CodiceAna= '" & Replace(CodAnaAzienda, "'", "''") & "'", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        ' No existing row means insert; otherwise the fields below overwrite the found row.
        If RsAzienda.EOF = True Then
            RsAzienda.AddNew()
        End If

        RsAzienda.Fields("CodiceAna").Value = CodAnaAzienda
        RsAzienda.Fields("CF").Value = CF
        RsAzienda.Fields("PARTITAIVA").Value = PARTITAIVA

        ' Dots are stripped, e.g. "62.01.00" is stored as "620100".
        RsAzienda.Fields("CODATTIVITA").Value = Replace(CODATTIVITA, ".", "")

        RsAzienda.Fields("EMAIL").Value = EMAIL
        RsAzienda.Fields("TELEFONO").Value = TELEFONO
        RsAzienda.Fields("FAX").Value = FAX
        RsAzienda.Fields("Persona").Value = Persona
        RsAzienda.Fields("COGNOME").Value = COGNOME
        RsAzienda.Fields("NOME").Value = NOME
        RsAzienda.Fields("SESSO").Value = SESSO
        RsAzienda.Fields("DATANASCITA").Value = DATANASCITA
        RsAzienda.Fields("COMUNENASCITA").Value = COMUNENASCITA
        RsAzienda.Fields("PROVINCIANASCITA").Value = PROVINCIANASCITA
        RsAzienda.Fields("RS").Value = RS

        RsAzienda.Fields("DDCodiceFiscale").Value = DDCodiceFiscale
        RsAzienda.Fields("DDCodiceCarica").Value = DDCodiceCarica
        RsAzienda.Fields("DDDataInizio").Value = DDDataInizio
        RsAzienda.Fields("DDDataFine").Value = DDDataFine
        RsAzienda.Fields("DDCOGNOME").Value = DDCOGNOME
        RsAzienda.Fields("DDNOME").Value = DDNOME
        RsAzienda.Fields("DDSesso").Value = DDSesso
        RsAzienda.Fields("DDDATANASCITA").Value = DDDATANASCITA
        RsAzienda.Fields("DDCOMUNENASCITA").Value = DDCOMUNENASCITA
        RsAzienda.Fields("DDPROVINCIANASCITA").Value = DDPROVINCIANASCITA
        RsAzienda.Fields("DDRS").Value = DDRS

        RsAzienda.Fields("INTERMEDIARIOCF").Value = INTERMEDIARIOCF
        RsAzienda.Fields("INTERMEDIARIONCAF").Value = INTERMEDIARIONCAF
        RsAzienda.Fields("INTERMEDIARIORS").Value = INTERMEDIARIORS

        RsAzienda.Fields("ABACO").Value = ABACO
        RsAzienda.Fields("GESTIONALE").Value = GESTIONALE
        RsAzienda.Fields("PARCELLAZIONE").Value = Parcellazione

        RsAzienda.Update()

        RsAzienda.Close()

Fine:
        Exit Sub

Errore:
        ' A resumed error continues inside the method rather than leaving it, and the label Fine
        ' exits normally.
        If GestioneERRORE(Err.Number, Err.Description, "SalvaAB_AZIENDE", False) <> "N" Then Resume Next

    End Sub

    ''' <summary>
    ''' Upserts a _ANA_CLI_FOR row by ID and returns the ID of the saved row. An ID with no matching
    ''' row (such as 0) causes a new row to be added.
    ''' </summary>
    Public Function SalvaAnagraficha(ByVal ID As Long, ByVal COGNOME As String, ByVal NOME As String, ByVal DATA_NASCITA As String, ByVal COMUNE_NASCITA As String, _
       ByVal PROVINCIA_NASCITA As String, ByVal STATO_ESTERO_DOMICILIO As String, ByVal DENOMINAZIONE As String, ByVal CITTA_SEDE_LEGALE As String, ByVal STATO_ESTERO_SEDE_LEGALE As String, _
       ByVal INDIRIZZO_SEDE_LEGALE As String, ByVal CODICE_IVA As String) As Long
        On Error GoTo Errore

        Dim Rs As New Recordset

        ' Pre-set so that, if an error is resumed past the read-back below, the caller still gets
        ' the ID it passed in.
        SalvaAnagraficha = ID

        ' ID is numeric, so it is concatenated without quotes.
        Rs.Open("SELECT * FROM _ANA_CLI_FOR WHERE ID= " & ID & "", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If Rs.EOF = True Then
            Rs.AddNew()
        End If

        Rs.Fields("COGNOME").Value = COGNOME
        Rs.Fields("NOME").Value = NOME
        Rs.Fields("DATA_NASCITA").Value = DATA_NASCITA
        Rs.Fields("COMUNE_NASCITA").Value = COMUNE_NASCITA
        Rs.Fields("PROVINCIA_NASCITA").Value = PROVINCIA_NASCITA
        Rs.Fields("STATO_ESTERO_DOMICILIO").Value = STATO_ESTERO_DOMICILIO
        Rs.Fields("DENOMINAZIONE").Value = DENOMINAZIONE
        Rs.Fields("CITTA_SEDE_LEGALE").Value = CITTA_SEDE_LEGALE
        Rs.Fields("STATO_ESTERO_SEDE_LEGALE").Value = STATO_ESTERO_SEDE_LEGALE
        Rs.Fields("INDIRIZZO_SEDE_LEGALE").Value = INDIRIZZO_SEDE_LEGALE
        Rs.Fields("CODICE_IVA").Value = CODICE_IVA
        Rs.Update()

        ' Read back after Update, so for an added row the caller gets the ID now held by the
        ' record instead of the argument.
        SalvaAnagraficha = Rs.Fields("ID").Value
        Rs.Close()

Fine:
        Exit Function

Errore:
        If GestioneERRORE(Err.Number, Err.Description, "SalvaAnagrafica", False) <> "N" Then Resume Next

    End Function

    ''' <summary>
    ''' Generates a company code not yet used in AB_AZIENDE, starting from the row count. Example:
    ''' with 5 rows, "5" is tried; if taken, 5+1 and then 5+2 are tried until a free one is found.
    ''' The numeric result is returned as text.
    ''' </summary>
    Public Function CreaCodiceAzienda() As String
        On Error GoTo Errore
        Dim Rs As New Recordset
        Dim I As Integer = 1

        ' The row count is the first candidate code.
        Rs.Open("SELECT COUNT(*) FROM AB_AZIENDE", Base, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
        CreaCodiceAzienda = Rs.Fields(0).Value
        Rs.Close()

        Do
            Rs.Open("SELECT * FROM AB_AZIENDE WHERE CodiceAna='" & CreaCodiceAzienda & "'", Base, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            If Rs.EOF Then
                Rs.Close()
                Exit Do
            Else
                Rs.Close()
                Rs.Open("SELECT COUNT(*) FROM AB_AZIENDE", Base, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
                CreaCodiceAzienda = (Rs.Fields(0).Value) + I
                I += 1
                Rs.Close()
            End If
        Loop

Fine:
        Exit Function

Errore:
        If GestioneERRORE(Err.Number, Err.Description, "CreaCodiceAzienda", False) <> "N" Then Resume Next
    End Function

    ''' <summary>
    ''' Returns an amount as a whole number formatted with zero decimals and grouping per regional
    ''' settings. Blank or non-numeric input becomes 0.
    ''' </summary>
    Public Function ArrotondaImporto(ByVal Importo$) As String
        If CStr(Trim(Importo)) = "" Then Importo = "0"
        If Not IsNumeric(Importo) Then Importo = "0"
        ' Positive amounts below 1 are raised to 1 so they do not round to zero; 0.4 gives 1,
        ' while negative fractions are left as they are.
        If CDbl(Importo) > 0 And CDbl(Importo) < 1 Then
            Importo = 1
        End If
        ' CLng rounds half to even, e.g. 2.5 gives 2 and 3.5 gives 4.
        ArrotondaImporto = FormatNumber(CLng(Importo), 0)
    End Function

    ''' <summary>
    ''' Like ArrotondaImporto but without the minimum of 1 and without grouping: "1234.6" gives
    ''' "1235".
    ''' </summary>
    Public Function FormattaNumero(ByVal Importo$) As String
        If CStr(Trim(Importo)) = "" Then Importo = "0"
        If Not IsNumeric(Importo) Then Importo = "0"
        FormattaNumero = CLng(Importo)
    End Function

    ''' <summary>
    ''' Opens a file, program or link through the shell. If that throws, it falls back to the
    ''' Windows "Open with" dialog for the same path.
    ''' </summary>
    Public Sub ApriLink(ByVal ILink As String)

        Dim myProcess As New Diagnostics.Process()
        Dim strAppFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.System)

        Try
            myProcess.StartInfo.FileName = ILink
            myProcess.StartInfo.Arguments = ""

            myProcess.StartInfo.UseShellExecute = True
            myProcess.Start()
        Catch ex As Exception

            myProcess.StartInfo.FileName = "rundll32.exe"
            myProcess.StartInfo.Arguments = "shell32.dll,OpenAs_RunDLL " & ILink
            myProcess.Start()
        End Try

    End Sub
    ''' <summary>
    ''' Runs the licence retrieval and check and returns RestuisciM15GG; when that is True a topmost
    ''' licence form is shown in the first message mode.
    ''' </summary>
    Public Function VersioneDemo() As Boolean
        Dim objLicenza As New SKeyLicenzaSpesometro2017.Licenza
        objLicenza.RecuperaLicenza()
        objLicenza.ControlloLicenza()
        VersioneDemo = objLicenza.RestuisciM15GG()
        If objLicenza.RestuisciM15GG() = True Then
            Dim FLicenza As New frmLicenza()
            FLicenza.TipoMessaggio(True, False)
            FLicenza.Show()
            FLicenza.TopMost = True
        End If
        objLicenza = Nothing
    End Function

    ''' <summary>
    ''' Returns RestuisciMultiAzienda; when it is False the licence form is shown in the second
    ''' message mode.
    ''' </summary>
    Public Function VersioneMultiaziendale() As Boolean
        Dim objLicenza As New SKeyLicenzaSpesometro2017.Licenza
        objLicenza.RecuperaLicenza()
        objLicenza.ControlloLicenza()
        VersioneMultiaziendale = objLicenza.RestuisciMultiAzienda()
        If objLicenza.RestuisciMultiAzienda() = False Then
            Dim FLicenza As New frmLicenza()
            FLicenza.TipoMessaggio(False, True)
            FLicenza.Show()
            FLicenza.TopMost = True
        End If
        objLicenza = Nothing

    End Function


    ''' <summary>
    ''' Publishes install path, program name and version to the registry, then starts the access-log
    ''' executable if it exists. A priority setting of "0" suppresses all of this, while an empty
    ''' setting does not.
    ''' </summary>
    Public Sub LanciaLogDiAccesso()
        Dim ValorePriorità As String
        ' GetSetting and SaveSetting use the VB per-user registry area.
        ValorePriorità = GetSetting("MondoAbacoLiveUpdate", "Spesometro2017", "Priorità", "")
        If ValorePriorità <> "0" Then
            Dim Percorso$
            Percorso = GetSetting("MondoAbacoLiveUpdate", "Costanti", "PathLiveUpdate", Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\WelvaNor\MondoAbacoLiveUpdate\")
            SaveSetting("MondoAbacoLiveUpdate", "Costanti", "PathLiveUpdate", Percorso)

            SaveSetting("MondoAbacoLiveUpdate", "InfoProgramma", "NomeProgramma", "Spesometro2017")

            Dim Versione As String
            ' Version text is Major followed by Minor and Revision padded to three digits; Build
            ' is left out. Example: 1.2.x.15 gives "1002015".
            Versione = My.Application.Info.Version.Major & Format(My.Application.Info.Version.Minor, "000") & Format(My.Application.Info.Version.Revision, "000")

            SaveSetting("MondoAbacoLiveUpdate", "InfoProgramma", "RelProgramma", Versione)

            ' A missing executable is ignored silently.
            If File.Exists(Percorso & "MondoAbacoLogAccesso.exe") = True Then
                ApriLink(Percorso & "MondoAbacoLogAccesso.exe")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Starts the update tool. Automatic calls do so at most once per calendar day using the date
    ''' stored in the _COSTANTI row AGGIORNAMENTO, while manual calls always do.
    ''' </summary>
    Public Sub ControlloAggiornamentoSito(ByVal Automatico As Boolean)

        Dim dbsData As New Recordset
        Dim AggiornamentoAbilitato As Boolean
        AggiornamentoAbilitato = False
        Dim ValorePriorità As String
        ValorePriorità = GetSetting("MondoAbacoLiveUpdate", "Spesometro2017", "Priorità", "")
        Try
            ' Priority "0" turns an automatic call into a manual one, so the daily limit is
            ' skipped.
            If ValorePriorità = "0" Then Automatico = False
            If Automatico = True Then


                dbsData.Open("SELECT * FROM _COSTANTI WHERE CODICE='AGGIORNAMENTO'", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                ' First run: the row is created with today's date and the update is allowed.
                If dbsData.EOF = True Then
                    dbsData.AddNew()
                    dbsData.Fields("Codice").Value = "AGGIORNAMENTO"
                    dbsData.Fields("descrizione").Value = CStr(CDate(FormatDateTime(Now, DateFormat.ShortDate)))
                    dbsData.Update()
                    AggiornamentoAbilitato = True
                Else
                    ' A stored value that is not a date leaves the update disabled on automatic
                    ' runs.
                    If IsDate(dbsData.Fields("descrizione").Value) = True Then
                        ' Both sides are cut to the short date, so only a later day, not a later
                        ' time, enables the update.
                        If CDate(FormatDateTime(Now, DateFormat.ShortDate)) > CDate(FormatDateTime(dbsData.Fields("descrizione").Value, DateFormat.ShortDate)) Then
                            AggiornamentoAbilitato = True
                        End If
                    End If
                End If
                dbsData.Close()
            Else
                ' Manual calls skip the date check.
                AggiornamentoAbilitato = True
            End If

            If AggiornamentoAbilitato = True Then

                Dim Percorso$
                Percorso = GetSetting("MondoAbacoLiveUpdate", "Costanti", "PathLiveUpdate", Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\WelvaNor\MondoAbacoLiveUpdate\")
                SaveSetting("MondoAbacoLiveUpdate", "Costanti", "PathLiveUpdate", Percorso)

                SaveSetting("MondoAbacoLiveUpdate", "InfoProgramma", "NomeProgramma", "Spesometro2017")

                Dim Versione As String
                Versione = My.Application.Info.Version.Major & Format(My.Application.Info.Version.Minor, "000") & Format(My.Application.Info.Version.Revision, "000")

                SaveSetting("MondoAbacoLiveUpdate", "InfoProgramma", "RelProgramma", Versione)

                If File.Exists(Percorso & "MondoAbacoLiveUpdate.exe") = True Then
                    ApriLink(Percorso & "MondoAbacoLiveUpdate.exe")
                End If

                ' After launching, the stored date becomes today so later automatic calls the same
                ' day do nothing; a missing row is not created here.
                dbsData.Open("SELECT * FROM _COSTANTI WHERE CODICE='AGGIORNAMENTO'", Base, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                If dbsData.EOF = False Then
                    dbsData.Fields("Codice").Value = "AGGIORNAMENTO"
                    dbsData.Fields("descrizione").Value = CStr(CDate(FormatDateTime(Now, DateFormat.ShortDate)))
                    dbsData.Update()
                End If
                dbsData.Close()

            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "Controllo:")
        End Try
    End Sub

    ' Closes an open recordset, dropping an edit still pending (ADO refuses to close during one).
    Public Sub ChiudiRecordset(ByVal R As ADODB.Recordset)
        If R.State = ADODB.ObjectStateEnum.adStateClosed Then Exit Sub
        If R.EditMode <> ADODB.EditModeEnum.adEditNone Then R.CancelUpdate()
        R.Close()
    End Sub

    Public Sub Aspetta(ByVal Secondi As Long)

        Threading.Thread.Sleep(Secondi)


    End Sub


    ''' <summary>
    ''' With Minore True, returns True when version V (Maj/Min/Rev) is lower than version N;
    ''' otherwise returns True when N is lower than V. Equal versions give False. Example, Minore
    ''' True, V=1.5.0, N=1.4.9: majors are equal, 5&lt;4 fails, and the revision test is blocked
    ''' because MinV exceeds MinN, so the result is False.
    ''' </summary>
    Public Function ControlloVersione(ByVal MajV As Integer, ByVal MinV As Integer, ByVal RevV As Integer, ByVal MajN As Integer, ByVal MinN As Integer, ByVal RevN As Integer, ByVal Minore As Boolean) As Boolean
        ControlloVersione = False
        If Minore = True Then
            If CInt(MajV) < CInt(MajN) Then
                ControlloVersione = True
                Exit Function
            End If
            If CInt(MinV) < CInt(MinN) And Not CInt(MajV) > CInt(MajN) Then
                ControlloVersione = True
                Exit Function
            End If
            If CInt(RevV) < CInt(RevN) And Not CInt(MajV) > CInt(MajN) And Not CInt(MinV) > CInt(MinN) Then
                ControlloVersione = True
                Exit Function
            End If
        Else
            ' Mirror of the branch above with the roles of V and N swapped; each lower level
            ' counts only when no higher level of N exceeds V.
            If CInt(MajN) < CInt(MajV) Then
                ControlloVersione = True
                Exit Function
            End If
            If CInt(MinN) < CInt(MinV) Then
                If Not CInt(MajN) > CInt(MajV) Then
                    ControlloVersione = True
                    Exit Function
                End If
            End If
            If CInt(RevN) < CInt(RevV) Then
                If Not CInt(MajN) > CInt(MajV) Then
                    If Not CInt(MinN) > CInt(MinV) Then
                        ControlloVersione = True
                        Exit Function
                    End If
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Wraps a date in # for Jet SQL date literals, month first by default; e.g. 5 March 2017 gives
    ''' "#03/05/2017#" with "/" as separator.
    ''' </summary>
    Public Function DQ(ByVal DataVB As Date, Optional ByVal Formato As String = "MM/dd/yyyy") As String

        DQ = "#" & Format(DataVB, Formato) & "#"

    End Function

    ''' <summary>
    ''' Doubles every single quote so the text can sit inside a quoted SQL literal: "O'Neil" becomes
    ''' "O''Neil".
    ''' </summary>
    Public Function FmtSQLPar(ByVal Par As String) As String
        Dim J%

        J = 1
        Do While J <= Len(Par)
            ' After inserting, J is advanced an extra step so the new quote is skipped and not
            ' doubled again.
            If Mid$(Par, J, 1) = "'" Then
                Par = Left$(Par, J) & "'" & Mid$(Par, J + 1)
                J = J + 1
            End If
            J = J + 1
        Loop
        FmtSQLPar = Par
    End Function

    ''' <summary>
    ''' Writes schema.ini in sPath describing sFileName as a semicolon-delimited ANSI file with no
    ''' header row, with every column read as Text. sPath must end with a separator because the name
    ''' is appended directly.
    ''' </summary>
    Public Function CreateSchemaFile(ByVal sPath As String, ByVal sFileName As String, ByVal iNCampi As Integer) As Boolean
        Dim stream As IO.StreamWriter
        Dim i As Integer

        ' The StreamWriter constructor replaces any existing schema.ini, so sections for other
        ' files are lost.
        stream = New IO.StreamWriter(sPath + "schema.ini")
        Try
            stream.WriteLine("[" & sFileName & "]")
            stream.WriteLine("ColNameHeader = False")
            stream.WriteLine("CharacterSet = ANSI")
            stream.WriteLine("Format = Delimited(;)")
            stream.WriteLine("MaxScanRows = 0")
            ' One line per column, e.g. 3 columns give Col1=Col1  Text through Col3=Col3  Text.
            For i = 0 To iNCampi - 1
                stream.WriteLine("Col" & Format((i + 1), "") & "=" & "Col" & Format((i + 1), "") & "  Text")
            Next i

            CreateSchemaFile = True
            stream.Close()
        Finally
            If Not stream Is Nothing Then
                CType(stream, IDisposable).Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Converts True to "X" and False to an empty string; DaXABoolean converts back.
    ''' </summary>
    Public Function DaBooleanAX(ByVal Valore As Boolean) As String

        If Valore = True Then
            DaBooleanAX = "X"
        Else
            DaBooleanAX = ""
        End If
    End Function
    ''' <summary>
    ''' Only the exact text "X" yields True.
    ''' </summary>
    Public Function DaXABoolean(ByVal Valore As String) As Boolean

        If Valore = "X" Then
            DaXABoolean = True
        Else
            DaXABoolean = False
        End If
    End Function


    ''' <summary>
    ''' Opens BaseAbaco from registry settings. It returns True only after Open succeeds; if
    ''' CartellaProgramma is unset it returns False without connecting, and an Open failure is
    ''' thrown to the caller.
    ''' </summary>
    Public Function ApriDBAbaco() As Boolean
        ApriDBAbaco = False
        Dim DBConnessione As String

        Dim TipoServer As String
        Dim NomeServer$, NomeDB$
        Dim CartellaProgramma As String

        CartellaProgramma = GetSetting("AbaAziendale", "Costanti", "CartellaProgramma", "")
        If CartellaProgramma <> "" Then

            TipoServer = GetSetting("AbaAziendale", "Costanti", "TipoServer", "ACCESS")
            DBConnessione = ""
            NomeServer = ""
            NomeDB = ""
            Dim PathDBAccess = ""

            ' A missing TipoServer setting counts as ACCESS, using the Jet provider on the stored
            ' file path.
            If TipoServer = "ACCESS" Then

                PathDBAccess = GetSetting("AbaAziendale", "Costanti", "PathDBAccess", "")
                NomeServer = ""
                NomeDB = ""

                DBConnessione = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & PathDBAccess & ";Mode=ReadWrite|Share Deny None;Persist Security Info=False;Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER;"
            Else

                PathDBAccess = ""
                ' For a server connection the stored Access path is cleared so it is not reused
                ' later.
                SaveSetting("AbaAziendale", "Costanti", "PathDBAccess", "")

                NomeServer = GetSetting("AbaAziendale", "Costanti", "NomeServerSQL", "")
                NomeDB = GetSetting("AbaAziendale", "Costanti", "NomeDBSQL", "")


                DBConnessione = "Provider=sqloledb;Data Source=" & NomeServer & ";Initial Catalog=" & NomeDB & ";User Id=DB_USER_PLACEHOLDER;Password=DB_PASSWORD_PLACEHOLDER"

            End If
            BaseAbaco.ConnectionString = DBConnessione
            BaseAbaco.Open()

            ApriDBAbaco = True

        End If

    End Function

    ''' <summary>
    ''' Opens DatiNET.mdb in the configured folder. A non-empty RETE setting takes precedence over
    ''' Connessione, and with neither set it returns False.
    ''' </summary>
    Public Function ApriDBMondoAbaco() As Boolean
        ApriDBMondoAbaco = False

        Dim DBConnessione$
        Dim Connessione$

        Connessione = GetSetting("Fatturazione", "Costanti", "Connessione", "")
        If GetSetting("Fatturazione", "Costanti", "RETE", "") <> "" Then Connessione = GetSetting("Fatturazione", "Costanti", "RETE", "")
        If Connessione <> "" Then

            'server Access
            DBConnessione = ""

            DBConnessione = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Connessione & "\DatiNET.mdb;Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER;"

            ' A fresh Connection object is created before setting ConnectionString, so repeated
            ' calls do not act on the previous object.
            BaseMondoAbacoFatturazione = Nothing
            BaseMondoAbacoFatturazione = New Connection

            BaseMondoAbacoFatturazione.ConnectionString = DBConnessione
            BaseMondoAbacoFatturazione.Open()

            ApriDBMondoAbaco = True

        End If

    End Function

    ''' <summary>
    ''' Same as ApriDBMondoAbaco but on the Parcellazione settings and DatiParcNET.mdb.
    ''' </summary>
    Public Function ApriDBMondoAbacoParcellazione() As Boolean
        ApriDBMondoAbacoParcellazione = False
        Dim DBConnessione$
        Dim Connessione$

        Connessione = GetSetting("Parcellazione", "Costanti", "Connessione", "")
        If GetSetting("Parcellazione", "Costanti", "RETE", "") <> "" Then Connessione = GetSetting("Parcellazione", "Costanti", "RETE", "")
        If Connessione <> "" Then

            'server Access
            DBConnessione = ""

            DBConnessione = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Connessione & "\DatiParcNET.mdb;Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER;"

            BaseMondoAbacoParcellazione = Nothing
            BaseMondoAbacoParcellazione = New Connection

            BaseMondoAbacoParcellazione.ConnectionString = DBConnessione
            BaseMondoAbacoParcellazione.Open()

            ApriDBMondoAbacoParcellazione = True

        End If
    End Function


    ''' <summary>
    ''' Linear scan of the grid's data rows, returning the first row whose VAT-number and tax-code
    ''' cells both match as text, or Nothing if none match. Column positions arrive as strings and
    ''' are converted with CInt.
    ''' </summary>
    Public Function CercaCFPIVAInItem(ByVal ListaR As Janus.Windows.GridEX.GridEX, ByVal NColonnaPIVA As String, ByVal ValorePIVA As String, ByVal NColonnaCF As String, ByVal ValoreCF As String) As Janus.Windows.GridEX.GridEXRow
        On Error GoTo Errore

        Dim R As Janus.Windows.GridEX.GridEXRow() = ListaR.GetDataRows
        CercaCFPIVAInItem = Nothing

        CercaCFPIVAInItem = Nothing

        Dim i%
        ' An empty grid skips the loop and leaves the result Nothing.
        For i = 0 To R.Length - 1
            If CStr(R(i).Cells(CInt(NColonnaPIVA)).Value) = ValorePIVA Then
                If CStr(R(i).Cells(CInt(NColonnaCF)).Value) = ValoreCF Then
                    CercaCFPIVAInItem = R(i)  ' cosi alla fine se non eseguito il giro imposta il valore Nothing
                    Exit For
                End If
            End If
        Next

Fine:
        Exit Function

Errore:
        If GestioneERRORE(Err.Number, Err.Description, "CercaCFPIVAInItem", False) <> "N" Then Resume Next
    End Function
    ''' <summary>
    ''' Same scan as CercaCFPIVAInItem, matching a single company-name column.
    ''' </summary>
    Public Function CercaRAGSOCInItem(ByVal ListaR As Janus.Windows.GridEX.GridEX, ByVal NColonnaRagSoc As String, ByVal ValoreRagSoc As String) As Janus.Windows.GridEX.GridEXRow
        On Error GoTo Errore

        Dim R As Janus.Windows.GridEX.GridEXRow() = ListaR.GetDataRows
        CercaRAGSOCInItem = Nothing

        CercaRAGSOCInItem = Nothing

        Dim i%
        For i = 0 To R.Length - 1
            If CStr(R(i).Cells(CInt(NColonnaRagSoc)).Value) = ValoreRagSoc Then
                CercaRAGSOCInItem = R(i)  ' cosi alla fine se non eseguito il giro imposta il valore Nothing
                Exit For
            End If
        Next

Fine:
        Exit Function

Errore:
        If GestioneERRORE(Err.Number, Err.Description, "CercaAnagInItem", False) <> "N" Then Resume Next
    End Function

    ''' <summary>
    ''' Shows a fixed reminder listing the imported data that needs manual checking.
    ''' </summary>
    Public Sub Messaggio()
        MsgBox("Attenzione! I dati importati da Mondo Abaco devono essere controllati nel merito. In particolare verificare: " & System.Environment.NewLine & "- Partite IVA  e codici fiscali errati o mancanti" & System.Environment.NewLine & "- Acquisti di forniture di servizi da escludere (es. gas, energia elettrica, ecc...)" & System.Environment.NewLine & "- Corrispettivi e ricevute fiscali pari o superiori a 3600 euro" & System.Environment.NewLine & "- Operazioni particolari (San Marino e operazioni Intrastat)" & System.Environment.NewLine & "- Dati anagrafici soggetti non residenti da integrare", MsgBoxStyle.Information, "Controllo:")
    End Sub




End Module
