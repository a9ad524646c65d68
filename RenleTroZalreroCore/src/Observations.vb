' Defines two data-contract records for RFID tag reads and a response message that carries a list
' of one of them. Each record keeps the tag twice: as raw text in mEPCData and as a parsed
' EPCEncoding in mTagId. The EPCData and TagId setters update the pair together, so setting either
' one refreshes or clears the other. Observation types travel as short codes.
' ObservationTypeToString and ObservationTypeToCode turn enum values into codes, and SetObsType
' turns codes back into values, with any unrecognized input becoming Unknown.
' RFIDTagReadInfoResponse puts a list of RFIDTagReadInfo on top of the error fields held by
' CoreMessage.
Imports RenroVo.Zalrero.TagStructure
Imports RenleTro.RFID.EPCglobal
Imports RenleTro.RFID.EPCglobal.TDS
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

''' <summary>
''' Core class that Represents an observation of an item tagged with an RFID tag, 
''' either by a station antenna or a portal antenna
''' </summary>
<Serializable(), DataContract> Public Class Observation


    ''' <summary>
    ''' Members marked IsRequired:=True must be present when a DataContract payload is read, or
    ''' deserialization fails. Order fixes the element sequence, so a new member should take the
    ''' next free number rather than reuse one.
    ''' </summary>
    <DataMember(IsRequired:=True, Order:=0)> Public RecordId As Int64

    <DataMember(IsRequired:=True, Order:=1)> Public ObservationTime As DateTime

    ''' <summary>
    ''' Holds the tag text exactly as the caller gave it and keeps TagId in step with it. The
    ''' DataMember sits on this property, so deserialization runs the setter and rebuilds TagId from
    ''' the string.
    ''' </summary>
    <DataMember(IsRequired:=True, Order:=2)>
    Public Property EPCData As String
        Get
            Return mEPCData
        End Get
        Set(value As String)
            If Not String.IsNullOrEmpty(value) Then
                ' Clearing the old tag first means a failed parse cannot leave the previous tag in
                ' place.
                Me.TagId = Nothing
                EPCEncodingFactory.TryParse(value, Me.TagId)
                ' Assigned after the parse, so the stored text is exactly the input and not
                ' whatever the TagId setter wrote from the parsed tag.
                mEPCData = value
            Else
                ' Null and empty input are treated alike: both leave no text and no parsed tag.
                mEPCData = Nothing
                mTagId = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' This member is optional, like Portal, Antenna, UserId, ErrorCode and Code1. When one of them
    ''' is missing from a payload, it keeps its type default of Nothing or 0.
    ''' </summary>
    <DataMember(IsRequired:=False, Order:=3)> Public SerializedTID As String

    <DataMember(IsRequired:=True, Order:=4)> Public Latitude As Double

    <DataMember(IsRequired:=True, Order:=5)> Public Longitude As Double

    <DataMember(IsRequired:=True, Order:=6)> Public Location As String

    <DataMember(IsRequired:=True, Order:=7)> Public Status As String

    <DataMember(IsRequired:=True, Order:=8)> Public StationName As String

    ''' <summary>
    ''' Stored as text here, while RFIDTagReadInfo keeps Portal as an Integer.
    ''' </summary>
    <DataMember(IsRequired:=False, Order:=9)> Public Portal As String

    <DataMember(IsRequired:=False, Order:=10)> Public Antenna As Integer

    <DataMember(IsRequired:=True, Order:=11)> Public ObsType As ObservationType

    <DataMember(IsRequired:=False, Order:=12)> Public UserId As String

    <DataMember(IsRequired:=False, Order:=13)> Public ErrorCode As Integer

    <DataMember(IsRequired:=False, Order:=14)> Public Code1 As String

    ' -----------------------------  End of Data Contract ------------------------------------------------

    Protected mEPCData As String

    ''' <summary>
    ''' mEPCData and mTagId are the shared state behind EPCData, TagId, XmlTagId and TagAsString;
    ''' only the EPCData and TagId setters update both at once.
    ''' </summary>
    Protected mTagId As EPCEncoding

    ''' <summary>
    ''' Setting a tag replaces the stored text with that tag's full hex string, and Nothing clears
    ''' both fields. The property is excluded from XML serialization.
    ''' </summary>
    <XmlIgnore>
    Public Property TagId As EPCEncoding
        Get
            Return mTagId
        End Get
        Set(value As EPCEncoding)
            If value IsNot Nothing Then
                mTagId = value
                mEPCData = mTagId.GetHexStringFull
            Else
                mTagId = Nothing
                mEPCData = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gives the text form of the tag for XML, under the element name TagId. Its setter parses
    ''' straight into mTagId and leaves mEPCData unchanged.
    ''' </summary>
    <XmlElement("TagId")>
    Protected Property XmlTagId As String
        Get
            Return Me.mTagId.ToString
        End Get
        Set(value As String)
            Me.mTagId = Nothing
            EPCEncodingFactory.TryParse(value, mTagId)
        End Set
    End Property

    ''' <summary>
    ''' Returns the URI form of the parsed tag. When no tag was parsed it falls back to the stored
    ''' raw text, and it returns Nothing when neither is set.
    ''' </summary>
    Public ReadOnly Property TagAsString() As String
        Get
            If mTagId IsNot Nothing Then
                Return mTagId.GetTagUriString
            Else
                Return mEPCData
            End If
        End Get
    End Property

    ''' <summary>
    ''' Observation Types
    ''' </summary>
    Public Enum ObservationType
        ''' <summary>
        ''' Values are numbered from 0 in declaration order, so ItemUnloadedError is 11.
        ''' </summary>
        Unknown = 0
        Initialize
        Visibility
        PortalVisibility
        Deactivate
        ItemRetrieved
        ItemMoved
        ItemAdded
        ItemLoaded
        ItemUnloaded
        ItemLoadedError
        ItemUnloadedError
    End Enum

    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor. It leaves every field at its default, so
    ''' ObsType is Unknown and there is no tag.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Latitude and Longitude arrive as Decimal and are converted to the Double fields. The integer
    ''' Portal is converted to the string field, so 2 becomes "2". RecordId is not set here.
    ''' </summary>
    Public Sub New(Timestamp As DateTime,
                   EPCData As String,
                   TagTID As String,
                   Latitude As Decimal,
                   Longitude As Decimal,
                   Location As String,
                   Status As String,
                   StnName As String,
                   Portal As Integer,
                   Antenna As Integer,
                   ObsType As ObservationType,
                   UserId As String,
                   ErrorCode As Integer,
                   Code1 As String)
        Me.ObservationTime = Timestamp
        ' Goes through the EPCData setter, so the tag is parsed here as well.
        Me.EPCData = EPCData
        Me.SerializedTID = TagTID
        Me.Latitude = Latitude
        Me.Longitude = Longitude
        Me.Location = Location
        Me.Status = Status
        Me.StationName = StnName
        Me.Portal = Portal
        Me.Antenna = Antenna
        Me.ObsType = ObsType
        Me.UserId = UserId
        Me.ErrorCode = ErrorCode
        Me.Code1 = Code1
    End Sub

    ''' <summary>
    ''' EPCData must not be Nothing, because its hex string is read first. The chained call sets
    ''' Portal to "0", coordinates and ErrorCode to 0, and Location, Status, UserId and Code1 to
    ''' empty.
    ''' </summary>
    Public Sub New(Timestamp As DateTime,
                   EPCData As EPCEncoding,
                   TagTID As String,
                   StationName As String, Antenna As Integer,
                   ObsType As ObservationType)
        Me.New(Timestamp, EPCData.GetHexStringFull, TagTID,
               0, 0, String.Empty, String.Empty, StationName, 0, Antenna, ObsType,
               String.Empty, 0, String.Empty)
        ' Reassigning TagId keeps the given EPCEncoding object itself rather than the one parsed
        ' from its hex string, and sets mEPCData to that hex.
        Me.TagId = EPCData
    End Sub

    Public Sub New(Timestamp As DateTime,
                   EPCData As EPCEncoding,
                   StationName As String, Antenna As Integer,
                   ObsType As ObservationType)
        ' Same as the constructor above, with an empty TagTID.
        Me.New(Timestamp, EPCData, String.Empty, StationName, Antenna, ObsType)
    End Sub

    ''' <summary>
    ''' SetObsType maps each code returned here back to the same value, so a type survives a round
    ''' trip through its code. Unknown and undefined values give "?", which SetObsType turns into
    ''' Unknown.
    ''' </summary>
    Public Shared Function ObservationTypeToString(ObsType As ObservationType) As String
        Select Case ObsType
            Case ObservationType.Initialize : Return "I"
            Case ObservationType.Visibility : Return "V"
            Case ObservationType.PortalVisibility : Return "PV"
            Case ObservationType.Deactivate : Return "DE"
            Case ObservationType.ItemRetrieved : Return "IR"
            Case ObservationType.ItemMoved : Return "IM"
            Case ObservationType.ItemAdded : Return "IA"
            Case ObservationType.ItemLoaded : Return "IL"
            Case ObservationType.ItemUnloaded : Return "IU"
            Case ObservationType.ItemLoadedError : Return "ILE"
            Case ObservationType.ItemUnloadedError : Return "IUE"
            Case Else : Return "?"
        End Select
    End Function

    Public ReadOnly Property ObsTypeAsString() As String
        Get
            Return If(ObservationTypeToString(ObsType), "?")
        End Get
    End Property

    ''' <summary>
    ''' Set Observation Type
    ''' </summary>
    Public Sub SetObsType(value As String)
        ' Matching is exact and case-sensitive, so "v", " V" and Nothing all become Unknown.
        Select Case value
            Case "I" : Me.ObsType = ObservationType.Initialize
            Case "V" : Me.ObsType = ObservationType.Visibility
            Case "PV" : Me.ObsType = ObservationType.PortalVisibility
            Case "DE" : Me.ObsType = ObservationType.Deactivate
            Case "IR" : Me.ObsType = ObservationType.ItemRetrieved
            Case "IM" : Me.ObsType = ObservationType.ItemMoved
            Case "IA" : Me.ObsType = ObservationType.ItemAdded
            Case "IL" : Me.ObsType = ObservationType.ItemLoaded
            Case "IU" : Me.ObsType = ObservationType.ItemUnloaded
            Case "ILE" : Me.ObsType = ObservationType.ItemLoadedError
            Case "IUE" : Me.ObsType = ObservationType.ItemUnloadedError
            Case Else : Me.ObsType = ObservationType.Unknown
        End Select
    End Sub

    ''' <summary>
    ''' Names the four Zalrero128 tag kinds; any other value gives "?".
    ''' </summary>
    Public Shared Function TagTypeToString(TagType As RenroVo.Zalrero.TagStructure.Zalrero128.TagType)
        Select Case TagType
            Case Zalrero128.TagType.Pontoon : Return "Pontoon"
            Case Zalrero128.TagType.Aluminum : Return "Aluminum"
            Case Zalrero128.TagType.Fiberglass : Return "Fiberglass"
            Case Zalrero128.TagType.Trailer : Return "Trailer"
            Case Else : Return "?"
        End Select
    End Function

    ''' <summary>
    ''' Copies the backing fields directly, so no parse runs and the copy refers to the same
    ''' EPCEncoding instance as the original. RecordId is not copied and stays 0 in the clone.
    ''' </summary>
    Public Function Clone() As Observation
        Return New Observation With {
            .ObservationTime = Me.ObservationTime,
            .mEPCData = Me.mEPCData,
            .SerializedTID = Me.SerializedTID,
            .Latitude = Me.Latitude,
            .Longitude = Me.Longitude,
            .Location = Me.Location,
            .Status = Me.Status,
            .StationName = Me.StationName,
            .Portal = Me.Portal,
            .Antenna = Me.Antenna,
            .ObsType = Me.ObsType,
            .UserId = Me.UserId,
            .ErrorCode = Me.ErrorCode,
            .Code1 = Me.Code1,
            .mTagId = Me.mTagId
        }
    End Function

    ''' <summary>
    ''' The tag column uses TagAsString, which is the URI form when a tag was parsed. The last item
    ''' shows the raw stored text, so both forms appear when they differ.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("{0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}, (mEPCData: {9})",
                             Me.ObservationTime,
                             Me.TagAsString,
                             Me.SerializedTID,
                             Me.StationName,
                             Me.Portal,
                             Me.Antenna.ToString,
                             Me.ObsType.ToString,
                             Me.ErrorCode.ToString,
                             Me.Code1,
                             Me.mEPCData)
    End Function

End Class

''' <summary>
''' Observation of an item tagged with an RFID tag, either by a station antenna 
''' or a portal antenna
''' </summary>
<Serializable(), DataContract> Public Class RFIDTagReadInfo
    ''' <summary>
    ''' This class has fewer location fields than Observation but adds PalletId, Type and an integer
    ''' Portal. Its tag members keep mEPCData and mTagId in step the same way Observation does.
    ''' </summary>
    <DataMember(IsRequired:=True, Order:=0)> Public ObservationTime As DateTime
    <DataMember(IsRequired:=True, Order:=1)> Public Property EPCData As String
        Get
            Return mEPCData
        End Get
        Set(value As String)
            If Not String.IsNullOrEmpty(value) Then
                Me.TagId = Nothing
                EPCEncodingFactory.TryParse(value, Me.TagId)
                mEPCData = value
            Else
                mEPCData = Nothing
                mTagId = Nothing
            End If
        End Set
    End Property
    <DataMember(IsRequired:=False, Order:=2)> Public SerializedTID As String
    <DataMember(IsRequired:=True, Order:=3)> Public StationName As String
    <DataMember(IsRequired:=False, Order:=4)> Public Antenna As Integer
    ''' <summary>
    ''' Uses this class's own nested ObservationType, not Observation's, so the same name can carry
    ''' a different number on the wire.
    ''' </summary>
    <DataMember(IsRequired:=True, Order:=5)> Public ObsType As ObservationType
    <DataMember(IsRequired:=False, Order:=6)> Public ErrorCode As Integer
    <DataMember(IsRequired:=False, Order:=7)> Public Code1 As String
    <DataMember(IsRequired:=False, Order:=8)> Public PalletId As UInt64
    <DataMember(IsRequired:=False, Order:=9)> Public Type As String
    <DataMember(IsRequired:=False, Order:=10)> Public Status As String
    <DataMember(IsRequired:=False, Order:=11)> Public Portal As Integer
    ' -------------------------- End Data Contract ------------------

    ''' <summary>
    ''' Observation Types
    ''' </summary>
    Public Enum ObservationType
        ''' <summary>
        ''' Visibility_New and Visibility_Duplicate come right after Visibility and shift every
        ''' later value. For example, PortalVisibility is 5 here but 3 in
        ''' Observation.ObservationType.
        ''' </summary>
        Unknown = 0
        Initialize
        Visibility
        Visibility_New
        Visibility_Duplicate
        PortalVisibility
        Deactivate
        ItemRetrieved
        ItemRemoved
        ItemAdded
        ItemLoaded
        ItemUnloaded
        ItemLoadedError
        ItemUnloadedError
        ItemBackordered
    End Enum

    ''' <summary>
    ''' Leaves all fields at their defaults, with ObsType Unknown and no tag.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(Timestamp As DateTime,
                   EPCData As String,
                   TagTID As String,
                   StnName As String,
                   Antenna As Integer,
                   ObsType As ObservationType,
                   ErrorCode As Integer,
                   Code1 As String,
                   PalletId As UInt64,
                   Type As String,
                   Status As String,
                   Portal As Integer)
        Me.ObservationTime = Timestamp
        ' Parses the tag through the EPCData setter; an empty string leaves both tag fields as
        ' Nothing.
        Me.EPCData = EPCData
        Me.SerializedTID = TagTID
        Me.StationName = StnName
        Me.Antenna = Antenna
        Me.ObsType = ObsType
        Me.ErrorCode = ErrorCode
        Me.Code1 = Code1
        Me.PalletId = PalletId
        Me.Type = Type
        Me.Status = Status
        Me.Portal = Portal
    End Sub

    Public Sub New(Timestamp As DateTime,
                   EPCData As EPCEncoding,
                   TagTID As String,
                   Antenna As Integer,
                   ObsType As ObservationType)
        ' EPCData is passed as empty, which clears both tag fields, and the given encoding is then
        ' applied through TagId. A Nothing encoding is accepted and simply leaves no tag.
        ' StationName ends up empty.
        Me.New(Timestamp, String.Empty, TagTID, String.Empty, Antenna, ObsType, 0,
               String.Empty, 0, String.Empty, String.Empty, 0)
        Me.TagId = EPCData
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(Timestamp As DateTime,
                   EPCData As EPCEncoding,
                   Antenna As Integer,
                   ObsType As ObservationType)
        ' TagTID is passed as Nothing here, not as an empty string.
        Me.New(Timestamp, EPCData, Nothing, Antenna, ObsType)
    End Sub


    Protected mEPCData As String

    Protected mTagId As EPCEncoding

    <XmlIgnore>
    Public Property TagId As EPCEncoding
        Get
            Return mTagId
        End Get
        Set(value As EPCEncoding)
            If value IsNot Nothing Then
                mTagId = value
                mEPCData = mTagId.GetHexStringFull
            Else
                mTagId = Nothing
                mEPCData = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when there is no tag or when the tag uses an encoding other than SGTIN96.
    ''' </summary>
    <XmlIgnore>
    Public ReadOnly Property SGTIN96Tag() As SGTIN96
        Get
            Return TryCast(Me.TagId, SGTIN96)
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property GTINVal() As UInt64
        Get
            Dim ta As SGTIN96 = Me.SGTIN96Tag
        End Get
    End Property

    ''' <summary>
    ''' Round-trips the tag as text in the same way as Observation.XmlTagId; the setter leaves
    ''' mEPCData as it was.
    ''' </summary>
    <XmlElement("TagId")>
    Protected Property XmlTagId As String
        Get
            Return Me.mTagId.ToString()
        End Get
        Set(value As String)
            Me.mTagId = Nothing
            EPCEncodingFactory.TryParse(value, mTagId)
        End Set
    End Property

    Public ReadOnly Property TagAsString() As String
        Get
            If mTagId IsNot Nothing Then
                Return mTagId.GetTagUriString
            Else
                Return mEPCData
            End If
        End Get
    End Property

    ''' <summary>
    ''' Deactivate yields "DE", which SetObsType reads back as Deactivate. Unknown and any
    ''' undefined value give "?".
    ''' </summary>
    Public Shared Function ObservationTypeToCode(ObsType As ObservationType) As String
        ' VN, VD, IX and IB appear only in this class's code set; IX is the code for ItemRemoved.
        Select Case ObsType
            Case ObservationType.Initialize : Return "I"
            Case ObservationType.Visibility : Return "V"
            Case ObservationType.Visibility_New : Return "VN"
            Case ObservationType.Visibility_Duplicate : Return "VD"
            Case ObservationType.PortalVisibility : Return "PV"
            Case ObservationType.Deactivate : Return "DE"
            Case ObservationType.ItemRetrieved : Return "IR"
            Case ObservationType.ItemRemoved : Return "IX"
            Case ObservationType.ItemAdded : Return "IA"
            Case ObservationType.ItemLoaded : Return "IL"
            Case ObservationType.ItemUnloaded : Return "IU"
            Case ObservationType.ItemLoadedError : Return "ILE"
            Case ObservationType.ItemUnloadedError : Return "IUE"
            Case ObservationType.ItemBackordered : Return "IB"
            Case Else : Return "?"
        End Select
    End Function

    Public ReadOnly Property ObsTypeAsCode() As String
        Get
            Return ObservationTypeToCode(Me.ObsType)
        End Get
    End Property

    ''' <summary>
    ''' Set Observation Type
    ''' </summary>
    Public Sub SetObsType(ByVal value As String)
        ' Reverses ObservationTypeToCode for every code it returns; anything not listed sets
        ' Unknown.
        Select Case value
            Case "I" : Me.ObsType = ObservationType.Initialize
            Case "V" : Me.ObsType = ObservationType.Visibility
            Case "VN" : Me.ObsType = ObservationType.Visibility_New
            Case "VD" : Me.ObsType = ObservationType.Visibility_Duplicate
            Case "PV" : Me.ObsType = ObservationType.PortalVisibility
            Case "DE" : Me.ObsType = ObservationType.Deactivate
            Case "IR" : Me.ObsType = ObservationType.ItemRetrieved
            Case "IX" : Me.ObsType = ObservationType.ItemRemoved
            Case "IA" : Me.ObsType = ObservationType.ItemAdded
            Case "IL" : Me.ObsType = ObservationType.ItemLoaded
            Case "IU" : Me.ObsType = ObservationType.ItemUnloaded
            Case "ILE" : Me.ObsType = ObservationType.ItemLoadedError
            Case "IUE" : Me.ObsType = ObservationType.ItemUnloadedError
            Case "IB" : Me.ObsType = ObservationType.ItemBackordered
            Case Else : Me.ObsType = ObservationType.Unknown
        End Select
    End Sub

End Class

''' <summary>
''' Adds a list of tag reads to the error code and message held by CoreMessage. DebuggerDisplay
''' shows ToString, which returns CoreMessage's text.
''' </summary>
<Serializable(), DebuggerDisplay("{ToString(),nq}")>
<DataContract>
<CLSCompliant(False)>
Public Class RFIDTagReadInfoResponse
    Inherits CoreMessage

    ''' <summary>
    ''' Stays Nothing when the parameterless or the error constructor is used; only the list
    ''' constructor creates it.
    ''' </summary>
    <DataMember(Order:=0)>
    Public RFIDTagReadInfoList As List(Of RFIDTagReadInfo)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Constructor to create a response with an error coda and error message
    ''' </summary>
    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(value As List(Of RFIDTagReadInfo))
        ' Copies the items into a new list, so later changes to the caller's list do not change
        ' the response. A Nothing argument gives an empty list.
        Me.RFIDTagReadInfoList = New List(Of RFIDTagReadInfo)
        If value IsNot Nothing Then
            Me.RFIDTagReadInfoList.AddRange(value)
        End If
    End Sub

    ''' <summary>
    ''' Return the number of RFIDTagReadInfo contained in this response
    ''' </summary>
    Public Function NumberOfTagReads() As Integer
        ' Counts a missing list as zero reads, so callers do not need to check for Nothing.
        If Me.RFIDTagReadInfoList Is Nothing Then
            Return 0
        Else
            Return Me.RFIDTagReadInfoList.Count
        End If
    End Function


    Public Overrides Function ToString() As String
        Return MyBase.ToString
    End Function

End Class
