' Presents a remote SOAP service to the integrator as ordinary methods. Each remote operation gets
' three pieces: a blocking function that calls Invoke and casts the first returned value, two
' Async overloads that pass the same arguments to InvokeAsync, and a private completion handler
' that turns the framework's untyped callback argument into a typed Completed event. On the
' asynchronous path, the Async overload calls InvokeAsync with a callback delegate that is cached
' on first use; that callback is the On...OperationCompleted handler, which raises the public
' ...Completed event with the caller's userState passed through unchanged. The cached delegate
' fields and the event backing fields are the only state these members share. A subscriber must be
' attached before a call finishes, or its result is dropped.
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
        
        ''' <summary>
        ''' Runs when an asynchronous cancelPanic call finishes, because it is the callback given to
        ''' InvokeAsync for that operation. It turns the framework's untyped argument into the typed
        ''' event arguments that subscribers of cancelPanicCompleted receive, and every later
        ''' handler in this class follows the same shape.
        ''' </summary>
        Private Sub OncancelPanicOperationCompleted(ByVal arg As Object)
            ' Checking the event's hidden backing field skips the cast and the event-args
            ' allocation when no handler is attached; in that case the outcome of the call,
            ' including any Error it carries, is simply discarded.
            If (Not (Me.cancelPanicCompletedEvent) Is Nothing) Then
                ' InvokeAsync hands its SendOrPostCallback an InvokeCompletedEventArgs, so this
                ' cast holds as long as the method is only ever used as that callback.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are passed on as they arrived, so a
                ' subscriber can check Error and Cancelled before it touches the result and can
                ' use UserState to tell which call this is.
                RaiseEvent cancelPanicCompleted(Me, New cancelPanicCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/retrieveIntMsgValues", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function retrieveIntMsgValues(ByVal functionName As String, ByVal str() As String) As JALRONO.AutoDespatch.Integrator.WebReference.intMessage()
            ' Invoke sends the request and blocks until the reply arrives. It looks up the
            ' operation's SOAP metadata by this name string, which must equal the method's own
            ' name, and it maps the object array to parameters by position. With Wrapped literal
            ' style the parameter names become the XML element names, so renaming functionName or
            ' str changes the message the service receives.
            Dim results() As Object = Me.Invoke("retrieveIntMsgValues", New Object() {functionName, str})
            ' Element 0 of the results array holds the operation's return value. If the
            ' deserialized value is Nothing, the cast yields Nothing rather than an empty array,
            ' so check for Nothing before indexing.
            Return CType(results(0),JALRONO.AutoDespatch.Integrator.WebReference.intMessage())
        End Function
        
        '''<remarks/>
        Public Overloads Sub retrieveIntMsgValuesAsync(ByVal functionName As String, ByVal str() As String)
            ' Passes Nothing as userState, so completed events from several calls made through
            ' this overload cannot be told apart from one another.
            Me.retrieveIntMsgValuesAsync(functionName, str, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub retrieveIntMsgValuesAsync(ByVal functionName As String, ByVal str() As String, ByVal userState As Object)
            ' The callback delegate is created once and kept in a field, so later calls reuse it
            ' instead of allocating a new delegate each time.
            If (Me.retrieveIntMsgValuesOperationCompleted Is Nothing) Then
                ' AddressOf binds to this instance, so the completed event is raised on the same
                ' proxy object that started the call.
                Me.retrieveIntMsgValuesOperationCompleted = AddressOf Me.OnretrieveIntMsgValuesOperationCompleted
            End If
            ' Returns at once without waiting for the reply. The result comes back later through
            ' the cached callback, which InvokeAsync posts to the synchronization context captured
            ' when the call began, so in a UI application the completed event runs on the UI
            ' thread.
            Me.InvokeAsync("retrieveIntMsgValues", New Object() {functionName, str}, Me.retrieveIntMsgValuesOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Callback for retrieveIntMsgValues. It has the same shape as the cancelPanic handler, so
        ''' a change to the pattern should be made in every handler to keep them consistent.
        ''' </summary>
        Private Sub OnretrieveIntMsgValuesOperationCompleted(ByVal arg As Object)
            If (Not (Me.retrieveIntMsgValuesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only when a handler is attached at the moment the call completes; a
                ' handler added after that point never sees this result.
                RaiseEvent retrieveIntMsgValuesCompleted(Me, New retrieveIntMsgValuesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getAreas", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getAreas(ByVal areaType As String, ByVal areaID As String, ByVal parentID As String, ByVal deviceID As String) As JALRONO.AutoDespatch.Integrator.WebReference.Area()
            ' The four string filters go out in this fixed order. Because all four are String,
            ' swapping two of them in the array still compiles but puts their values into the
            ' wrong XML elements.
            Dim results() As Object = Me.Invoke("getAreas", New Object() {areaType, areaID, parentID, deviceID})
            ' The reply is read as an array of Area records; a missing return value leaves Nothing
            ' rather than an empty array.
            Return CType(results(0),JALRONO.AutoDespatch.Integrator.WebReference.Area())
        End Function
        
        '''<remarks/>
        Public Overloads Sub getAreasAsync(ByVal areaType As String, ByVal areaID As String, ByVal parentID As String, ByVal deviceID As String)
            ' Delegates to the overload with userState, so both overloads share one path that sets
            ' up the cached callback.
            Me.getAreasAsync(areaType, areaID, parentID, deviceID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getAreasAsync(ByVal areaType As String, ByVal areaID As String, ByVal parentID As String, ByVal deviceID As String, ByVal userState As Object)
            ' The null check means only the first asynchronous getAreas call creates the delegate;
            ' later calls on this proxy reuse it.
            If (Me.getAreasOperationCompleted Is Nothing) Then
                Me.getAreasOperationCompleted = AddressOf Me.OngetAreasOperationCompleted
            End If
            ' userState stays on the client side and is not sent to the service. It comes back
            ' untouched in the completed event arguments, so it can carry any object the caller
            ' needs to match the reply.
            Me.InvokeAsync("getAreas", New Object() {areaType, areaID, parentID, deviceID}, Me.getAreasOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Callback for getAreas, called with the framework's InvokeCompletedEventArgs once the
        ''' asynchronous request ends, whether it succeeded, failed or was cancelled.
        ''' </summary>
        Private Sub OngetAreasOperationCompleted(ByVal arg As Object)
            If (Not (Me.getAreasCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The typed getAreasCompletedEventArgs receives the raw Results array together
                ' with the error and cancellation status.
                RaiseEvent getAreasCompleted(Me, New getAreasCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getVehicleRegistrations", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getVehicleRegistrations(ByVal deviceID As String, ByVal areaID As String, ByVal vehicleID As String) As JALRONO.AutoDespatch.Integrator.WebReference.Area()
            ' The three string arguments go in the order deviceID, areaID, vehicleID. That differs
            ' from getAreas, where areaID comes before deviceID, so values copied between the two
            ' calls must be reordered.
            Dim results() As Object = Me.Invoke("getVehicleRegistrations", New Object() {deviceID, areaID, vehicleID})
            ' Returns the same Area record type as getAreas, and a missing return value gives
            ' Nothing.
            Return CType(results(0),JALRONO.AutoDespatch.Integrator.WebReference.Area())
        End Function
        
        '''<remarks/>
        Public Overloads Sub getVehicleRegistrationsAsync(ByVal deviceID As String, ByVal areaID As String, ByVal vehicleID As String)
            ' Passes Nothing as userState and otherwise behaves exactly like the four-argument
            ' overload.
            Me.getVehicleRegistrationsAsync(deviceID, areaID, vehicleID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getVehicleRegistrationsAsync(ByVal deviceID As String, ByVal areaID As String, ByVal vehicleID As String, ByVal userState As Object)
            ' Creates the getVehicleRegistrations callback on first use and keeps it for later
            ' calls.
            If (Me.getVehicleRegistrationsOperationCompleted Is Nothing) Then
                Me.getVehicleRegistrationsOperationCompleted = AddressOf Me.OngetVehicleRegistrationsOperationCompleted
            End If
            ' The argument array must follow the parameter order of the synchronous
            ' getVehicleRegistrations, because the operation's metadata is taken from that method.
            Me.InvokeAsync("getVehicleRegistrations", New Object() {deviceID, areaID, vehicleID}, Me.getVehicleRegistrationsOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Callback for getVehicleRegistrations, reached only through InvokeAsync with the cached
        ''' delegate.
        ''' </summary>
        Private Sub OngetVehicleRegistrationsOperationCompleted(ByVal arg As Object)
            If (Not (Me.getVehicleRegistrationsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Forwards the outcome, unchanged, to any handlers of
                ' getVehicleRegistrationsCompleted.
                RaiseEvent getVehicleRegistrationsCompleted(Me, New getVehicleRegistrationsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/insertValues", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function insertValues(ByVal functionName As String, ByVal str() As String) As JALRONO.AutoDespatch.Integrator.WebReference.boolMessage
            ' Takes the same argument pair as retrieveIntMsgValues, a name and a string array, but
            ' the reply is a single boolMessage rather than an array of records.
            Dim results() As Object = Me.Invoke("insertValues", New Object() {functionName, str})
            ' The result is a single record, so if the reply carries no value the caller gets
            ' Nothing, not a default object.
            Return CType(results(0),JALRONO.AutoDespatch.Integrator.WebReference.boolMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub insertValuesAsync(ByVal functionName As String, ByVal str() As String)
            ' Passes Nothing as userState, so the completed event cannot identify which
            ' insertValues call it belongs to.
            Me.insertValuesAsync(functionName, str, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub insertValuesAsync(ByVal functionName As String, ByVal str() As String, ByVal userState As Object)
            ' Builds the insertValues callback delegate only once per proxy instance.
            If (Me.insertValuesOperationCompleted Is Nothing) Then
                Me.insertValuesOperationCompleted = AddressOf Me.OninsertValuesOperationCompleted
            End If
            ' The name and array are sent in this order; str travels as an array, so its elements
            ' keep their order on the wire.
            Me.InvokeAsync("insertValues", New Object() {functionName, str}, Me.insertValuesOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Callback for insertValues, given the framework's completion argument when the request
        ''' ends.
        ''' </summary>
        Private Sub OninsertValuesOperationCompleted(ByVal arg As Object)
            If (Not (Me.insertValuesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Subscribers receive the boolMessage reply through Results, or the failure
                ' through Error.
                RaiseEvent insertValuesCompleted(Me, New insertValuesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getResource", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getResource(ByVal resID As Integer) As String()
            ' The Integer argument is boxed into the object array, and Invoke serializes it as an
            ' XML element named resID.
            Dim results() As Object = Me.Invoke("getResource", New Object() {resID})
            ' Cast to String(). The service alone fixes what each position in the array means;
            ' this proxy does not interpret it.
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub getResourceAsync(ByVal resID As Integer)
            ' Passes Nothing as userState and otherwise behaves like the two-argument overload.
            Me.getResourceAsync(resID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getResourceAsync(ByVal resID As Integer, ByVal userState As Object)
            ' Caches the getResource callback the first time an asynchronous getResource call is
            ' made.
            If (Me.getResourceOperationCompleted Is Nothing) Then
                Me.getResourceOperationCompleted = AddressOf Me.OngetResourceOperationCompleted
            End If
            ' Only the boxed resID goes in the array; userState stays on the client.
            Me.InvokeAsync("getResource", New Object() {resID}, Me.getResourceOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Callback for getResource, called once per asynchronous request.
        ''' </summary>
        Private Sub OngetResourceOperationCompleted(ByVal arg As Object)
            If (Not (Me.getResourceCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Wraps the string-array result and its status in getResourceCompletedEventArgs
                ' for subscribers.
                RaiseEvent getResourceCompleted(Me, New getResourceCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getResourceFUMap", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getResourceFUMap(ByVal responseID As Integer) As String()
            ' Takes responseID rather than resID, and that name becomes the element sent on the
            ' wire. Even though getResource also takes one Integer, the two calls are not
            ' interchangeable.
            Dim results() As Object = Me.Invoke("getResourceFUMap", New Object() {responseID})
            ' The reply is a String array whose layout the service defines.
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub getResourceFUMapAsync(ByVal responseID As Integer)
            ' Passes Nothing as userState.
            Me.getResourceFUMapAsync(responseID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getResourceFUMapAsync(ByVal responseID As Integer, ByVal userState As Object)
            ' Caches the getResourceFUMap callback on first use.
            If (Me.getResourceFUMapOperationCompleted Is Nothing) Then
                Me.getResourceFUMapOperationCompleted = AddressOf Me.OngetResourceFUMapOperationCompleted
            End If
            ' Sends responseID as the only argument of the getResourceFUMap operation.
            Me.InvokeAsync("getResourceFUMap", New Object() {responseID}, Me.getResourceFUMapOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Callback for getResourceFUMap, turning the framework argument into typed event
        ''' arguments.
        ''' </summary>
        Private Sub OngetResourceFUMapOperationCompleted(ByVal arg As Object)
            If (Not (Me.getResourceFUMapCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised on the context captured when getResourceFUMapAsync was called.
                RaiseEvent getResourceFUMapCompleted(Me, New getResourceFUMapCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getResourceFUMapRefresh", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getResourceFUMapRefresh(ByVal responseID As Integer) As String()
            ' Same signature and return type as getResourceFUMap but a separate SOAP operation.
            ' Only the name string tells them apart, so a wrong name here either reaches the other
            ' operation or fails when Invoke cannot find it.
            Dim results() As Object = Me.Invoke("getResourceFUMapRefresh", New Object() {responseID})
            ' Cast to String(), the same as its sibling operation.
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub getResourceFUMapRefreshAsync(ByVal responseID As Integer)
            ' Passes Nothing as userState.
            Me.getResourceFUMapRefreshAsync(responseID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getResourceFUMapRefreshAsync(ByVal responseID As Integer, ByVal userState As Object)
            ' Caches the getResourceFUMapRefresh callback so repeated refreshes reuse a single
            ' delegate.
            If (Me.getResourceFUMapRefreshOperationCompleted Is Nothing) Then
                Me.getResourceFUMapRefreshOperationCompleted = AddressOf Me.OngetResourceFUMapRefreshOperationCompleted
            End If
            ' Posts the refresh request and returns immediately, so several refreshes can be in
            ' flight at once; a distinct userState is the way to tell their replies apart.
            Me.InvokeAsync("getResourceFUMapRefresh", New Object() {responseID}, Me.getResourceFUMapRefreshOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Callback for getResourceFUMapRefresh.
        ''' </summary>
        Private Sub OngetResourceFUMapRefreshOperationCompleted(ByVal arg As Object)
            If (Not (Me.getResourceFUMapRefreshCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Passes the refreshed string array, or its error, to the subscribers of
                ' getResourceFUMapRefreshCompleted.
                RaiseEvent getResourceFUMapRefreshCompleted(Me, New getResourceFUMapRefreshCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getFindUProfileInfo", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getFindUProfileInfo(ByVal responseID As Integer) As String()
            ' A third Integer-keyed call returning String(). Like the two above, it differs from
            ' them only in the operation name it sends.
            Dim results() As Object = Me.Invoke("getFindUProfileInfo", New Object() {responseID})
            ' Returns the first result cast to String(), or Nothing if the service sent no value.
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub getFindUProfileInfoAsync(ByVal responseID As Integer)
            ' Passes Nothing as userState.
            Me.getFindUProfileInfoAsync(responseID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getFindUProfileInfoAsync(ByVal responseID As Integer, ByVal userState As Object)
            ' Caches the getFindUProfileInfo callback on first use.
            If (Me.getFindUProfileInfoOperationCompleted Is Nothing) Then
                Me.getFindUProfileInfoOperationCompleted = AddressOf Me.OngetFindUProfileInfoOperationCompleted
            End If
            ' Sends responseID under this operation's own name.
            Me.InvokeAsync("getFindUProfileInfo", New Object() {responseID}, Me.getFindUProfileInfoOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Callback for getFindUProfileInfo.
        ''' </summary>
        Private Sub OngetFindUProfileInfoOperationCompleted(ByVal arg As Object)
            If (Not (Me.getFindUProfileInfoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Forwards the result, error, cancellation flag and userState to the typed event.
                RaiseEvent getFindUProfileInfoCompleted(Me, New getFindUProfileInfoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/resetDeviceStatus", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function resetDeviceStatus(ByVal deviceID As String, ByVal clientID As Integer, ByVal newStatus As String, ByVal areaID As String, ByVal vehicleID As String) As JALRONO.AutoDespatch.Integrator.WebReference.boolMessage
            ' Mixes types: clientID is an Integer and the other four are strings, so the boxed
            ' array holds an Integer at position 1. The order must match the parameter list
            ' exactly.
            Dim results() As Object = Me.Invoke("resetDeviceStatus", New Object() {deviceID, clientID, newStatus, areaID, vehicleID})
            ' The reply is a single boolMessage reporting the outcome of the reset.
            Return CType(results(0),JALRONO.AutoDespatch.Integrator.WebReference.boolMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub resetDeviceStatusAsync(ByVal deviceID As String, ByVal clientID As Integer, ByVal newStatus As String, ByVal areaID As String, ByVal vehicleID As String)
            ' Passes Nothing as userState and keeps the same five-argument order.
            Me.resetDeviceStatusAsync(deviceID, clientID, newStatus, areaID, vehicleID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub resetDeviceStatusAsync(ByVal deviceID As String, ByVal clientID As Integer, ByVal newStatus As String, ByVal areaID As String, ByVal vehicleID As String, ByVal userState As Object)
            ' Caches the resetDeviceStatus callback on first use.
            If (Me.resetDeviceStatusOperationCompleted Is Nothing) Then
                Me.resetDeviceStatusOperationCompleted = AddressOf Me.OnresetDeviceStatusOperationCompleted
            End If
            ' Builds the same five-element array as the synchronous call, so the two paths send
            ' identical messages.
            Me.InvokeAsync("resetDeviceStatus", New Object() {deviceID, clientID, newStatus, areaID, vehicleID}, Me.resetDeviceStatusOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Callback for resetDeviceStatus.
        ''' </summary>
        Private Sub OnresetDeviceStatusOperationCompleted(ByVal arg As Object)
            If (Not (Me.resetDeviceStatusCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The boolMessage reply reaches subscribers only through the Results array in
                ' these event arguments.
                RaiseEvent resetDeviceStatusCompleted(Me, New resetDeviceStatusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getLanguageString", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getLanguageString(ByVal stringID As Integer, ByVal langID As Integer) As String
            ' Two Integer keys, stringID then langID. Because both are integers, swapping them
            ' still compiles but silently asks for a different entry.
            Dim results() As Object = Me.Invoke("getLanguageString", New Object() {stringID, langID})
            ' A plain String reply; if the service returns no value, the result is Nothing.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getLanguageStringAsync(ByVal stringID As Integer, ByVal langID As Integer)
            ' Passes Nothing as userState.
            Me.getLanguageStringAsync(stringID, langID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getLanguageStringAsync(ByVal stringID As Integer, ByVal langID As Integer, ByVal userState As Object)
            ' Caches the getLanguageString callback, which helps when many strings are fetched
            ' asynchronously.
            If (Me.getLanguageStringOperationCompleted Is Nothing) Then
                Me.getLanguageStringOperationCompleted = AddressOf Me.OngetLanguageStringOperationCompleted
            End If
            ' Each asynchronous lookup should carry its own userState if the caller needs to know
            ' which stringID a reply belongs to.
            Me.InvokeAsync("getLanguageString", New Object() {stringID, langID}, Me.getLanguageStringOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Callback for getLanguageString.
        ''' </summary>
        Private Sub OngetLanguageStringOperationCompleted(ByVal arg As Object)
            If (Not (Me.getLanguageStringCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Hands the looked-up string, or its error, to the subscribers.
                RaiseEvent getLanguageStringCompleted(Me, New getLanguageStringCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getDeviceUpdate", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getDeviceUpdate(ByVal deviceID As String) As String()
            ' Sends only the device identifier and reads back a String array.
            Dim results() As Object = Me.Invoke("getDeviceUpdate", New Object() {deviceID})
            ' The array's contents and length are decided by the service.
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub getDeviceUpdateAsync(ByVal deviceID As String)
            ' Passes Nothing as userState.
            Me.getDeviceUpdateAsync(deviceID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getDeviceUpdateAsync(ByVal deviceID As String, ByVal userState As Object)
            ' Caches the getDeviceUpdate callback on first use.
            If (Me.getDeviceUpdateOperationCompleted Is Nothing) Then
                Me.getDeviceUpdateOperationCompleted = AddressOf Me.OngetDeviceUpdateOperationCompleted
            End If
            ' Sends the device identifier asynchronously under the getDeviceUpdate operation.
            Me.InvokeAsync("getDeviceUpdate", New Object() {deviceID}, Me.getDeviceUpdateOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Callback for getDeviceUpdate.
        ''' </summary>
        Private Sub OngetDeviceUpdateOperationCompleted(ByVal arg As Object)
            If (Not (Me.getDeviceUpdateCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises getDeviceUpdateCompleted with the framework's results and status.
                RaiseEvent getDeviceUpdateCompleted(Me, New getDeviceUpdateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/queueMail", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function queueMail(ByVal templateID As Integer, ByVal deviceID As String, ByVal notes As String, ByVal attach As String, ByVal userID As String, ByVal extension As String, ByVal special As String) As JALRONO.AutoDespatch.Integrator.WebReference.intMessage
            ' Seven arguments: templateID is an Integer, followed by six strings in a fixed order.
            ' Because parameters are matched by position, a swap among the string values compiles
            ' but sends, for example, the notes text as the attach element.
            Dim results() As Object = Me.Invoke("queueMail", New Object() {templateID, deviceID, notes, attach, userID, extension, special})
            ' Returns a single intMessage, while retrieveIntMsgValues returns an array of the same
            ' type.
            Return CType(results(0),JALRONO.AutoDespatch.Integrator.WebReference.intMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub queueMailAsync(ByVal templateID As Integer, ByVal deviceID As String, ByVal notes As String, ByVal attach As String, ByVal userID As String, ByVal extension As String, ByVal special As String)
            ' Passes Nothing as userState after the seven mail arguments.
            Me.queueMailAsync(templateID, deviceID, notes, attach, userID, extension, special, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub queueMailAsync(ByVal templateID As Integer, ByVal deviceID As String, ByVal notes As String, ByVal attach As String, ByVal userID As String, ByVal extension As String, ByVal special As String, ByVal userState As Object)
            ' Caches the queueMail callback on first use.
            If (Me.queueMailOperationCompleted Is Nothing) Then
                Me.queueMailOperationCompleted = AddressOf Me.OnqueueMailOperationCompleted
            End If
            ' Queues the request with the same seven values in the same order as the synchronous
            ' call.
            Me.InvokeAsync("queueMail", New Object() {templateID, deviceID, notes, attach, userID, extension, special}, Me.queueMailOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Callback for queueMail.
        ''' </summary>
        Private Sub OnqueueMailOperationCompleted(ByVal arg As Object)
            If (Not (Me.queueMailCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Subscribers receive the intMessage reply, or the failure, here.
                RaiseEvent queueMailCompleted(Me, New queueMailCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getResponseInfo", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getResponseInfo(ByVal deviceID As String) As JALRONO.AutoDespatch.Integrator.WebReference.responseInfo
            ' Looks up response details for one device and returns a single responseInfo record.
            Dim results() As Object = Me.Invoke("getResponseInfo", New Object() {deviceID})
            ' The cast yields Nothing if the service returned no record.
            Return CType(results(0),JALRONO.AutoDespatch.Integrator.WebReference.responseInfo)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getResponseInfoAsync(ByVal deviceID As String)
            ' Passes Nothing as userState.
            Me.getResponseInfoAsync(deviceID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getResponseInfoAsync(ByVal deviceID As String, ByVal userState As Object)
            ' Caches the getResponseInfo callback on first use.
            If (Me.getResponseInfoOperationCompleted Is Nothing) Then
                Me.getResponseInfoOperationCompleted = AddressOf Me.OngetResponseInfoOperationCompleted
            End If
            ' Sends the device identifier asynchronously.
            Me.InvokeAsync("getResponseInfo", New Object() {deviceID}, Me.getResponseInfoOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Callback for getResponseInfo.
        ''' </summary>
        Private Sub OngetResponseInfoOperationCompleted(ByVal arg As Object)
            If (Not (Me.getResponseInfoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Forwards the responseInfo result to getResponseInfoCompleted handlers.
                RaiseEvent getResponseInfoCompleted(Me, New getResponseInfoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/notifyIPaddressChange", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function notifyIPaddressChange(ByVal deviceID As String, ByVal IPaddress As String, ByVal clientID As String) As JALRONO.AutoDespatch.Integrator.WebReference.boolMessage
            ' Here clientID is a String, whereas resetDeviceStatus takes it as an Integer, so a
            ' value used for both calls needs converting on one side.
            Dim results() As Object = Me.Invoke("notifyIPaddressChange", New Object() {deviceID, IPaddress, clientID})
            ' The reply is a boolMessage describing the outcome.
            Return CType(results(0),JALRONO.AutoDespatch.Integrator.WebReference.boolMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub notifyIPaddressChangeAsync(ByVal deviceID As String, ByVal IPaddress As String, ByVal clientID As String)
            ' Passes Nothing as userState.
            Me.notifyIPaddressChangeAsync(deviceID, IPaddress, clientID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub notifyIPaddressChangeAsync(ByVal deviceID As String, ByVal IPaddress As String, ByVal clientID As String, ByVal userState As Object)
            ' Caches the notifyIPaddressChange callback on first use.
            If (Me.notifyIPaddressChangeOperationCompleted Is Nothing) Then
                Me.notifyIPaddressChangeOperationCompleted = AddressOf Me.OnnotifyIPaddressChangeOperationCompleted
            End If
            ' Sends the three strings in the order deviceID, IPaddress, clientID.
            Me.InvokeAsync("notifyIPaddressChange", New Object() {deviceID, IPaddress, clientID}, Me.notifyIPaddressChangeOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Callback for notifyIPaddressChange.
        ''' </summary>
        Private Sub OnnotifyIPaddressChangeOperationCompleted(ByVal arg As Object)
            If (Not (Me.notifyIPaddressChangeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises the typed completed event for this operation.
                RaiseEvent notifyIPaddressChangeCompleted(Me, New notifyIPaddressChangeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/notifyIPaddressChange_new", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function notifyIPaddressChange_new(ByVal deviceID As String, ByVal IPaddress As String, ByVal clientID As String, ByVal versionNo As String, ByVal IMEI As String) As JALRONO.AutoDespatch.Integrator.WebReference.boolMessage
            ' Adds versionNo and IMEI after the same three leading arguments as
            ' notifyIPaddressChange. It is a separate SOAP operation, so both remain callable and
            ' each sends its own message shape.
            Dim results() As Object = Me.Invoke("notifyIPaddressChange_new", New Object() {deviceID, IPaddress, clientID, versionNo, IMEI})
            ' Returns a boolMessage, like the three-argument form.
            Return CType(results(0),JALRONO.AutoDespatch.Integrator.WebReference.boolMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub notifyIPaddressChange_newAsync(ByVal deviceID As String, ByVal IPaddress As String, ByVal clientID As String, ByVal versionNo As String, ByVal IMEI As String)
            ' Passes Nothing as userState after the five strings.
            Me.notifyIPaddressChange_newAsync(deviceID, IPaddress, clientID, versionNo, IMEI, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub notifyIPaddressChange_newAsync(ByVal deviceID As String, ByVal IPaddress As String, ByVal clientID As String, ByVal versionNo As String, ByVal IMEI As String, ByVal userState As Object)
            ' Caches the notifyIPaddressChange_new callback, separately from the older operation's
            ' callback.
            If (Me.notifyIPaddressChange_newOperationCompleted Is Nothing) Then
                Me.notifyIPaddressChange_newOperationCompleted = AddressOf Me.OnnotifyIPaddressChange_newOperationCompleted
            End If
            ' The five-element array must stay in step with the parameter list of
            ' notifyIPaddressChange_new.
            Me.InvokeAsync("notifyIPaddressChange_new", New Object() {deviceID, IPaddress, clientID, versionNo, IMEI}, Me.notifyIPaddressChange_newOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Callback for notifyIPaddressChange_new.
        ''' </summary>
        Private Sub OnnotifyIPaddressChange_newOperationCompleted(ByVal arg As Object)
            If (Not (Me.notifyIPaddressChange_newCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Hands the result to notifyIPaddressChange_newCompleted handlers.
                RaiseEvent notifyIPaddressChange_newCompleted(Me, New notifyIPaddressChange_newCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/createConnection", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function createConnection() As Boolean
            ' New Object(-1) {} is an empty array, because this operation takes no parameters.
            Dim results() As Object = Me.Invoke("createConnection", New Object(-1) {})
            ' Casts the boxed reply to Boolean. Under Option Strict Off this uses Visual Basic
            ' conversion rules, so a Nothing result becomes False instead of throwing.
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub createConnectionAsync()
            ' Passes Nothing as userState; this is the only argument either overload carries.
            Me.createConnectionAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub createConnectionAsync(ByVal userState As Object)
            ' Caches the createConnection callback on first use.
            If (Me.createConnectionOperationCompleted Is Nothing) Then
                Me.createConnectionOperationCompleted = AddressOf Me.OncreateConnectionOperationCompleted
            End If
            ' Sends an empty argument array, the same as the synchronous call.
            Me.InvokeAsync("createConnection", New Object(-1) {}, Me.createConnectionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Callback for createConnection.
        ''' </summary>
        Private Sub OncreateConnectionOperationCompleted(ByVal arg As Object)
            If (Not (Me.createConnectionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Subscribers read the Boolean outcome, or the error, from these event arguments.
                RaiseEvent createConnectionCompleted(Me, New createConnectionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/respondToCall", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function respondToCall(ByVal responseID As Integer, ByVal deviceID As String, ByVal vehicleID As String, ByVal userID As String, ByVal action As String) As JALRONO.AutoDespatch.Integrator.WebReference.intMessage
            ' responseID is the only Integer and the other four are strings. action is sent as
            ' free text, so its accepted values are whatever the service defines.
            Dim results() As Object = Me.Invoke("respondToCall", New Object() {responseID, deviceID, vehicleID, userID, action})
            ' Returns a single intMessage for the response.
            Return CType(results(0),JALRONO.AutoDespatch.Integrator.WebReference.intMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub respondToCallAsync(ByVal responseID As Integer, ByVal deviceID As String, ByVal vehicleID As String, ByVal userID As String, ByVal action As String)
            ' Passes Nothing as userState with the five call arguments.
            Me.respondToCallAsync(responseID, deviceID, vehicleID, userID, action, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub respondToCallAsync(ByVal responseID As Integer, ByVal deviceID As String, ByVal vehicleID As String, ByVal userID As String, ByVal action As String, ByVal userState As Object)
            ' Caches the respondToCall callback on first use.
            If (Me.respondToCallOperationCompleted Is Nothing) Then
                Me.respondToCallOperationCompleted = AddressOf Me.OnrespondToCallOperationCompleted
            End If
            ' Sends the five values in the same order as the synchronous respondToCall.
            Me.InvokeAsync("respondToCall", New Object() {responseID, deviceID, vehicleID, userID, action}, Me.respondToCallOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Callback for respondToCall, the last operation handled by this class.
        ''' </summary>
        Private Sub OnrespondToCallOperationCompleted(ByVal arg As Object)
            If (Not (Me.respondToCallCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises respondToCallCompleted with the reply or error, and with the userState
                ' the call was started with.
                RaiseEvent respondToCallCompleted(Me, New respondToCallCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
    End Class
    
End Namespace
