' Acts as a client proxy for a SOAP web service over HTTP, inheriting request building, sending
' and response parsing from SoapHttpClientProtocol. The constructor reads the endpoint address
' from the application settings and then decides whether the default Windows credentials should be
' sent. Url and UseDefaultCredentials hide the base properties so that every change passes through
' code that updates one shared flag recording whether the caller chose the credential setting. The
' Url setter reads that flag to decide whether to turn default credentials off when the address
' moves away from a local file-system service. Each remote operation has a pair of members: a
' private completion callback field and a public Completed event.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WebReference
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' There is one callback field per remote operation, named after it, and each pairs by name
        ''' with a Completed event declared further down. SendOrPostCallback is the delegate type
        ''' that a SynchronizationContext uses to post or send work.
        ''' </summary>
        Private loginOperationCompleted As System.Threading.SendOrPostCallback
        
        Private login_newOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getClientIDOperationCompleted As System.Threading.SendOrPostCallback
        
        Private logoutOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getNoLoginAttemptsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private testServiceOperationCompleted As System.Threading.SendOrPostCallback
        
        Private retrieveMasterControllerOperationCompleted As System.Threading.SendOrPostCallback
        
        Private recordErrorOperationCompleted As System.Threading.SendOrPostCallback
        
        Private sendPanicOperationCompleted As System.Threading.SendOrPostCallback
        
        Private updatePanicOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getVehicleIDOperationCompleted As System.Threading.SendOrPostCallback
        
        Private fileReasonForDeclineOperationCompleted As System.Threading.SendOrPostCallback
        
        Private fileReasonForDeclineFindUOperationCompleted As System.Threading.SendOrPostCallback
        
        Private cancelPanicOperationCompleted As System.Threading.SendOrPostCallback
        
        Private retrieveIntMsgValuesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getAreasOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getVehicleRegistrationsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private insertValuesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getResourceOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getResourceFUMapOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getResourceFUMapRefreshOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getFindUProfileInfoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private resetDeviceStatusOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getLanguageStringOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getDeviceUpdateOperationCompleted As System.Threading.SendOrPostCallback
        
        Private queueMailOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getResponseInfoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private notifyIPaddressChangeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private notifyIPaddressChange_newOperationCompleted As System.Threading.SendOrPostCallback
        
        Private createConnectionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private respondToCallOperationCompleted As System.Threading.SendOrPostCallback
        
        Private respondToCallFindUOperationCompleted As System.Threading.SendOrPostCallback
        
        Private sendMsgToDeviceOperationCompleted As System.Threading.SendOrPostCallback
        
        Private fileResponseReportOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getReportTextOperationCompleted As System.Threading.SendOrPostCallback
        
        Private checkForUpdatesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private checkForUpdates_NewOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getSpecificUpdateOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getSectionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private confirmUpdateCompletedOperationCompleted As System.Threading.SendOrPostCallback
        
        Private logArrivalOperationCompleted As System.Threading.SendOrPostCallback
        
        Private logArrivalFindUOperationCompleted As System.Threading.SendOrPostCallback
        
        Private logOutOfAreaArrivalOperationCompleted As System.Threading.SendOrPostCallback
        
        Private logGPSEventOperationCompleted As System.Threading.SendOrPostCallback
        
        Private logDisputeClientAddressOperationCompleted As System.Threading.SendOrPostCallback
        
        Private logOfficerNotRespondingExceptionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private logErrorNewOperationCompleted As System.Threading.SendOrPostCallback
        
        Private sendCallMeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private administerBreakOperationCompleted As System.Threading.SendOrPostCallback
        
        Private logSimpleResponseCallOperationCompleted As System.Threading.SendOrPostCallback
        
        Private logSimpleResponseCallPasswordOperationCompleted As System.Threading.SendOrPostCallback
        
        Private logSimpleResponseCallFindUOperationCompleted As System.Threading.SendOrPostCallback
        
        Private cancelDespatchOperationCompleted As System.Threading.SendOrPostCallback
        
        Private cancelDespatchFindUOperationCompleted As System.Threading.SendOrPostCallback
        
        Private logTechCallOperationCompleted As System.Threading.SendOrPostCallback
        
        Private sendTestDataOperationCompleted As System.Threading.SendOrPostCallback
        
        Private resetAreaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private uploadFindUMapOperationCompleted As System.Threading.SendOrPostCallback
        
        Private uploadUserProfiletoDBOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getUpdateOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getPanicOperationCompleted As System.Threading.SendOrPostCallback
        
        Private sendMsgFromWebClientOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getListenerSystemInformationOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Records whether UseDefaultCredentials was set by the caller (True) or chosen
        ''' automatically for a local address (False). The Url setter reads it so that a caller's
        ''' explicit choice is never overridden.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' The assignment goes through the shadowing Url setter, not the base property, and at
            ' this point the flag still has its default value of False.
            Me.Url = My.MySettings.Default.SimulateLsnService_WebReference_Service
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Because this goes through the shadowing setter, it also sets the flag to True.
                ' The next line must therefore come after it to mark the choice as automatic. If
                ' the two lines were swapped, a later change to a remote Url would leave default
                ' credentials on.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local address the credential setting is treated as fixed, so later Url
                ' changes never alter it.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Declared Shadows, not Overrides, so this setter only runs when the instance is accessed
        ''' through the Service type. A reference typed as SoapHttpClientProtocol reaches the base
        ''' Url directly and skips the credential adjustment.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' The test reads MyBase.Url before the new value is stored, so it compares the old
                ' address with the new one. Example: a proxy built with a local address has
                ' default credentials True and the flag False. Assigning a remote address makes
                ' all three conditions true, so credentials are turned off before the switch. If
                ' the caller had set UseDefaultCredentials first, the flag is True and the setting
                ' is kept.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so the flag stays False. Later moves
                    ' between local and remote addresses are then still handled automatically.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadowed in the same way as Url, and only so that any assignment made through this type
        ''' is recorded as the caller's explicit choice.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Set after the base value, on every assignment, including when the value is
                ' False. From then on the Url setter leaves credentials unchanged.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each Completed event belongs to the operation whose callback field has the matching
        ''' name. Handlers attached here receive the outcome of that operation's asynchronous call
        ''' through the matching handler delegate type.
        ''' </summary>
        Public Event loginCompleted As loginCompletedEventHandler
        
        Public Event login_newCompleted As login_newCompletedEventHandler
        
        Public Event getClientIDCompleted As getClientIDCompletedEventHandler
        
        Public Event logoutCompleted As logoutCompletedEventHandler
        
        Public Event getNoLoginAttemptsCompleted As getNoLoginAttemptsCompletedEventHandler
        
        Public Event testServiceCompleted As testServiceCompletedEventHandler
        
        Public Event retrieveMasterControllerCompleted As retrieveMasterControllerCompletedEventHandler
        
        Public Event recordErrorCompleted As recordErrorCompletedEventHandler
        
        Public Event sendPanicCompleted As sendPanicCompletedEventHandler
        
        Public Event updatePanicCompleted As updatePanicCompletedEventHandler
        
        Public Event getVehicleIDCompleted As getVehicleIDCompletedEventHandler
        
        ''' <summary>
        ''' The fileReasonForDecline operation has its own completion event, while
        ''' fileReasonForDeclineFindU has a callback field but no event among those declared in this
        ''' class.
        ''' </summary>
        Public Event fileReasonForDeclineCompleted As fileReasonForDeclineCompletedEventHandler
        
    End Class
    
End Namespace
