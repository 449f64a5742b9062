' Declares the completion events that users of this SOAP web-service client can subscribe to, each
' named after a service operation. The class inherits SoapHttpClientProtocol, which supplies the
' SOAP-over-HTTP plumbing, while this partial piece only adds event members to the shared class.
' Handlers are attached with AddHandler or through a WithEvents field, and raising an event with
' no handlers attached does nothing.
Option Strict Off
Option Explicit On

Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WebReference

    Partial Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Each event's handler signature is fixed by its own delegate type, so a subscriber's
        ''' method must match that delegate.
        ''' </summary>
        Public Event fileReasonForDeclineFindUCompleted As fileReasonForDeclineFindUCompletedEventHandler

        Public Event cancelPanicCompleted As cancelPanicCompletedEventHandler

        Public Event retrieveIntMsgValuesCompleted As retrieveIntMsgValuesCompletedEventHandler

        Public Event getAreasCompleted As getAreasCompletedEventHandler

        Public Event getVehicleRegistrationsCompleted As getVehicleRegistrationsCompletedEventHandler

        Public Event insertValuesCompleted As insertValuesCompletedEventHandler

        Public Event getResourceCompleted As getResourceCompletedEventHandler

        ''' <summary>
        ''' This event and getResourceFUMapRefreshCompleted are separate members, so a handler
        ''' attached to one is not called for the other.
        ''' </summary>
        Public Event getResourceFUMapCompleted As getResourceFUMapCompletedEventHandler

        Public Event getResourceFUMapRefreshCompleted As getResourceFUMapRefreshCompletedEventHandler

        Public Event getFindUProfileInfoCompleted As getFindUProfileInfoCompletedEventHandler

        Public Event resetDeviceStatusCompleted As resetDeviceStatusCompletedEventHandler

        Public Event getLanguageStringCompleted As getLanguageStringCompletedEventHandler

        Public Event getDeviceUpdateCompleted As getDeviceUpdateCompletedEventHandler

        Public Event queueMailCompleted As queueMailCompletedEventHandler

        Public Event getResponseInfoCompleted As getResponseInfoCompletedEventHandler

        Public Event notifyIPaddressChangeCompleted As notifyIPaddressChangeCompletedEventHandler

        ''' <summary>
        ''' This event is distinct from notifyIPaddressChangeCompleted, so a handler must be
        ''' attached to each one it needs.
        ''' </summary>
        Public Event notifyIPaddressChange_newCompleted As notifyIPaddressChange_newCompletedEventHandler

        Public Event createConnectionCompleted As createConnectionCompletedEventHandler

        Public Event respondToCallCompleted As respondToCallCompletedEventHandler

        Public Event respondToCallFindUCompleted As respondToCallFindUCompletedEventHandler

        Public Event sendMsgToDeviceCompleted As sendMsgToDeviceCompletedEventHandler

        Public Event fileResponseReportCompleted As fileResponseReportCompletedEventHandler

        Public Event getReportTextCompleted As getReportTextCompletedEventHandler

    End Class

End Namespace
