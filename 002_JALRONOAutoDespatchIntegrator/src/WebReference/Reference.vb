' Holds the client side of a SOAP service and the data types it exchanges. Service starts the
' getListenerSystemInformation operation without blocking through the inherited InvokeAsync. When
' the exchange ends, the base class calls back OngetListenerSystemInformationOperationCompleted,
' which turns the outcome into the getListenerSystemInformationCompleted event; one stored
' callback delegate is shared by every later call. Classes such as loginItem, updateItem and
' responseInfo are XML-serializable records whose public properties map to elements of the SOAP
' body. Each ...CompletedEventArgs class wraps a results array together with error, cancel and
' user state, and its Result property returns the first element only after checking that the call
' succeeded.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WebReference
    
    Partial Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Raised once for each finished getListenerSystemInformationAsync call. Handlers receive
        ''' only Error, Cancelled and UserState, because the event args here carry no Result at all.
        ''' </summary>
        Public Event getListenerSystemInformationCompleted As getListenerSystemInformationCompletedEventHandler
        
        ''' <summary>
        ''' Convenience overload that passes Nothing as userState. Calls started this way cannot be
        ''' told apart by state in the completion handler, and cannot be singled out for CancelAsync
        ''' by their own key.
        ''' </summary>
        Public Overloads Sub getListenerSystemInformationAsync(ByVal dSet As System.Data.DataSet, ByVal clientID As Integer)
            Me.getListenerSystemInformationAsync(dSet, clientID, Nothing)
        End Sub
        
        ''' <summary>
        ''' Returns immediately; the request goes out in the background. dSet and clientID are
        ''' placed in the parameter array in that order, so the order must match the operation's
        ''' parameter order or the server reads them in the wrong slots. userState comes back
        ''' unchanged in the completion event and is the key that CancelAsync matches on.
        ''' </summary>
        Public Overloads Sub getListenerSystemInformationAsync(ByVal dSet As System.Data.DataSet, ByVal clientID As Integer, ByVal userState As Object)
            ' The completion delegate is created on first use and stored, so every later call
            ' reuses the same callback instead of building a new one.
            If (Me.getListenerSystemInformationOperationCompleted Is Nothing) Then
                Me.getListenerSystemInformationOperationCompleted = AddressOf Me.OngetListenerSystemInformationOperationCompleted
            End If
            ' InvokeAsync calls the stored delegate with an InvokeCompletedEventArgs once the
            ' exchange ends. This happens whether the call succeeded, failed or was cancelled, so
            ' every outcome arrives through OngetListenerSystemInformationOperationCompleted.
            Me.InvokeAsync("getListenerSystemInformation", New Object() {dSet, clientID}, Me.getListenerSystemInformationOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback that turns the base class's InvokeCompletedEventArgs into the public
        ''' event. An exception raised by the call is not thrown here; it is passed on through the
        ''' Error property for the handler to inspect.
        ''' </summary>
        Private Sub OngetListenerSystemInformationOperationCompleted(ByVal arg As Object)
            ' The check reads the event's backing delegate, so when no handler is subscribed the
            ' outcome is dropped and no event args are built.
            If (Not (Me.getListenerSystemInformationCompletedEvent) Is Nothing) Then
                ' The cast relies on InvokeAsync handing this callback an
                ' InvokeCompletedEventArgs, which carries Error, Cancelled and UserState as well
                ' as any results.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Any results array the call produced is discarded here; only the error, cancel
                ' flag and caller's state reach the handler.
                RaiseEvent getListenerSystemInformationCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the inherited member and forwards straight to it, so the pending call started
        ''' with the same userState is the one cancelled. Passing a state that matches no pending
        ''' call has no effect on other calls.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Reports whether url names the host "localhost" on a port of 1024 or above. Nothing or an
        ''' empty string returns False before any parsing. For example, a localhost URL with port
        ''' 8080 gives True, since 8080 &gt;= 1024 and the host matches ignoring case. A localhost
        ''' URL with no port falls back to the scheme default (80 for http) and gives False. A
        ''' numeric loopback address gives False, because only the host text is compared.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' The Uri constructor throws UriFormatException for a relative or malformed string, so
            ' such input surfaces as an exception rather than as False.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Port is either the explicit port or the scheme's default, and 1024 itself passes the
            ' check. The host comparison ignores case, so "LOCALHOST" matches as well.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Record returned by the login operations. The serializer writes each public property as an
    ''' XML element named after the property, in the namespace set by the XmlType attribute, and
    ''' reads replies back the same way.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.6.1064.2"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class loginItem
        
        ''' <summary>
        ''' Value-type fields such as this Boolean and the Integer IDs below have no companion
        ''' Specified flag. They are therefore always written, and read back as False or 0 when the
        ''' element is missing from the reply.
        ''' </summary>
        Private successfulLoginField As Boolean
        
        Private loginMessageField As String
        
        Private userIDField As String
        
        ''' <summary>
        ''' Holds a reference to whatever array was assigned; the property returns that same array,
        ''' so a caller that changes its contents changes this record too.
        ''' </summary>
        Private userFileField() As Byte
        
        Private clientIDField As Integer
        
        Private loginIDField As Integer
        
        Private languageIDField As Integer
        
        Private userTypeField As String
        
        Private userGradeField As String
        
        Public Property successfulLogin() As Boolean
            Get
                Return Me.successfulLoginField
            End Get
            Set
                Me.successfulLoginField = value
            End Set
        End Property
        
        Public Property loginMessage() As String
            Get
                Return Me.loginMessageField
            End Get
            Set
                Me.loginMessageField = value
            End Set
        End Property
        
        Public Property userID() As String
            Get
                Return Me.userIDField
            End Get
            Set
                Me.userIDField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The base64Binary data type makes the serializer write the bytes as Base64 text and
        ''' decode them back on read. A Nothing value leaves the element out instead of sending an
        ''' empty one.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Property userFile() As Byte()
            Get
                Return Me.userFileField
            End Get
            Set
                Me.userFileField = value
            End Set
        End Property
        
        Public Property clientID() As Integer
            Get
                Return Me.clientIDField
            End Get
            Set
                Me.clientIDField = value
            End Set
        End Property
        
        Public Property loginID() As Integer
            Get
                Return Me.loginIDField
            End Get
            Set
                Me.loginIDField = value
            End Set
        End Property
        
        Public Property languageID() As Integer
            Get
                Return Me.languageIDField
            End Get
            Set
                Me.languageIDField = value
            End Set
        End Property
        
        Public Property userType() As String
            Get
                Return Me.userTypeField
            End Get
            Set
                Me.userTypeField = value
            End Set
        End Property
        
        Public Property userGrade() As String
            Get
                Return Me.userGradeField
            End Get
            Set
                Me.userGradeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Groups a category and status string with a list of strings. The values array is written as
    ''' one wrapper element holding a child per string. An empty array still writes the wrapper,
    ''' whereas Nothing omits it, so the receiver can tell the two apart.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.6.1064.2"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class communication
        
        Private categoryField As String
        
        Private statusField As String
        
        Private valuesField() As String
        
        Public Property category() As String
            Get
                Return Me.categoryField
            End Get
            Set
                Me.categoryField = value
            End Set
        End Property
        
        Public Property status() As String
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
            End Set
        End Property
        
        Public Property values() As String()
            Get
                Return Me.valuesField
            End Get
            Set
                Me.valuesField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Describes one update record. updateType is written as the name of an updateTypes member, so
    ''' a reply carrying a member name this client does not know makes deserialization throw instead
    ''' of yielding a default.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.6.1064.2"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class updateItem
        
        Private updateTypeField As updateTypes
        
        Private updateFileField As String
        
        Private fileNameField As String
        
        Private keyNameField As String
        
        Private keyValueField As String
        
        Private restartRequiredField As Boolean
        
        ''' <summary>
        ''' Stored as Long, so it can hold values beyond the Integer range used by the section
        ''' counters and updateID.
        ''' </summary>
        Private stringLengthField As Long
        
        ''' <summary>
        ''' Written as an XML dateTime; an unset field goes out as the Date type's minimum value
        ''' rather than being omitted.
        ''' </summary>
        Private createdDateField As Date
        
        ''' <summary>
        ''' startSection, endSection and totalSections are independent Integers with no check
        ''' between them. Any relation among them, such as start not exceeding end or end not
        ''' exceeding total, is not enforced by this class.
        ''' </summary>
        Private startSectionField As Integer
        
        Private endSectionField As Integer
        
        Private totalSectionsField As Integer
        
        Private updateIDField As Integer
        
        Public Property updateType() As updateTypes
            Get
                Return Me.updateTypeField
            End Get
            Set
                Me.updateTypeField = value
            End Set
        End Property
        
        Public Property updateFile() As String
            Get
                Return Me.updateFileField
            End Get
            Set
                Me.updateFileField = value
            End Set
        End Property
        
        Public Property fileName() As String
            Get
                Return Me.fileNameField
            End Get
            Set
                Me.fileNameField = value
            End Set
        End Property
        
        Public Property keyName() As String
            Get
                Return Me.keyNameField
            End Get
            Set
                Me.keyNameField = value
            End Set
        End Property
        
        Public Property keyValue() As String
            Get
                Return Me.keyValueField
            End Get
            Set
                Me.keyValueField = value
            End Set
        End Property
        
        Public Property restartRequired() As Boolean
            Get
                Return Me.restartRequiredField
            End Get
            Set
                Me.restartRequiredField = value
            End Set
        End Property
        
        Public Property stringLength() As Long
            Get
                Return Me.stringLengthField
            End Get
            Set
                Me.stringLengthField = value
            End Set
        End Property
        
        Public Property createdDate() As Date
            Get
                Return Me.createdDateField
            End Get
            Set
                Me.createdDateField = value
            End Set
        End Property
        
        Public Property startSection() As Integer
            Get
                Return Me.startSectionField
            End Get
            Set
                Me.startSectionField = value
            End Set
        End Property
        
        Public Property endSection() As Integer
            Get
                Return Me.endSectionField
            End Get
            Set
                Me.endSectionField = value
            End Set
        End Property
        
        Public Property totalSections() As Integer
            Get
                Return Me.totalSectionsField
            End Get
            Set
                Me.totalSectionsField = value
            End Set
        End Property
        
        Public Property updateID() As Integer
            Get
                Return Me.updateIDField
            End Get
            Set
                Me.updateIDField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Reply record exposed by getResponseInfoCompletedEventArgs.Result. Apart from responseID and
    ''' the two times, every field is a string, so an element missing from the reply arrives as
    ''' Nothing rather than as empty text.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.6.1064.2"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class responseInfo
        
        Private responseIDField As Integer
        
        Private addressInfoField As String
        
        Private siteInformationField As String
        
        Private controlMessageField As String
        
        Private callMeMessageField As String
        
        ''' <summary>
        ''' No ordering between startTime and endTime is enforced. When either is absent it reads
        ''' back as the Date type's default value.
        ''' </summary>
        Private startTimeField As Date
        
        Private endTimeField As Date
        
        Private clientCodeField As String
        
        Private deviceIDField As String
        
        Public Property responseID() As Integer
            Get
                Return Me.responseIDField
            End Get
            Set
                Me.responseIDField = value
            End Set
        End Property
        
        Public Property addressInfo() As String
            Get
                Return Me.addressInfoField
            End Get
            Set
                Me.addressInfoField = value
            End Set
        End Property
        
        Public Property siteInformation() As String
            Get
                Return Me.siteInformationField
            End Get
            Set
                Me.siteInformationField = value
            End Set
        End Property
        
        Public Property controlMessage() As String
            Get
                Return Me.controlMessageField
            End Get
            Set
                Me.controlMessageField = value
            End Set
        End Property
        
        Public Property callMeMessage() As String
            Get
                Return Me.callMeMessageField
            End Get
            Set
                Me.callMeMessageField = value
            End Set
        End Property
        
        Public Property startTime() As Date
            Get
                Return Me.startTimeField
            End Get
            Set
                Me.startTimeField = value
            End Set
        End Property
        
        Public Property endTime() As Date
            Get
                Return Me.endTimeField
            End Get
            Set
                Me.endTimeField = value
            End Set
        End Property
        
        Public Property clientCode() As String
            Get
                Return Me.clientCodeField
            End Get
            Set
                Me.clientCodeField = value
            End Set
        End Property
        
        Public Property deviceID() As String
            Get
                Return Me.deviceIDField
            End Get
            Set
                Me.deviceIDField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' ID and name pair. It is the element type of both the getAreas and the
    ''' getVehicleRegistrations results, so both lists decode into Area arrays with the same two
    ''' fields.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.6.1064.2"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Area
        
        Private areaIDField As String
        
        Private areaNameField As String
        
        Public Property areaID() As String
            Get
                Return Me.areaIDField
            End Get
            Set
                Me.areaIDField = value
            End Set
        End Property
        
        Public Property areaName() As String
            Get
                Return Me.areaNameField
            End Get
            Set
                Me.areaNameField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Pairs an Integer with a message string. queueMail returns a single instance, and
    ''' retrieveIntMsgValues returns an array of them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.6.1064.2"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class intMessage
        
        Private intValueField As Integer
        
        Private messageField As String
        
        Public Property intValue() As Integer
            Get
                Return Me.intValueField
            End Get
            Set
                Me.intValueField = value
            End Set
        End Property
        
        Public Property message() As String
            Get
                Return Me.messageField
            End Get
            Set
                Me.messageField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Pairs a Boolean outcome with a message string. It is the most common Result type among the
    ''' completed-event classes below, so their handlers read booleanValue for the outcome and
    ''' message for the text.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.6.1064.2"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class boolMessage
        
        Private booleanValueField As Boolean
        
        Private messageField As String
        
        Public Property booleanValue() As Boolean
            Get
                Return Me.booleanValueField
            End Get
            Set
                Me.booleanValueField = value
            End Set
        End Property
        
        Public Property message() As String
            Get
                Return Me.messageField
            End Get
            Set
                Me.messageField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Outcome of an asynchronous login call. The constructor is Friend, so only code in this
    ''' assembly can create one, and it keeps the results array it is given rather than a copy.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class loginCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Return values of the call, with the operation's return value in element 0. Only that
        ''' element is ever read; an empty array makes Result throw IndexOutOfRangeException.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor stores the error, cancel flag and user state that
            ' RaiseExceptionIfNecessary checks later.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Reading Result first calls RaiseExceptionIfNecessary, which throws
        ''' InvalidOperationException if the call was cancelled and TargetInvocationException
        ''' wrapping Error if it failed. Handlers should therefore test Error and Cancelled before
        ''' touching Result.
        ''' </summary>
        Public ReadOnly Property Result() As loginItem
            Get
                Me.RaiseExceptionIfNecessary
                ' CType throws InvalidCastException if element 0 holds some other type; a Nothing
                ' element passes through as Nothing.
                Return CType(Me.results(0),loginItem)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same shape as loginCompletedEventArgs and also yields a loginItem, so code that reads a
    ''' login result can serve both operations.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class login_newCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As loginItem
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),loginItem)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' The outcome arrives as a boolMessage, so the handler reads booleanValue and message from it
    ''' rather than getting a bare value.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getClientIDCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Outcome of logout. As in every class here, Result throws rather than returning Nothing when
    ''' the call failed or was cancelled.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class logoutCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Integer-valued result for getNoLoginAttempts.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getNoLoginAttemptsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' In Visual Basic, CType of a Nothing element to Integer yields 0, so a missing
                ' value looks the same as a count of zero. A boxed 3 in element 0 comes back as 3.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Also Integer-valued; as with getNoLoginAttempts, Nothing in element 0 reads as 0 rather than
    ''' throwing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class testServiceCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' The result is a raw byte array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class retrieveMasterControllerCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Returns the stored array itself, not a copy, so a change made by one reader is visible
        ''' to any other code that reads Result afterwards.
        ''' </summary>
        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Boolean-valued result for recordError.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class recordErrorCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' CType of Nothing to Boolean gives False, so a missing value reads the same as an
                ' explicit False.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' The boolMessage outcome of sendPanic; a failed call shows up as an exception from Result,
    ''' not as booleanValue False.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class sendPanicCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Outcome of updatePanic, delivered the same way as sendPanic through a boolMessage.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class updatePanicCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' String-valued result for getVehicleID.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getVehicleIDCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' CType to String lets Nothing through unchanged, so callers must handle a Nothing
                ' ID as well as an empty one.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' The boolMessage outcome of fileReasonForDecline.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class fileReasonForDeclineCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' A separate type from fileReasonForDeclineCompletedEventArgs although both return
    ''' boolMessage, so each operation's completion handler is typed to its own args class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class fileReasonForDeclineFindUCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Outcome of cancelPanic, delivered as a boolMessage like the other panic operations.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class cancelPanicCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Result is an array of intMessage records, so the handler can tell an empty array from
    ''' Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class retrieveIntMsgValuesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As intMessage()
            Get
                Me.RaiseExceptionIfNecessary
                ' The cast to intMessage() succeeds only if element 0 actually holds an array of
                ' that type; otherwise InvalidCastException is thrown after the error and cancel
                ' checks have passed.
                Return CType(Me.results(0),intMessage())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' getAreas yields an array of Area records, each holding an ID and a name.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getAreasCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Area()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Area())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Vehicle registrations also decode into Area records, so each entry's data arrives in areaID
    ''' and areaName.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getVehicleRegistrationsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Area()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Area())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' The boolMessage outcome of insertValues.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class insertValuesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' getResource returns a plain string array; any meaning of the positions within it is defined
    ''' outside this class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getResourceCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same string-array shape as getResourceCompletedEventArgs, but a separate class so that its
    ''' handler stays tied to getResourceFUMap.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getResourceFUMapCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' String-array result, kept separate from getResourceFUMapCompletedEventArgs so that a refresh
    ''' call and a first load can have different handlers.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getResourceFUMapRefreshCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' getFindUProfileInfo also returns a string array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getFindUProfileInfoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Outcome of resetDeviceStatus as a boolMessage; booleanValue carries the result, and message
    ''' carries any text sent with it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class resetDeviceStatusCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Single string result; as with getVehicleID, Nothing is returned unchanged when element 0 is
    ''' empty.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getLanguageStringCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' getDeviceUpdate returns a string array, not updateItem records, so the handler receives
    ''' plain strings.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getDeviceUpdateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' queueMail yields one intMessage, pairing an Integer with a message, rather than a
    ''' boolMessage.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class queueMailCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As intMessage
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),intMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Wraps a single responseInfo record; its string fields may be Nothing when the reply omits
    ''' them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getResponseInfoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As responseInfo
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),responseInfo)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Outcome of notifyIPaddressChange as a boolMessage.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class notifyIPaddressChangeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' A distinct class from notifyIPaddressChangeCompletedEventArgs even though both return
    ''' boolMessage, so the two operations can be handled separately.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class notifyIPaddressChange_newCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
End Namespace
