Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace WebReference

    ''' <summary>
    ''' Each delegate has the .NET event-handler shape, the sender and then an args object, and
    ''' names the args class of its own operation, so a handler receives that operation's own result
    ''' type rather than a shared one.
    ''' </summary>
    Public Delegate Sub loginCompletedEventHandler(ByVal sender As Object, ByVal e As loginCompletedEventArgs)
    ''' <summary>
    ''' login_new and, further down, notifyIPaddressChange_new have delegates and args classes of
    ''' their own, apart from those of login and notifyIPaddressChange.
    ''' </summary>
    Public Delegate Sub login_newCompletedEventHandler(ByVal sender As Object, ByVal e As login_newCompletedEventArgs)
    Public Delegate Sub logoutCompletedEventHandler(ByVal sender As Object, ByVal e As logoutCompletedEventArgs)
    Public Delegate Sub testServiceCompletedEventHandler(ByVal sender As Object, ByVal e As testServiceCompletedEventArgs)
    Public Delegate Sub retrieveMasterControllerCompletedEventHandler(ByVal sender As Object, ByVal e As retrieveMasterControllerCompletedEventArgs)
    Public Delegate Sub recordErrorCompletedEventHandler(ByVal sender As Object, ByVal e As recordErrorCompletedEventArgs)
    Public Delegate Sub sendPanicCompletedEventHandler(ByVal sender As Object, ByVal e As sendPanicCompletedEventArgs)
    Public Delegate Sub updatePanicCompletedEventHandler(ByVal sender As Object, ByVal e As updatePanicCompletedEventArgs)
    Public Delegate Sub retrieveIntMsgValuesCompletedEventHandler(ByVal sender As Object, ByVal e As retrieveIntMsgValuesCompletedEventArgs)
    Public Delegate Sub resetDeviceStatusCompletedEventHandler(ByVal sender As Object, ByVal e As resetDeviceStatusCompletedEventArgs)
    Public Delegate Sub queueMailCompletedEventHandler(ByVal sender As Object, ByVal e As queueMailCompletedEventArgs)
    Public Delegate Sub notifyIPaddressChangeCompletedEventHandler(ByVal sender As Object, ByVal e As notifyIPaddressChangeCompletedEventArgs)
    Public Delegate Sub notifyIPaddressChange_newCompletedEventHandler(ByVal sender As Object, ByVal e As notifyIPaddressChange_newCompletedEventArgs)
    Public Delegate Sub respondToCallCompletedEventHandler(ByVal sender As Object, ByVal e As respondToCallCompletedEventArgs)
    Public Delegate Sub respondToCallFindUCompletedEventHandler(ByVal sender As Object, ByVal e As respondToCallFindUCompletedEventArgs)
    Public Delegate Sub sendMsgToDeviceCompletedEventHandler(ByVal sender As Object, ByVal e As sendMsgToDeviceCompletedEventArgs)
    Public Delegate Sub sendCallMeCompletedEventHandler(ByVal sender As Object, ByVal e As sendCallMeCompletedEventArgs)
    Public Delegate Sub logTechCallCompletedEventHandler(ByVal sender As Object, ByVal e As logTechCallCompletedEventArgs)
    Public Delegate Sub sendTestDataCompletedEventHandler(ByVal sender As Object, ByVal e As sendTestDataCompletedEventArgs)
    Public Delegate Sub resetAreaCompletedEventHandler(ByVal sender As Object, ByVal e As resetAreaCompletedEventArgs)
    Public Delegate Sub uploadFindUMapCompletedEventHandler(ByVal sender As Object, ByVal e As uploadFindUMapCompletedEventArgs)
    Public Delegate Sub uploadUserProfiletoDBCompletedEventHandler(ByVal sender As Object, ByVal e As uploadUserProfiletoDBCompletedEventArgs)
    Public Delegate Sub sendMsgFromWebClientCompletedEventHandler(ByVal sender As Object, ByVal e As sendMsgFromWebClientCompletedEventArgs)

    ''' <summary>The engine's updateItem.updateTypes, sent by member name.</summary>
    <XmlType([Namespace]:="http://tempuri.org/")>
    Public Enum updateTypes
        ''' <summary>
        ''' none is value 0, so an updateTypes variable or field that is never set holds none and is
        ''' written as that name.
        ''' </summary>
        none
        ''' <summary>
        ''' XmlSerializer writes the member name rather than the number, so reordering these members
        ''' leaves the text sent unchanged, while renaming one changes it and the receiving side
        ''' must then know the new name.
        ''' </summary>
        config
        application
        resource
    End Enum
End Namespace
