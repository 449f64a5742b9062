' Carries the outcome of asynchronous web service calls to the code that handles their completion
' events. Each CompletedEventArgs class wraps the object array of reply values together with the
' error, cancellation flag and caller state that AsyncCompletedEventArgs already keeps. Its Result
' property rethrows a stored failure before casting element 0 to the call's return type. Each
' delegate is the handler signature for one call's completion event, pairing an Object sender with
' the matching args type. The classes share no state, and each instance only reads the array it
' was given at construction.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WebReference
    
    ''' <summary>
    ''' Handler shape for getResource completions; the sender arrives as a plain Object, so one
    ''' handler method can be wired to several client instances and must cast sender itself if it
    ''' needs the source.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getResourceCompletedEventHandler(ByVal sender As Object, ByVal e As getResourceCompletedEventArgs)
    
    ''' <summary>
    ''' Adds a typed Result over AsyncCompletedEventArgs, which already exposes Error, Cancelled and
    ''' UserState; DebuggerStepThrough makes the debugger step over these members instead of
    ''' stopping in them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class createConnectionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply values in the order the service returned them; only index 0 is ever read in
        ''' this class, so any further elements are ignored.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly can build one; handlers receive the object through
        ''' the event and never construct it themselves.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor stores the exception, the cancel flag and the caller state, and
            ' RaiseExceptionIfNecessary consults the first two on every later read of Result.
            MyBase.New(exception, cancelled, userState)
            ' Stores the array reference itself, not a copy, so whoever else holds that array can
            ' change what Result later returns.
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Read-only and recomputed on each access; nothing is cached, so a failed call throws
        ''' again on every read rather than only the first.
        ''' </summary>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws a TargetInvocationException wrapping Error when Error is set, otherwise
                ' an InvalidOperationException when Cancelled is True; running it first means a
                ' failed or cancelled call never reaches the index below, whatever results holds.
                Me.RaiseExceptionIfNecessary
                ' CType from Object to Boolean goes through the Visual Basic runtime conversion:
                ' Nothing gives False, the String "True" gives True, a nonzero number gives True,
                ' and an unconvertible value throws InvalidCastException; a Nothing array throws
                ' NullReferenceException and a zero-length one IndexOutOfRangeException.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Signature for handlers of the getResourceFUMap completion event; the handler reads the
    ''' outcome through the typed args rather than the sender.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getResourceFUMapCompletedEventHandler(ByVal sender As Object, ByVal e As getResourceFUMapCompletedEventArgs)
    
    ''' <summary>
    ''' Pairs with createConnectionCompletedEventArgs above, so a handler gets a Boolean Result
    ''' without casting it itself.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub createConnectionCompletedEventHandler(ByVal sender As Object, ByVal e As createConnectionCompletedEventArgs)
    
    ''' <summary>
    ''' Same shape as the Boolean wrapper above, but Result is a reference type, so conversion rules
    ''' differ (see the cast below).
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class respondToCallCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Index 0 holds the reply object; the array is kept exactly as passed in.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Only reachable from this assembly; exception may be Nothing for a successful call, and
        ''' cancelled is False unless the call was cancelled.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Handlers must read Result only after deciding how to treat errors, since reading it on a
        ''' failed call throws instead of returning Nothing.
        ''' </summary>
        Public ReadOnly Property Result() As intMessage
            Get
                ' Error is checked before Cancelled, so when both are set the caller sees a
                ' TargetInvocationException, not the cancellation exception.
                Me.RaiseExceptionIfNecessary
                ' For a class type CType is a plain reference cast: Nothing stays Nothing, an
                ' object of another type throws InvalidCastException, and no value conversion is
                ' attempted.
                Return CType(Me.results(0),intMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Wraps the respondToCallFindU reply, which has the same intMessage type as respondToCall, so
    ''' the two Result properties behave identically.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class respondToCallFindUCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Reply array for this call; element 0 is the only one used.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Keeps the caller's array reference unchanged.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As intMessage
            Get
                ' A handler that wants to tolerate failure can test e.Error and e.Cancelled first
                ' and skip Result, since this line is what turns them into exceptions.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),intMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Result for sendMsgToDevice is a boolMessage object, not a bare Boolean, so a Nothing reply
    ''' stays Nothing instead of becoming False.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class sendMsgToDeviceCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the reply values; only the first one is surfaced.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                ' Guard step: throws for errors and cancellations before any array access.
                Me.RaiseExceptionIfNecessary
                ' Returns the same boolMessage instance on every read, so changes one handler
                ' makes to it are seen by later readers.
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Wraps the outcome of fileResponseReport; its delegate follows directly below.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class fileResponseReportCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Reply values from the call, read only at index 0.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                ' Rethrows a stored failure; UserState stays readable even when this throws,
                ' because it is a separate base property.
                Me.RaiseExceptionIfNecessary
                ' Reference cast to boolMessage; a reply of any other type surfaces here as
                ' InvalidCastException.
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for fileResponseReport completions, typed to the args class just above.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub fileResponseReportCompletedEventHandler(ByVal sender As Object, ByVal e As fileResponseReportCompletedEventArgs)
    
    ''' <summary>
    ''' Result here is an array of intMessage rather than a single one.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getReportTextCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Element 0 is expected to be the whole intMessage array, not the first message.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Returns an array type, so a handler must treat Nothing and a zero-length array as
        ''' separate cases before looping.
        ''' </summary>
        Public ReadOnly Property Result() As intMessage()
            Get
                ' Throws before the array cast when the call failed or was cancelled.
                Me.RaiseExceptionIfNecessary
                ' Array reference cast: the same array instance comes back on each read, so
                ' editing its elements changes what later reads of Result see.
                Return CType(Me.results(0),intMessage())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for getReportText completions, receiving the intMessage array through
    ''' e.Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getReportTextCompletedEventHandler(ByVal sender As Object, ByVal e As getReportTextCompletedEventArgs)
    
    ''' <summary>
    ''' Wraps a single updateItem reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class checkForUpdatesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply values; element 0 carries the updateItem.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Typed as updateItem, so no further cast is needed by the handler.
        ''' </summary>
        Public ReadOnly Property Result() As updateItem
            Get
                Me.RaiseExceptionIfNecessary
                ' Nothing passes through unchanged; an object of another type throws
                ' InvalidCastException here.
                Return CType(Me.results(0),updateItem)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for checkForUpdates completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub checkForUpdatesCompletedEventHandler(ByVal sender As Object, ByVal e As checkForUpdatesCompletedEventArgs)
    
    ''' <summary>
    ''' Unlike checkForUpdates above, this reply is a DataSet, not an updateItem.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class checkForUpdates_NewCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Element 0 is expected to hold the DataSet.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Returns a DataSet, which is mutable; all readers share one instance.
        ''' </summary>
        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary
                ' Reference cast only; the DataSet is not copied, so changes to its tables by one
                ' handler are visible to any later reader of Result.
                Return CType(Me.results(0),System.Data.DataSet)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for checkForUpdates_New completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub checkForUpdates_NewCompletedEventHandler(ByVal sender As Object, ByVal e As checkForUpdates_NewCompletedEventArgs)
    
    ''' <summary>
    ''' Same DataSet-returning pattern as checkForUpdates_New.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getSpecificUpdateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Reply values; only the first one is returned.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                ' Error takes precedence over Cancelled when both are set on the base object.
                Me.RaiseExceptionIfNecessary
                ' A Nothing reply yields a Nothing DataSet, so handlers need a null test before
                ' reading Tables.
                Return CType(Me.results(0),System.Data.DataSet)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for getSpecificUpdate completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getSpecificUpdateCompletedEventHandler(ByVal sender As Object, ByVal e As getSpecificUpdateCompletedEventArgs)
    
    ''' <summary>
    ''' Result is a String, which uses value conversion rather than a plain reference cast.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getSectionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Element 0 holds the text reply.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Can return Nothing as well as an empty String, and the two are different values here.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' CType from Object to String uses the runtime conversion: Nothing stays Nothing,
                ' a String passes through, an Integer 5 becomes "5" and a Boolean True becomes
                ' "True".
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for getSection completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getSectionCompletedEventHandler(ByVal sender As Object, ByVal e As getSectionCompletedEventArgs)
    
    ''' <summary>
    ''' boolMessage wrapper for the logArrival reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class logArrivalCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Reply array as supplied at construction.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                ' Reading Result on a cancelled call throws InvalidOperationException rather than
                ' returning a default.
                Me.RaiseExceptionIfNecessary
                ' Cast to boolMessage; Nothing stays Nothing.
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for logArrival completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub logArrivalCompletedEventHandler(ByVal sender As Object, ByVal e As logArrivalCompletedEventArgs)
    
    ''' <summary>
    ''' Same boolMessage pattern as logArrival, for the FindU variant of the call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class logArrivalFindUCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Only element 0 of this array is ever returned.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                ' Throws when Error or Cancelled is set, before the array is touched.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for logArrivalFindU completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub logArrivalFindUCompletedEventHandler(ByVal sender As Object, ByVal e As logArrivalFindUCompletedEventArgs)
    
    ''' <summary>
    ''' boolMessage wrapper for the logOutOfAreaArrival reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class logOutOfAreaArrivalCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Stored by reference from the constructor argument.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                ' Guard step; the array is never indexed for a failed call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for logOutOfAreaArrival completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub logOutOfAreaArrivalCompletedEventHandler(ByVal sender As Object, ByVal e As logOutOfAreaArrivalCompletedEventArgs)
    
    ''' <summary>
    ''' boolMessage wrapper for the logGPSEvent reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class logGPSEventCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Reply values; index 0 is the boolMessage.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                ' The exception thrown here wraps Error as InnerException, so handlers must unwrap
                ' it to reach the service fault.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for logGPSEvent completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub logGPSEventCompletedEventHandler(ByVal sender As Object, ByVal e As logGPSEventCompletedEventArgs)
    
    ''' <summary>
    ''' boolMessage wrapper for the logDisputeClientAddress reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class logDisputeClientAddressCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Reply array, kept unchanged.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                ' Guard against stored failure or cancellation.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for logDisputeClientAddress completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub logDisputeClientAddressCompletedEventHandler(ByVal sender As Object, ByVal e As logDisputeClientAddressCompletedEventArgs)
    
    ''' <summary>
    ''' boolMessage wrapper for the logOfficerNotRespondingException reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class logOfficerNotRespondingExceptionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Only the first reply value is surfaced.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                ' Rethrows a stored error or cancellation on every read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for logOfficerNotRespondingException completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub logOfficerNotRespondingExceptionCompletedEventHandler(ByVal sender As Object, ByVal e As logOfficerNotRespondingExceptionCompletedEventArgs)
    
    ''' <summary>
    ''' boolMessage wrapper for the sendCallMe reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class sendCallMeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Reply values for this call, read at index 0.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                Me.RaiseExceptionIfNecessary
                ' Reference cast to boolMessage; a wrong-typed reply throws InvalidCastException.
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' boolMessage wrapper for the administerBreak reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class administerBreakCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Stores the reply values as passed.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                Me.RaiseExceptionIfNecessary
                ' Same cast semantics as the other boolMessage wrappers: Nothing in, Nothing out.
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for administerBreak completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub administerBreakCompletedEventHandler(ByVal sender As Object, ByVal e As administerBreakCompletedEventArgs)
    
    ''' <summary>
    ''' boolMessage wrapper for the logSimpleResponseCall reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class logSimpleResponseCallCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Element 0 is the boolMessage.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                ' Guard step before the indexed read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for logSimpleResponseCall completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub logSimpleResponseCallCompletedEventHandler(ByVal sender As Object, ByVal e As logSimpleResponseCallCompletedEventArgs)
    
    ''' <summary>
    ''' boolMessage wrapper for the password variant of logSimpleResponseCall.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class logSimpleResponseCallPasswordCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Reply values; only index 0 is read.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                ' The caller state in UserState can still be read to identify the request even
                ' when this line throws.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for logSimpleResponseCallPassword completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub logSimpleResponseCallPasswordCompletedEventHandler(ByVal sender As Object, ByVal e As logSimpleResponseCallPasswordCompletedEventArgs)
    
    ''' <summary>
    ''' boolMessage wrapper for the FindU variant of logSimpleResponseCall.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class logSimpleResponseCallFindUCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Reply array stored by reference.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                Me.RaiseExceptionIfNecessary
                ' Returns the first reply value cast to boolMessage.
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for logSimpleResponseCallFindU completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub logSimpleResponseCallFindUCompletedEventHandler(ByVal sender As Object, ByVal e As logSimpleResponseCallFindUCompletedEventArgs)
    
    ''' <summary>
    ''' boolMessage wrapper for the cancelDespatch reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class cancelDespatchCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Only element 0 of the reply is used.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                ' Throws for a cancelled request too, not only for a service error.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for cancelDespatch completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub cancelDespatchCompletedEventHandler(ByVal sender As Object, ByVal e As cancelDespatchCompletedEventArgs)
    
    ''' <summary>
    ''' boolMessage wrapper for the FindU variant of cancelDespatch.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class cancelDespatchFindUCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Reply values as received.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                Me.RaiseExceptionIfNecessary
                ' Cast to boolMessage; the same instance is returned on each read.
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for cancelDespatchFindU completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub cancelDespatchFindUCompletedEventHandler(ByVal sender As Object, ByVal e As cancelDespatchFindUCompletedEventArgs)
    
    ''' <summary>
    ''' boolMessage wrapper for the logTechCall reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class logTechCallCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Reply values; element 0 is returned.
        ''' </summary>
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
    ''' boolMessage wrapper for the sendTestData reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class sendTestDataCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                Me.RaiseExceptionIfNecessary
                ' A zero-length results array throws IndexOutOfRangeException here once the guard
                ' passes.
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' boolMessage wrapper for the resetArea reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class resetAreaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As boolMessage
            Get
                Me.RaiseExceptionIfNecessary
                ' A Nothing results array throws NullReferenceException here once the guard
                ' passes.
                Return CType(Me.results(0),boolMessage)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' boolMessage wrapper for the uploadFindUMap reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class uploadFindUMapCompletedEventArgs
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
    ''' boolMessage wrapper for the uploadUserProfiletoDB reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class uploadUserProfiletoDBCompletedEventArgs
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
    ''' Result is an array of communication objects.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getUpdateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Element 0 is expected to be the whole communication array.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Array result: check for Nothing and for zero length before iterating.
        ''' </summary>
        Public ReadOnly Property Result() As communication()
            Get
                Me.RaiseExceptionIfNecessary
                ' Array reference cast; the instance is shared across reads, not copied.
                Return CType(Me.results(0),communication())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for getUpdate completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getUpdateCompletedEventHandler(ByVal sender As Object, ByVal e As getUpdateCompletedEventArgs)
    
    ''' <summary>
    ''' Same communication-array pattern as getUpdate.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getPanicCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As communication()
            Get
                Me.RaiseExceptionIfNecessary
                ' Nothing passes through; an array of another element type throws
                ' InvalidCastException.
                Return CType(Me.results(0),communication())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for getPanic completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getPanicCompletedEventHandler(ByVal sender As Object, ByVal e As getPanicCompletedEventArgs)
    
    ''' <summary>
    ''' boolMessage wrapper for the sendMsgFromWebClient reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class sendMsgFromWebClientCompletedEventArgs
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
    ''' Handler signature for cancelPanic completions, typed to its own args class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub cancelPanicCompletedEventHandler(ByVal sender As Object, ByVal e As cancelPanicCompletedEventArgs)
    
    ''' <summary>
    ''' Uses the base AsyncCompletedEventArgs, which has no Result, so a handler can only inspect
    ''' Error, Cancelled and UserState.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub confirmUpdateCompletedCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for fileReasonForDecline completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub fileReasonForDeclineCompletedEventHandler(ByVal sender As Object, ByVal e As fileReasonForDeclineCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for the FindU variant of fileReasonForDecline.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub fileReasonForDeclineFindUCompletedEventHandler(ByVal sender As Object, ByVal e As fileReasonForDeclineFindUCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for getAreas completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getAreasCompletedEventHandler(ByVal sender As Object, ByVal e As getAreasCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for getClientID completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getClientIDCompletedEventHandler(ByVal sender As Object, ByVal e As getClientIDCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for getDeviceUpdate completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getDeviceUpdateCompletedEventHandler(ByVal sender As Object, ByVal e As getDeviceUpdateCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for getFindUProfileInfo completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getFindUProfileInfoCompletedEventHandler(ByVal sender As Object, ByVal e As getFindUProfileInfoCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for getLanguageString completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getLanguageStringCompletedEventHandler(ByVal sender As Object, ByVal e As getLanguageStringCompletedEventArgs)
    
    ''' <summary>
    ''' Base args type again: there is no Result to read, so success means Error is Nothing and
    ''' Cancelled is False.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getListenerSystemInformationCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for getNoLoginAttempts completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getNoLoginAttemptsCompletedEventHandler(ByVal sender As Object, ByVal e As getNoLoginAttemptsCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for getResourceFUMapRefresh completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getResourceFUMapRefreshCompletedEventHandler(ByVal sender As Object, ByVal e As getResourceFUMapRefreshCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for getResponseInfo completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getResponseInfoCompletedEventHandler(ByVal sender As Object, ByVal e As getResponseInfoCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for getVehicleID completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getVehicleIDCompletedEventHandler(ByVal sender As Object, ByVal e As getVehicleIDCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for getVehicleRegistrations completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getVehicleRegistrationsCompletedEventHandler(ByVal sender As Object, ByVal e As getVehicleRegistrationsCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for insertValues completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub insertValuesCompletedEventHandler(ByVal sender As Object, ByVal e As insertValuesCompletedEventArgs)
    
    ''' <summary>
    ''' Takes the base AsyncCompletedEventArgs, so a handler learns only whether the call failed or
    ''' was cancelled, not any reply value.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub logErrorNewCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
End Namespace
