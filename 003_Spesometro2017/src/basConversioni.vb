''' <summary>
''' Brings the application database up to the running program's version, using the shared connection
''' Base. Conversioni reads the stored release from _RELEASE and runs a one-time import from the
''' previous year's database. It then calls Conversione and writes the program's own version back
''' into _RELEASE. Errors raised inside Conversioni go to GestioneERRORE, which decides whether
''' execution resumes. The other functions check whether a table exists, whether fields exist and
''' what size a field has. Versions are kept as nine-digit strings made of three zero-padded
''' three-digit parts.
''' </summary>
Module basConversioni


    'Descrizione : Conversione Database

    Private VersioneCheConverte As String
    Private VersioneDatabase As String

    Private Fase As String = ""


    Public Function Conversioni() As Boolean

        On Error GoTo ERR_Conversioni

        Dim Ok As Boolean
        Dim RecConversione As New ADODB.Recordset


        ' Each part is padded to three digits, so version 1.2.3 becomes "001002003" and strings of
        ' equal length compare in version order.
        VersioneCheConverte = Format(My.Application.Info.Version.Major, "000") & Format(My.Application.Info.Version.Minor, "000") & Format(My.Application.Info.Version.Revision, "000")
        ' Default used when _RELEASE has no row, or when any of Major, Minor or Revision is null
        ' or not numeric.
        VersioneDatabase = "001000000"


        'controllo esistenza tabella di release
        RecConversione.Open("SELECT * FROM _RELEASE", Base, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If RecConversione.EOF = False Then

            ' All six null and numeric checks must pass before the stored version replaces the
            ' default; one bad field keeps "001000000".
            If IsDBNull(RecConversione.Fields("Major").Value) = False Then
                If IsNumeric(RecConversione.Fields("Major").Value) = True Then
                    If IsDBNull(RecConversione.Fields("Minor").Value) = False Then
                        If IsNumeric(RecConversione.Fields("Minor").Value) = True Then
                            If IsDBNull(RecConversione.Fields("Revision").Value) = False Then
                                If IsNumeric(RecConversione.Fields("Revision").Value) = True Then
                                    VersioneDatabase = Format(CInt(RecConversione.Fields("Major").Value), "000") _
                                                       & Format(CInt(RecConversione.Fields("Minor").Value), "000") _
                                                       & Format(CInt(RecConversione.Fields("Revision").Value), "000")
                                End If
                            End If
                        End If

                    End If


                End If
            End If


        End If

        RecConversione.Close()

        ' Order matters here: the import and Conversione run before the release row is rewritten,
        ' so a run that stops earlier leaves the old version stored.
        ConvertiDaSpesometro2016()

        Conversione()


        ' Ok is set only after both steps return; if an error occurs earlier and GestioneERRORE
        ' answers "N", the handler returns False.
        Ok = True

        If Ok = True Then
            RecConversione.Open("SELECT * FROM _RELEASE", Base, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            ' An empty table gets a new row; otherwise the first existing row is overwritten, so
            ' only one release row is maintained.
            If RecConversione.EOF = True Then RecConversione.AddNew()
            ' Format returns text, so the fields receive zero-padded strings such as "002" rather
            ' than numbers.
            RecConversione.Fields("Major").Value = Format(My.Application.Info.Version.Major, "000")
            RecConversione.Fields("Minor").Value = Format(My.Application.Info.Version.Minor, "000")
            RecConversione.Fields("Revision").Value = Format(My.Application.Info.Version.Revision, "000")
            RecConversione.Update()

            RecConversione.Close()
        End If
        Conversioni = Ok

        Exit Function

ERR_Conversioni:
        ' A reply other than "N" makes Resume Next continue at the statement after the failing
        ' one, so later steps still run and the release can still be written.
        If GestioneERRORE(Err.Number, Err.Description, "Conversioni") <> "N" Then Resume Next
        Conversioni = Ok
    End Function







    ''' <summary>
    ''' Copies companies and customer/supplier records from the previous year's database into the
    ''' current one, at most once per user, controlled by a registry flag.
    ''' </summary>
    Private Sub ConvertiDaSpesometro2016()
        Dim Base2016 As String
        Dim ConnessioneBase2016 As String
        Dim BaseConversione2016 As New ADODB.Connection
        Dim Rec2016 As New ADODB.Recordset
        Dim Rec As New ADODB.Recordset
        Dim RecCliFor As New ADODB.Recordset

        'controllo se già convertito vera la costante di programma
        Dim ControlloConversione As String
        Base2016 = ""
        ConnessioneBase2016 = ""

        ' The default "No" means the import has not yet completed for this user.
        ControlloConversione = GetSetting("Spesometro2017", "Costanti", "Conversione2016", "No")
        If ControlloConversione = "No" Then
            ' The Finally block closes every recordset and connection that is still open. An
            ' exception still propagates to Conversioni's handler and skips setting the flag.
            Try

            Rec.Open("SELECT * FROM AB_AZIENDE", Base, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            ' Data is imported only when the destination company table is empty, so existing
            ' companies are never overwritten.
            If Rec.EOF = True Then

                ' The old database path comes from the earlier program's registry settings; an
                ' empty value or a missing file means nothing is imported.
                Base2016 = GetSetting("Spesometro2016", "Costanti", "Connessione", "")
                If Trim(Base2016) <> "" Then
                    If System.IO.File.Exists(Base2016) = True Then

                        ConnessioneBase2016 = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + Base2016 + ";Mode=ReadWrite|Share Deny None;Persist Security Info=False;Jet OLEDB:Database Password=<DATABASE_PASSWORD>;"

                        BaseConversione2016.ConnectionString = ConnessioneBase2016
                        BaseConversione2016.CursorLocation = ADODB.CursorLocationEnum.adUseServer
                        BaseConversione2016.Open()

                        Rec2016.Open("SELECT * FROM AB_AZIENDE", BaseConversione2016, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
                        ' Each source company becomes a new destination row, copied field by
                        ' field; every named field must exist in both tables or the copy raises an
                        ' error.
                        Do While Rec2016.EOF = False
                            Rec.AddNew()
                            Rec.Fields("CodiceAna").Value = Rec2016.Fields("CodiceAna").Value
                            Rec.Fields("CF").Value = Rec2016.Fields("CF").Value
                            Rec.Fields("PARTITAIVA").Value = Rec2016.Fields("PARTITAIVA").Value
                            Rec.Fields("CODATTIVITA").Value = Rec2016.Fields("CODATTIVITA").Value
                            Rec.Fields("EMAIL").Value = Rec2016.Fields("EMAIL").Value
                            Rec.Fields("TELEFONO").Value = Rec2016.Fields("TELEFONO").Value
                            Rec.Fields("FAX").Value = Rec2016.Fields("FAX").Value
                            Rec.Fields("Persona").Value = Rec2016.Fields("Persona").Value
                            Rec.Fields("COGNOME").Value = Rec2016.Fields("COGNOME").Value
                            Rec.Fields("NOME").Value = Rec2016.Fields("NOME").Value
                            Rec.Fields("SESSO").Value = Rec2016.Fields("SESSO").Value
                            Rec.Fields("DATANASCITA").Value = Rec2016.Fields("DATANASCITA").Value
                            Rec.Fields("COMUNENASCITA").Value = Rec2016.Fields("COMUNENASCITA").Value
                            Rec.Fields("PROVINCIANASCITA").Value = Rec2016.Fields("PROVINCIANASCITA").Value
                            Rec.Fields("RS").Value = Rec2016.Fields("RS").Value

                            Rec.Fields("DDCodiceFiscale").Value = Rec2016.Fields("DDCodiceFiscale").Value
                            Rec.Fields("DDCodiceCarica").Value = Rec2016.Fields("DDCodiceCarica").Value
                            Rec.Fields("DDDataInizio").Value = Rec2016.Fields("DDDataInizio").Value
                            Rec.Fields("DDDataFine").Value = Rec2016.Fields("DDDataFine").Value
                            Rec.Fields("DDCOGNOME").Value = Rec2016.Fields("DDCOGNOME").Value
                            Rec.Fields("DDNOME").Value = Rec2016.Fields("DDNOME").Value
                            Rec.Fields("DDSesso").Value = Rec2016.Fields("DDSesso").Value
                            Rec.Fields("DDDATANASCITA").Value = Rec2016.Fields("DDDATANASCITA").Value
                            Rec.Fields("DDCOMUNENASCITA").Value = Rec2016.Fields("DDCOMUNENASCITA").Value
                            Rec.Fields("DDPROVINCIANASCITA").Value = Rec2016.Fields("DDPROVINCIANASCITA").Value
                            Rec.Fields("DDRS").Value = Rec2016.Fields("DDRS").Value
                            Rec.Fields("INTERMEDIARIOCF").Value = Rec2016.Fields("INTERMEDIARIOCF").Value

                            Rec.Fields("INTERMEDIARIONCAF").Value = Rec2016.Fields("INTERMEDIARIONCAF").Value

                            Rec.Fields("ABACO").Value = Rec2016.Fields("ABACO").Value
                            Rec.Fields("GESTIONALE").Value = Rec2016.Fields("GESTIONALE").Value
                            Rec.Fields("INTERMEDIARIORS").Value = Rec2016.Fields("INTERMEDIARIORS").Value
                            Rec.Fields("PARCELLAZIONE").Value = Rec2016.Fields("PARCELLAZIONE").Value
                            Rec.Update()
                            Rec2016.MoveNext()
                        Loop
                        Rec2016.Close()

                        Rec2016.Open("SELECT * FROM _ANA_CLI_FOR", BaseConversione2016, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
                        Do While Rec2016.EOF = False
                            ' The destination recordset is opened for each source row and closed
                            ' after its Update, so every record is added on a fresh recordset.
                            RecCliFor.Open("SELECT * FROM _ANA_CLI_FOR", Base, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                            RecCliFor.AddNew()
                            RecCliFor.Fields("COGNOME").Value = Rec2016.Fields("COGNOME").Value
                            RecCliFor.Fields("NOME").Value = Rec2016.Fields("NOME").Value
                            RecCliFor.Fields("DATA_NASCITA").Value = Rec2016.Fields("DATA_NASCITA").Value
                            RecCliFor.Fields("COMUNE_NASCITA").Value = Rec2016.Fields("COMUNE_NASCITA").Value
                            RecCliFor.Fields("PROVINCIA_NASCITA").Value = Rec2016.Fields("PROVINCIA_NASCITA").Value
                            RecCliFor.Fields("STATO_ESTERO_DOMICILIO").Value = Rec2016.Fields("STATO_ESTERO_DOMICILIO").Value
                            RecCliFor.Fields("DENOMINAZIONE").Value = Rec2016.Fields("DENOMINAZIONE").Value
                            RecCliFor.Fields("CITTA_SEDE_LEGALE").Value = Rec2016.Fields("CITTA_SEDE_LEGALE").Value
                            RecCliFor.Fields("STATO_ESTERO_SEDE_LEGALE").Value = Rec2016.Fields("STATO_ESTERO_SEDE_LEGALE").Value
                            RecCliFor.Fields("INDIRIZZO_SEDE_LEGALE").Value = Rec2016.Fields("INDIRIZZO_SEDE_LEGALE").Value
                            RecCliFor.Fields("CODICE_IVA").Value = Rec2016.Fields("CODICE_IVA").Value
                            RecCliFor.Update()
                            RecCliFor.Close()
                            Rec2016.MoveNext()
                        Loop

                        BaseConversione2016.Close()
                    End If


                End If

            End If
            Rec.Close()
            Finally
                ChiudiRecordset(RecCliFor)
                ChiudiRecordset(Rec2016)
                ChiudiRecordset(Rec)
                If BaseConversione2016.State <> ADODB.ObjectStateEnum.adStateClosed Then BaseConversione2016.Close()
            End Try

            ' Reached only when the Try body finished without an exception, even if nothing was
            ' copied, so later runs skip the import.
            SaveSetting("Spesometro2017", "Costanti", "Conversione2016", "Si")
        End If

    End Sub


    Private Sub Conversione()

    End Sub


    'funzione che riceve un Tabella e controlla la lunghezza di un campo
    Private Function VerificaDimensioneCampo(ByVal Tabella As String, ByVal NOME As String, ByVal Dimensione As Integer) As Boolean
        ' Returns True only when a field named NOME exists in Tabella with a DefinedSize equal to
        ' Dimensione. A missing field or a different size gives False.
        Dim Campo As ADODB.Field
        Dim Rec As New ADODB.Recordset
        Dim Ok As Boolean

        Ok = False
        ' The table name is wrapped in brackets and opened directly as a table source, so names
        ' with spaces also work.
        Rec.Open("[" & Tabella & "]", Base, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        For Each Campo In Rec.Fields
            ' Names are compared case-insensitively. The loop stops at the first match, whether or
            ' not the size agrees.
            If UCase(Campo.Name) = UCase(NOME) Then
                If Campo.DefinedSize = Dimensione Then
                    Ok = True
                    Exit For
                Else
                    Ok = False
                    Exit For
                End If

            End If
        Next

        Rec.Close()
        Rec = Nothing

        VerificaDimensioneCampo = Ok


    End Function


    'funzione che riceve un nome di una tabella e restituisce se esiste o meno
    'Descrizione : Controlla esistenza/o tabella
    Public Function VerificaEsistenzaTabella(ByVal NOME As String) As Boolean

        Dim Rec As New ADODB.Recordset

        ' Starts as True and turns False only if opening the table raises an exception, for
        ' example because the table does not exist.
        VerificaEsistenzaTabella = True
        Try
            ' The name is inserted without brackets, so names containing spaces or reserved words
            ' make the query fail and the result is False.
            Rec.Open("SELECT TOP 1 * FROM " & NOME & "", Base, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            Rec.Close()
        Catch ex As Exception
            VerificaEsistenzaTabella = False
        End Try
        Rec = Nothing
    End Function

    'funzione che riceve una matrice di valori la tabella
    'Descrizione : Controlla esistenza campi nella tabella
    Public Function VerifiEsistenzaCampo(ByVal Tabella As String, ByVal ParamArray Campo() As Object) As Boolean
        ' With Resume Next, any failure, including the reconnect below, leaves Err set and makes
        ' the function return False.
        On Error Resume Next
        Dim Rec As New ADODB.Recordset
        Dim strSQL As String
        Dim I As Integer
        Dim elencoCampo As String

        elencoCampo = ""

        ' The shared connection is closed and reopened so that the 120-second command timeout
        ' takes effect.
        Base.Close()
        Base.CommandTimeout = 120
        Base.Open()

        'formo la parte sql
        For I = LBound(Campo) To UBound(Campo)
            If I = LBound(Campo) Then
                elencoCampo = Campo(I)
            Else
                elencoCampo = elencoCampo & ", " & Campo(I)
            End If
        Next

        strSQL = "SELECT TOP 1 " & elencoCampo & " FROM [" & Tabella & "]"

        ' If any listed field is missing from the table, the query fails, so True means that every
        ' listed field exists.
        Rec.Open(strSQL, Base, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

        If Err.Number <> 0 Then
            VerifiEsistenzaCampo = False
        Else
            Rec.Close()
            VerifiEsistenzaCampo = True
        End If

    End Function

End Module
