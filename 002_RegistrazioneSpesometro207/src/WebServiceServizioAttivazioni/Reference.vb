Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WebServiceServizioAttivazioni
    
    ''' <summary>
    ''' SOAP client for the activation service. Each operation has a blocking method that calls
    ''' Invoke and casts element 0 of the returned array. It also has two Async overloads that call
    ''' InvokeAsync with a completion callback created on first use. That callback copies the
    ''' InvokeCompletedEventArgs into a typed event args object and raises the matching Completed
    ''' event. Url and UseDefaultCredentials are shadowed together: default credentials switched on
    ''' for a local endpoint are switched off again when Url moves to a non-local endpoint, unless
    ''' the caller has set them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServizioAttivazioniSpesometro2017Soap", [Namespace]:="http://tempuri.org/")>  _
    Public Class ServizioAttivazioniSpesometro2017
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callback for VerificaLicenzaAsync. It stays Nothing until the first async
        ''' call, then the same delegate is reused for every later call.
        ''' </summary>
        Private VerificaLicenzaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion callback for CodiceAttivazioneAsync, created on the first async call and
        ''' reused afterwards.
        ''' </summary>
        Private CodiceAttivazioneOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion callback for AttivaLicenzaAsync, created on the first async call and reused
        ''' afterwards.
        ''' </summary>
        Private AttivaLicenzaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion callback for PubblicaGUIDClienteAsync, created on the first async call and
        ''' reused afterwards.
        ''' </summary>
        Private PubblicaGUIDClienteOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion callback for DisattivazioneLicenzaAsync, created on the first async call and
        ''' reused afterwards.
        ''' </summary>
        Private DisattivazioneLicenzaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion callback for RestituisciDatasetAsync, created on the first async call and
        ''' reused afterwards.
        ''' </summary>
        Private RestituisciDatasetOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Becomes True when the caller assigns UseDefaultCredentials, or when the constructor
        ''' finds a non-local Url. While it is False, the Url setter may turn default credentials
        ''' off again.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' The endpoint comes from application settings and is assigned through the shadowed
            ' Url setter. The flag above is still False at this point, so only the old and new
            ' Urls decide whether that setter touches credentials.
            Me.Url = Global.RegistrazioneSpesometro207.My.MySettings.Default.RegistrazioneSpesometro207_WebServiceServizioAttivazioni_ServizioAttivazioniSpesometro2017
            ' A Url with host localhost and port 8080 counts as local, so default credentials are
            ' turned on. The flag is left False so that a later move to a remote Url can undo
            ' this.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local start Url the flag is set to True, so the Url setter will never
                ' reset credentials for the life of this instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Credentials are reset only when all three hold: the current Url is local,
                ' credentials were not set by the caller, and the new Url is not local. Example:
                ' moving from localhost port 8080 to a remote host turns them off. Moving from one
                ' remote host to another changes nothing.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes MyBase directly rather than the shadowed property. Going through
                    ' Me.UseDefaultCredentials would set the explicit flag and disable later
                    ' resets.
                    MyBase.UseDefaultCredentials = false
                End If
                ' Assigned only after the test, because the test must inspect the old Url still
                ' held in MyBase.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadowed so that any assignment made through this class marks the credentials as chosen
        ''' by the caller.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' From now on the Url setter never clears credentials, whatever Urls are assigned.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event VerificaLicenzaCompleted As VerificaLicenzaCompletedEventHandler
        
        '''<remarks/>
        Public Event CodiceAttivazioneCompleted As CodiceAttivazioneCompletedEventHandler
        
        '''<remarks/>
        Public Event AttivaLicenzaCompleted As AttivaLicenzaCompletedEventHandler
        
        '''<remarks/>
        Public Event PubblicaGUIDClienteCompleted As PubblicaGUIDClienteCompletedEventHandler
        
        '''<remarks/>
        Public Event DisattivazioneLicenzaCompleted As DisattivazioneLicenzaCompletedEventHandler
        
        '''<remarks/>
        Public Event RestituisciDatasetCompleted As RestituisciDatasetCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/VerificaLicenza", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function VerificaLicenza(ByVal GUID As String) As Boolean
            ' Invoke sends the request and blocks until the response arrives. A SOAP fault or
            ' transport error is thrown from here. Element 0 of the results holds the service's
            ' Boolean return value.
            Dim results() As Object = Me.Invoke("VerificaLicenza", New Object() {GUID})
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub VerificaLicenzaAsync(ByVal GUID As String)
            ' Same as the overload below with a Nothing userState, so this call can't be told
            ' apart from others or cancelled by state.
            Me.VerificaLicenzaAsync(GUID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub VerificaLicenzaAsync(ByVal GUID As String, ByVal userState As Object)
            ' The delegate is created only once and shared by every pending VerificaLicenza call.
            If (Me.VerificaLicenzaOperationCompleted Is Nothing) Then
                Me.VerificaLicenzaOperationCompleted = AddressOf Me.OnVerificaLicenzaOperationCompleted
            End If
            ' userState is carried through to the event args. It lets a handler match overlapping
            ' calls, and it is the key CancelAsync uses.
            Me.InvokeAsync("VerificaLicenza", New Object() {GUID}, Me.VerificaLicenzaOperationCompleted, userState)
        End Sub
        
        Private Sub OnVerificaLicenzaOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the completed call is dropped silently, including any
            ' error it carried.
            If (Not (Me.VerificaLicenzaCompletedEvent) Is Nothing) Then
                ' The callback's argument is always the InvokeCompletedEventArgs produced by
                ' InvokeAsync. Its results, error, cancel flag and user state are handed over
                ' unchanged.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent VerificaLicenzaCompleted(Me, New VerificaLicenzaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CodiceAttivazione", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CodiceAttivazione(ByVal CodiceMacchina As String, ByVal GUID As String) As String
            ' Sends the machine code and GUID in that order. Element 0 of the results is the
            ' String the service returns.
            Dim results() As Object = Me.Invoke("CodiceAttivazione", New Object() {CodiceMacchina, GUID})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub CodiceAttivazioneAsync(ByVal CodiceMacchina As String, ByVal GUID As String)
            Me.CodiceAttivazioneAsync(CodiceMacchina, GUID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub CodiceAttivazioneAsync(ByVal CodiceMacchina As String, ByVal GUID As String, ByVal userState As Object)
            If (Me.CodiceAttivazioneOperationCompleted Is Nothing) Then
                Me.CodiceAttivazioneOperationCompleted = AddressOf Me.OnCodiceAttivazioneOperationCompleted
            End If
            ' Argument order in the array must match the parameter order declared on the method,
            ' because it becomes the request body.
            Me.InvokeAsync("CodiceAttivazione", New Object() {CodiceMacchina, GUID}, Me.CodiceAttivazioneOperationCompleted, userState)
        End Sub
        
        Private Sub OnCodiceAttivazioneOperationCompleted(ByVal arg As Object)
            ' No handler attached means the result and any error are discarded.
            If (Not (Me.CodiceAttivazioneCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CodiceAttivazioneCompleted(Me, New CodiceAttivazioneCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AttivaLicenza", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AttivaLicenza(ByVal CodiceMacchina As String, <System.Xml.Serialization.XmlElementAttribute("CodiceAttivazione")> ByVal CodiceAttivazione1 As String, ByVal GUID As String, ByVal DataAttivazione As Date, ByVal Attivazione As Boolean) As Integer
            ' The parameter is named CodiceAttivazione1, but the XmlElement attribute keeps its
            ' element in the request named CodiceAttivazione. The five values must stay in
            ' declaration order, and the Integer return is element 0 of the results.
            Dim results() As Object = Me.Invoke("AttivaLicenza", New Object() {CodiceMacchina, CodiceAttivazione1, GUID, DataAttivazione, Attivazione})
            Return CType(results(0),Integer)
        End Function
        
        '''<remarks/>
        Public Overloads Sub AttivaLicenzaAsync(ByVal CodiceMacchina As String, ByVal CodiceAttivazione1 As String, ByVal GUID As String, ByVal DataAttivazione As Date, ByVal Attivazione As Boolean)
            Me.AttivaLicenzaAsync(CodiceMacchina, CodiceAttivazione1, GUID, DataAttivazione, Attivazione, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub AttivaLicenzaAsync(ByVal CodiceMacchina As String, ByVal CodiceAttivazione1 As String, ByVal GUID As String, ByVal DataAttivazione As Date, ByVal Attivazione As Boolean, ByVal userState As Object)
            If (Me.AttivaLicenzaOperationCompleted Is Nothing) Then
                Me.AttivaLicenzaOperationCompleted = AddressOf Me.OnAttivaLicenzaOperationCompleted
            End If
            ' Sends the same five values as AttivaLicenza, in the same order, without blocking.
            Me.InvokeAsync("AttivaLicenza", New Object() {CodiceMacchina, CodiceAttivazione1, GUID, DataAttivazione, Attivazione}, Me.AttivaLicenzaOperationCompleted, userState)
        End Sub
        
        Private Sub OnAttivaLicenzaOperationCompleted(ByVal arg As Object)
            ' No handler attached means the Integer result and any error are discarded.
            If (Not (Me.AttivaLicenzaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AttivaLicenzaCompleted(Me, New AttivaLicenzaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/PubblicaGUIDCliente", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PubblicaGUIDCliente(ByVal GUID As String, ByVal IDCliente As Integer, ByVal DataRilascioGUID As Date, ByVal DataAttivazione As Date, ByVal Attivato As Boolean, ByVal CodiceMacchina As String, ByVal CodiceLicenza As String, ByVal mLicenza As Boolean, ByVal mMultiAziendale As Boolean, ByVal GG15 As Boolean, ByVal Disattivato As Boolean, ByVal DataDisattivazione As Date, ByVal Note As String) As Boolean
            ' Thirteen values are sent in exactly the parameter order, so inserting or reordering
            ' a parameter changes the request. The Boolean return is element 0 of the results.
            Dim results() As Object = Me.Invoke("PubblicaGUIDCliente", New Object() {GUID, IDCliente, DataRilascioGUID, DataAttivazione, Attivato, CodiceMacchina, CodiceLicenza, mLicenza, mMultiAziendale, GG15, Disattivato, DataDisattivazione, Note})
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub PubblicaGUIDClienteAsync(ByVal GUID As String, ByVal IDCliente As Integer, ByVal DataRilascioGUID As Date, ByVal DataAttivazione As Date, ByVal Attivato As Boolean, ByVal CodiceMacchina As String, ByVal CodiceLicenza As String, ByVal mLicenza As Boolean, ByVal mMultiAziendale As Boolean, ByVal GG15 As Boolean, ByVal Disattivato As Boolean, ByVal DataDisattivazione As Date, ByVal Note As String)
            Me.PubblicaGUIDClienteAsync(GUID, IDCliente, DataRilascioGUID, DataAttivazione, Attivato, CodiceMacchina, CodiceLicenza, mLicenza, mMultiAziendale, GG15, Disattivato, DataDisattivazione, Note, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub PubblicaGUIDClienteAsync(ByVal GUID As String, ByVal IDCliente As Integer, ByVal DataRilascioGUID As Date, ByVal DataAttivazione As Date, ByVal Attivato As Boolean, ByVal CodiceMacchina As String, ByVal CodiceLicenza As String, ByVal mLicenza As Boolean, ByVal mMultiAziendale As Boolean, ByVal GG15 As Boolean, ByVal Disattivato As Boolean, ByVal DataDisattivazione As Date, ByVal Note As String, ByVal userState As Object)
            If (Me.PubblicaGUIDClienteOperationCompleted Is Nothing) Then
                Me.PubblicaGUIDClienteOperationCompleted = AddressOf Me.OnPubblicaGUIDClienteOperationCompleted
            End If
            ' The array repeats the thirteen values of the blocking call; it must be kept in step
            ' with PubblicaGUIDCliente.
            Me.InvokeAsync("PubblicaGUIDCliente", New Object() {GUID, IDCliente, DataRilascioGUID, DataAttivazione, Attivato, CodiceMacchina, CodiceLicenza, mLicenza, mMultiAziendale, GG15, Disattivato, DataDisattivazione, Note}, Me.PubblicaGUIDClienteOperationCompleted, userState)
        End Sub
        
        Private Sub OnPubblicaGUIDClienteOperationCompleted(ByVal arg As Object)
            ' No handler attached means the completed call is dropped.
            If (Not (Me.PubblicaGUIDClienteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent PubblicaGUIDClienteCompleted(Me, New PubblicaGUIDClienteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/DisattivazioneLicenza", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DisattivazioneLicenza(ByVal GUID As String) As Integer
            ' Sends only the GUID. The Integer the service returns is element 0 of the results.
            Dim results() As Object = Me.Invoke("DisattivazioneLicenza", New Object() {GUID})
            Return CType(results(0),Integer)
        End Function
        
        '''<remarks/>
        Public Overloads Sub DisattivazioneLicenzaAsync(ByVal GUID As String)
            Me.DisattivazioneLicenzaAsync(GUID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub DisattivazioneLicenzaAsync(ByVal GUID As String, ByVal userState As Object)
            If (Me.DisattivazioneLicenzaOperationCompleted Is Nothing) Then
                Me.DisattivazioneLicenzaOperationCompleted = AddressOf Me.OnDisattivazioneLicenzaOperationCompleted
            End If
            Me.InvokeAsync("DisattivazioneLicenza", New Object() {GUID}, Me.DisattivazioneLicenzaOperationCompleted, userState)
        End Sub
        
        Private Sub OnDisattivazioneLicenzaOperationCompleted(ByVal arg As Object)
            ' No handler attached means the completed call is dropped.
            If (Not (Me.DisattivazioneLicenzaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DisattivazioneLicenzaCompleted(Me, New DisattivazioneLicenzaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RestituisciDataset", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RestituisciDataset(ByVal Qry As String) As System.Data.DataSet
            ' Qry is sent as plain text. The response is deserialized into a DataSet, which is
            ' element 0 of the results.
            Dim results() As Object = Me.Invoke("RestituisciDataset", New Object() {Qry})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Overloads Sub RestituisciDatasetAsync(ByVal Qry As String)
            Me.RestituisciDatasetAsync(Qry, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub RestituisciDatasetAsync(ByVal Qry As String, ByVal userState As Object)
            If (Me.RestituisciDatasetOperationCompleted Is Nothing) Then
                Me.RestituisciDatasetOperationCompleted = AddressOf Me.OnRestituisciDatasetOperationCompleted
            End If
            Me.InvokeAsync("RestituisciDataset", New Object() {Qry}, Me.RestituisciDatasetOperationCompleted, userState)
        End Sub
        
        Private Sub OnRestituisciDatasetOperationCompleted(ByVal arg As Object)
            ' No handler attached means the DataSet and any error are discarded.
            If (Not (Me.RestituisciDatasetCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RestituisciDatasetCompleted(Me, New RestituisciDatasetCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Forwards to the base class, which cancels the pending call started with this
            ' userState. Calls started with a Nothing userState can't be singled out this way.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether a Url points at a local service. The constructor and the Url setter use
        ''' this to manage default credentials.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A Nothing or empty Url is never treated as local, and it is rejected before the Uri
            ' constructor can throw on it.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed Url throws UriFormatException here, which escapes from the
            ' constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class VerificaLicenzaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw results array from the call; element 0 holds the return value.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws the stored error, wrapped, if the call failed, and throws
                ' InvalidOperationException if it was cancelled. So Result can only be read after
                ' a successful call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CodiceAttivazioneCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw results array from the call; element 0 holds the returned String.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Throws if the call failed or was cancelled, so read Result only when Error is
                ' Nothing and Cancelled is False.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AttivaLicenzaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw results array from the call; element 0 holds the returned Integer.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Throws if the call failed or was cancelled, before the Integer is unboxed.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class PubblicaGUIDClienteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw results array from the call; element 0 holds the returned Boolean.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws if the call failed or was cancelled, before the Boolean is read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DisattivazioneLicenzaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw results array from the call; element 0 holds the returned Integer.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Throws if the call failed or was cancelled, before the Integer is unboxed.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RestituisciDatasetCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw results array from the call; element 0 holds the returned DataSet.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                ' Throws if the call failed or was cancelled. Otherwise it returns the DataSet
                ' from the response.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),System.Data.DataSet)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0")>  _
    Public Delegate Sub VerificaLicenzaCompletedEventHandler(ByVal sender As Object, ByVal e As VerificaLicenzaCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0")>  _
    Public Delegate Sub CodiceAttivazioneCompletedEventHandler(ByVal sender As Object, ByVal e As CodiceAttivazioneCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0")>  _
    Public Delegate Sub AttivaLicenzaCompletedEventHandler(ByVal sender As Object, ByVal e As AttivaLicenzaCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0")>  _
    Public Delegate Sub PubblicaGUIDClienteCompletedEventHandler(ByVal sender As Object, ByVal e As PubblicaGUIDClienteCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0")>  _
    Public Delegate Sub DisattivazioneLicenzaCompletedEventHandler(ByVal sender As Object, ByVal e As DisattivazioneLicenzaCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0")>  _
    Public Delegate Sub RestituisciDatasetCompletedEventHandler(ByVal sender As Object, ByVal e As RestituisciDatasetCompletedEventArgs)
    
End Namespace
