Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SoloLicenseWebApi
    
    ''' <summary>
    ''' The binding name and namespace must match the service description; every operation's action
    ''' below uses the same namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="SoloLicenseSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class SoloLicense
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' One completion callback per operation, created lazily by its Async method.
        ''' </summary>
        Private RetrieveLicenseOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Holds the delegate bound to OnRetrieveLicense_3OperationCompleted. It stays Nothing
        ''' until RetrieveLicense_3Async first runs, and each callback field in this list is paired
        ''' with exactly one On...OperationCompleted handler in the same way.
        ''' </summary>
        Private RetrieveLicense_3OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This field is kept apart from the RetrieveLicense one even though both operations share
        ''' a reply shape, because each handler raises a different event with its own event-args
        ''' type.
        ''' </summary>
        Private RetrieveLicense_2OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Used only by CheckLockedMasterLicenseAsync. Its handler hands the reply on in a
        ''' CheckLockedMasterLicenseCompletedEventArgs rather than the plain base type.
        ''' </summary>
        Private CheckLockedMasterLicenseOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RetrieveVisibluLicenseOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The handler bound through this field, and those bound through the six fields after it,
        ''' raise a plain AsyncCompletedEventArgs, since none of those operations return a value.
        ''' </summary>
        Private RequestLicenseOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RequestLicense2OperationCompleted As System.Threading.SendOrPostCallback
        
        Private RequestLicense3OperationCompleted As System.Threading.SendOrPostCallback
        
        Private RequestLicense4OperationCompleted As System.Threading.SendOrPostCallback
        
        Private RequestLicenseNxOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RequestLicenseXScreen2OperationCompleted As System.Threading.SendOrPostCallback
        
        Private RequestLicenseXScreenOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The handlers bound through this field and the three after it pass the reply's Results
        ''' array on, so their events can carry the Boolean check outcome.
        ''' </summary>
        Private CheckLicenseOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CheckLicense2OperationCompleted As System.Threading.SendOrPostCallback
        
        Private CheckLicense3OperationCompleted As System.Threading.SendOrPostCallback
        
        Private CheckLicense_20OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while default credentials were switched on automatically for a local
        ''' endpoint. Any explicit assignment, or a non-local start URL, sets it true, and nothing
        ''' sets it back to false.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' A new instance reads its endpoint once, here. Later changes to the settings source do
        ''' not reach an instance that was already built.
        ''' </summary>
        Public Sub New()
            ' Runs the SoapHttpClientProtocol constructor first, so the inherited Url and
            ' UseDefaultCredentials properties are initialised before this constructor assigns
            ' them.
            MyBase.New
            ' This is the default endpoint. Callers aiming at another server assign Url
            ' afterwards, which runs the credential check in the Url setter.
            Me.Url = VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "licensing", "url", "http://licensing.example/api/sololicense.asmx")
            ' A localhost endpoint on port 1024 or above gets the process's default credentials
            ' automatically. The flag stays false so that a later move to a remote URL can
            ' withdraw them. With the URL assigned above, the Else branch runs instead.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This goes through this class's Shadows setter, which also raises
                ' useDefaultCredentialsSetExplicitly to true as a side effect.
                Me.UseDefaultCredentials = true
                ' Must come after the assignment above. The setter has just raised the flag, and
                ' leaving it raised would stop the Url setter from ever withdrawing these
                ' automatic credentials.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' Treating a non-local start URL as explicit means the Url setter leaves
                ' UseDefaultCredentials alone for the life of this instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Only assignments made through a SoloLicense-typed reference run the credential check
        ''' below. Setting Url through the base type changes the endpoint without it.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' Reads straight from the base class, so the value is the same whichever reference
                ' type is used to read it.
                Return MyBase.Url
            End Get
            Set
                ' The check runs against MyBase.Url, the old endpoint, before the assignment
                ' below. All three parts must hold: the old URL is local, the credentials were
                ' turned on automatically, and the new URL is not local. Example: built with a
                ' localhost endpoint on port 8080 and then given a remote host, the credentials
                ' are cleared; moving to another localhost port of 1024 or above leaves them on.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly rather than Me.UseDefaultCredentials, so
                    ' the flag stays false. Going back to a local URL later does not turn the
                    ' credentials on again, because this setter only ever sets them false.
                    MyBase.UseDefaultCredentials = false
                End If
                ' Assigned after the check so the comparison above still sees the previous
                ' endpoint. Swapping the two steps would test the new URL against itself, and the
                ' credentials would never be withdrawn. If the check throws for a malformed value,
                ' this line is never reached and the old endpoint stays.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' This is Shadows, not Overrides. Assigning through a SoapHttpClientProtocol-typed
        ''' reference skips this setter, so the flag is not raised and a later Url change made
        ''' through this class may still clear the credentials.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                ' Returns only the base value. Whether that value came from the constructor or
                ' from a caller is recorded solely in the private flag.
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' The base value is written first and then the flag. This happens for False as
                ' well as True, so even switching credentials off counts as explicit and freezes
                ' them against later Url changes.
                MyBase.UseDefaultCredentials = value
                ' Apart from the constructor's Else branch, this is the only place that raises the
                ' flag. The Url setter is its only reader.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each event fires only for calls made through the matching Async method; blocking calls
        ''' raise nothing.
        ''' </summary>
        Public Event RetrieveLicenseCompleted As RetrieveLicenseCompletedEventHandler
        
        ''' <summary>
        ''' Visual Basic backs each event with a hidden field named after it plus Event, such as
        ''' RetrieveLicense_3CompletedEvent. The handler methods test that field so they can skip
        ''' building event args when nobody listens.
        ''' </summary>
        Public Event RetrieveLicense_3Completed As RetrieveLicense_3CompletedEventHandler
        
        ''' <summary>
        ''' A handler attached after RetrieveLicense_2Async is called but before the reply arrives
        ''' still receives that reply. The hidden field is read only when the call completes, not
        ''' when it starts.
        ''' </summary>
        Public Event RetrieveLicense_2Completed As RetrieveLicense_2CompletedEventHandler
        
        Public Event CheckLockedMasterLicenseCompleted As CheckLockedMasterLicenseCompletedEventHandler
        
        Public Event RetrieveVisibluLicenseCompleted As RetrieveVisibluLicenseCompletedEventHandler
        
        ''' <summary>
        ''' Its handler raises this event with a plain AsyncCompletedEventArgs, so it carries only
        ''' Error, Cancelled and UserState, with no result.
        ''' </summary>
        Public Event RequestLicenseCompleted As RequestLicenseCompletedEventHandler
        
        Public Event RequestLicense2Completed As RequestLicense2CompletedEventHandler
        
        Public Event RequestLicense3Completed As RequestLicense3CompletedEventHandler
        
        Public Event RequestLicense4Completed As RequestLicense4CompletedEventHandler
        
        Public Event RequestLicenseNxCompleted As RequestLicenseNxCompletedEventHandler
        
        Public Event RequestLicenseXScreen2Completed As RequestLicenseXScreen2CompletedEventHandler
        
        Public Event RequestLicenseXScreenCompleted As RequestLicenseXScreenCompletedEventHandler
        
        ''' <summary>
        ''' Raised by OnCheckLicenseOperationCompleted with the reply's Results array, which holds
        ''' the Boolean check outcome at index 0.
        ''' </summary>
        Public Event CheckLicenseCompleted As CheckLicenseCompletedEventHandler
        
        ''' <summary>
        ''' This event, CheckLicense3Completed and CheckLicense_20Completed come from operations
        ''' whose reply also carries releaseVersion at index 1. That is the only way an asynchronous
        ''' caller learns the service's version value.
        ''' </summary>
        Public Event CheckLicense2Completed As CheckLicense2CompletedEventHandler
        
        Public Event CheckLicense3Completed As CheckLicense3CompletedEventHandler
        
        Public Event CheckLicense_20Completed As CheckLicense_20CompletedEventHandler
        
        ''' <summary>
        ''' With wrapped literal style, the parameter names become the XML element names in the
        ''' request, so renaming uniqueId or requestExists changes the message the service receives.
        ''' The action URI is sent as the SOAPAction header and must match the service's.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RetrieveLicense", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveLicense(ByVal uniqueId As String, ByRef requestExists As Boolean) As String
            ' Invoke looks up the operation's SOAP metadata by this name, so the string must match
            ' the method that carries the attribute. The object array is positional and must
            ' follow the parameter list. requestExists is sent as well as received. The reply
            ' holds the return value at index 0 and the ByRef values after it, in parameter order.
            Dim results() As Object = Me.Invoke("RetrieveLicense", New Object() {uniqueId, requestExists})
            ' Written only after Invoke returns normally. When Invoke throws, the caller's
            ' requestExists keeps the value it passed in.
            requestExists = CType(results(1),Boolean)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The asynchronous form takes requestExists ByVal. The updated value is never written back
        ''' to the caller's variable; it arrives only in the Results handed to the completion event.
        ''' </summary>
        Public Overloads Sub RetrieveLicenseAsync(ByVal uniqueId As String, ByVal requestExists As Boolean)
            ' Passes Nothing as userState. Calls made through this overload report Nothing as
            ' UserState in the completion event and cannot be told apart by it.
            Me.RetrieveLicenseAsync(uniqueId, requestExists, Nothing)
        End Sub
        
        Public Overloads Sub RetrieveLicenseAsync(ByVal uniqueId As String, ByVal requestExists As Boolean, ByVal userState As Object)
            ' The callback delegate is made on first use and reused for every later call of this
            ' operation.
            If (Me.RetrieveLicenseOperationCompleted Is Nothing) Then
                ' AddressOf binds the private handler below. InvokeAsync calls it once for each
                ' finished call, with the outcome packed in an InvokeCompletedEventArgs.
                Me.RetrieveLicenseOperationCompleted = AddressOf Me.OnRetrieveLicenseOperationCompleted
            End If
            ' Returns at once. Failures and cancellation are not thrown here; they are reported
            ' through Error and Cancelled in the completion event. The userState tags this call so
            ' that CancelAsync can target it.
            Me.InvokeAsync("RetrieveLicense", New Object() {uniqueId, requestExists}, Me.RetrieveLicenseOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' The parameter is typed Object because SendOrPostCallback requires that signature.
        ''' InvokeAsync hands in an InvokeCompletedEventArgs, and the cast below relies on that.
        ''' </summary>
        Private Sub OnRetrieveLicenseOperationCompleted(ByVal arg As Object)
            ' Completion runs on the synchronization context that was current when the Async
            ' method was called, for example a form's UI thread. With no handler attached, the
            ' outcome, including any error, is dropped.
            If (Not (Me.RetrieveLicenseCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The Results array is handed on whole, in the same layout the blocking call
                ' reads: the string at index 0 and requestExists at index 1. Error, Cancelled and
                ' UserState are copied unchanged.
                RaiseEvent RetrieveLicenseCompleted(Me, New RetrieveLicenseCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Copying this block for a new operation means changing, in step, the action, both
        ''' operation-name strings, the callback field, the handler and the event. Each is matched
        ''' by name or by reference.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RetrieveLicense_3", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveLicense_3(ByVal uniqueId As String, ByRef requestExists As Boolean) As String
            ' Same parameters and reply layout as RetrieveLicense; only the operation name and
            ' action differ, and the name string must match this method.
            Dim results() As Object = Me.Invoke("RetrieveLicense_3", New Object() {uniqueId, requestExists})
            ' Same late write-back as RetrieveLicense: this line is reached only when Invoke
            ' returns without throwing.
            requestExists = CType(results(1),Boolean)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub RetrieveLicense_3Async(ByVal uniqueId As String, ByVal requestExists As Boolean)
            Me.RetrieveLicense_3Async(uniqueId, requestExists, Nothing)
        End Sub
        
        Public Overloads Sub RetrieveLicense_3Async(ByVal uniqueId As String, ByVal requestExists As Boolean, ByVal userState As Object)
            If (Me.RetrieveLicense_3OperationCompleted Is Nothing) Then
                Me.RetrieveLicense_3OperationCompleted = AddressOf Me.OnRetrieveLicense_3OperationCompleted
            End If
            ' The name string must match RetrieveLicense_3 exactly, as for the blocking call,
            ' because InvokeAsync looks up the same method metadata by name.
            Me.InvokeAsync("RetrieveLicense_3", New Object() {uniqueId, requestExists}, Me.RetrieveLicense_3OperationCompleted, userState)
        End Sub
        
        Private Sub OnRetrieveLicense_3OperationCompleted(ByVal arg As Object)
            ' The hidden event field is read once at completion. If every handler was removed
            ' before the reply arrived, the reply is discarded.
            If (Not (Me.RetrieveLicense_3CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RetrieveLicense_3Completed(Me, New RetrieveLicense_3CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' In wrapped style, the request body is a single element named after the operation. Inside
        ''' it, uniqueId and requestExists are child elements in the request namespace given here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RetrieveLicense_2", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveLicense_2(ByVal uniqueId As String, ByRef requestExists As Boolean) As String
            ' Same shape as RetrieveLicense; the operation name passed to Invoke must stay equal
            ' to this method's name.
            Dim results() As Object = Me.Invoke("RetrieveLicense_2", New Object() {uniqueId, requestExists})
            ' Index 1 is the only ByRef slot for this operation, so it maps to requestExists, just
            ' as in the other two RetrieveLicense forms.
            requestExists = CType(results(1),Boolean)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub RetrieveLicense_2Async(ByVal uniqueId As String, ByVal requestExists As Boolean)
            Me.RetrieveLicense_2Async(uniqueId, requestExists, Nothing)
        End Sub
        
        Public Overloads Sub RetrieveLicense_2Async(ByVal uniqueId As String, ByVal requestExists As Boolean, ByVal userState As Object)
            If (Me.RetrieveLicense_2OperationCompleted Is Nothing) Then
                Me.RetrieveLicense_2OperationCompleted = AddressOf Me.OnRetrieveLicense_2OperationCompleted
            End If
            ' A fresh argument array is built per call, so requestExists is captured by value at
            ' this moment. Changing the caller's variable afterwards does not affect what is sent.
            Me.InvokeAsync("RetrieveLicense_2", New Object() {uniqueId, requestExists}, Me.RetrieveLicense_2OperationCompleted, userState)
        End Sub
        
        Private Sub OnRetrieveLicense_2OperationCompleted(ByVal arg As Object)
            If (Not (Me.RetrieveLicense_2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This reaches only handlers of RetrieveLicense_2Completed. Handlers of
                ' RetrieveLicenseCompleted never see replies to this operation, even though the
                ' two replies have the same shape.
                RaiseEvent RetrieveLicense_2Completed(Me, New RetrieveLicense_2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Three values go into the request, two of them plain inputs. Apart from the string
        ''' result, only requestExists comes back.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CheckLockedMasterLicense", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckLockedMasterLicense(ByVal providerUniqueId As String, ByVal localUniqueId As String, ByRef requestExists As Boolean) As String
            ' providerUniqueId goes first and localUniqueId second. Both are strings, so a swapped
            ' call compiles and sends each identifier in the other's element.
            Dim results() As Object = Me.Invoke("CheckLockedMasterLicense", New Object() {providerUniqueId, localUniqueId, requestExists})
            ' requestExists sits at index 1 even though this operation takes two input strings.
            ' Reply positions count only the return value and the ByRef parameters, not the
            ' inputs.
            requestExists = CType(results(1),Boolean)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' requestExists is ByVal here, as in the other asynchronous forms, so the caller sees the
        ''' service's value only through the completion event.
        ''' </summary>
        Public Overloads Sub CheckLockedMasterLicenseAsync(ByVal providerUniqueId As String, ByVal localUniqueId As String, ByVal requestExists As Boolean)
            ' Forwards with Nothing as userState, in the same way as the shorter overloads of
            ' every other operation.
            Me.CheckLockedMasterLicenseAsync(providerUniqueId, localUniqueId, requestExists, Nothing)
        End Sub
        
        Public Overloads Sub CheckLockedMasterLicenseAsync(ByVal providerUniqueId As String, ByVal localUniqueId As String, ByVal requestExists As Boolean, ByVal userState As Object)
            If (Me.CheckLockedMasterLicenseOperationCompleted Is Nothing) Then
                Me.CheckLockedMasterLicenseOperationCompleted = AddressOf Me.OnCheckLockedMasterLicenseOperationCompleted
            End If
            ' The array order must match the blocking call's: providerUniqueId, then
            ' localUniqueId, then requestExists. Both forms serialize against the one SOAP
            ' description attached to CheckLockedMasterLicense.
            Me.InvokeAsync("CheckLockedMasterLicense", New Object() {providerUniqueId, localUniqueId, requestExists}, Me.CheckLockedMasterLicenseOperationCompleted, userState)
        End Sub
        
        Private Sub OnCheckLockedMasterLicenseOperationCompleted(ByVal arg As Object)
            If (Not (Me.CheckLockedMasterLicenseCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' A handler reading this event finds the same positions the blocking call reads,
                ' with the string at index 0 and the returned requestExists at index 1. The two
                ' input identifiers are not echoed back.
                RaiseEvent CheckLockedMasterLicenseCompleted(Me, New CheckLockedMasterLicenseCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes one identifier plus requestExists, like the two RetrieveLicense forms above, but
        ''' is sent under its own action and raises its own event.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RetrieveVisibluLicense", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveVisibluLicense(ByVal uniqueId As String, ByRef requestExists As Boolean) As String
            ' Same reply layout as RetrieveLicense: the string result at index 0 and requestExists
            ' at index 1.
            Dim results() As Object = Me.Invoke("RetrieveVisibluLicense", New Object() {uniqueId, requestExists})
            requestExists = CType(results(1),Boolean)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub RetrieveVisibluLicenseAsync(ByVal uniqueId As String, ByVal requestExists As Boolean)
            Me.RetrieveVisibluLicenseAsync(uniqueId, requestExists, Nothing)
        End Sub
        
        Public Overloads Sub RetrieveVisibluLicenseAsync(ByVal uniqueId As String, ByVal requestExists As Boolean, ByVal userState As Object)
            If (Me.RetrieveVisibluLicenseOperationCompleted Is Nothing) Then
                Me.RetrieveVisibluLicenseOperationCompleted = AddressOf Me.OnRetrieveVisibluLicenseOperationCompleted
            End If
            ' Passes requestExists as a boxed value, so what goes out is the value at call time.
            ' The service's updated value arrives only in the completion event's Results.
            Me.InvokeAsync("RetrieveVisibluLicense", New Object() {uniqueId, requestExists}, Me.RetrieveVisibluLicenseOperationCompleted, userState)
        End Sub
        
        Private Sub OnRetrieveVisibluLicenseOperationCompleted(ByVal arg As Object)
            If (Not (Me.RetrieveVisibluLicenseCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Error must be checked before the result is read. For a failed or cancelled call,
                ' the Results array from InvokeCompletedEventArgs does not hold a usable reply.
                RaiseEvent RetrieveVisibluLicenseCompleted(Me, New RetrieveVisibluLicenseCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Declared as a Sub, so the reply carries no result element and the array Invoke returns
        ''' is ignored below.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RequestLicense", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub RequestLicense(ByVal uniqueId As String, ByVal email As String, ByVal site As String, ByVal notes As String)
            ' The operation returns nothing, so success is the absence of an exception. A SOAP
            ' fault from the service surfaces as SoapException and a transport failure as
            ' WebException.
            Me.Invoke("RequestLicense", New Object() {uniqueId, email, site, notes})
        End Sub
        
        Public Overloads Sub RequestLicenseAsync(ByVal uniqueId As String, ByVal email As String, ByVal site As String, ByVal notes As String)
            Me.RequestLicenseAsync(uniqueId, email, site, notes, Nothing)
        End Sub
        
        ''' <summary>
        ''' All four values are strings, sent positionally in the order uniqueId, email, site,
        ''' notes. A swap between them is not caught at compile time.
        ''' </summary>
        Public Overloads Sub RequestLicenseAsync(ByVal uniqueId As String, ByVal email As String, ByVal site As String, ByVal notes As String, ByVal userState As Object)
            If (Me.RequestLicenseOperationCompleted Is Nothing) Then
                Me.RequestLicenseOperationCompleted = AddressOf Me.OnRequestLicenseOperationCompleted
            End If
            ' The operation name and argument order here must stay in step with the blocking
            ' RequestLicense above.
            Me.InvokeAsync("RequestLicense", New Object() {uniqueId, email, site, notes}, Me.RequestLicenseOperationCompleted, userState)
        End Sub
        
        Private Sub OnRequestLicenseOperationCompleted(ByVal arg As Object)
            If (Not (Me.RequestLicenseCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' With no result to carry, the plain AsyncCompletedEventArgs is used, and only
                ' Error tells the handler whether the request went through.
                RaiseEvent RequestLicenseCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Adds visibluPlatformId as a fifth element after notes; the first four keep
        ''' RequestLicense's order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RequestLicense2", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub RequestLicense2(ByVal uniqueId As String, ByVal email As String, ByVal site As String, ByVal notes As String, ByVal visibluPlatformId As String)
            ' Success means only that no exception was thrown. The caller gets no confirmation
            ' value from this operation.
            Me.Invoke("RequestLicense2", New Object() {uniqueId, email, site, notes, visibluPlatformId})
        End Sub
        
        Public Overloads Sub RequestLicense2Async(ByVal uniqueId As String, ByVal email As String, ByVal site As String, ByVal notes As String, ByVal visibluPlatformId As String)
            Me.RequestLicense2Async(uniqueId, email, site, notes, visibluPlatformId, Nothing)
        End Sub
        
        Public Overloads Sub RequestLicense2Async(ByVal uniqueId As String, ByVal email As String, ByVal site As String, ByVal notes As String, ByVal visibluPlatformId As String, ByVal userState As Object)
            If (Me.RequestLicense2OperationCompleted Is Nothing) Then
                Me.RequestLicense2OperationCompleted = AddressOf Me.OnRequestLicense2OperationCompleted
            End If
            ' The five strings go out in the same order as the blocking RequestLicense2.
            Me.InvokeAsync("RequestLicense2", New Object() {uniqueId, email, site, notes, visibluPlatformId}, Me.RequestLicense2OperationCompleted, userState)
        End Sub
        
        Private Sub OnRequestLicense2OperationCompleted(ByVal arg As Object)
            If (Not (Me.RequestLicense2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Like RequestLicense, the handler checks Error, and Cancelled for calls stopped
                ' through CancelAsync, to learn the outcome.
                RaiseEvent RequestLicense2Completed(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Extends RequestLicense2 with primaryNic inserted second, which shifts email, site, notes
        ''' and visibluPlatformId one position later.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RequestLicense3", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub RequestLicense3(ByVal uniqueId As String, ByVal primaryNic As String, ByVal email As String, ByVal site As String, ByVal notes As String, ByVal visibluPlatformId As String)
            ' primaryNic comes second here, before email, unlike RequestLicense2. A caller
            ' switching operations must reorder its arguments, because all of them are strings and
            ' a swap compiles without complaint.
            Me.Invoke("RequestLicense3", New Object() {uniqueId, primaryNic, email, site, notes, visibluPlatformId})
        End Sub
        
        Public Overloads Sub RequestLicense3Async(ByVal uniqueId As String, ByVal primaryNic As String, ByVal email As String, ByVal site As String, ByVal notes As String, ByVal visibluPlatformId As String)
            Me.RequestLicense3Async(uniqueId, primaryNic, email, site, notes, visibluPlatformId, Nothing)
        End Sub
        
        Public Overloads Sub RequestLicense3Async(ByVal uniqueId As String, ByVal primaryNic As String, ByVal email As String, ByVal site As String, ByVal notes As String, ByVal visibluPlatformId As String, ByVal userState As Object)
            If (Me.RequestLicense3OperationCompleted Is Nothing) Then
                Me.RequestLicense3OperationCompleted = AddressOf Me.OnRequestLicense3OperationCompleted
            End If
            ' The six-element array must use the same order as the blocking call: uniqueId,
            ' primaryNic, email, site, notes, visibluPlatformId.
            Me.InvokeAsync("RequestLicense3", New Object() {uniqueId, primaryNic, email, site, notes, visibluPlatformId}, Me.RequestLicense3OperationCompleted, userState)
        End Sub
        
        Private Sub OnRequestLicense3OperationCompleted(ByVal arg As Object)
            If (Not (Me.RequestLicense3CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Carries no result, only the completion status, like the other RequestLicense
                ' events.
                RaiseEvent RequestLicense3Completed(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Keeps RequestLicense3's first six parameters in the same order and appends one Boolean,
        ''' visibluDongle, at the end.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RequestLicense4", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub RequestLicense4(ByVal uniqueId As String, ByVal primaryNic As String, ByVal email As String, ByVal site As String, ByVal notes As String, ByVal visibluPlatformId As String, ByVal visibluDongle As Boolean)
            ' visibluDongle is serialized as an XML boolean, true or false, in the seventh
            ' position.
            Me.Invoke("RequestLicense4", New Object() {uniqueId, primaryNic, email, site, notes, visibluPlatformId, visibluDongle})
        End Sub
        
        Public Overloads Sub RequestLicense4Async(ByVal uniqueId As String, ByVal primaryNic As String, ByVal email As String, ByVal site As String, ByVal notes As String, ByVal visibluPlatformId As String, ByVal visibluDongle As Boolean)
            ' The Boolean travels by value in both overloads; there is no reply value to hand
            ' back.
            Me.RequestLicense4Async(uniqueId, primaryNic, email, site, notes, visibluPlatformId, visibluDongle, Nothing)
        End Sub
        
        Public Overloads Sub RequestLicense4Async(ByVal uniqueId As String, ByVal primaryNic As String, ByVal email As String, ByVal site As String, ByVal notes As String, ByVal visibluPlatformId As String, ByVal visibluDongle As Boolean, ByVal userState As Object)
            If (Me.RequestLicense4OperationCompleted Is Nothing) Then
                Me.RequestLicense4OperationCompleted = AddressOf Me.OnRequestLicense4OperationCompleted
            End If
            ' visibluDongle is boxed into the Object array here, and the serializer writes it as
            ' an XML boolean element in the seventh place.
            Me.InvokeAsync("RequestLicense4", New Object() {uniqueId, primaryNic, email, site, notes, visibluPlatformId, visibluDongle}, Me.RequestLicense4OperationCompleted, userState)
        End Sub
        
        Private Sub OnRequestLicense4OperationCompleted(ByVal arg As Object)
            If (Not (Me.RequestLicense4CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RequestLicense4Completed(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Unlike RequestLicense2 through RequestLicense4, this operation sends no
        ''' visibluPlatformId; it adds telosdealer and country instead.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RequestLicenseNx", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub RequestLicenseNx(ByVal uniqueId As String, ByVal primaryNic As String, ByVal email As String, ByVal site As String, ByVal telosdealer As String, ByVal country As String, ByVal notes As String)
            ' telosdealer and country sit between site and notes, so notes moves from fourth place
            ' to seventh compared with RequestLicense.
            Me.Invoke("RequestLicenseNx", New Object() {uniqueId, primaryNic, email, site, telosdealer, country, notes})
        End Sub
        
        Public Overloads Sub RequestLicenseNxAsync(ByVal uniqueId As String, ByVal primaryNic As String, ByVal email As String, ByVal site As String, ByVal telosdealer As String, ByVal country As String, ByVal notes As String)
            Me.RequestLicenseNxAsync(uniqueId, primaryNic, email, site, telosdealer, country, notes, Nothing)
        End Sub
        
        Public Overloads Sub RequestLicenseNxAsync(ByVal uniqueId As String, ByVal primaryNic As String, ByVal email As String, ByVal site As String, ByVal telosdealer As String, ByVal country As String, ByVal notes As String, ByVal userState As Object)
            If (Me.RequestLicenseNxOperationCompleted Is Nothing) Then
                Me.RequestLicenseNxOperationCompleted = AddressOf Me.OnRequestLicenseNxOperationCompleted
            End If
            ' The seven strings follow the blocking call's order exactly, with telosdealer and
            ' country between site and notes.
            Me.InvokeAsync("RequestLicenseNx", New Object() {uniqueId, primaryNic, email, site, telosdealer, country, notes}, Me.RequestLicenseNxOperationCompleted, userState)
        End Sub
        
        Private Sub OnRequestLicenseNxOperationCompleted(ByVal arg As Object)
            If (Not (Me.RequestLicenseNxCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Completion carries only status, so a handler cannot tell from this event what
                ' the service did with the request beyond success or failure.
                RaiseEvent RequestLicenseNxCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes RequestLicenseXScreen's eight parameters in the same order and appends
        ''' callProviderUniqueId and masterUniqueId.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RequestLicenseXScreen2", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub RequestLicenseXScreen2(ByVal uniqueId As String, ByVal primaryNic As String, ByVal email As String, ByVal site As String, ByVal telosdealer As String, ByVal country As String, ByVal notes As String, ByVal callProvider As String, ByVal callProviderUniqueId As String, ByVal masterUniqueId As String)
            ' Ten positional string arguments. callProvider, callProviderUniqueId and
            ' masterUniqueId are easy to transpose, and the compiler cannot catch it, so the array
            ' order must match the parameter list exactly.
            Me.Invoke("RequestLicenseXScreen2", New Object() {uniqueId, primaryNic, email, site, telosdealer, country, notes, callProvider, callProviderUniqueId, masterUniqueId})
        End Sub
        
        Public Overloads Sub RequestLicenseXScreen2Async(ByVal uniqueId As String, ByVal primaryNic As String, ByVal email As String, ByVal site As String, ByVal telosdealer As String, ByVal country As String, ByVal notes As String, ByVal callProvider As String, ByVal callProviderUniqueId As String, ByVal masterUniqueId As String)
            Me.RequestLicenseXScreen2Async(uniqueId, primaryNic, email, site, telosdealer, country, notes, callProvider, callProviderUniqueId, masterUniqueId, Nothing)
        End Sub
        
        Public Overloads Sub RequestLicenseXScreen2Async(ByVal uniqueId As String, ByVal primaryNic As String, ByVal email As String, ByVal site As String, ByVal telosdealer As String, ByVal country As String, ByVal notes As String, ByVal callProvider As String, ByVal callProviderUniqueId As String, ByVal masterUniqueId As String, ByVal userState As Object)
            If (Me.RequestLicenseXScreen2OperationCompleted Is Nothing) Then
                Me.RequestLicenseXScreen2OperationCompleted = AddressOf Me.OnRequestLicenseXScreen2OperationCompleted
            End If
            ' The ten-element array mirrors the blocking call. Since every element is a string,
            ' only this ordering keeps each value in its named element.
            Me.InvokeAsync("RequestLicenseXScreen2", New Object() {uniqueId, primaryNic, email, site, telosdealer, country, notes, callProvider, callProviderUniqueId, masterUniqueId}, Me.RequestLicenseXScreen2OperationCompleted, userState)
        End Sub
        
        Private Sub OnRequestLicenseXScreen2OperationCompleted(ByVal arg As Object)
            If (Not (Me.RequestLicenseXScreen2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RequestLicenseXScreen2Completed(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes RequestLicenseNx's seven parameters in the same order plus callProvider at the
        ''' end.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RequestLicenseXScreen", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub RequestLicenseXScreen(ByVal uniqueId As String, ByVal primaryNic As String, ByVal email As String, ByVal site As String, ByVal telosdealer As String, ByVal country As String, ByVal notes As String, ByVal callProvider As String)
            Me.Invoke("RequestLicenseXScreen", New Object() {uniqueId, primaryNic, email, site, telosdealer, country, notes, callProvider})
        End Sub
        
        Public Overloads Sub RequestLicenseXScreenAsync(ByVal uniqueId As String, ByVal primaryNic As String, ByVal email As String, ByVal site As String, ByVal telosdealer As String, ByVal country As String, ByVal notes As String, ByVal callProvider As String)
            Me.RequestLicenseXScreenAsync(uniqueId, primaryNic, email, site, telosdealer, country, notes, callProvider, Nothing)
        End Sub
        
        Public Overloads Sub RequestLicenseXScreenAsync(ByVal uniqueId As String, ByVal primaryNic As String, ByVal email As String, ByVal site As String, ByVal telosdealer As String, ByVal country As String, ByVal notes As String, ByVal callProvider As String, ByVal userState As Object)
            If (Me.RequestLicenseXScreenOperationCompleted Is Nothing) Then
                Me.RequestLicenseXScreenOperationCompleted = AddressOf Me.OnRequestLicenseXScreenOperationCompleted
            End If
            ' The eight strings here must match the blocking RequestLicenseXScreen order, ending
            ' with callProvider.
            Me.InvokeAsync("RequestLicenseXScreen", New Object() {uniqueId, primaryNic, email, site, telosdealer, country, notes, callProvider}, Me.RequestLicenseXScreenOperationCompleted, userState)
        End Sub
        
        Private Sub OnRequestLicenseXScreenOperationCompleted(ByVal arg As Object)
            If (Not (Me.RequestLicenseXScreenCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RequestLicenseXScreenCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This is the only check operation with no ByRef parameter and no version arguments; it
        ''' sends just the identifier and the licence.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CheckLicense", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckLicense(ByVal uniqueId As String, ByVal license As String) As Boolean
            ' The two arguments go out as uniqueId then license. Both are strings, so swapping
            ' them compiles and checks the wrong values.
            Dim results() As Object = Me.Invoke("CheckLicense", New Object() {uniqueId, license})
            ' Only the check result comes back, at index 0; there are no ByRef values to copy.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub CheckLicenseAsync(ByVal uniqueId As String, ByVal license As String)
            Me.CheckLicenseAsync(uniqueId, license, Nothing)
        End Sub
        
        Public Overloads Sub CheckLicenseAsync(ByVal uniqueId As String, ByVal license As String, ByVal userState As Object)
            If (Me.CheckLicenseOperationCompleted Is Nothing) Then
                Me.CheckLicenseOperationCompleted = AddressOf Me.OnCheckLicenseOperationCompleted
            End If
            ' With no ByRef parameter, the asynchronous form sends exactly the same two values as
            ' the blocking call.
            Me.InvokeAsync("CheckLicense", New Object() {uniqueId, license}, Me.CheckLicenseOperationCompleted, userState)
        End Sub
        
        Private Sub OnCheckLicenseOperationCompleted(ByVal arg As Object)
            If (Not (Me.CheckLicenseCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results goes on whole, so a handler finds the Boolean at index 0, the same place
                ' the blocking call reads it.
                RaiseEvent CheckLicenseCompleted(Me, New CheckLicenseCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Adds currentVersion as an input and releaseVersion as a ByRef string, so the reply has
        ''' two values: the check at index 0 and releaseVersion at index 1.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CheckLicense2", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckLicense2(ByVal uniqueId As String, ByVal license As String, ByVal currentVersion As String, ByRef releaseVersion As String) As Boolean
            ' releaseVersion goes out with the request and is replaced by the service's value from
            ' index 1. Index 0 is the licence check result.
            Dim results() As Object = Me.Invoke("CheckLicense2", New Object() {uniqueId, license, currentVersion, releaseVersion})
            ' Overwrites the caller's releaseVersion only after a successful Invoke. An exception
            ' leaves whatever was passed in.
            releaseVersion = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' releaseVersion is sent as given, and the service's reply value reaches the caller only
        ''' through the completion event.
        ''' </summary>
        Public Overloads Sub CheckLicense2Async(ByVal uniqueId As String, ByVal license As String, ByVal currentVersion As String, ByVal releaseVersion As String)
            Me.CheckLicense2Async(uniqueId, license, currentVersion, releaseVersion, Nothing)
        End Sub
        
        Public Overloads Sub CheckLicense2Async(ByVal uniqueId As String, ByVal license As String, ByVal currentVersion As String, ByVal releaseVersion As String, ByVal userState As Object)
            If (Me.CheckLicense2OperationCompleted Is Nothing) Then
                Me.CheckLicense2OperationCompleted = AddressOf Me.OnCheckLicense2OperationCompleted
            End If
            ' releaseVersion goes out in fourth place, after currentVersion, in the same order as
            ' the blocking form.
            Me.InvokeAsync("CheckLicense2", New Object() {uniqueId, license, currentVersion, releaseVersion}, Me.CheckLicense2OperationCompleted, userState)
        End Sub
        
        Private Sub OnCheckLicense2OperationCompleted(ByVal arg As Object)
            If (Not (Me.CheckLicense2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results carries both reply values, so an asynchronous caller reads the service's
                ' releaseVersion at index 1 of this array.
                RaiseEvent CheckLicense2Completed(Me, New CheckLicense2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same reply layout as CheckLicense2. The request gains licensedNic as its second element,
        ''' shifting license, currentVersion and releaseVersion one position later.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CheckLicense3", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckLicense3(ByVal uniqueId As String, ByVal licensedNic As String, ByVal license As String, ByVal currentVersion As String, ByRef releaseVersion As String) As Boolean
            ' licensedNic comes second, before license, so the argument order differs from
            ' CheckLicense2 by one position.
            Dim results() As Object = Me.Invoke("CheckLicense3", New Object() {uniqueId, licensedNic, license, currentVersion, releaseVersion})
            ' releaseVersion is still index 1 even though it is the fifth parameter, because the
            ' inputs take no reply slots.
            releaseVersion = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub CheckLicense3Async(ByVal uniqueId As String, ByVal licensedNic As String, ByVal license As String, ByVal currentVersion As String, ByVal releaseVersion As String)
            Me.CheckLicense3Async(uniqueId, licensedNic, license, currentVersion, releaseVersion, Nothing)
        End Sub
        
        Public Overloads Sub CheckLicense3Async(ByVal uniqueId As String, ByVal licensedNic As String, ByVal license As String, ByVal currentVersion As String, ByVal releaseVersion As String, ByVal userState As Object)
            If (Me.CheckLicense3OperationCompleted Is Nothing) Then
                Me.CheckLicense3OperationCompleted = AddressOf Me.OnCheckLicense3OperationCompleted
            End If
            ' The five values follow the blocking call's order, with licensedNic second.
            Me.InvokeAsync("CheckLicense3", New Object() {uniqueId, licensedNic, license, currentVersion, releaseVersion}, Me.CheckLicense3OperationCompleted, userState)
        End Sub
        
        Private Sub OnCheckLicense3OperationCompleted(ByVal arg As Object)
            If (Not (Me.CheckLicense3CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The handler gets the Boolean at index 0 and releaseVersion at index 1, as with
                ' CheckLicense2.
                RaiseEvent CheckLicense3Completed(Me, New CheckLicense3CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sent under its own action with the same five-parameter request as CheckLicense3. A
        ''' change to one operation's parameters does not carry over to the other.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CheckLicense_20", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckLicense_20(ByVal uniqueId As String, ByVal licensedNic As String, ByVal license As String, ByVal currentVersion As String, ByRef releaseVersion As String) As Boolean
            ' Same parameters and reply layout as CheckLicense3; the two differ only in the
            ' operation name and action sent.
            Dim results() As Object = Me.Invoke("CheckLicense_20", New Object() {uniqueId, licensedNic, license, currentVersion, releaseVersion})
            releaseVersion = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub CheckLicense_20Async(ByVal uniqueId As String, ByVal licensedNic As String, ByVal license As String, ByVal currentVersion As String, ByVal releaseVersion As String)
            Me.CheckLicense_20Async(uniqueId, licensedNic, license, currentVersion, releaseVersion, Nothing)
        End Sub
        
        Public Overloads Sub CheckLicense_20Async(ByVal uniqueId As String, ByVal licensedNic As String, ByVal license As String, ByVal currentVersion As String, ByVal releaseVersion As String, ByVal userState As Object)
            If (Me.CheckLicense_20OperationCompleted Is Nothing) Then
                Me.CheckLicense_20OperationCompleted = AddressOf Me.OnCheckLicense_20OperationCompleted
            End If
            ' The operation name here selects CheckLicense_20's metadata. Passing CheckLicense3
            ' instead would send the other action with identical arguments.
            Me.InvokeAsync("CheckLicense_20", New Object() {uniqueId, licensedNic, license, currentVersion, releaseVersion}, Me.CheckLicense_20OperationCompleted, userState)
        End Sub
        
        Private Sub OnCheckLicense_20OperationCompleted(ByVal arg As Object)
            If (Not (Me.CheckLicense_20CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises CheckLicense_20Completed only. Handlers of CheckLicense3Completed do not
                ' receive replies to this operation.
                RaiseEvent CheckLicense_20Completed(Me, New CheckLicense_20CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending asynchronous call that was started with this same userState.
        ''' Blocking calls are not affected.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Forwards to the base class unchanged. Because this is Shadows, a call through a
            ' base-typed reference reaches the same base method directly, so both paths behave
            ' alike.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether the credential rules in the constructor and the Url setter apply. Only
        ''' the host name localhost, compared without regard to case, together with a port of 1024
        ''' or more, counts as local; no file path is examined.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing returns False here before any Uri is built, and so does String.Empty. The
            ' Url setter therefore treats assigning Nothing as a move to a non-local endpoint.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' Needs an absolute URI. A relative or malformed string makes the Uri constructor
            ' throw UriFormatException, which propagates out of the constructor or Url setter that
            ' called this.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
