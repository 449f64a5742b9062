' Exposes operations of one remote SOAP service, among them logins, logout, device and vehicle
' lookups, error reporting and panic alerts, as methods on a client proxy derived from
' SoapHttpClientProtocol. Each operation has a blocking function that packs its arguments into an
' Object array, calls Invoke and casts the first returned element, and an overload pair that
' starts the same request through InvokeAsync. A private callback then rewraps the framework's
' InvokeCompletedEventArgs into an operation-specific event. Each callback delegate field is
' created on first asynchronous use and reused after that. The operation name string, the order of
' each argument array and the SOAP attribute above the method must agree for a request to reach
' the right server operation.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WebReference
    
    Partial Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        '''<remarks/>
        Public Event uploadUserProfiletoDBCompleted As uploadUserProfiletoDBCompletedEventHandler
        
        '''<remarks/>
        Public Event getUpdateCompleted As getUpdateCompletedEventHandler
        
        '''<remarks/>
        Public Event getPanicCompleted As getPanicCompletedEventHandler
        
        '''<remarks/>
        Public Event sendMsgFromWebClientCompleted As sendMsgFromWebClientCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/login", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function login(ByVal username As String, ByVal password As String, ByVal mobileDeviceID As String) As loginItem
            ' Invoke looks up the SOAP metadata by this name string, so it must stay equal to the
            ' method's own name. The array maps to the declared parameters by position, so
            ' username, password and mobileDeviceID must keep this order. The call blocks until
            ' the response arrives, and a server fault surfaces here as an exception.
            Dim results() As Object = Me.Invoke("login", New Object() {username, password, mobileDeviceID})
            ' The framework returns the deserialized response parts as an array, and the single
            ' return value sits at index 0. The cast only changes the static type to loginItem.
            Return CType(results(0),loginItem)
        End Function
        
        '''<remarks/>
        Public Overloads Sub loginAsync(ByVal username As String, ByVal password As String, ByVal mobileDeviceID As String)
            ' Passing Nothing as userState means the caller gets no token back in the completed
            ' event to tell this request apart from others.
            Me.loginAsync(username, password, mobileDeviceID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub loginAsync(ByVal username As String, ByVal password As String, ByVal mobileDeviceID As String, ByVal userState As Object)
            ' The delegate is built once and kept in the field, so later calls reuse it instead of
            ' allocating a new one each time.
            If (Me.loginOperationCompleted Is Nothing) Then
                Me.loginOperationCompleted = AddressOf Me.OnloginOperationCompleted
            End If
            ' Returns at once, and the response is later handed to OnloginOperationCompleted,
            ' together with the same userState that was passed in here.
            Me.InvokeAsync("login", New Object() {username, password, mobileDeviceID}, Me.loginOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when an asynchronous login finishes. SoapHttpClientProtocol calls it through the
        ''' cached delegate with its completion arguments typed as Object.
        ''' </summary>
        Private Sub OnloginOperationCompleted(ByVal arg As Object)
            ' loginCompletedEvent is the backing field Visual Basic creates for the loginCompleted
            ' event. When no handler is attached, the response is dropped without any cast or
            ' allocation.
            If (Not (Me.loginCompletedEvent) Is Nothing) Then
                ' The framework always passes InvokeCompletedEventArgs to this callback, so this
                ' cast converts the argument without testing its type.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState go across unchanged, so a handler must
                ' check Error and Cancelled before reading the result.
                RaiseEvent loginCompleted(Me, New loginCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/login_new", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function login_new(ByVal username As String, ByVal password As String, ByVal mobileDeviceID As String) As loginItem
            ' Uses the same three arguments in the same order as login, but the operation name and
            ' SOAP action select a different server operation with its own behaviour.
            Dim results() As Object = Me.Invoke("login_new", New Object() {username, password, mobileDeviceID})
            ' The response element is deserialized into the same loginItem type that login
            ' returns, so callers can handle both calls the same way.
            Return CType(results(0),loginItem)
        End Function
        
        '''<remarks/>
        Public Overloads Sub login_newAsync(ByVal username As String, ByVal password As String, ByVal mobileDeviceID As String)
            ' Forwards to the four-argument overload with no user state. Two overlapping calls
            ' made this way cannot be told apart in the completed event.
            Me.login_newAsync(username, password, mobileDeviceID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub login_newAsync(ByVal username As String, ByVal password As String, ByVal mobileDeviceID As String, ByVal userState As Object)
            ' Both overloads funnel through this check, so the callback field is filled only once
            ' for the lifetime of this proxy instance.
            If (Me.login_newOperationCompleted Is Nothing) Then
                Me.login_newOperationCompleted = AddressOf Me.Onlogin_newOperationCompleted
            End If
            ' The Object array here must match the one in login_new element for element, because
            ' both are serialized against the same operation metadata.
            Me.InvokeAsync("login_new", New Object() {username, password, mobileDeviceID}, Me.login_newOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback for login_new. It is reached only through the delegate cached in
        ''' login_newOperationCompleted.
        ''' </summary>
        Private Sub Onlogin_newOperationCompleted(ByVal arg As Object)
            ' login_newCompletedEvent is the implicit backing field of the login_newCompleted
            ' event, and it is Nothing while no handler is attached.
            If (Not (Me.login_newCompletedEvent) Is Nothing) Then
                ' The cast from Object is needed because the callback signature is fixed by the
                ' framework's SendOrPostCallback-style delegate.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Each asynchronous call raises this event at most once, and it carries the error
                ' or the cancellation flag when the request did not succeed.
                RaiseEvent login_newCompleted(Me, New login_newCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getClientID", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getClientID(ByVal deviceID As String) As boolMessage
            ' Sends a single deviceID argument, wrapped in a one-element array to fit the Invoke
            ' signature.
            Dim results() As Object = Me.Invoke("getClientID", New Object() {deviceID})
            ' The server's answer is deserialized as a boolMessage object. Any checks on its
            ' contents are left to the caller.
            Return CType(results(0),boolMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getClientIDAsync(ByVal deviceID As String)
            ' Convenience overload that supplies Nothing as the user state.
            Me.getClientIDAsync(deviceID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getClientIDAsync(ByVal deviceID As String, ByVal userState As Object)
            ' Filling the field lazily lets the delegate point at an instance method of this
            ' particular proxy.
            If (Me.getClientIDOperationCompleted Is Nothing) Then
                Me.getClientIDOperationCompleted = AddressOf Me.OngetClientIDOperationCompleted
            End If
            ' The deviceID is the only payload. The userState never goes to the server and is only
            ' handed back in the completed event.
            Me.InvokeAsync("getClientID", New Object() {deviceID}, Me.getClientIDOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Turns the framework's completion for getClientID into the typed getClientIDCompleted
        ''' event.
        ''' </summary>
        Private Sub OngetClientIDOperationCompleted(ByVal arg As Object)
            ' The handler check happens before the cast, so with no subscribers nothing is built
            ' from the response.
            If (Not (Me.getClientIDCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The typed event arguments receive the raw Results array, not an already
                ' extracted value.
                RaiseEvent getClientIDCompleted(Me, New getClientIDCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/logout", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function logout(ByVal userID As String, ByVal mobileDeviceID As String, ByVal vehicleID As String) As boolMessage
            ' The order userID, mobileDeviceID, vehicleID is fixed by position. Swapping two of
            ' them would still compile, because all three are strings, but it would send wrong
            ' values.
            Dim results() As Object = Me.Invoke("logout", New Object() {userID, mobileDeviceID, vehicleID})
            ' A boolMessage is returned here, as with the other status-style calls, instead of a
            ' plain Boolean.
            Return CType(results(0),boolMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub logoutAsync(ByVal userID As String, ByVal mobileDeviceID As String, ByVal vehicleID As String)
            ' Fills in Nothing for userState and delegates to the full overload.
            Me.logoutAsync(userID, mobileDeviceID, vehicleID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub logoutAsync(ByVal userID As String, ByVal mobileDeviceID As String, ByVal vehicleID As String, ByVal userState As Object)
            ' Creates the logout callback delegate on first asynchronous use.
            If (Me.logoutOperationCompleted Is Nothing) Then
                Me.logoutOperationCompleted = AddressOf Me.OnlogoutOperationCompleted
            End If
            ' Packs the same three strings in the same order as the blocking logout, so the two
            ' paths produce identical requests.
            Me.InvokeAsync("logout", New Object() {userID, mobileDeviceID, vehicleID}, Me.logoutOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Callback that runs when an asynchronous logout completes.
        ''' </summary>
        Private Sub OnlogoutOperationCompleted(ByVal arg As Object)
            If (Not (Me.logoutCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The logoutCompleted event is raised only after the earlier check has confirmed
                ' that a handler exists.
                RaiseEvent logoutCompleted(Me, New logoutCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getNoLoginAttempts", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getNoLoginAttempts(ByVal userID As String) As Integer
            ' Takes only the userID. The count it returns is computed by the server, not by this
            ' proxy.
            Dim results() As Object = Me.Invoke("getNoLoginAttempts", New Object() {userID})
            ' The cast goes through Visual Basic's Object-to-Integer conversion, which turns a
            ' Nothing result into 0 rather than throwing.
            Return CType(results(0),Integer)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getNoLoginAttemptsAsync(ByVal userID As String)
            ' Starts the request without a user state token.
            Me.getNoLoginAttemptsAsync(userID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getNoLoginAttemptsAsync(ByVal userID As String, ByVal userState As Object)
            ' Same lazy caching as in the other operations. The field stays set once it has been
            ' assigned.
            If (Me.getNoLoginAttemptsOperationCompleted Is Nothing) Then
                Me.getNoLoginAttemptsOperationCompleted = AddressOf Me.OngetNoLoginAttemptsOperationCompleted
            End If
            ' The single userID is the only argument sent, and the response later reaches
            ' OngetNoLoginAttemptsOperationCompleted.
            Me.InvokeAsync("getNoLoginAttempts", New Object() {userID}, Me.getNoLoginAttemptsOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback for the asynchronous attempt-count request.
        ''' </summary>
        Private Sub OngetNoLoginAttemptsOperationCompleted(ByVal arg As Object)
            If (Not (Me.getNoLoginAttemptsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The integer result stays inside the Results array that is passed on to the typed
                ' event arguments.
                RaiseEvent getNoLoginAttemptsCompleted(Me, New getNoLoginAttemptsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/testService", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function testService(ByVal userID As String) As Integer
            ' Sends only the userID. The Integer result can be used to check that a round trip to
            ' the server works.
            Dim results() As Object = Me.Invoke("testService", New Object() {userID})
            ' As with getNoLoginAttempts, a missing value converts to 0, so a 0 alone does not
            ' show that the server returned a value.
            Return CType(results(0),Integer)
        End Function
        
        '''<remarks/>
        Public Overloads Sub testServiceAsync(ByVal userID As String)
            ' Overload without user state.
            Me.testServiceAsync(userID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub testServiceAsync(ByVal userID As String, ByVal userState As Object)
            ' Caches the testService completion delegate on the first asynchronous call.
            If (Me.testServiceOperationCompleted Is Nothing) Then
                Me.testServiceOperationCompleted = AddressOf Me.OntestServiceOperationCompleted
            End If
            ' Queues the request and returns without waiting for the server.
            Me.InvokeAsync("testService", New Object() {userID}, Me.testServiceOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Callback for testService completion.
        ''' </summary>
        Private Sub OntestServiceOperationCompleted(ByVal arg As Object)
            If (Not (Me.testServiceCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Wraps the framework result into testServiceCompletedEventArgs and raises it on
                ' this proxy as sender.
                RaiseEvent testServiceCompleted(Me, New testServiceCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/retrieveMasterController", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function retrieveMasterController(ByVal userType As String, ByVal userGrade As String, ByVal mobileDeviceID As Integer) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Unlike most calls in this class, mobileDeviceID is an Integer here, so it is
            ' serialized as a number rather than as text. Callers holding a string device ID must
            ' convert it first.
            Dim results() As Object = Me.Invoke("retrieveMasterController", New Object() {userType, userGrade, mobileDeviceID})
            ' The XmlElementAttribute on the return type makes the serializer decode the base64
            ' text into raw bytes before they reach this cast.
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Overloads Sub retrieveMasterControllerAsync(ByVal userType As String, ByVal userGrade As String, ByVal mobileDeviceID As Integer)
            ' Forwards the three typed arguments with no user state.
            Me.retrieveMasterControllerAsync(userType, userGrade, mobileDeviceID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub retrieveMasterControllerAsync(ByVal userType As String, ByVal userGrade As String, ByVal mobileDeviceID As Integer, ByVal userState As Object)
            ' Lazily sets the retrieveMasterController callback delegate.
            If (Me.retrieveMasterControllerOperationCompleted Is Nothing) Then
                Me.retrieveMasterControllerOperationCompleted = AddressOf Me.OnretrieveMasterControllerOperationCompleted
            End If
            ' The boxed Integer in this array is serialized using the parameter type declared on
            ' the blocking method.
            Me.InvokeAsync("retrieveMasterController", New Object() {userType, userGrade, mobileDeviceID}, Me.retrieveMasterControllerOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback for the asynchronous byte-array download.
        ''' </summary>
        Private Sub OnretrieveMasterControllerOperationCompleted(ByVal arg As Object)
            If (Not (Me.retrieveMasterControllerCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The decoded Byte array travels inside the Results array to the handlers of
                ' retrieveMasterControllerCompleted.
                RaiseEvent retrieveMasterControllerCompleted(Me, New retrieveMasterControllerCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/recordError", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function recordError(ByVal mobileDeviceID As String, ByVal userID As String, ByVal errMessage As String, ByVal stack As String, ByVal inner As String, ByVal errCode As Integer) As Boolean
            ' Six positional values are sent, five strings and then the Integer errCode. Adding or
            ' reordering parameters means changing this array and the signature together.
            Dim results() As Object = Me.Invoke("recordError", New Object() {mobileDeviceID, userID, errMessage, stack, inner, errCode})
            ' A Nothing result converts to False here, so False does not prove the server refused
            ' the record.
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub recordErrorAsync(ByVal mobileDeviceID As String, ByVal userID As String, ByVal errMessage As String, ByVal stack As String, ByVal inner As String, ByVal errCode As Integer)
            ' Passes all six values on unchanged and adds Nothing as user state.
            Me.recordErrorAsync(mobileDeviceID, userID, errMessage, stack, inner, errCode, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub recordErrorAsync(ByVal mobileDeviceID As String, ByVal userID As String, ByVal errMessage As String, ByVal stack As String, ByVal inner As String, ByVal errCode As Integer, ByVal userState As Object)
            ' Creates the recordError callback delegate once per proxy instance.
            If (Me.recordErrorOperationCompleted Is Nothing) Then
                Me.recordErrorOperationCompleted = AddressOf Me.OnrecordErrorOperationCompleted
            End If
            ' Starts the error upload without blocking. Any transport failure appears only in the
            ' completed event's Error.
            Me.InvokeAsync("recordError", New Object() {mobileDeviceID, userID, errMessage, stack, inner, errCode}, Me.recordErrorOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Callback for asynchronous recordError completion.
        ''' </summary>
        Private Sub OnrecordErrorOperationCompleted(ByVal arg As Object)
            If (Not (Me.recordErrorCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' When recordErrorCompleted has no handler, a failed upload raises no event,
                ' because the raise is skipped entirely.
                RaiseEvent recordErrorCompleted(Me, New recordErrorCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/sendPanic", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function sendPanic(ByVal userID As String, ByVal deviceID As String, ByVal latitude As String, ByVal longitude As String, ByVal vehicleID As String, ByVal address As String, ByVal areaID As String) As boolMessage
            ' Sends seven strings in a fixed order, with latitude and longitude passed as text
            ' rather than as numbers. The server must parse them, so their formatting is decided
            ' by the caller.
            Dim results() As Object = Me.Invoke("sendPanic", New Object() {userID, deviceID, latitude, longitude, vehicleID, address, areaID})
            ' The boolMessage result is cast from element 0 of the response array.
            Return CType(results(0),boolMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub sendPanicAsync(ByVal userID As String, ByVal deviceID As String, ByVal latitude As String, ByVal longitude As String, ByVal vehicleID As String, ByVal address As String, ByVal areaID As String)
            ' Supplies Nothing as user state for the seven-argument panic request.
            Me.sendPanicAsync(userID, deviceID, latitude, longitude, vehicleID, address, areaID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub sendPanicAsync(ByVal userID As String, ByVal deviceID As String, ByVal latitude As String, ByVal longitude As String, ByVal vehicleID As String, ByVal address As String, ByVal areaID As String, ByVal userState As Object)
            ' Lazily creates the sendPanic completion delegate.
            If (Me.sendPanicOperationCompleted Is Nothing) Then
                Me.sendPanicOperationCompleted = AddressOf Me.OnsendPanicOperationCompleted
            End If
            ' The array order must match the blocking sendPanic exactly, or the asynchronous
            ' request would carry values in the wrong fields.
            Me.InvokeAsync("sendPanic", New Object() {userID, deviceID, latitude, longitude, vehicleID, address, areaID}, Me.sendPanicOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Callback for an asynchronous sendPanic.
        ''' </summary>
        Private Sub OnsendPanicOperationCompleted(ByVal arg As Object)
            If (Not (Me.sendPanicCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises sendPanicCompleted carrying the framework's error, cancellation flag and
                ' the caller's userState.
                RaiseEvent sendPanicCompleted(Me, New sendPanicCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/updatePanic", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function updatePanic(ByVal panicID As Integer, ByVal latitude As String, ByVal longitude As String) As boolMessage
            ' panicID is an Integer, while the two coordinates stay strings. The same position
            ' rules apply as in sendPanic.
            Dim results() As Object = Me.Invoke("updatePanic", New Object() {panicID, latitude, longitude})
            ' Returns the server's boolMessage for the coordinate update.
            Return CType(results(0),boolMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub updatePanicAsync(ByVal panicID As Integer, ByVal latitude As String, ByVal longitude As String)
            ' Overload without user state for updatePanic.
            Me.updatePanicAsync(panicID, latitude, longitude, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub updatePanicAsync(ByVal panicID As Integer, ByVal latitude As String, ByVal longitude As String, ByVal userState As Object)
            ' Creates the updatePanic callback delegate on first use.
            If (Me.updatePanicOperationCompleted Is Nothing) Then
                Me.updatePanicOperationCompleted = AddressOf Me.OnupdatePanicOperationCompleted
            End If
            ' Boxes panicID together with the coordinate strings for the asynchronous request.
            Me.InvokeAsync("updatePanic", New Object() {panicID, latitude, longitude}, Me.updatePanicOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback for updatePanic.
        ''' </summary>
        Private Sub OnupdatePanicOperationCompleted(ByVal arg As Object)
            If (Not (Me.updatePanicCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Hands the framework's results to updatePanicCompleted handlers unchanged.
                RaiseEvent updatePanicCompleted(Me, New updatePanicCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getVehicleID", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getVehicleID(ByVal regNo As String, ByVal deviceID As String) As String
            ' Looks up by registration number and deviceID. The result is returned as a String,
            ' not as a number.
            Dim results() As Object = Me.Invoke("getVehicleID", New Object() {regNo, deviceID})
            ' A missing value stays Nothing after this cast, so callers must handle a null vehicle
            ' ID.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getVehicleIDAsync(ByVal regNo As String, ByVal deviceID As String)
            ' Starts the lookup with no user state.
            Me.getVehicleIDAsync(regNo, deviceID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getVehicleIDAsync(ByVal regNo As String, ByVal deviceID As String, ByVal userState As Object)
            ' Lazily caches the getVehicleID callback delegate.
            If (Me.getVehicleIDOperationCompleted Is Nothing) Then
                Me.getVehicleIDOperationCompleted = AddressOf Me.OngetVehicleIDOperationCompleted
            End If
            ' Sends regNo then deviceID, the same order as the blocking lookup.
            Me.InvokeAsync("getVehicleID", New Object() {regNo, deviceID}, Me.getVehicleIDOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback for getVehicleID.
        ''' </summary>
        Private Sub OngetVehicleIDOperationCompleted(ByVal arg As Object)
            If (Not (Me.getVehicleIDCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The string result reaches handlers inside Results, along with any error.
                RaiseEvent getVehicleIDCompleted(Me, New getVehicleIDCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/fileReasonForDecline", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function fileReasonForDecline(ByVal responseID As String, ByVal reason As String, ByVal latitude As String, ByVal longitude As String) As boolMessage
            ' Four strings in the order responseID, reason, latitude, longitude.
            ' fileReasonForDeclineFindU uses the same order, so only the operation name tells the
            ' two apart.
            Dim results() As Object = Me.Invoke("fileReasonForDecline", New Object() {responseID, reason, latitude, longitude})
            ' Returns the boolMessage reported by the server.
            Return CType(results(0),boolMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub fileReasonForDeclineAsync(ByVal responseID As String, ByVal reason As String, ByVal latitude As String, ByVal longitude As String)
            ' Passes Nothing as user state.
            Me.fileReasonForDeclineAsync(responseID, reason, latitude, longitude, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub fileReasonForDeclineAsync(ByVal responseID As String, ByVal reason As String, ByVal latitude As String, ByVal longitude As String, ByVal userState As Object)
            ' Creates the fileReasonForDecline callback delegate once.
            If (Me.fileReasonForDeclineOperationCompleted Is Nothing) Then
                Me.fileReasonForDeclineOperationCompleted = AddressOf Me.OnfileReasonForDeclineOperationCompleted
            End If
            ' Sends the same four values as the blocking variant.
            Me.InvokeAsync("fileReasonForDecline", New Object() {responseID, reason, latitude, longitude}, Me.fileReasonForDeclineOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback for fileReasonForDecline.
        ''' </summary>
        Private Sub OnfileReasonForDeclineOperationCompleted(ByVal arg As Object)
            If (Not (Me.fileReasonForDeclineCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises the typed completion event only when a handler is subscribed.
                RaiseEvent fileReasonForDeclineCompleted(Me, New fileReasonForDeclineCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/fileReasonForDeclineFindU", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function fileReasonForDeclineFindU(ByVal responseID As String, ByVal reason As String, ByVal latitude As String, ByVal longitude As String) As boolMessage
            ' Same parameter list as fileReasonForDecline, but it is sent to a separate operation
            ' through its own name and SOAP action.
            Dim results() As Object = Me.Invoke("fileReasonForDeclineFindU", New Object() {responseID, reason, latitude, longitude})
            ' Casts the first response part to boolMessage.
            Return CType(results(0),boolMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub fileReasonForDeclineFindUAsync(ByVal responseID As String, ByVal reason As String, ByVal latitude As String, ByVal longitude As String)
            ' Overload with no user state.
            Me.fileReasonForDeclineFindUAsync(responseID, reason, latitude, longitude, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub fileReasonForDeclineFindUAsync(ByVal responseID As String, ByVal reason As String, ByVal latitude As String, ByVal longitude As String, ByVal userState As Object)
            ' Lazily caches this operation's callback delegate.
            If (Me.fileReasonForDeclineFindUOperationCompleted Is Nothing) Then
                Me.fileReasonForDeclineFindUOperationCompleted = AddressOf Me.OnfileReasonForDeclineFindUOperationCompleted
            End If
            ' Sends the four decline values asynchronously to the FindU operation.
            Me.InvokeAsync("fileReasonForDeclineFindU", New Object() {responseID, reason, latitude, longitude}, Me.fileReasonForDeclineFindUOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback for fileReasonForDeclineFindU.
        ''' </summary>
        Private Sub OnfileReasonForDeclineFindUOperationCompleted(ByVal arg As Object)
            If (Not (Me.fileReasonForDeclineFindUCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Wraps and raises the result for fileReasonForDeclineFindUCompleted handlers.
                RaiseEvent fileReasonForDeclineFindUCompleted(Me, New fileReasonForDeclineFindUCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/cancelPanic", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function cancelPanic(ByVal deviceID As String) As boolMessage
            ' Identifies the panic to cancel only by deviceID, with no panic number.
            Dim results() As Object = Me.Invoke("cancelPanic", New Object() {deviceID})
            ' Returns the server's boolMessage outcome.
            Return CType(results(0),boolMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub cancelPanicAsync(ByVal deviceID As String)
            ' Starts the cancellation without user state.
            Me.cancelPanicAsync(deviceID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub cancelPanicAsync(ByVal deviceID As String, ByVal userState As Object)
            ' Lazily creates the cancelPanic callback delegate on first asynchronous use.
            If (Me.cancelPanicOperationCompleted Is Nothing) Then
                Me.cancelPanicOperationCompleted = AddressOf Me.OncancelPanicOperationCompleted
            End If
            ' Sends the deviceID, and completion is later routed through the cached cancelPanic
            ' delegate.
            Me.InvokeAsync("cancelPanic", New Object() {deviceID}, Me.cancelPanicOperationCompleted, userState)
        End Sub
        
    End Class
    
End Namespace
