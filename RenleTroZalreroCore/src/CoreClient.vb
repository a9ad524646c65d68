Imports System.ServiceModel

''' <summary>
''' Duplex proxy of ICoreService. The endpoint name selects the binding and address in the
''' application's configuration; a remote address given replaces the configured one.
''' </summary>
Public Class CoreClient
    Inherits DuplexClientBase(Of ICoreService)
    Implements ICoreService

    Public Sub New(ByVal CallbackInstance As InstanceContext, ByVal EndpointConfigurationName As String)
        MyBase.New(CallbackInstance, EndpointConfigurationName)
    End Sub

    Public Sub New(ByVal CallbackInstance As InstanceContext, ByVal EndpointConfigurationName As String, ByVal RemoteAddress As String)
        MyBase.New(CallbackInstance, EndpointConfigurationName, RemoteAddress)
    End Sub

    ''' <summary>
    ''' Closes within the binding's CloseTimeout. Under Mono the close of a duplex session can wait
    ''' forever; with a timeout it throws instead and the caller aborts the channel.
    ''' </summary>
    Public Shadows Sub Close()
        DirectCast(Me, ICommunicationObject).Close(Endpoint.Binding.CloseTimeout)
    End Sub

    Public Function AuthenticateStation(ActivationKey As String) As CoreAuthResponse Implements ICoreService.AuthenticateStation
        Return Channel.AuthenticateStation(ActivationKey)
    End Function

    Public Sub Subscribe() Implements ICoreService.Subscribe
        Channel.Subscribe()
    End Sub

    Public Function StationLogOff(AuthToken As String) As CoreResponse Implements ICoreService.StationLogOff
        Return Channel.StationLogOff(AuthToken)
    End Function

    Public Function GetVersion() As String Implements ICoreService.GetVersion
        Return Channel.GetVersion()
    End Function

    Public Function SetStationStatus(AuthToken As String, Status As StationStatus) As CoreResponse Implements ICoreService.SetStationStatus
        Return Channel.SetStationStatus(AuthToken, Status)
    End Function

    Public Function LogObservation(AuthToken As String, Obs As Observation) As CoreResponse Implements ICoreService.LogObservation
        Return Channel.LogObservation(AuthToken, Obs)
    End Function

    Public Function AssetMaster_Upsert(AuthToken As String, TheAsset As Asset) As CoreResponse Implements ICoreService.AssetMaster_Upsert
        Return Channel.AssetMaster_Upsert(AuthToken, TheAsset)
    End Function

    Public Function AssetMaster_GetByAssetId(AuthToken As String, AssetId As String) As Asset Implements ICoreService.AssetMaster_GetByAssetId
        Return Channel.AssetMaster_GetByAssetId(AuthToken, AssetId)
    End Function

    Public Function AssetMaster_GetByStatus(AuthToken As String, Status As String) As AssetListResp Implements ICoreService.AssetMaster_GetByStatus
        Return Channel.AssetMaster_GetByStatus(AuthToken, Status)
    End Function

    Public Function AssetMaster_GetByLoadDate(AuthToken As String, LoadDate As DateTime) As AssetListResp Implements ICoreService.AssetMaster_GetByLoadDate
        Return Channel.AssetMaster_GetByLoadDate(AuthToken, LoadDate)
    End Function

    Public Function ShippingMstr_Upsert(AuthToken As String, ShipMstr As Shipping.ShippingMstr) As CoreResponse Implements ICoreService.ShippingMstr_Upsert
        Return Channel.ShippingMstr_Upsert(AuthToken, ShipMstr)
    End Function

    Public Function ShippingMstr_Delete(AuthToken As String, ShipGroup As String) As CoreResponse Implements ICoreService.ShippingMstr_Delete
        Return Channel.ShippingMstr_Delete(AuthToken, ShipGroup)
    End Function

    Public Function ShippingMstr_GetAll(AuthToken As String) As Shipping.ShippingMstrResp Implements ICoreService.ShippingMstr_GetAll
        Return Channel.ShippingMstr_GetAll(AuthToken)
    End Function

    Public Function ShippingMstr_GetByShipGroup(AuthToken As String, ShipGroup As String) As Shipping.ShippingMstrResp Implements ICoreService.ShippingMstr_GetByShipGroup
        Return Channel.ShippingMstr_GetByShipGroup(AuthToken, ShipGroup)
    End Function

    Public Function ShippingMstr_GetByLoadShipStatus(AuthToken As String, LoadShipStatus As String) As Shipping.ShippingMstrResp Implements ICoreService.ShippingMstr_GetByLoadShipStatus
        Return Channel.ShippingMstr_GetByLoadShipStatus(AuthToken, LoadShipStatus)
    End Function

    Public Function ShippingDtl_Upsert(AuthToken As String, ShipDtl As Shipping.ShippingDtl) As CoreResponse Implements ICoreService.ShippingDtl_Upsert
        Return Channel.ShippingDtl_Upsert(AuthToken, ShipDtl)
    End Function

    Public Function ShippingDtl_GetByShipGroup_HIN_VIN(AuthToken As String, ShipGroup As String, HINVIN As String) As Shipping.ShippingDtlResp Implements ICoreService.ShippingDtl_GetByShipGroup_HIN_VIN
        Return Channel.ShippingDtl_GetByShipGroup_HIN_VIN(AuthToken, ShipGroup, HINVIN)
    End Function

    Public Function ShippingDtl_GetByShipGroup(AuthToken As String, ShipGroup As String) As Shipping.ShippingDtlResp Implements ICoreService.ShippingDtl_GetByShipGroup
        Return Channel.ShippingDtl_GetByShipGroup(AuthToken, ShipGroup)
    End Function

    Public Function Shipments_GetByShipGroups(AuthToken As String, ShipGroups As List(Of String)) As Shipping.Shipments Implements ICoreService.Shipments_GetByShipGroups
        Return Channel.Shipments_GetByShipGroups(AuthToken, ShipGroups)
    End Function

    Public Function PrintLabel_Insert(AuthToken As String, TheLabel As LabelPrint) As CoreResponse Implements ICoreService.PrintLabel_Insert
        Return Channel.PrintLabel_Insert(AuthToken, TheLabel)
    End Function

    Public Function PrintLabel_Update(AuthToken As String, TheLabel As LabelPrint) As CoreResponse Implements ICoreService.PrintLabel_Update
        Return Channel.PrintLabel_Update(AuthToken, TheLabel)
    End Function

    Public Function PrintLabel_Delete(AuthToken As String, AssetId As String) As CoreResponse Implements ICoreService.PrintLabel_Delete
        Return Channel.PrintLabel_Delete(AuthToken, AssetId)
    End Function

    Public Function PrintLabel_GetByPrintLabel(AuthToken As String, PrintLabel As Boolean) As LabelPrintListResp Implements ICoreService.PrintLabel_GetByPrintLabel
        Return Channel.PrintLabel_GetByPrintLabel(AuthToken, PrintLabel)
    End Function

    Public Function PrintLabel_GetByReprintLabel(AuthToken As String, ReprintLabel As Boolean) As LabelPrintListResp Implements ICoreService.PrintLabel_GetByReprintLabel
        Return Channel.PrintLabel_GetByReprintLabel(AuthToken, ReprintLabel)
    End Function

    Public Function PrintLabel_GetByAssetId(AuthToken As String, AssetId As String) As LabelPrintListResp Implements ICoreService.PrintLabel_GetByAssetId
        Return Channel.PrintLabel_GetByAssetId(AuthToken, AssetId)
    End Function

    Public Function StationMaster_GetAll(AuthToken As String) As StationMasterListResponse Implements ICoreService.StationMaster_GetAll
        Return Channel.StationMaster_GetAll(AuthToken)
    End Function

    Public Function StationMaster_Update(AuthToken As String, StnMaster As StationMaster) As CoreResponse Implements ICoreService.StationMaster_Update
        Return Channel.StationMaster_Update(AuthToken, StnMaster)
    End Function

End Class

''' <summary>
''' Receives the Core service's calls and raises them as shared events, so that listeners need no
''' reference to the client. Handlers run on a WCF thread.
''' </summary>
<CallbackBehavior(ConcurrencyMode:=ConcurrencyMode.Multiple, UseSynchronizationContext:=False)>
Public Class CoreCallbackHandler
    Implements ICoreServiceEvents

    Public Shared Event LoadStatusChangedEvent As LoadStatusChangedDelegate
    Public Shared Event RFIDTagReadEvent As RFIDTagReadDelegate

    Public Sub LoadStatusChanged(NewLoadStatus As LoadStatus) Implements ICoreServiceEvents.LoadStatusChanged
        RaiseEvent LoadStatusChangedEvent(NewLoadStatus)
    End Sub

    Public Sub RFIDTagRead(TagInfo As RFIDTagReadInfo) Implements ICoreServiceEvents.RFIDTagRead
        RaiseEvent RFIDTagReadEvent(TagInfo)
    End Sub
End Class
