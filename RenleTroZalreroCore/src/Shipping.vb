' Defines the shipping messages exchanged as data contracts: a load header (ShippingMstr), its
' per-unit line items (ShippingDtl), a Resp wrapper for a list of each, and Shipments, which
' bundles one header with its lines. Every contract class inherits CoreMessage and has three kinds
' of constructor: a parameterless one for the serializer, an error one that hands ErrCode and
' ErrMsg to the base, and a key one. The Resp and Shipments constructors store the caller's list
' reference, so later changes to that list show through the message. ZalreRoShipping is a flat,
' non-contract record that holds header and line fields in one row.
Imports System.Runtime.Serialization

Namespace Shipping
    <Serializable(),
    DataContract(),
    DebuggerDisplay("{ToString(),nq}")>
    Public Class ShippingMstr
        Inherits CoreMessage

        ''' <summary>
        ''' Order fixes the element sequence in serialized output. IsRequired:=False lets
        ''' deserialization succeed when the element is absent, leaving the field at its default (0
        ''' here).
        ''' </summary>
        <DataMember(Order:=0, IsRequired:=False)>
        Public RecId As Long    'this is the RowPointer in datatel

        ''' <summary>
        ''' IsRequired:=True means the data contract serializer rejects an incoming message that
        ''' lacks this element.
        ''' </summary>
        <DataMember(Order:=1, IsRequired:=True)>
        Public GroupNumber As String  'this is Job in datatel

        <DataMember(Order:=2, IsRequired:=True)>
        Public ShipGroup As String  'UN Ship Group

        <DataMember(Order:=3, IsRequired:=False)>
        Public DealerNumber As String

        <DataMember(Order:=4, IsRequired:=False)>
        Public DealerName As String

        <DataMember(Order:=5, IsRequired:=False)>
        Public ShipState As String

        <DataMember(Order:=6, IsRequired:=False)>
        Public LoadDrawing As String

        <DataMember(Order:=7, IsRequired:=False)>
        Public LoadShipStatus As String

        <DataMember(Order:=8, IsRequired:=False)>
        Public TimeStamp As Date

        <DataMember(Order:=9, IsRequired:=False)>
        Public LoadShipStatusDate As Date

        ''' <summary>
        ''' Needed by the serializer and by Clone. Every field keeps its default and the base is
        ''' left in its parameterless state.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
            MyBase.New(ErrCode, ErrMsg)
        End Sub

        ''' <summary>
        ''' Sets only the two required keys. The other fields stay Nothing or default until they are
        ''' filled in.
        ''' </summary>
        Public Sub New(ByVal GroupNumber As String, ByVal ShipGroup As String)
            Me.GroupNumber = GroupNumber
            Me.ShipGroup = ShipGroup
        End Sub

        ''' <summary>
        ''' Builds a new header field by field from the ten data members. Inherited CoreMessage
        ''' state, such as an error set through the error constructor, is not carried over. Strings
        ''' are shared references, which is harmless because .NET strings are immutable. A field
        ''' added to the class must also be added here, or copies will drop it.
        ''' </summary>
        Public Function Clone() As ShippingMstr
            Return New ShippingMstr With
            {.RecId = RecId, .GroupNumber = GroupNumber, .ShipGroup = ShipGroup, .DealerNumber = DealerNumber,
                .DealerName = DealerName, .ShipState = ShipState, .LoadDrawing = LoadDrawing, .LoadShipStatus = LoadShipStatus,
                .TimeStamp = TimeStamp, .LoadShipStatusDate = LoadShipStatusDate}

        End Function
    End Class


    <Serializable(),
    DataContract(),
    DebuggerDisplay("{ToString(),nq}")>
    Public Class ShippingMstrResp
        Inherits CoreMessage

        <DataMember(Order:=0, IsRequired:=False)>
        Public ShippingMstrList As List(Of ShippingMstr)

        Public Sub New()
        End Sub

        Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
            MyBase.New(ErrCode, ErrMsg)
        End Sub

        ''' <summary>
        ''' Keeps the given list itself, not a copy, and a Nothing argument is stored as is.
        ''' </summary>
        Public Sub New(ByVal ShpMstrLst As List(Of ShippingMstr))
            ShippingMstrList = ShpMstrLst
        End Sub

    End Class

    <Serializable(),
    DataContract(),
    DebuggerDisplay("{ToString(),nq}")>
    Public Class ShippingDtl
        Inherits CoreMessage

        <DataMember(Order:=0, IsRequired:=False)>
        Public DtlRecId As Long

        <DataMember(Order:=1, IsRequired:=True)>
        Public ShipGroup As String  'UN Group Number

        <DataMember(Order:=2, IsRequired:=True)>
        Public HIN_VIN As String

        <DataMember(Order:=3, IsRequired:=True)>
        Public DeliveryOrder As Integer

        <DataMember(Order:=4, IsRequired:=True)>
        Public Job As String

        <DataMember(Order:=5, IsRequired:=True)>
        Public RunRef As String

        <DataMember(Order:=6, IsRequired:=True)>
        Public Ord_Num As String

        <DataMember(Order:=7, IsRequired:=True)>
        Public Ord_Line As Integer

        <DataMember(Order:=8, IsRequired:=True)>
        Public Item As String

        <DataMember(Order:=9, IsRequired:=True)>
        Public Qty As Decimal

        <DataMember(Order:=10, IsRequired:=True)>
        Public Description As String

        <DataMember(Order:=11, IsRequired:=True)>
        Public Serial As String

        <DataMember(Order:=12, IsRequired:=True)>
        Public Locn As String

        <DataMember(Order:=13, IsRequired:=True)>
        Public Model As String

        <DataMember(Order:=14, IsRequired:=True)>
        Public LineNotes As String

        <DataMember(Order:=15, IsRequired:=True)>
        Public ShortageNotes As String

        <DataMember(Order:=16, IsRequired:=True)>
        Public OfflineDate As Date

        <DataMember(Order:=17, IsRequired:=True)>
        Public Active As Boolean

        <DataMember(Order:=18, IsRequired:=True)>
        Public IDX As Long

        <DataMember(Order:=19, IsRequired:=True)>
        Public LoadPosition As Integer

        <DataMember(Order:=20, IsRequired:=True)>
        Public NeedsRigged As Boolean

        <DataMember(Order:=1, IsRequired:=True)>
        Public Rigged As Boolean

        <DataMember(Order:=22, IsRequired:=True)>
        Public AssetShipStatus As String

        <DataMember(Order:=23, IsRequired:=True)>
        Public ForkTruck As String

        <DataMember(Order:=24, IsRequired:=True)>
        Public TimeStamp As Date

        <DataMember(Order:=25, IsRequired:=True)>
        Public RowPointer As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
            MyBase.New(ErrCode, ErrMsg)
        End Sub

        ''' <summary>
        ''' Creates a line keyed only by ship group and HIN_VIN. Numeric, date and Boolean fields
        ''' keep their defaults (0, Date.MinValue, False).
        ''' </summary>
        Public Sub New(ShipGroup As String, ByVal HIN_VIN As String)
            Me.ShipGroup = ShipGroup
            Me.HIN_VIN = HIN_VIN
        End Sub

        ''' <summary>
        ''' Copies all 26 data members one by one into a fresh instance. As with ShippingMstr.Clone,
        ''' base CoreMessage state is not copied, and a newly added field needs its own line here.
        ''' </summary>
        Public Function Clone() As ShippingDtl
            Dim tmpShippingDtl As New ShippingDtl

            tmpShippingDtl.DtlRecId = DtlRecId
            tmpShippingDtl.ShipGroup = ShipGroup
            tmpShippingDtl.HIN_VIN = HIN_VIN
            tmpShippingDtl.DeliveryOrder = DeliveryOrder
            tmpShippingDtl.Job = Job
            tmpShippingDtl.RunRef = RunRef
            tmpShippingDtl.Ord_Num = Ord_Num
            tmpShippingDtl.Ord_Line = Ord_Line
            tmpShippingDtl.Item = Item
            tmpShippingDtl.Qty = Qty
            tmpShippingDtl.Description = Description
            tmpShippingDtl.Serial = Serial
            tmpShippingDtl.Locn = Locn
            tmpShippingDtl.Model = Model
            tmpShippingDtl.LineNotes = LineNotes
            tmpShippingDtl.ShortageNotes = ShortageNotes
            tmpShippingDtl.OfflineDate = OfflineDate
            tmpShippingDtl.Active = Active
            tmpShippingDtl.IDX = IDX
            tmpShippingDtl.LoadPosition = LoadPosition
            tmpShippingDtl.NeedsRigged = NeedsRigged
            tmpShippingDtl.Rigged = Rigged
            tmpShippingDtl.AssetShipStatus = AssetShipStatus
            tmpShippingDtl.ForkTruck = ForkTruck
            tmpShippingDtl.TimeStamp = TimeStamp
            tmpShippingDtl.RowPointer = RowPointer

            Return tmpShippingDtl
        End Function

    End Class

    <Serializable(),
    DataContract(),
    DebuggerDisplay("{ToString(),nq}")>
    Public Class ShippingDtlResp
        Inherits CoreMessage

        <DataMember(Order:=0, IsRequired:=False)>
        Public ShippingDtlList As List(Of ShippingDtl)

        Public Sub New()
        End Sub

        Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
            MyBase.New(ErrCode, ErrMsg)
        End Sub

        Public Sub New(ByVal ShpDtlLst As List(Of ShippingDtl))
            ShippingDtlList = ShpDtlLst
        End Sub

    End Class

    <Serializable(),
    DataContract(),
    DebuggerDisplay("{ToString(),nq}")>
    Public Class Shipments
        Inherits CoreMessage

        ''' <summary>
        ''' Both members are required, so a Shipments message missing either the header or the line
        ''' list fails deserialization.
        ''' </summary>
        <DataMember(Order:=0, IsRequired:=True)>
        Public ShipMstr As ShippingMstr

        <DataMember(Order:=1, IsRequired:=True)>
        Public ShipDtlList As List(Of ShippingDtl)

        Public Sub New()
        End Sub

        Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
            MyBase.New(ErrCode, ErrMsg)
        End Sub

        ''' <summary>
        ''' Stores the given header and list by reference with no Clone, so the caller and the
        ''' message share the same objects.
        ''' </summary>
        Public Sub New(ByVal ShpMstr As ShippingMstr, ByVal ShpDtlLst As List(Of ShippingDtl))
            ShipMstr = ShpMstr
            ShipDtlList = ShpDtlLst
        End Sub
    End Class
End Namespace

''' <summary>
''' Unlike the classes above, this one has no DataContract or Serializable attributes and no
''' constructors. It puts header fields (GroupNumber, DealerNumber, DealerName, ShipState,
''' LoadDrawing) beside line fields, and it keeps Ord_Line and LoadPosition as strings rather than
''' integers.
''' </summary>
Public Class ZalreRoShipping
    Public GroupNumber As String
    Public DeliveryOrder As Integer
    Public ShipGroup As String
    Public Job As String
    Public RunRef As String
    Public Ord_Num As String
    Public Ord_Line As String
    Public Item As String
    Public Qty As Decimal
    Public Description As String
    Public DealerNumber As String
    Public DealerName As String
    Public ShipState As String
    Public Serial As String
    Public Locn As String
    Public Model As String
    Public ShortageNotes As String
    Public OfflineDate As Date
    Public TimeStamp As Date
    Public Active As Boolean
    ''' <summary>
    ''' Visible, ShipmentChanged and ShippingStatus have no counterpart in the contract classes.
    ''' </summary>
    Public Visible As Boolean
    Public IDX As Long
    Public LoadPosition As String
    Public LoadDrawing As String
    Public NeedsRigged As Boolean
    Public Rigged As Boolean
    Public LineNotes As String 'PO Stuff From PMMF2.nt2
    Public RowPointer As String
    Public ShipmentChanged As Boolean
    Public ShippingStatus As String
End Class
