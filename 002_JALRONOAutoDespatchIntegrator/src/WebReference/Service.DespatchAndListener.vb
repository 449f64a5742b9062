Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WebReference
    
    Partial Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' With Literal use and Wrapped style, the arguments travel as child elements of one
        ''' element named after the operation, in the request namespace. Each element takes its name
        ''' from the VB parameter name, so renaming a parameter changes the message, and the service
        ''' will no longer match that value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/administerBreak", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function administerBreak(ByVal breakID As Integer, ByVal instruction As String, ByVal reason As String, ByVal timeLimit As Decimal, ByVal deviceID As String) As boolMessage
            ' The array order must match this method's parameter order exactly, because Invoke
            ' pairs values with parameters by position, not by name. Swapping two strings here
            ' still compiles under Option Strict Off but sends each value under the wrong element.
            ' The same applies to every Invoke and InvokeAsync array in this class.
            Dim results() As Object = Me.Invoke("administerBreak", New Object() {breakID, instruction, reason, timeLimit, deviceID})
            ' Only results(0), the operation's return value, is read. If the reply has no return
            ' element, this is Nothing, so callers must allow for a Nothing boolMessage. A SOAP
            ' fault or an HTTP failure raises an exception from Invoke and never reaches this
            ' line.
            Return CType(results(0),boolMessage)
        End Function
        
        ''' <summary>
        ''' This overload passes Nothing as userState. Calls started through it can therefore
        ''' overlap, but they cannot be told apart in the completed event.
        ''' </summary>
        Public Overloads Sub administerBreakAsync(ByVal breakID As Integer, ByVal instruction As String, ByVal reason As String, ByVal timeLimit As Decimal, ByVal deviceID As String)
            ' Forwards to the full overload below with Nothing as the last argument. The five
            ' values and their order must match that overload exactly, because this is only a
            ' pass-through.
            Me.administerBreakAsync(breakID, instruction, reason, timeLimit, deviceID, Nothing)
        End Sub
        
        ''' <summary>
        ''' Returns as soon as the request is handed to InvokeAsync, without waiting for the reply.
        ''' The outcome reaches callers only through administerBreakCompleted, raised from
        ''' OnadministerBreakOperationCompleted.
        ''' </summary>
        Public Overloads Sub administerBreakAsync(ByVal breakID As Integer, ByVal instruction As String, ByVal reason As String, ByVal timeLimit As Decimal, ByVal deviceID As String, ByVal userState As Object)
            ' The callback delegate is built on first use and cached in the field. Every later
            ' call to this operation reuses the same delegate, and it is the only path back into
            ' the completed event.
            If (Me.administerBreakOperationCompleted Is Nothing) Then
                ' The test and the assignment are not locked together, so two threads making the
                ' first call at once may each build a delegate. Both delegates point at the same
                ' handler on this instance, so whichever one is stored gives the same result.
                Me.administerBreakOperationCompleted = AddressOf Me.OnadministerBreakOperationCompleted
            End If
            ' A non-Nothing userState must be unique among calls still pending on this instance,
            ' or InvokeAsync throws. It is also the key CancelAsync uses to cancel a call. Calls
            ' started with Nothing can overlap, but they cannot be cancelled one by one.
            Me.InvokeAsync("administerBreak", New Object() {breakID, instruction, reason, timeLimit, deviceID}, Me.administerBreakOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when InvokeAsync finishes. In a Windows service there is usually no synchronization
        ''' context, so expect this on a thread-pool thread rather than on the thread that started
        ''' the call.
        ''' </summary>
        Private Sub OnadministerBreakOperationCompleted(ByVal arg As Object)
            ' If nothing has subscribed to the completed event, the result is dropped here. That
            ' includes any Error set by a fault or a transport failure, so an asynchronous call
            ' with no handler fails silently.
            If (Not (Me.administerBreakCompletedEvent) Is Nothing) Then
                ' InvokeAsync hands its callback an InvokeCompletedEventArgs typed as Object. The
                ' cast recovers Results, Error, Cancelled and UserState so they can be copied into
                ' the event arguments below.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState pass through unchanged. Handlers must
                ' check Error and Cancelled before using the result, and can use UserState to
                ' match the reply to its request.
                RaiseEvent administerBreakCompleted(Me, New administerBreakCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Thirteen values go out, each under an element named after its parameter, so clientCode,
        ''' OBNumber and the rest must keep their exact spelling and case. The reply is read back as
        ''' a boolMessage, like administerBreak.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/logSimpleResponseCall", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function logSimpleResponseCall(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String, ByVal alarmType As String, ByVal client As String, ByVal address As String, ByVal siteInfo As String, ByVal barcode As String, ByVal latitude As String, ByVal longitude As String, ByVal password As String, ByVal passwordOptions() As String, ByVal keyHolders() As String) As boolMessage
            ' passwordOptions and keyHolders are arrays. Each is sent as a list of items under its
            ' own element, in array order.
            Dim results() As Object = Me.Invoke("logSimpleResponseCall", New Object() {clientCode, OBNumber, deviceID, alarmType, client, address, siteInfo, barcode, latitude, longitude, password, passwordOptions, keyHolders})
            ' A reply without a return element gives Nothing here rather than an exception, so a
            ' caller that reads the boolMessage straight away must test it first.
            Return CType(results(0),boolMessage)
        End Function
        
        ''' <summary>
        ''' Starts logSimpleResponseCall without a userState by forwarding all thirteen values to
        ''' the fourteen-argument overload.
        ''' </summary>
        Public Overloads Sub logSimpleResponseCallAsync(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String, ByVal alarmType As String, ByVal client As String, ByVal address As String, ByVal siteInfo As String, ByVal barcode As String, ByVal latitude As String, ByVal longitude As String, ByVal password As String, ByVal passwordOptions() As String, ByVal keyHolders() As String)
            ' Because the last argument is Nothing, a call started here cannot be matched to its
            ' reply by UserState, and CancelAsync cannot pick it out.
            Me.logSimpleResponseCallAsync(clientCode, OBNumber, deviceID, alarmType, client, address, siteInfo, barcode, latitude, longitude, password, passwordOptions, keyHolders, Nothing)
        End Sub
        
        ''' <summary>
        ''' This method returns once the call is queued. The result, any fault and any cancellation
        ''' reach callers only through logSimpleResponseCallCompleted.
        ''' </summary>
        Public Overloads Sub logSimpleResponseCallAsync(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String, ByVal alarmType As String, ByVal client As String, ByVal address As String, ByVal siteInfo As String, ByVal barcode As String, ByVal latitude As String, ByVal longitude As String, ByVal password As String, ByVal passwordOptions() As String, ByVal keyHolders() As String, ByVal userState As Object)
            ' The delegate field belongs to this operation alone, so the logSimpleResponseCall
            ' callback is built once per Service instance and then reused by later calls.
            If (Me.logSimpleResponseCallOperationCompleted Is Nothing) Then
                ' AddressOf binds the handler to this instance, so the completion raises the event
                ' of the Service object that started the call, not of some other instance.
                Me.logSimpleResponseCallOperationCompleted = AddressOf Me.OnlogSimpleResponseCallOperationCompleted
            End If
            ' This array mirrors the one in the synchronous logSimpleResponseCall. Keep the two in
            ' step, or the blocking and the asynchronous paths will send different elements for
            ' the same arguments.
            Me.InvokeAsync("logSimpleResponseCall", New Object() {clientCode, OBNumber, deviceID, alarmType, client, address, siteInfo, barcode, latitude, longitude, password, passwordOptions, keyHolders}, Me.logSimpleResponseCallOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs once for each logSimpleResponseCallAsync request when it ends, whether the request
        ''' succeeded, failed or was cancelled.
        ''' </summary>
        Private Sub OnlogSimpleResponseCallOperationCompleted(ByVal arg As Object)
            ' With no subscriber, the reply and any Error are discarded here. Attach a handler
            ' before calling logSimpleResponseCallAsync, or its failures go unseen.
            If (Not (Me.logSimpleResponseCallCompletedEvent) Is Nothing) Then
                ' arg holds the state InvokeAsync kept for this one request, including the
                ' userState passed when the call began.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' New event arguments are built for each reply, so a handler can keep a reference
                ' to them without a later reply overwriting their contents.
                RaiseEvent logSimpleResponseCallCompleted(Me, New logSimpleResponseCallCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This is the same as logSimpleResponseCall except for one extra string, showpassword,
        ''' which comes last. It must stay last in both the signature and the array below.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/logSimpleResponseCallPassword", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function logSimpleResponseCallPassword(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String, ByVal alarmType As String, ByVal client As String, ByVal address As String, ByVal siteInfo As String, ByVal barcode As String, ByVal latitude As String, ByVal longitude As String, ByVal password As String, ByVal passwordOptions() As String, ByVal keyHolders() As String, ByVal showpassword As String) As boolMessage
            ' showpassword sits at index 13, straight after keyHolders at index 12. Putting a new
            ' value in front of it would shift it, and every value after the insertion point, into
            ' the wrong element.
            Dim results() As Object = Me.Invoke("logSimpleResponseCallPassword", New Object() {clientCode, OBNumber, deviceID, alarmType, client, address, siteInfo, barcode, latitude, longitude, password, passwordOptions, keyHolders, showpassword})
            ' Returns the deserialized boolMessage, or Nothing if the reply carried no return
            ' element. A fault or an HTTP error has already thrown from Invoke by this point.
            Return CType(results(0),boolMessage)
        End Function
        
        ''' <summary>
        ''' Forwards fourteen values and a Nothing userState. showpassword must stay just before
        ''' that trailing argument, in the same place as in the fifteen-argument overload.
        ''' </summary>
        Public Overloads Sub logSimpleResponseCallPasswordAsync(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String, ByVal alarmType As String, ByVal client As String, ByVal address As String, ByVal siteInfo As String, ByVal barcode As String, ByVal latitude As String, ByVal longitude As String, ByVal password As String, ByVal passwordOptions() As String, ByVal keyHolders() As String, ByVal showpassword As String)
            ' The argument order here is the overload's parameter order, which in turn is the
            ' order the request array uses.
            Me.logSimpleResponseCallPasswordAsync(clientCode, OBNumber, deviceID, alarmType, client, address, siteInfo, barcode, latitude, longitude, password, passwordOptions, keyHolders, showpassword, Nothing)
        End Sub
        
        ''' <summary>
        ''' Takes fifteen arguments, but only the first fourteen go into the request. userState
        ''' stays on the client and comes back only in the completed event's arguments.
        ''' </summary>
        Public Overloads Sub logSimpleResponseCallPasswordAsync(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String, ByVal alarmType As String, ByVal client As String, ByVal address As String, ByVal siteInfo As String, ByVal barcode As String, ByVal latitude As String, ByVal longitude As String, ByVal password As String, ByVal passwordOptions() As String, ByVal keyHolders() As String, ByVal showpassword As String, ByVal userState As Object)
            ' Builds the logSimpleResponseCallPassword callback on first use. It is kept apart
            ' from the plain logSimpleResponseCall callback, so the two operations raise different
            ' events.
            If (Me.logSimpleResponseCallPasswordOperationCompleted Is Nothing) Then
                Me.logSimpleResponseCallPasswordOperationCompleted = AddressOf Me.OnlogSimpleResponseCallPasswordOperationCompleted
            End If
            ' Sends the same fourteen values as the synchronous logSimpleResponseCallPassword, in
            ' the same order and ending with showpassword.
            Me.InvokeAsync("logSimpleResponseCallPassword", New Object() {clientCode, OBNumber, deviceID, alarmType, client, address, siteInfo, barcode, latitude, longitude, password, passwordOptions, keyHolders, showpassword}, Me.logSimpleResponseCallPasswordOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Handles logSimpleResponseCallPassword replies only. Each operation in this class has its
        ''' own handler and its own event, so a reply is never raised under another operation's
        ''' event.
        ''' </summary>
        Private Sub OnlogSimpleResponseCallPasswordOperationCompleted(ByVal arg As Object)
            ' Without a subscriber nothing is raised, and an Error set by a failed request is
            ' lost.
            If (Not (Me.logSimpleResponseCallPasswordCompletedEvent) Is Nothing) Then
                ' The cast matches the InvokeCompletedEventArgs that InvokeAsync passes to every
                ' callback in this class.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Cancelled is passed on unchanged. A handler that reads the result without
                ' checking it may act on a request that was never completed.
                RaiseEvent logSimpleResponseCallPasswordCompleted(Me, New logSimpleResponseCallPasswordCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The argument list is the same as logSimpleResponseCall, but it goes to a separate
        ''' operation. Any change to one signature has to be made to the other by hand.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/logSimpleResponseCallFindU", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function logSimpleResponseCallFindU(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String, ByVal alarmType As String, ByVal client As String, ByVal address As String, ByVal siteInfo As String, ByVal barcode As String, ByVal latitude As String, ByVal longitude As String, ByVal password As String, ByVal passwordOptions() As String, ByVal keyHolders() As String) As boolMessage
            ' Sends the same thirteen-value array as logSimpleResponseCall. Only the operation
            ' name, and so the SOAP action, differs, so the service decides which path to take
            ' from the action alone.
            Dim results() As Object = Me.Invoke("logSimpleResponseCallFindU", New Object() {clientCode, OBNumber, deviceID, alarmType, client, address, siteInfo, barcode, latitude, longitude, password, passwordOptions, keyHolders})
            ' Cast to boolMessage, the same return type as the other log operations. It is Nothing
            ' when the reply has no return element.
            Return CType(results(0),boolMessage)
        End Function
        
        ''' <summary>
        ''' Forwards to the full overload with no userState. Calls started this way can overlap, but
        ''' they cannot be told apart when they finish.
        ''' </summary>
        Public Overloads Sub logSimpleResponseCallFindUAsync(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String, ByVal alarmType As String, ByVal client As String, ByVal address As String, ByVal siteInfo As String, ByVal barcode As String, ByVal latitude As String, ByVal longitude As String, ByVal password As String, ByVal passwordOptions() As String, ByVal keyHolders() As String)
            ' The thirteen values pass through unchanged and in order. Only the Nothing at the end
            ' is added.
            Me.logSimpleResponseCallFindUAsync(clientCode, OBNumber, deviceID, alarmType, client, address, siteInfo, barcode, latitude, longitude, password, passwordOptions, keyHolders, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues a logSimpleResponseCallFindU request and returns at once. The reply arrives
        ''' through logSimpleResponseCallFindUCompleted.
        ''' </summary>
        Public Overloads Sub logSimpleResponseCallFindUAsync(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String, ByVal alarmType As String, ByVal client As String, ByVal address As String, ByVal siteInfo As String, ByVal barcode As String, ByVal latitude As String, ByVal longitude As String, ByVal password As String, ByVal passwordOptions() As String, ByVal keyHolders() As String, ByVal userState As Object)
            ' This field is separate from the logSimpleResponseCall callback field, so the FindU
            ' replies come back under their own event even though the arguments are identical.
            If (Me.logSimpleResponseCallFindUOperationCompleted Is Nothing) Then
                Me.logSimpleResponseCallFindUOperationCompleted = AddressOf Me.OnlogSimpleResponseCallFindUOperationCompleted
            End If
            ' The operation name passed here must match the one in the synchronous method. If it
            ' named the plain log operation instead, the request would take that operation's
            ' action.
            Me.InvokeAsync("logSimpleResponseCallFindU", New Object() {clientCode, OBNumber, deviceID, alarmType, client, address, siteInfo, barcode, latitude, longitude, password, passwordOptions, keyHolders}, Me.logSimpleResponseCallFindUOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raised on whatever thread InvokeAsync completes on. Handlers that touch shared state
        ''' need their own synchronization.
        ''' </summary>
        Private Sub OnlogSimpleResponseCallFindUOperationCompleted(ByVal arg As Object)
            ' No subscriber means no notification, including when the request failed.
            If (Not (Me.logSimpleResponseCallFindUCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Passes the request's UserState through, so a handler can match this reply with
                ' the arguments it sent.
                RaiseEvent logSimpleResponseCallFindUCompleted(Me, New logSimpleResponseCallFindUCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes three of the values the log operations send, under the same element names:
        ''' clientCode, OBNumber and deviceID. Changing their case or spelling would break the match
        ''' with the service's contract.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/cancelDespatch", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function cancelDespatch(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String) As boolMessage
            ' clientCode is an Integer at index 0, followed by two strings. This is the same
            ' leading order the log operations use.
            Dim results() As Object = Me.Invoke("cancelDespatch", New Object() {clientCode, OBNumber, deviceID})
            ' The boolMessage returned, or Nothing, is all the caller gets back. A fault raises an
            ' exception from Invoke instead.
            Return CType(results(0),boolMessage)
        End Function
        
        ''' <summary>
        ''' The three-value form forwards to the overload that also takes userState, passing
        ''' Nothing.
        ''' </summary>
        Public Overloads Sub cancelDespatchAsync(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String)
            ' With a Nothing userState, this call cannot be cancelled individually through
            ' CancelAsync.
            Me.cancelDespatchAsync(clientCode, OBNumber, deviceID, Nothing)
        End Sub
        
        ''' <summary>
        ''' Returns at once. The outcome of the cancellation request is known only once
        ''' cancelDespatchCompleted is raised.
        ''' </summary>
        Public Overloads Sub cancelDespatchAsync(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String, ByVal userState As Object)
            ' Builds the cancelDespatch callback the first time this operation is called
            ' asynchronously on this instance.
            If (Me.cancelDespatchOperationCompleted Is Nothing) Then
                Me.cancelDespatchOperationCompleted = AddressOf Me.OncancelDespatchOperationCompleted
            End If
            ' The array holds the same three values as the synchronous cancelDespatch, in the same
            ' order.
            Me.InvokeAsync("cancelDespatch", New Object() {clientCode, OBNumber, deviceID}, Me.cancelDespatchOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs once per asynchronous cancelDespatch request, including requests that ended with an
        ''' error or were cancelled on the client.
        ''' </summary>
        Private Sub OncancelDespatchOperationCompleted(ByVal arg As Object)
            ' The result is dropped when no handler is attached. A failed cancellation request
            ' then leaves no trace.
            If (Not (Me.cancelDespatchCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Error and Cancelled are copied as they are. Handlers must check them before
                ' relying on the result.
                RaiseEvent cancelDespatchCompleted(Me, New cancelDespatchCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This takes the same three values as cancelDespatch but calls its own operation. Use the
        ''' cancel that matches the log call that started the dispatch.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/cancelDespatchFindU", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function cancelDespatchFindU(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String) As boolMessage
            ' Same three values and order as cancelDespatch. Only the operation name and SOAP
            ' action differ.
            Dim results() As Object = Me.Invoke("cancelDespatchFindU", New Object() {clientCode, OBNumber, deviceID})
            ' Returns the boolMessage, or Nothing when the reply has no return element.
            Return CType(results(0),boolMessage)
        End Function
        
        ''' <summary>
        ''' Forwards to the four-argument overload with a Nothing userState.
        ''' </summary>
        Public Overloads Sub cancelDespatchFindUAsync(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String)
            Me.cancelDespatchFindUAsync(clientCode, OBNumber, deviceID, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues cancelDespatchFindU and returns. The reply comes back only through
        ''' cancelDespatchFindUCompleted.
        ''' </summary>
        Public Overloads Sub cancelDespatchFindUAsync(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String, ByVal userState As Object)
            ' This callback field is distinct from the one for cancelDespatch, so the two
            ' cancellation events never receive each other's replies.
            If (Me.cancelDespatchFindUOperationCompleted Is Nothing) Then
                Me.cancelDespatchFindUOperationCompleted = AddressOf Me.OncancelDespatchFindUOperationCompleted
            End If
            ' The operation name here decides the action sent. It must stay cancelDespatchFindU to
            ' match the synchronous method.
            Me.InvokeAsync("cancelDespatchFindU", New Object() {clientCode, OBNumber, deviceID}, Me.cancelDespatchFindUOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Handles cancelDespatchFindU completions only.
        ''' </summary>
        Private Sub OncancelDespatchFindUOperationCompleted(ByVal arg As Object)
            ' No subscriber means the reply and any Error are discarded.
            If (Not (Me.cancelDespatchFindUCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Fresh event arguments are created for each reply, carrying that request's
                ' UserState.
                RaiseEvent cancelDespatchFindUCompleted(Me, New cancelDespatchFindUCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Ten values, starting with deviceID rather than clientCode. jobID is the only Integer and
        ''' sits fifth. apptDate is a String, so the caller's text is sent as is, with no date
        ''' formatting applied here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/logTechCall", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function logTechCall(ByVal deviceID As String, ByVal apptDate As String, ByVal address As String, ByVal faultType As String, ByVal jobID As Integer, ByVal notes As String, ByVal latitude As String, ByVal longitude As String, ByVal barcode As String, ByVal custCode As String) As boolMessage
            ' jobID is at index 4, between faultType and notes. An Integer in that slot is written
            ' as a number, whereas the strings around it are written as text.
            Dim results() As Object = Me.Invoke("logTechCall", New Object() {deviceID, apptDate, address, faultType, jobID, notes, latitude, longitude, barcode, custCode})
            ' The reply is cast to boolMessage, which is Nothing if the return element is missing.
            Return CType(results(0),boolMessage)
        End Function
        
        ''' <summary>
        ''' Forwards the ten values with a Nothing userState.
        ''' </summary>
        Public Overloads Sub logTechCallAsync(ByVal deviceID As String, ByVal apptDate As String, ByVal address As String, ByVal faultType As String, ByVal jobID As Integer, ByVal notes As String, ByVal latitude As String, ByVal longitude As String, ByVal barcode As String, ByVal custCode As String)
            Me.logTechCallAsync(deviceID, apptDate, address, faultType, jobID, notes, latitude, longitude, barcode, custCode, Nothing)
        End Sub
        
        ''' <summary>
        ''' Eleven arguments: the ten sent to the service, plus userState kept on the client.
        ''' </summary>
        Public Overloads Sub logTechCallAsync(ByVal deviceID As String, ByVal apptDate As String, ByVal address As String, ByVal faultType As String, ByVal jobID As Integer, ByVal notes As String, ByVal latitude As String, ByVal longitude As String, ByVal barcode As String, ByVal custCode As String, ByVal userState As Object)
            ' Builds the logTechCall callback on first use and keeps it for later asynchronous
            ' calls on this instance.
            If (Me.logTechCallOperationCompleted Is Nothing) Then
                Me.logTechCallOperationCompleted = AddressOf Me.OnlogTechCallOperationCompleted
            End If
            ' The same ten values in the same order as the synchronous logTechCall. Keep both
            ' arrays in step when changing the signature.
            Me.InvokeAsync("logTechCall", New Object() {deviceID, apptDate, address, faultType, jobID, notes, latitude, longitude, barcode, custCode}, Me.logTechCallOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when a logTechCall request finishes, whether it succeeded, failed or was cancelled.
        ''' </summary>
        Private Sub OnlogTechCallOperationCompleted(ByVal arg As Object)
            ' Without a subscriber, the result and any Error are not passed on.
            If (Not (Me.logTechCallCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are wrapped as they are, without
                ' inspection.
                RaiseEvent logTechCallCompleted(Me, New logTechCallCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' signalTime is a string, like apptDate, and is sent as is. notifyID, jobLink and zone are
        ''' Integers, so they are always present in the request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/sendTestData", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function sendTestData(ByVal deviceID As String, ByVal notifyID As Integer, ByVal notifyType As String, ByVal jobLink As Integer, ByVal OBNumber As String, ByVal signalTime As String, ByVal alarmType As String, ByVal zone As Integer, ByVal zoneDesc As String, ByVal actualInfo As String, ByVal rawData As String, ByVal decoder As String, ByVal transmitter As String) As boolMessage
            ' The Integers notifyID, jobLink and zone sit at indexes 1, 3 and 7, and the rest are
            ' strings. Moving an Integer would put a number where the message expects the
            ' neighbouring string.
            Dim results() As Object = Me.Invoke("sendTestData", New Object() {deviceID, notifyID, notifyType, jobLink, OBNumber, signalTime, alarmType, zone, zoneDesc, actualInfo, rawData, decoder, transmitter})
            ' boolMessage or Nothing. A fault has already thrown from Invoke.
            Return CType(results(0),boolMessage)
        End Function
        
        ''' <summary>
        ''' Forwards all thirteen values and a Nothing userState.
        ''' </summary>
        Public Overloads Sub sendTestDataAsync(ByVal deviceID As String, ByVal notifyID As Integer, ByVal notifyType As String, ByVal jobLink As Integer, ByVal OBNumber As String, ByVal signalTime As String, ByVal alarmType As String, ByVal zone As Integer, ByVal zoneDesc As String, ByVal actualInfo As String, ByVal rawData As String, ByVal decoder As String, ByVal transmitter As String)
            Me.sendTestDataAsync(deviceID, notifyID, notifyType, jobLink, OBNumber, signalTime, alarmType, zone, zoneDesc, actualInfo, rawData, decoder, transmitter, Nothing)
        End Sub
        
        ''' <summary>
        ''' Returns once the request is queued. sendTestDataCompleted carries the outcome.
        ''' </summary>
        Public Overloads Sub sendTestDataAsync(ByVal deviceID As String, ByVal notifyID As Integer, ByVal notifyType As String, ByVal jobLink As Integer, ByVal OBNumber As String, ByVal signalTime As String, ByVal alarmType As String, ByVal zone As Integer, ByVal zoneDesc As String, ByVal actualInfo As String, ByVal rawData As String, ByVal decoder As String, ByVal transmitter As String, ByVal userState As Object)
            ' Builds the sendTestData callback once per instance.
            If (Me.sendTestDataOperationCompleted Is Nothing) Then
                Me.sendTestDataOperationCompleted = AddressOf Me.OnsendTestDataOperationCompleted
            End If
            ' The same thirteen values in the same order as the synchronous sendTestData.
            Me.InvokeAsync("sendTestData", New Object() {deviceID, notifyID, notifyType, jobLink, OBNumber, signalTime, alarmType, zone, zoneDesc, actualInfo, rawData, decoder, transmitter}, Me.sendTestDataOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Handles only sendTestData completions.
        ''' </summary>
        Private Sub OnsendTestDataOperationCompleted(ByVal arg As Object)
            ' Without a subscriber the result is dropped, including any failure.
            If (Not (Me.sendTestDataCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' UserState comes back unchanged, so a handler can pair this reply with the
                ' request that started it.
                RaiseEvent sendTestDataCompleted(Me, New sendTestDataCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Two strings, areaCode then deviceID. Here deviceID comes last, unlike most operations in
        ''' this class, where it comes earlier.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/resetArea", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function resetArea(ByVal areaCode As String, ByVal deviceID As String) As boolMessage
            ' areaCode at index 0 and deviceID at index 1. Both are strings, so swapping them
            ' would go unnoticed until the service saw the wrong values.
            Dim results() As Object = Me.Invoke("resetArea", New Object() {areaCode, deviceID})
            ' The boolMessage reply, or Nothing when none was returned.
            Return CType(results(0),boolMessage)
        End Function
        
        ''' <summary>
        ''' Forwards with a Nothing userState.
        ''' </summary>
        Public Overloads Sub resetAreaAsync(ByVal areaCode As String, ByVal deviceID As String)
            Me.resetAreaAsync(areaCode, deviceID, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues resetArea and returns at once. The reply arrives through resetAreaCompleted.
        ''' </summary>
        Public Overloads Sub resetAreaAsync(ByVal areaCode As String, ByVal deviceID As String, ByVal userState As Object)
            ' Caches the resetArea callback on first use.
            If (Me.resetAreaOperationCompleted Is Nothing) Then
                Me.resetAreaOperationCompleted = AddressOf Me.OnresetAreaOperationCompleted
            End If
            ' Same two values and order as the synchronous resetArea.
            Me.InvokeAsync("resetArea", New Object() {areaCode, deviceID}, Me.resetAreaOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when a resetArea request ends.
        ''' </summary>
        Private Sub OnresetAreaOperationCompleted(ByVal arg As Object)
            ' Nothing is raised without a subscriber, so failures then go unnoticed.
            If (Not (Me.resetAreaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Passes the completion state on unchanged.
                RaiseEvent resetAreaCompleted(Me, New resetAreaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This operation names its parameter OBnumber, with a lower-case n, where the other
        ''' operations use OBNumber. XML names are case-sensitive, so keep each spelling as it
        ''' stands, or that value will no longer line up with the operation's contract.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/uploadFindUMap", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function uploadFindUMap(ByVal deviceID As String, ByVal OBnumber As String, ByVal refreshDate As Date, ByVal mapData As String) As boolMessage
            ' refreshDate is a Date, so the serializer writes it as an XML dateTime. Its Kind
            ' decides whether a UTC marker, a local offset or neither is written, so the same
            ' clock time can be sent differently depending on how the Date was made.
            Dim results() As Object = Me.Invoke("uploadFindUMap", New Object() {deviceID, OBnumber, refreshDate, mapData})
            ' Returns the boolMessage, or Nothing if the reply has no return element.
            Return CType(results(0),boolMessage)
        End Function
        
        ''' <summary>
        ''' Forwards the four values with a Nothing userState.
        ''' </summary>
        Public Overloads Sub uploadFindUMapAsync(ByVal deviceID As String, ByVal OBnumber As String, ByVal refreshDate As Date, ByVal mapData As String)
            Me.uploadFindUMapAsync(deviceID, OBnumber, refreshDate, mapData, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues uploadFindUMap and returns. The outcome comes through uploadFindUMapCompleted.
        ''' </summary>
        Public Overloads Sub uploadFindUMapAsync(ByVal deviceID As String, ByVal OBnumber As String, ByVal refreshDate As Date, ByVal mapData As String, ByVal userState As Object)
            ' Builds the uploadFindUMap callback on first use.
            If (Me.uploadFindUMapOperationCompleted Is Nothing) Then
                Me.uploadFindUMapOperationCompleted = AddressOf Me.OnuploadFindUMapOperationCompleted
            End If
            ' The array order, deviceID, OBnumber, refreshDate, mapData, matches the synchronous
            ' method.
            Me.InvokeAsync("uploadFindUMap", New Object() {deviceID, OBnumber, refreshDate, mapData}, Me.uploadFindUMapOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Handles uploadFindUMap completions.
        ''' </summary>
        Private Sub OnuploadFindUMapOperationCompleted(ByVal arg As Object)
            ' Without a subscriber the reply, and any Error, is dropped.
            If (Not (Me.uploadFindUMapCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The completion state is copied into new event arguments for each reply.
                RaiseEvent uploadFindUMapCompleted(Me, New uploadFindUMapCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Eighteen values. OBnumber uses the lower-case n, as in uploadFindUMap. Age is the only
        ''' Integer. Element names follow the parameters exactly, including their leading capitals.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/uploadUserProfiletoDB", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function uploadUserProfiletoDB(ByVal deviceID As String, ByVal OBnumber As String, ByVal Age As Integer, ByVal Gender As String, ByVal Height As String, ByVal HairColour As String, ByVal EyeColour As String, ByVal Build As String, ByVal Ethnicity As String, ByVal Nationality As String, ByVal Language As String, ByVal VehicleReg As String, ByVal VehicleMake As String, ByVal VehicleBody As String, ByVal VehicleColour As String, ByVal MedicalInstructions As String, ByVal MedicalSymptoms As String, ByVal Picture As String) As boolMessage
            ' Age sits at index 2 and Picture last at index 17. Fifteen strings follow Age, so an
            ' ordering slip among them compiles and simply sends values under the wrong names.
            Dim results() As Object = Me.Invoke("uploadUserProfiletoDB", New Object() {deviceID, OBnumber, Age, Gender, Height, HairColour, EyeColour, Build, Ethnicity, Nationality, Language, VehicleReg, VehicleMake, VehicleBody, VehicleColour, MedicalInstructions, MedicalSymptoms, Picture})
            ' boolMessage or Nothing, as with the other upload operations.
            Return CType(results(0),boolMessage)
        End Function
        
        ''' <summary>
        ''' Forwards all eighteen values with a Nothing userState.
        ''' </summary>
        Public Overloads Sub uploadUserProfiletoDBAsync(ByVal deviceID As String, ByVal OBnumber As String, ByVal Age As Integer, ByVal Gender As String, ByVal Height As String, ByVal HairColour As String, ByVal EyeColour As String, ByVal Build As String, ByVal Ethnicity As String, ByVal Nationality As String, ByVal Language As String, ByVal VehicleReg As String, ByVal VehicleMake As String, ByVal VehicleBody As String, ByVal VehicleColour As String, ByVal MedicalInstructions As String, ByVal MedicalSymptoms As String, ByVal Picture As String)
            Me.uploadUserProfiletoDBAsync(deviceID, OBnumber, Age, Gender, Height, HairColour, EyeColour, Build, Ethnicity, Nationality, Language, VehicleReg, VehicleMake, VehicleBody, VehicleColour, MedicalInstructions, MedicalSymptoms, Picture, Nothing)
        End Sub
        
        ''' <summary>
        ''' Nineteen arguments: the eighteen sent to the service, plus userState, which stays on the
        ''' client.
        ''' </summary>
        Public Overloads Sub uploadUserProfiletoDBAsync(ByVal deviceID As String, ByVal OBnumber As String, ByVal Age As Integer, ByVal Gender As String, ByVal Height As String, ByVal HairColour As String, ByVal EyeColour As String, ByVal Build As String, ByVal Ethnicity As String, ByVal Nationality As String, ByVal Language As String, ByVal VehicleReg As String, ByVal VehicleMake As String, ByVal VehicleBody As String, ByVal VehicleColour As String, ByVal MedicalInstructions As String, ByVal MedicalSymptoms As String, ByVal Picture As String, ByVal userState As Object)
            ' Caches the uploadUserProfiletoDB callback on first use.
            If (Me.uploadUserProfiletoDBOperationCompleted Is Nothing) Then
                Me.uploadUserProfiletoDBOperationCompleted = AddressOf Me.OnuploadUserProfiletoDBOperationCompleted
            End If
            ' Same eighteen values and order as the synchronous uploadUserProfiletoDB.
            Me.InvokeAsync("uploadUserProfiletoDB", New Object() {deviceID, OBnumber, Age, Gender, Height, HairColour, EyeColour, Build, Ethnicity, Nationality, Language, VehicleReg, VehicleMake, VehicleBody, VehicleColour, MedicalInstructions, MedicalSymptoms, Picture}, Me.uploadUserProfiletoDBOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when an uploadUserProfiletoDB request ends.
        ''' </summary>
        Private Sub OnuploadUserProfiletoDBOperationCompleted(ByVal arg As Object)
            ' Without a subscriber nothing is raised.
            If (Not (Me.uploadUserProfiletoDBCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' UserState is carried back so the reply can be matched to its request.
                RaiseEvent uploadUserProfiletoDBCompleted(Me, New uploadUserProfiletoDBCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Unlike the boolMessage operations, getUpdate returns an array of communication. Both of
        ''' its arguments, clientID and errMsg, go into the request as input values.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getUpdate", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getUpdate(ByVal clientID As Integer, ByVal errMsg As String) As communication()
            ' errMsg is only sent to the service. No value is written back to it, because
            ' results(0) is the only result read.
            Dim results() As Object = Me.Invoke("getUpdate", New Object() {clientID, errMsg})
            ' Nothing if the reply has no return element, or a zero-length array if it held an
            ' empty list. Callers must handle both before indexing.
            Return CType(results(0),communication())
        End Function
        
        ''' <summary>
        ''' Forwards with a Nothing userState.
        ''' </summary>
        Public Overloads Sub getUpdateAsync(ByVal clientID As Integer, ByVal errMsg As String)
            Me.getUpdateAsync(clientID, errMsg, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues getUpdate and returns. The array arrives through getUpdateCompleted.
        ''' </summary>
        Public Overloads Sub getUpdateAsync(ByVal clientID As Integer, ByVal errMsg As String, ByVal userState As Object)
            ' Caches the getUpdate callback on first use.
            If (Me.getUpdateOperationCompleted Is Nothing) Then
                Me.getUpdateOperationCompleted = AddressOf Me.OngetUpdateOperationCompleted
            End If
            ' Same two values and order as the synchronous getUpdate.
            Me.InvokeAsync("getUpdate", New Object() {clientID, errMsg}, Me.getUpdateOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Handles getUpdate completions.
        ''' </summary>
        Private Sub OngetUpdateOperationCompleted(ByVal arg As Object)
            ' Without a subscriber, the returned array is discarded.
            If (Not (Me.getUpdateCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results is passed as it is. Reading the array out of it happens in the event
                ' arguments class.
                RaiseEvent getUpdateCompleted(Me, New getUpdateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same signature and return type as getUpdate, but it calls the separate getPanic
        ''' operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getPanic", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getPanic(ByVal clientID As Integer, ByVal errMsg As String) As communication()
            ' clientID at index 0 and errMsg at index 1. errMsg is sent to the service and not
            ' updated from the reply.
            Dim results() As Object = Me.Invoke("getPanic", New Object() {clientID, errMsg})
            ' Nothing or a possibly empty communication array. Check both before looping.
            Return CType(results(0),communication())
        End Function
        
        ''' <summary>
        ''' Forwards with a Nothing userState.
        ''' </summary>
        Public Overloads Sub getPanicAsync(ByVal clientID As Integer, ByVal errMsg As String)
            Me.getPanicAsync(clientID, errMsg, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues getPanic and returns. Results arrive through getPanicCompleted.
        ''' </summary>
        Public Overloads Sub getPanicAsync(ByVal clientID As Integer, ByVal errMsg As String, ByVal userState As Object)
            ' Builds the getPanic callback on first use, separate from the getUpdate callback.
            If (Me.getPanicOperationCompleted Is Nothing) Then
                Me.getPanicOperationCompleted = AddressOf Me.OngetPanicOperationCompleted
            End If
            ' Same two values and order as the synchronous getPanic.
            Me.InvokeAsync("getPanic", New Object() {clientID, errMsg}, Me.getPanicOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Handles getPanic completions.
        ''' </summary>
        Private Sub OngetPanicOperationCompleted(ByVal arg As Object)
            ' Without a subscriber, the reply is discarded.
            If (Not (Me.getPanicCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Completion state is passed through unchanged.
                RaiseEvent getPanicCompleted(Me, New getPanicCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' recip is an array, sent as a list of items under its own element. clientID and parentID
        ''' are Integers, so a value is always sent for them.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/sendMsgFromWebClient", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function sendMsgFromWebClient(ByVal userID As String, ByVal recip() As String, ByVal clientID As Integer, ByVal msg As String, ByVal parentID As Integer) As boolMessage
            ' recip sits at index 1 and keeps its item order in the message. clientID is at index
            ' 2 and parentID is last.
            Dim results() As Object = Me.Invoke("sendMsgFromWebClient", New Object() {userID, recip, clientID, msg, parentID})
            ' boolMessage or Nothing.
            Return CType(results(0),boolMessage)
        End Function
        
        ''' <summary>
        ''' Forwards with a Nothing userState.
        ''' </summary>
        Public Overloads Sub sendMsgFromWebClientAsync(ByVal userID As String, ByVal recip() As String, ByVal clientID As Integer, ByVal msg As String, ByVal parentID As Integer)
            Me.sendMsgFromWebClientAsync(userID, recip, clientID, msg, parentID, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues sendMsgFromWebClient and returns. The outcome arrives through
        ''' sendMsgFromWebClientCompleted.
        ''' </summary>
        Public Overloads Sub sendMsgFromWebClientAsync(ByVal userID As String, ByVal recip() As String, ByVal clientID As Integer, ByVal msg As String, ByVal parentID As Integer, ByVal userState As Object)
            ' Caches the sendMsgFromWebClient callback on first use.
            If (Me.sendMsgFromWebClientOperationCompleted Is Nothing) Then
                Me.sendMsgFromWebClientOperationCompleted = AddressOf Me.OnsendMsgFromWebClientOperationCompleted
            End If
            ' Same five values and order as the synchronous method.
            Me.InvokeAsync("sendMsgFromWebClient", New Object() {userID, recip, clientID, msg, parentID}, Me.sendMsgFromWebClientOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Handles sendMsgFromWebClient completions.
        ''' </summary>
        Private Sub OnsendMsgFromWebClientOperationCompleted(ByVal arg As Object)
            ' Without a subscriber, the result and any Error are dropped.
            If (Not (Me.sendMsgFromWebClientCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Wraps the completion state in new event arguments for this reply.
                RaiseEvent sendMsgFromWebClientCompleted(Me, New sendMsgFromWebClientCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' A Sub with no asynchronous pair or completed event, so it can only be called in a
        ''' blocking way. dSet is written into the request by the XML serializer, and this method
        ''' writes nothing back into it.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getListenerSystemInformation", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub getListenerSystemInformation(ByVal dSet As DataSet, ByVal clientID As Integer)
            ' The results of Invoke are ignored here. A SOAP fault or a transport failure still
            ' throws from this call.
            Me.Invoke("getListenerSystemInformation", New Object() {dSet, clientID})
        End Sub
        
    End Class
    
End Namespace
