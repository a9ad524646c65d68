Imports System.ServiceModel

''' <summary>
''' The Core service. Every request but AuthenticateStation, Subscribe and GetVersion carries the
''' token that AuthenticateStation gave, and answers NotAuthorized to a wrong one. Subscribe
''' registers the session's ICoreServiceEvents callback.
''' </summary>
<ServiceContract(CallbackContract:=GetType(ICoreServiceEvents), SessionMode:=SessionMode.Required)>
Public Interface ICoreService
    <OperationContract()>
    Function AuthenticateStation(ActivationKey As String) As CoreAuthResponse
    <OperationContract()>
    Sub Subscribe()
    <OperationContract()>
    Function StationLogOff(AuthToken As String) As CoreResponse
    <OperationContract()>
    Function GetVersion() As String
    <OperationContract()>
    Function SetStationStatus(AuthToken As String, Status As StationStatus) As CoreResponse
    <OperationContract()>
    Function LogObservation(AuthToken As String, Obs As Observation) As CoreResponse
    <OperationContract()>
    Function AssetMaster_Upsert(AuthToken As String, TheAsset As Asset) As CoreResponse
    <OperationContract()>
    Function AssetMaster_GetByAssetId(AuthToken As String, AssetId As String) As Asset
    <OperationContract()>
    Function AssetMaster_GetByStatus(AuthToken As String, Status As String) As AssetListResp
    <OperationContract()>
    Function AssetMaster_GetByLoadDate(AuthToken As String, LoadDate As DateTime) As AssetListResp
    <OperationContract()>
    Function ShippingMstr_Upsert(AuthToken As String, ShipMstr As Shipping.ShippingMstr) As CoreResponse
    <OperationContract()>
    Function ShippingMstr_Delete(AuthToken As String, ShipGroup As String) As CoreResponse
    <OperationContract()>
    Function ShippingMstr_GetAll(AuthToken As String) As Shipping.ShippingMstrResp
    <OperationContract()>
    Function ShippingMstr_GetByShipGroup(AuthToken As String, ShipGroup As String) As Shipping.ShippingMstrResp
    <OperationContract()>
    Function ShippingMstr_GetByLoadShipStatus(AuthToken As String, LoadShipStatus As String) As Shipping.ShippingMstrResp
    <OperationContract()>
    Function ShippingDtl_Upsert(AuthToken As String, ShipDtl As Shipping.ShippingDtl) As CoreResponse
    <OperationContract()>
    Function ShippingDtl_GetByShipGroup_HIN_VIN(AuthToken As String, ShipGroup As String, HINVIN As String) As Shipping.ShippingDtlResp
    <OperationContract()>
    Function ShippingDtl_GetByShipGroup(AuthToken As String, ShipGroup As String) As Shipping.ShippingDtlResp
    <OperationContract()>
    Function Shipments_GetByShipGroups(AuthToken As String, ShipGroups As List(Of String)) As Shipping.Shipments
    <OperationContract()>
    Function PrintLabel_Insert(AuthToken As String, TheLabel As LabelPrint) As CoreResponse
    <OperationContract()>
    Function PrintLabel_Update(AuthToken As String, TheLabel As LabelPrint) As CoreResponse
    <OperationContract()>
    Function PrintLabel_Delete(AuthToken As String, AssetId As String) As CoreResponse
    <OperationContract()>
    Function PrintLabel_GetByPrintLabel(AuthToken As String, PrintLabel As Boolean) As LabelPrintListResp
    <OperationContract()>
    Function PrintLabel_GetByReprintLabel(AuthToken As String, ReprintLabel As Boolean) As LabelPrintListResp
    <OperationContract()>
    Function PrintLabel_GetByAssetId(AuthToken As String, AssetId As String) As LabelPrintListResp
    <OperationContract()>
    Function StationMaster_GetAll(AuthToken As String) As StationMasterListResponse
    <OperationContract()>
    Function StationMaster_Update(AuthToken As String, StnMaster As StationMaster) As CoreResponse
End Interface

''' <summary>
''' Calls from the Core service to a subscribed station.
''' </summary>
Public Interface ICoreServiceEvents
    <OperationContract(IsOneWay:=True)>
    Sub LoadStatusChanged(NewLoadStatus As LoadStatus)
    <OperationContract(IsOneWay:=True)>
    Sub RFIDTagRead(TagInfo As RFIDTagReadInfo)
End Interface
