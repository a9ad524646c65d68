Imports System.Runtime.Serialization
Imports RenroVo.Zalrero.TagStructure

''' <summary>
''' One tagged boat, trailer or item in the Core asset master, with where it was last seen and
''' the load it ships on.
''' </summary>
<Serializable(),
DataContract(),
DebuggerDisplay("{AssetId} {TagType} {LoadStatus}")>
Public Class Asset
    Inherits CoreMessage

    <DataMember(Order:=0)>
    Public RecId As Long
    <DataMember(Order:=1)>
    Public AssetId As String
    <DataMember(Order:=2)>
    Public EPCData As String
    <DataMember(Order:=3)>
    Public TagSerialNumber As Long
    <DataMember(Order:=4)>
    Public TagType As Zalrero128.TagType = Zalrero128.TagType.Unknown
    <DataMember(Order:=5)>
    Public Description As String
    <DataMember(Order:=6)>
    Public CreateDate As Date
    <DataMember(Order:=7)>
    Public LastSeenStation As String
    <DataMember(Order:=8)>
    Public LastSeen As Date
    <DataMember(Order:=9)>
    Public Latitude As Decimal
    <DataMember(Order:=10)>
    Public Longitude As Decimal
    <DataMember(Order:=11)>
    Public Location As String
    <DataMember(Order:=12)>
    Public Status As String
    <DataMember(Order:=13)>
    Public Dealer As String
    <DataMember(Order:=14)>
    Public Destination As String
    <DataMember(Order:=15)>
    Public ProductionNbr As String
    <DataMember(Order:=16)>
    Public Model As String
    <DataMember(Order:=17)>
    Public LoadNumber As String
    <DataMember(Order:=18)>
    Public ShipGroup As String
    <DataMember(Order:=19)>
    Public DealerNumber As String
    <DataMember(Order:=20)>
    Public ShipState As String
    <DataMember(Order:=21)>
    Public OrderNumber As String
    <DataMember(Order:=22)>
    Public LoadDate As Date
    <DataMember(Order:=23)>
    Public Forklift As String
    <DataMember(Order:=24)>
    Public LoadStatus As String
    <DataMember(Order:=25)>
    Public TimeStamp As Date
    <DataMember(Order:=26)>
    Public Color As String
    <DataMember(Order:=27)>
    Public Engine As String
    <DataMember(Order:=28)>
    Public TrailerId As String
    <DataMember(Order:=29)>
    Public Notes As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    Public Sub New(ByVal RecId As Long,
                   ByVal AssetId As String,
                   ByVal EPCData As String,
                   ByVal TagSerialNumber As Long,
                   ByVal TagType As Zalrero128.TagType,
                   ByVal Description As String,
                   ByVal CreateDate As Date,
                   ByVal LastSeenStation As String,
                   ByVal LastSeen As Date,
                   ByVal Latitude As Decimal,
                   ByVal Longitude As Decimal,
                   ByVal Location As String,
                   ByVal Status As String,
                   ByVal Dealer As String,
                   ByVal Destination As String,
                   ByVal ProductionNbr As String,
                   ByVal Model As String,
                   ByVal LoadNumber As String,
                   ByVal ShipGroup As String,
                   ByVal DealerNumber As String,
                   ByVal ShipState As String,
                   ByVal OrderNumber As String,
                   ByVal LoadDate As Date,
                   ByVal Forklift As String,
                   ByVal LoadStatus As String,
                   ByVal TimeStamp As Date,
                   ByVal Color As String,
                   ByVal Engine As String,
                   ByVal TrailerId As String,
                   ByVal Notes As String)
        Me.RecId = RecId
        Me.AssetId = AssetId
        Me.EPCData = EPCData
        Me.TagSerialNumber = TagSerialNumber
        Me.TagType = TagType
        Me.Description = Description
        Me.CreateDate = CreateDate
        Me.LastSeenStation = LastSeenStation
        Me.LastSeen = LastSeen
        Me.Latitude = Latitude
        Me.Longitude = Longitude
        Me.Location = Location
        Me.Status = Status
        Me.Dealer = Dealer
        Me.Destination = Destination
        Me.ProductionNbr = ProductionNbr
        Me.Model = Model
        Me.LoadNumber = LoadNumber
        Me.ShipGroup = ShipGroup
        Me.DealerNumber = DealerNumber
        Me.ShipState = ShipState
        Me.OrderNumber = OrderNumber
        Me.LoadDate = LoadDate
        Me.Forklift = Forklift
        Me.LoadStatus = LoadStatus
        Me.TimeStamp = TimeStamp
        Me.Color = Color
        Me.Engine = Engine
        Me.TrailerId = TrailerId
        Me.Notes = Notes
    End Sub
End Class

''' <summary>
''' Reply carrying a list of assets.
''' </summary>
<Serializable(),
DataContract(),
DebuggerDisplay("{ToString(),nq}")>
Public Class AssetListResp
    Inherits CoreMessage

    <DataMember(Order:=0)>
    Public AssetList As List(Of Asset)

    Public Sub New()
    End Sub

    Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    Public Sub New(ByVal AssetList As List(Of Asset))
        Me.AssetList = AssetList
    End Sub
End Class
