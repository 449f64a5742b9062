''' <summary>Shared by every timer of the service: the mode chosen at start and the web-service proxy.</summary>
Public Module PubVars
    Public useWebService As Boolean
    Public srv As New WebReference.Service
End Module
