' Client proxy methods that call a SOAP web service covering call responses, device messages,
' report filing, software updates, arrival and GPS logging, and error logging. Each web operation
' has three entry points. The first is a blocking function that hands its arguments to the base
' class Invoke and casts the first returned element. The second is an Async overload that forwards
' Nothing as user state. The third is an Async overload that lazily creates a callback delegate
' and starts InvokeAsync. When an asynchronous call finishes, the base class calls the matching
' private On...OperationCompleted handler, which wraps the outcome in event arguments and raises
' the matching ...Completed event only if a handler is attached. The callback fields and events
' belong to the proxy instance, so all calls of one operation share one delegate and one set of
' handlers, told apart only by userState.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WebReference
    
    Partial Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/respondToCallFindU", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function respondToCallFindU(ByVal responseID As Integer, ByVal deviceID As String, ByVal vehicleID As String, ByVal userID As String, ByVal action As String) As intMessage
            ' Invoke sends the five values as wrapped request elements, matched by position to the
            ' parameter list of respondToCallFindU, so this array order must follow the declared
            ' parameter order. Swapping two String entries would silently send deviceID under the
            ' vehicleID element. The string must name this same function, because the base class
            ' reads the SOAP action and serialization settings from the method with that name. The
            ' call blocks until the response arrives, and a SOAP fault or transport failure is
            ' thrown as an exception from here.
            Dim results() As Object = Me.Invoke("respondToCallFindU", New Object() {responseID, deviceID, vehicleID, userID, action})
            ' The response is deserialized into an array whose slot 0 holds the return value. A
            ' Nothing in slot 0 passes through the cast as Nothing, while an object of another
            ' type throws InvalidCastException.
            Return CType(results(0),intMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub respondToCallFindUAsync(ByVal responseID As Integer, ByVal deviceID As String, ByVal vehicleID As String, ByVal userID As String, ByVal action As String)
            ' Passing Nothing as userState means calls made through this overload cannot be told
            ' apart later by state, but any number of them may be outstanding at once.
            Me.respondToCallFindUAsync(responseID, deviceID, vehicleID, userID, action, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub respondToCallFindUAsync(ByVal responseID As Integer, ByVal deviceID As String, ByVal vehicleID As String, ByVal userID As String, ByVal action As String, ByVal userState As Object)
            ' The callback delegate is created on first use and cached in an instance field, so
            ' every later respondToCallFindUAsync call on this proxy reuses the same delegate
            ' instead of allocating a new one.
            If (Me.respondToCallFindUOperationCompleted Is Nothing) Then
                Me.respondToCallFindUOperationCompleted = AddressOf Me.OnrespondToCallFindUOperationCompleted
            End If
            ' Returns at once; the base class runs the request in the background and later calls
            ' the cached delegate. A non-Nothing userState must be unique among calls still
            ' outstanding on this proxy, or the base class rejects the call with an
            ' ArgumentException. The same value is handed back in the completion event so a
            ' handler can match replies to requests.
            Me.InvokeAsync("respondToCallFindU", New Object() {responseID, deviceID, vehicleID, userID, action}, Me.respondToCallFindUOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' The base class passes arg as an InvokeCompletedEventArgs that carries Results, Error,
        ''' Cancelled and UserState for the finished call.
        ''' </summary>
        Private Sub OnrespondToCallFindUOperationCompleted(ByVal arg As Object)
            ' respondToCallFindUCompletedEvent is the backing field Visual Basic generates for the
            ' respondToCallFindUCompleted event. It is Nothing while no handler is attached, and
            ' then the outcome is dropped without building event arguments.
            If (Not (Me.respondToCallFindUCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are copied across unchanged, so the
                ' handler sees exactly the failure or cancellation state the base class recorded
                ' alongside any returned values.
                RaiseEvent respondToCallFindUCompleted(Me, New respondToCallFindUCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/sendMsgToDevice", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function sendMsgToDevice(ByVal deviceID As String, ByVal msg As String) As boolMessage
            ' deviceID goes in slot 0 and msg in slot 1, matching the declared parameter order.
            ' The reply is cast to boolMessage, not to a plain Boolean.
            Dim results() As Object = Me.Invoke("sendMsgToDevice", New Object() {deviceID, msg})
            Return CType(results(0),boolMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub sendMsgToDeviceAsync(ByVal deviceID As String, ByVal msg As String)
            ' Delegates to the three-argument overload with no user state, so completions of these
            ' calls all arrive with UserState set to Nothing.
            Me.sendMsgToDeviceAsync(deviceID, msg, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub sendMsgToDeviceAsync(ByVal deviceID As String, ByVal msg As String, ByVal userState As Object)
            ' The cached field is specific to this operation, so sendMsgToDevice completions are
            ' never routed to another operation's handler.
            If (Me.sendMsgToDeviceOperationCompleted Is Nothing) Then
                Me.sendMsgToDeviceOperationCompleted = AddressOf Me.OnsendMsgToDeviceOperationCompleted
            End If
            ' Several sends can share one handler if each passes a distinct userState. For
            ' example, two outstanding calls that both pass the string "A" as state collide, while
            ' "A" and "B" do not, because states are compared by value.
            Me.InvokeAsync("sendMsgToDevice", New Object() {deviceID, msg}, Me.sendMsgToDeviceOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' This runs when the asynchronous send finishes, whether it succeeded, failed or was
        ''' cancelled.
        ''' </summary>
        Private Sub OnsendMsgToDeviceOperationCompleted(ByVal arg As Object)
            ' If no handler is attached, no event arguments are allocated and the outcome is
            ' discarded.
            If (Not (Me.sendMsgToDeviceCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event is raised through the synchronization context captured when
                ' sendMsgToDeviceAsync was called, so a handler for a call started on a UI thread
                ' runs back on that thread.
                RaiseEvent sendMsgToDeviceCompleted(Me, New sendMsgToDeviceCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/fileResponseReport", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function fileResponseReport(ByVal responseID As Integer, ByVal reportMsg As String, ByVal barcode As String, ByVal latitude As String, ByVal longitude As String, ByVal address As String) As boolMessage
            ' There are six positional slots: responseID 0, reportMsg 1, barcode 2, latitude 3,
            ' longitude 4, address 5. The coordinates travel as text, so whatever formatting the
            ' caller applies, such as the decimal separator, reaches the service unchanged.
            Dim results() As Object = Me.Invoke("fileResponseReport", New Object() {responseID, reportMsg, barcode, latitude, longitude, address})
            ' The boolMessage reply comes from slot 0, the only slot a wrapped response with a
            ' single return value fills.
            Return CType(results(0),boolMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub fileResponseReportAsync(ByVal responseID As Integer, ByVal reportMsg As String, ByVal barcode As String, ByVal latitude As String, ByVal longitude As String, ByVal address As String)
            ' Forwards all six values plus Nothing, keeping the same argument order as the
            ' synchronous call.
            Me.fileResponseReportAsync(responseID, reportMsg, barcode, latitude, longitude, address, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub fileResponseReportAsync(ByVal responseID As Integer, ByVal reportMsg As String, ByVal barcode As String, ByVal latitude As String, ByVal longitude As String, ByVal address As String, ByVal userState As Object)
            ' The delegate is created lazily on the first asynchronous report and then reused for
            ' every later report from this proxy.
            If (Me.fileResponseReportOperationCompleted Is Nothing) Then
                Me.fileResponseReportOperationCompleted = AddressOf Me.OnfileResponseReportOperationCompleted
            End If
            ' The argument array must list the same six values in the same order as
            ' fileResponseReport, because both paths serialize against that one method definition.
            Me.InvokeAsync("fileResponseReport", New Object() {responseID, reportMsg, barcode, latitude, longitude, address}, Me.fileResponseReportOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback for reports; it receives the InvokeCompletedEventArgs produced by
        ''' the base class.
        ''' </summary>
        Private Sub OnfileResponseReportOperationCompleted(ByVal arg As Object)
            If (Not (Me.fileResponseReportCompletedEvent) Is Nothing) Then
                ' The cast always succeeds here, because InvokeAsync reports through this delegate
                ' only with InvokeCompletedEventArgs.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The raw Results array is handed to fileResponseReportCompletedEventArgs, which
                ' wraps the outcome for the handler.
                RaiseEvent fileResponseReportCompleted(Me, New fileResponseReportCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getReportText", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getReportText(ByVal reportCategory As Integer, ByVal ClientID As Integer) As intMessage()
            ' Both arguments are Integers sent in the order reportCategory then ClientID; swapping
            ' them would still serialize without error but would query with the values reversed.
            Dim results() As Object = Me.Invoke("getReportText", New Object() {reportCategory, ClientID})
            ' The whole array is cast in one step. If slot 0 is Nothing, the result is Nothing
            ' rather than an empty array.
            Return CType(results(0),intMessage())
        End Function
        
        '''<remarks/>
        Public Overloads Sub getReportTextAsync(ByVal reportCategory As Integer, ByVal ClientID As Integer)
            ' Forwards with no user state, so overlapping report-text requests cannot be
            ' distinguished when they complete.
            Me.getReportTextAsync(reportCategory, ClientID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getReportTextAsync(ByVal reportCategory As Integer, ByVal ClientID As Integer, ByVal userState As Object)
            ' The delegate is cached the same way as for the other operations, one field per
            ' operation.
            If (Me.getReportTextOperationCompleted Is Nothing) Then
                Me.getReportTextOperationCompleted = AddressOf Me.OngetReportTextOperationCompleted
            End If
            ' A distinct userState per call, for example the reportCategory boxed as an Object,
            ' lets one handler tell overlapping requests apart, provided no two outstanding calls
            ' share a value.
            Me.InvokeAsync("getReportText", New Object() {reportCategory, ClientID}, Me.getReportTextOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Converts the base class completion data into the getReportTextCompleted event.
        ''' </summary>
        Private Sub OngetReportTextOperationCompleted(ByVal arg As Object)
            If (Not (Me.getReportTextCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The Results array is passed through as is; this handler does not cast the
                ' intMessage array itself.
                RaiseEvent getReportTextCompleted(Me, New getReportTextCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/checkForUpdates", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function checkForUpdates(ByVal deviceID As String) As updateItem
            ' Sends only deviceID. The single updateItem reply is taken from slot 0, and a Nothing
            ' reply stays Nothing.
            Dim results() As Object = Me.Invoke("checkForUpdates", New Object() {deviceID})
            Return CType(results(0),updateItem)
        End Function
        
        '''<remarks/>
        Public Overloads Sub checkForUpdatesAsync(ByVal deviceID As String)
            ' Forwards Nothing as state, so completions from this overload carry no caller data.
            Me.checkForUpdatesAsync(deviceID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub checkForUpdatesAsync(ByVal deviceID As String, ByVal userState As Object)
            ' Reuses one delegate across all update checks made on this proxy instance.
            If (Me.checkForUpdatesOperationCompleted Is Nothing) Then
                Me.checkForUpdatesOperationCompleted = AddressOf Me.OncheckForUpdatesOperationCompleted
            End If
            ' Returns at once; the result arrives later through the checkForUpdatesCompleted
            ' event.
            Me.InvokeAsync("checkForUpdates", New Object() {deviceID}, Me.checkForUpdatesOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Fires after checkForUpdates finishes in the background, with its outcome in arg.
        ''' </summary>
        Private Sub OncheckForUpdatesOperationCompleted(ByVal arg As Object)
            If (Not (Me.checkForUpdatesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' checkForUpdatesCompletedEventArgs receives the raw Results array together with
                ' Error, Cancelled and UserState.
                RaiseEvent checkForUpdatesCompleted(Me, New checkForUpdatesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/checkForUpdates_New", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function checkForUpdates_New(ByVal deviceID As String) As System.Data.DataSet
            ' Sends the same single deviceID as checkForUpdates, but targets a separate operation
            ' whose reply is deserialized as a DataSet rather than an updateItem.
            Dim results() As Object = Me.Invoke("checkForUpdates_New", New Object() {deviceID})
            ' The DataSet from slot 0 is returned as the proxy received it; a Nothing reply yields
            ' Nothing.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Overloads Sub checkForUpdates_NewAsync(ByVal deviceID As String)
            ' Delegates to the two-argument overload with no user state.
            Me.checkForUpdates_NewAsync(deviceID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub checkForUpdates_NewAsync(ByVal deviceID As String, ByVal userState As Object)
            ' This operation has its own cached delegate and event, independent of
            ' checkForUpdates, so handlers for one never see the other's results.
            If (Me.checkForUpdates_NewOperationCompleted Is Nothing) Then
                Me.checkForUpdates_NewOperationCompleted = AddressOf Me.OncheckForUpdates_NewOperationCompleted
            End If
            ' As with every InvokeAsync here, a non-Nothing userState already used by an
            ' outstanding call is rejected.
            Me.InvokeAsync("checkForUpdates_New", New Object() {deviceID}, Me.checkForUpdates_NewOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback for the DataSet-returning update check.
        ''' </summary>
        Private Sub OncheckForUpdates_NewOperationCompleted(ByVal arg As Object)
            If (Not (Me.checkForUpdates_NewCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The Results array, holding the DataSet in slot 0, is handed to
                ' checkForUpdates_NewCompletedEventArgs.
                RaiseEvent checkForUpdates_NewCompleted(Me, New checkForUpdates_NewCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getSpecificUpdate", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getSpecificUpdate(ByVal deviceID As String, ByVal updateID As Integer) As System.Data.DataSet
            ' The order is deviceID in slot 0 and updateID in slot 1. Because the types differ,
            ' swapping them here would fail during serialization rather than send wrong values.
            Dim results() As Object = Me.Invoke("getSpecificUpdate", New Object() {deviceID, updateID})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getSpecificUpdateAsync(ByVal deviceID As String, ByVal updateID As Integer)
            ' Forwards both identifiers and Nothing as state.
            Me.getSpecificUpdateAsync(deviceID, updateID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getSpecificUpdateAsync(ByVal deviceID As String, ByVal updateID As Integer, ByVal userState As Object)
            ' The cached delegate is created only if absent, so repeated calls do not reassign it.
            If (Me.getSpecificUpdateOperationCompleted Is Nothing) Then
                Me.getSpecificUpdateOperationCompleted = AddressOf Me.OngetSpecificUpdateOperationCompleted
            End If
            ' Starts the background request for one specific update.
            Me.InvokeAsync("getSpecificUpdate", New Object() {deviceID, updateID}, Me.getSpecificUpdateOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs once per getSpecificUpdateAsync call when that call completes.
        ''' </summary>
        Private Sub OngetSpecificUpdateOperationCompleted(ByVal arg As Object)
            If (Not (Me.getSpecificUpdateCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Wraps the outcome for getSpecificUpdateCompleted; the handler receives the raw
                ' Results array.
                RaiseEvent getSpecificUpdateCompleted(Me, New getSpecificUpdateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getSection", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getSection(ByVal sectionID As Integer, ByVal deviceID As String) As String
            ' sectionID is sent before deviceID, the reverse of the deviceID-first order used by
            ' getSpecificUpdate and confirmUpdateCompleted, so callers must not assume a shared
            ' order.
            Dim results() As Object = Me.Invoke("getSection", New Object() {sectionID, deviceID})
            ' CType of Nothing to String yields Nothing, so a missing section reaches the caller
            ' as Nothing rather than as an empty string.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getSectionAsync(ByVal sectionID As Integer, ByVal deviceID As String)
            ' Forwards with no user state.
            Me.getSectionAsync(sectionID, deviceID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getSectionAsync(ByVal sectionID As Integer, ByVal deviceID As String, ByVal userState As Object)
            ' Creates the delegate once per proxy instance for this operation.
            If (Me.getSectionOperationCompleted Is Nothing) Then
                Me.getSectionOperationCompleted = AddressOf Me.OngetSectionOperationCompleted
            End If
            ' Starts getSection in the background with the same argument order as the synchronous
            ' call.
            Me.InvokeAsync("getSection", New Object() {sectionID, deviceID}, Me.getSectionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback for getSection.
        ''' </summary>
        Private Sub OngetSectionOperationCompleted(ByVal arg As Object)
            If (Not (Me.getSectionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The handler gets the raw Results array, where slot 0 holds the section string.
                RaiseEvent getSectionCompleted(Me, New getSectionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/confirmUpdateCompleted", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub confirmUpdateCompleted(ByVal deviceID As String, ByVal updateID As Integer)
            ' The operation declares no return value, so the array returned by Invoke is ignored.
            ' A failure shows up only as an exception from this call.
            Me.Invoke("confirmUpdateCompleted", New Object() {deviceID, updateID})
        End Sub
        
        '''<remarks/>
        Public Overloads Sub confirmUpdateCompletedAsync(ByVal deviceID As String, ByVal updateID As Integer)
            ' Forwards with Nothing as state; since there is no result to read, completion reports
            ' only whether the call failed or was cancelled.
            Me.confirmUpdateCompletedAsync(deviceID, updateID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub confirmUpdateCompletedAsync(ByVal deviceID As String, ByVal updateID As Integer, ByVal userState As Object)
            ' Caches this operation's delegate on first use.
            If (Me.confirmUpdateCompletedOperationCompleted Is Nothing) Then
                Me.confirmUpdateCompletedOperationCompleted = AddressOf Me.OnconfirmUpdateCompletedOperationCompleted
            End If
            ' Sends deviceID then updateID, the same order as the synchronous
            ' confirmUpdateCompleted.
            Me.InvokeAsync("confirmUpdateCompleted", New Object() {deviceID, updateID}, Me.confirmUpdateCompletedOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback for the confirmation, which carries no return value.
        ''' </summary>
        Private Sub OnconfirmUpdateCompletedOperationCompleted(ByVal arg As Object)
            If (Not (Me.confirmUpdateCompletedCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Uses plain AsyncCompletedEventArgs with no Results, because the operation
                ' returns nothing; only Error, Cancelled and UserState reach the handler.
                RaiseEvent confirmUpdateCompletedCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/logArrival", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function logArrival(ByVal responseID As Integer, ByVal arriveLat As String, ByVal arriveLong As String) As boolMessage
            ' responseID goes in slot 0, then the arrival latitude and longitude as strings in
            ' slots 1 and 2.
            Dim results() As Object = Me.Invoke("logArrival", New Object() {responseID, arriveLat, arriveLong})
            Return CType(results(0),boolMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub logArrivalAsync(ByVal responseID As Integer, ByVal arriveLat As String, ByVal arriveLong As String)
            ' Forwards the three values plus Nothing as state.
            Me.logArrivalAsync(responseID, arriveLat, arriveLong, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub logArrivalAsync(ByVal responseID As Integer, ByVal arriveLat As String, ByVal arriveLong As String, ByVal userState As Object)
            ' logArrival has its own delegate field, separate from logArrivalFindU and
            ' logOutOfAreaArrival even though all three take the same parameters.
            If (Me.logArrivalOperationCompleted Is Nothing) Then
                Me.logArrivalOperationCompleted = AddressOf Me.OnlogArrivalOperationCompleted
            End If
            ' Starts the arrival log in the background.
            Me.InvokeAsync("logArrival", New Object() {responseID, arriveLat, arriveLong}, Me.logArrivalOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback for logArrival.
        ''' </summary>
        Private Sub OnlogArrivalOperationCompleted(ByVal arg As Object)
            If (Not (Me.logArrivalCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, which hold the boolMessage in slot 0, go to
                ' logArrivalCompletedEventArgs.
                RaiseEvent logArrivalCompleted(Me, New logArrivalCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/logArrivalFindU", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function logArrivalFindU(ByVal responseID As Integer, ByVal arriveLat As String, ByVal arriveLong As String) As boolMessage
            ' Same argument shape as logArrival but a different operation name, so the two calls
            ' reach different service operations and are not interchangeable.
            Dim results() As Object = Me.Invoke("logArrivalFindU", New Object() {responseID, arriveLat, arriveLong})
            Return CType(results(0),boolMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub logArrivalFindUAsync(ByVal responseID As Integer, ByVal arriveLat As String, ByVal arriveLong As String)
            ' Forwards with no user state.
            Me.logArrivalFindUAsync(responseID, arriveLat, arriveLong, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub logArrivalFindUAsync(ByVal responseID As Integer, ByVal arriveLat As String, ByVal arriveLong As String, ByVal userState As Object)
            ' Caches the delegate for this operation on first use.
            If (Me.logArrivalFindUOperationCompleted Is Nothing) Then
                Me.logArrivalFindUOperationCompleted = AddressOf Me.OnlogArrivalFindUOperationCompleted
            End If
            ' Starts the background call with responseID, latitude and longitude in that order.
            Me.InvokeAsync("logArrivalFindU", New Object() {responseID, arriveLat, arriveLong}, Me.logArrivalFindUOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback for logArrivalFindU.
        ''' </summary>
        Private Sub OnlogArrivalFindUOperationCompleted(ByVal arg As Object)
            If (Not (Me.logArrivalFindUCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Routes the outcome only to logArrivalFindUCompleted handlers.
                RaiseEvent logArrivalFindUCompleted(Me, New logArrivalFindUCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/logOutOfAreaArrival", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function logOutOfAreaArrival(ByVal responseID As Integer, ByVal arriveLat As String, ByVal arriveLong As String) As boolMessage
            ' The third operation with the responseID, latitude, longitude shape; only the
            ' operation name distinguishes it from the other arrival logs.
            Dim results() As Object = Me.Invoke("logOutOfAreaArrival", New Object() {responseID, arriveLat, arriveLong})
            Return CType(results(0),boolMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub logOutOfAreaArrivalAsync(ByVal responseID As Integer, ByVal arriveLat As String, ByVal arriveLong As String)
            ' Forwards with Nothing as state.
            Me.logOutOfAreaArrivalAsync(responseID, arriveLat, arriveLong, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub logOutOfAreaArrivalAsync(ByVal responseID As Integer, ByVal arriveLat As String, ByVal arriveLong As String, ByVal userState As Object)
            ' The delegate is created lazily and kept for later calls.
            If (Me.logOutOfAreaArrivalOperationCompleted Is Nothing) Then
                Me.logOutOfAreaArrivalOperationCompleted = AddressOf Me.OnlogOutOfAreaArrivalOperationCompleted
            End If
            ' Starts the out-of-area arrival log in the background.
            Me.InvokeAsync("logOutOfAreaArrival", New Object() {responseID, arriveLat, arriveLong}, Me.logOutOfAreaArrivalOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback for logOutOfAreaArrival.
        ''' </summary>
        Private Sub OnlogOutOfAreaArrivalOperationCompleted(ByVal arg As Object)
            If (Not (Me.logOutOfAreaArrivalCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises logOutOfAreaArrivalCompleted with the raw results and status.
                RaiseEvent logOutOfAreaArrivalCompleted(Me, New logOutOfAreaArrivalCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/logGPSEvent", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function logGPSEvent(ByVal responseID As Integer, ByVal status As String, ByVal latitude As String, ByVal longitude As String) As boolMessage
            ' status sits in slot 1, between responseID and the coordinates, so a four-value call
            ' reads as responseID, status, latitude, longitude.
            Dim results() As Object = Me.Invoke("logGPSEvent", New Object() {responseID, status, latitude, longitude})
            Return CType(results(0),boolMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub logGPSEventAsync(ByVal responseID As Integer, ByVal status As String, ByVal latitude As String, ByVal longitude As String)
            ' Forwards the four values plus Nothing as state.
            Me.logGPSEventAsync(responseID, status, latitude, longitude, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub logGPSEventAsync(ByVal responseID As Integer, ByVal status As String, ByVal latitude As String, ByVal longitude As String, ByVal userState As Object)
            ' Caches this operation's delegate on first use.
            If (Me.logGPSEventOperationCompleted Is Nothing) Then
                Me.logGPSEventOperationCompleted = AddressOf Me.OnlogGPSEventOperationCompleted
            End If
            ' Frequent GPS events started with Nothing as state can all be in flight at once;
            ' distinct non-Nothing states are needed only when the handler must match replies to
            ' calls.
            Me.InvokeAsync("logGPSEvent", New Object() {responseID, status, latitude, longitude}, Me.logGPSEventOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback for logGPSEvent.
        ''' </summary>
        Private Sub OnlogGPSEventOperationCompleted(ByVal arg As Object)
            If (Not (Me.logGPSEventCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Passes the boolMessage result through to logGPSEventCompleted.
                RaiseEvent logGPSEventCompleted(Me, New logGPSEventCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/logDisputeClientAddress", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function logDisputeClientAddress(ByVal responseID As Integer, ByVal latitude As String, ByVal longitude As String) As boolMessage
            ' Sends responseID, latitude and longitude in that order and returns the boolMessage
            ' from slot 0.
            Dim results() As Object = Me.Invoke("logDisputeClientAddress", New Object() {responseID, latitude, longitude})
            Return CType(results(0),boolMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub logDisputeClientAddressAsync(ByVal responseID As Integer, ByVal latitude As String, ByVal longitude As String)
            ' Forwards with Nothing as state.
            Me.logDisputeClientAddressAsync(responseID, latitude, longitude, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub logDisputeClientAddressAsync(ByVal responseID As Integer, ByVal latitude As String, ByVal longitude As String, ByVal userState As Object)
            ' Creates this operation's delegate once and then reuses it.
            If (Me.logDisputeClientAddressOperationCompleted Is Nothing) Then
                Me.logDisputeClientAddressOperationCompleted = AddressOf Me.OnlogDisputeClientAddressOperationCompleted
            End If
            ' Starts the background call using the same argument order as the synchronous version.
            Me.InvokeAsync("logDisputeClientAddress", New Object() {responseID, latitude, longitude}, Me.logDisputeClientAddressOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback for logDisputeClientAddress.
        ''' </summary>
        Private Sub OnlogDisputeClientAddressOperationCompleted(ByVal arg As Object)
            If (Not (Me.logDisputeClientAddressCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Routes the outcome to logDisputeClientAddressCompleted handlers only.
                RaiseEvent logDisputeClientAddressCompleted(Me, New logDisputeClientAddressCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/logOfficerNotRespondingException", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function logOfficerNotRespondingException(ByVal responseID As Integer, ByVal latitude As String, ByVal longitude As String) As boolMessage
            ' Same three-value shape as the arrival logs, sent to the
            ' logOfficerNotRespondingException operation.
            Dim results() As Object = Me.Invoke("logOfficerNotRespondingException", New Object() {responseID, latitude, longitude})
            Return CType(results(0),boolMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub logOfficerNotRespondingExceptionAsync(ByVal responseID As Integer, ByVal latitude As String, ByVal longitude As String)
            ' Forwards with Nothing as state.
            Me.logOfficerNotRespondingExceptionAsync(responseID, latitude, longitude, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub logOfficerNotRespondingExceptionAsync(ByVal responseID As Integer, ByVal latitude As String, ByVal longitude As String, ByVal userState As Object)
            ' Caches the delegate for this operation.
            If (Me.logOfficerNotRespondingExceptionOperationCompleted Is Nothing) Then
                Me.logOfficerNotRespondingExceptionOperationCompleted = AddressOf Me.OnlogOfficerNotRespondingExceptionOperationCompleted
            End If
            ' Starts the background call.
            Me.InvokeAsync("logOfficerNotRespondingException", New Object() {responseID, latitude, longitude}, Me.logOfficerNotRespondingExceptionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback for logOfficerNotRespondingException.
        ''' </summary>
        Private Sub OnlogOfficerNotRespondingExceptionOperationCompleted(ByVal arg As Object)
            If (Not (Me.logOfficerNotRespondingExceptionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Wraps the result for logOfficerNotRespondingExceptionCompleted.
                RaiseEvent logOfficerNotRespondingExceptionCompleted(Me, New logOfficerNotRespondingExceptionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/logErrorNew", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub logErrorNew(ByVal errMsg As String, ByVal errStackTrace As String, ByVal errInnerEx As String, ByVal errID As Integer, ByVal application As String, ByVal clientID As Integer, ByVal errorParams As String)
            ' Seven positional slots: errMsg 0, errStackTrace 1, errInnerEx 2, errID 3,
            ' application 4, clientID 5, errorParams 6. There is no return value, and a failure to
            ' reach the service throws from this call too, so an error handler that calls it can
            ' itself raise a new exception.
            Me.Invoke("logErrorNew", New Object() {errMsg, errStackTrace, errInnerEx, errID, application, clientID, errorParams})
        End Sub
        
        '''<remarks/>
        Public Overloads Sub logErrorNewAsync(ByVal errMsg As String, ByVal errStackTrace As String, ByVal errInnerEx As String, ByVal errID As Integer, ByVal application As String, ByVal clientID As Integer, ByVal errorParams As String)
            ' Forwards all seven values plus Nothing as state.
            Me.logErrorNewAsync(errMsg, errStackTrace, errInnerEx, errID, application, clientID, errorParams, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub logErrorNewAsync(ByVal errMsg As String, ByVal errStackTrace As String, ByVal errInnerEx As String, ByVal errID As Integer, ByVal application As String, ByVal clientID As Integer, ByVal errorParams As String, ByVal userState As Object)
            ' Caches the delegate for asynchronous error logging.
            If (Me.logErrorNewOperationCompleted Is Nothing) Then
                Me.logErrorNewOperationCompleted = AddressOf Me.OnlogErrorNewOperationCompleted
            End If
            ' Logging asynchronously returns at once, so a failure to send the error is visible
            ' only through the Error property of the completion event.
            Me.InvokeAsync("logErrorNew", New Object() {errMsg, errStackTrace, errInnerEx, errID, application, clientID, errorParams}, Me.logErrorNewOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback for logErrorNew, which has no result.
        ''' </summary>
        Private Sub OnlogErrorNewOperationCompleted(ByVal arg As Object)
            If (Not (Me.logErrorNewCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Plain AsyncCompletedEventArgs is used because there is no Results value to
                ' carry.
                RaiseEvent logErrorNewCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/sendCallMe", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function sendCallMe(ByVal deviceID As String) As boolMessage
            ' Sends only deviceID and returns the boolMessage from slot 0.
            Dim results() As Object = Me.Invoke("sendCallMe", New Object() {deviceID})
            Return CType(results(0),boolMessage)
        End Function
        
        '''<remarks/>
        Public Overloads Sub sendCallMeAsync(ByVal deviceID As String)
            ' Forwards with Nothing as state.
            Me.sendCallMeAsync(deviceID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub sendCallMeAsync(ByVal deviceID As String, ByVal userState As Object)
            ' Creates this operation's delegate once per proxy instance.
            If (Me.sendCallMeOperationCompleted Is Nothing) Then
                Me.sendCallMeOperationCompleted = AddressOf Me.OnsendCallMeOperationCompleted
            End If
            ' Starts the request in the background.
            Me.InvokeAsync("sendCallMe", New Object() {deviceID}, Me.sendCallMeOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback for sendCallMe.
        ''' </summary>
        Private Sub OnsendCallMeOperationCompleted(ByVal arg As Object)
            If (Not (Me.sendCallMeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises sendCallMeCompleted with the raw Results array and the completion status.
                RaiseEvent sendCallMeCompleted(Me, New sendCallMeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
    End Class
    
End Namespace
