' Declares public events on a partial SOAP client proxy class derived from SoapHttpClientProtocol.
' Each event name joins an operation name with a Completed suffix, and its delegate type fixes the
' handler signature. Callers subscribe to an event to have their handler run whenever the class
' raises it. Subscriptions live in each event's own backing delegate on the Service instance, so
' handlers attached to one proxy object do not hear events raised by another.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WebReference
    
    Partial Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Event checkForUpdatesCompleted As checkForUpdatesCompletedEventHandler
        
        ''' <summary>
        ''' This is a distinct event from checkForUpdatesCompleted, so a handler attached to one is
        ''' not called when only the other is raised.
        ''' </summary>
        Public Event checkForUpdates_NewCompleted As checkForUpdates_NewCompletedEventHandler
        
        Public Event getSpecificUpdateCompleted As getSpecificUpdateCompletedEventHandler
        
        Public Event getSectionCompleted As getSectionCompletedEventHandler
        
        ''' <summary>
        ''' The doubled word comes from joining the operation name confirmUpdateCompleted with the
        ''' Completed suffix.
        ''' </summary>
        Public Event confirmUpdateCompletedCompleted As confirmUpdateCompletedCompletedEventHandler
        
        Public Event logArrivalCompleted As logArrivalCompletedEventHandler
        
        ''' <summary>
        ''' The FindU variants are separate events too, each needing its own subscription.
        ''' </summary>
        Public Event logArrivalFindUCompleted As logArrivalFindUCompletedEventHandler
        
        Public Event logOutOfAreaArrivalCompleted As logOutOfAreaArrivalCompletedEventHandler
        
        Public Event logGPSEventCompleted As logGPSEventCompletedEventHandler
        
        Public Event logDisputeClientAddressCompleted As logDisputeClientAddressCompletedEventHandler
        
        Public Event logOfficerNotRespondingExceptionCompleted As logOfficerNotRespondingExceptionCompletedEventHandler
        
        Public Event logErrorNewCompleted As logErrorNewCompletedEventHandler
        
        Public Event sendCallMeCompleted As sendCallMeCompletedEventHandler
        
        Public Event administerBreakCompleted As administerBreakCompletedEventHandler
        
        Public Event logSimpleResponseCallCompleted As logSimpleResponseCallCompletedEventHandler
        
        Public Event logSimpleResponseCallPasswordCompleted As logSimpleResponseCallPasswordCompletedEventHandler
        
        Public Event logSimpleResponseCallFindUCompleted As logSimpleResponseCallFindUCompletedEventHandler
        
        Public Event cancelDespatchCompleted As cancelDespatchCompletedEventHandler
        
        Public Event cancelDespatchFindUCompleted As cancelDespatchFindUCompletedEventHandler
        
        Public Event logTechCallCompleted As logTechCallCompletedEventHandler
        
        Public Event sendTestDataCompleted As sendTestDataCompletedEventHandler
        
        Public Event resetAreaCompleted As resetAreaCompletedEventHandler
        
        Public Event uploadFindUMapCompleted As uploadFindUMapCompletedEventHandler
    End Class
    
End Namespace
