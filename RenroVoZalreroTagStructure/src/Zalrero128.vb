Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.Utility

''' <summary>Zalrero Tag</summary>
<CLSCompliant(False)>
Public Class Zalrero128
    Inherits NApex.NApexTag
    Implements IComparable(Of Zalrero128)
    Implements IEquatable(Of Zalrero128)

#Region " Protocol Confidential Booklet Constants "

    ''' <summary>Zalrero-128 Tag Size (128)</summary>
    Public Const NumBits As Integer = 128
    ''' <summary>Zalrero-128 Encoding Scheme Name (Zalrero-128)</summary>
    Public Const EncodingScheme As String = "Zalrero-128"
    ''' <summary>Zalrero-128 URI Tag Type (zalrero-128)</summary>
    Public Const UriTagType As String = "zalrero-128"
    ''' <summary>Zalrero-128 URI Prefix (urn:napex:tag:zalrero-128:)</summary>
    Public Const UriRegexPatternPrefix As String = "urn:napex:tag:zalrero-128:"

#Region " Regex Patterns "

    ''' <summary>Filter Value [0 - 2]</summary>
    Private Const RegexPattern_FilterValue As String = "[0-2]"
    ''' <summary>Tag Type ([1-9]|1[0-5])</summary>
    Private Const RegexPattern_TagType As String = "([1-9]|1[0-5])"
    ''' <summary>HIN 1 Value [0-9 A-Z a-z]{3}</summary>
    Private Const RegexPattern_HIN1 As String = "([A-Za-z0-9]{3})"
    ''' <summary>HIN 2 Value ([1-9][0-9]{0,4})</summary>
    Private Const RegexPattern_HIN2 As String = "([1-9][0-9]{0,4})"
    ''' <summary>HIN 3 Value [0-9 A-Z a-z]{1}</summary>
    Private Const RegexPattern_HIN3 As String = "([A-Za-z0-9]{1})"
    ''' <summary>HIN 4 Value ([1-9][0-9]{0,2})</summary>
    Private Const RegexPattern_HIN4 As String = "([1-9][0-9]{0,2})"

    ''' <summary>Zalrero-128 URI Tag Body Regular Expression Pattern [0-2].([1-9]|1[0-5]).[A-Za-z0-9]{3}.([1-9][0-9]{0,4}).[A-Za-z0-9]{1}.([1-9][0-9]{0,2})</summary>
    Public Const UriRegexPatternTagBody As String = RegexPattern_FilterValue &
        "\." & RegexPattern_TagType &
        "\." & RegexPattern_HIN1 &
        "\." & RegexPattern_HIN2 &
        "\." & RegexPattern_HIN3 &
        "\." & RegexPattern_HIN4

    ''' <summary>Zalrero-128URI Tag Full Regular Expression Pattern [Prefix][Tag Body]</summary>
    Public Const UriRegexPatternTag As String = "^(?i)" & UriRegexPatternPrefix & "(?-i)" & UriRegexPatternTagBody & "$"
    ''' <summary>Zalrero-128 URI Tag Short Regular Expression Pattern [TagType][Tag Body]</summary>
    Public Const UriRegexPatternTagShort As String = "^(?i)" & UriTagType & ":(?-i)" & UriRegexPatternTagBody & "$"

#End Region

#End Region

#Region " Protocol Confidential Booklet Value Ranges "

    ''' <summary>Minimum Filter Value (0)</summary>
    Public Const MinFilterValue As Byte = 0
    ''' <summary>Maximum Filter Value (7)</summary>
    Public Const MaxFilterValue As Byte = 7

    ''' <summary>Minimum Tag TYype (1)</summary>
    Public Const MinTagType As Short = 1
    ''' <summary>Maximum Tag Type (15)</summary>
    Public Const MaxTagType As Short = 15

    ''' <summary>Minimum HIN 1 Character (0)</summary>
    Public Const MinHIN1Char As Byte = 48
    ''' <summary>Maximum HIN 1 Character (z)</summary>
    Public Const MaxHIN1Char As Byte = 122
    ''' <summary>Maximum HIN 1 Length (3)</summary>
    Public Const MaxHIN1Length As Byte = 3
    ''' <summary>Minimum HIN 2 Value (1)</summary>
    Public Const MinHIN2Value As Integer = 1
    ''' <summary>Maximum HIN 2 Value (99999)</summary>
    Public Const MaxHIN2Value As Integer = 99999

    ''' <summary>Minimum HIN 3 Character (0)</summary>
    Public Const MinHIN3Char As Byte = 48
    ''' <summary>Maximum HIN 3 Character (z)</summary>
    Public Const MaxHIN3Char As Byte = 122
    ''' <summary>Maximum HIN 3 Length (1)</summary>
    Public Const MaxHIN3Length As Byte = 1
    ''' <summary>Minimum HIN 4 Value (1)</summary>
    Public Const MinHIN4Value As Integer = 1
    ''' <summary>Maximum HIN 4 Value (999)</summary>
    Public Const MaxHIN4Value As Integer = 999


#End Region

#Region " Constructors "

    ''' <summary>Create an Identical Tag Object from Another ZalreroTag Object</summary>
    Public Sub New(ByVal ZalreroTag As Zalrero128)
        ' Rebuilds the tag from the source's PC and EPC data. A Nothing argument throws
        ' NullReferenceException.
        Me.New(ZalreroTag.ProtocolControl, ZalreroTag.GetEPCData())
    End Sub

    ''' <summary>Try to Convert an EPCEncoding Object to a Zalrero-128 Tag</summary>
    ''' <param name="epcTag">EPCEncoding Object to Convert</param>
    Public Sub New(ByVal epcTag As EPCEncoding)
        ' Throws InvalidCastException if epcTag is not an EPCMemory.
        Me.New(DirectCast(epcTag, EPCMemory).ProtocolControl, DirectCast(epcTag, EPCMemory).GetEPCData())
    End Sub

    ''' <summary>Create a zalrero Tag Object from Parts</summary>
    ''' <param name="FilterValue">Defines the Item/Grouping or Pallet</param>
    ''' <param name="Tag_Type">
    ''' Defines a Zalrero
    ''' (Pontoon, Aluminum, Fiberglass, Trailer)
    ''' </param>
    ''' <param name="HIN">Hull Id Number of the Zalrero</param>
    Public Sub New(ByVal FilterValue As FilterValues, ByVal Tag_Type As TagType, ByVal HIN As String)
        ' The base is initialised with the 128-bit size and the AFI from FilterValueToAFI
        ' before the setters below write the fields.
        MyBase.New(NumBits, FilterValueToAFI(FilterValue))

        ' Setting FilterValue rebuilds the whole protocol control word from this value.
        Me.FilterValue = FilterValue
        Me.Tag_Type = Tag_Type

        ' HIN must have at least 12 characters laid out as 3+5+1+3. "ABC12345D678" gives
        ' "ABC", 12345, "D" and 678. A shorter string throws ArgumentOutOfRangeException, a
        ' non-numeric digit block throws from CInt, and characters past the twelfth are
        ' ignored.
        Me.HIN_1 = HIN.Substring(0, 3)
        Me.HIN_2 = CInt(HIN.Substring(3, 5))
        Me.HIN_3 = HIN.Substring(8, 1)
        Me.HIN_4 = CInt(HIN.Substring(9, 3))
    End Sub

    ''' <summary>Base Constructor Ordered by Bit Location</summary>
    ''' <remarks>
    '''  Protocol Confidential Booklet Table 47
    '''  ----------------------------------------
    '''  Hex       Tag Class             Decimal
    '''  3000      UB-96                    12288
    '''  4000      UB-128                   16384
    '''  5000      UB-256                   20480
    '''  6000      EPC-96                   24576
    '''  7000      EPC-128                  28672
    '''  8000      Zalrero-96           32768
    '''  9000      Zalrero-128          36864
    '''  A000      Zalrero-256          40960
    '''  B000      Custom Tag Class 256-27  45056
    '''  C000      Custom Tag Class 256-28  49152
    '''  D000      Custom Tag Class 256-29  53248
    '''  E000      Custom Tag Class 256-30  57344
    '''  F000      Custom Tag Class 256-31  61440
    ''' </remarks>
    Protected Friend Sub New()
        ' New UInt16(7) {} holds eight words (upper bound 7), which is 128 bits of EPC data,
        ' all zero.
        Me.New(&H4508US, New UInt16(7) {})
    End Sub

    ''' <summary>Base Constructor Ordered by Bit Location</summary>
    ''' <remarks>
    '''  Protocol Confidential Booklet Table 47
    '''  ----------------------------------------
    '''  Hex       Tag Class             Decimal
    '''  3000      UB-96                    12288
    '''  4000      UB-128                   16384
    '''  5000      UB-256                   20480
    '''  6000      EPC-96                   24576
    '''  7000      EPC-128                  28672
    '''  8000      Zalrero-96           32768
    '''  9000      Zalrero-128          36864
    '''  A000      Zalrero-256          40960
    '''  B000      Custom Tag Class 256-27  45056
    '''  C000      Custom Tag Class 256-28  49152
    '''  D000      Custom Tag Class 256-29  53248
    '''  E000      Custom Tag Class 256-30  57344
    '''  F000      Custom Tag Class 256-31  61440
    ''' </remarks>
    Protected Friend Sub New(ByVal Gen2PC As UInt16, ByVal EPCData() As UInt16)
        Dim AFI As Byte = Functions.GetAFIFromPC(Gen2PC)
        ' Only AFI values 8 to A are accepted, matching FilterValueToAFI of filter values 0 to
        ' 2. A PC with any other AFI throws before the base is initialised.
        If (AFI < &H8 Or AFI > &HA) Then Throw New ArgumentException($"Invalid Gen2PC ({Gen2PC:X4}) for EPC Tag (AFI = {AFI:X2}).", NameOf(Gen2PC))
        MyBase.InitNApexTag(NumBits, Gen2PC, EPCData)
    End Sub

#End Region

#Region " Shared Tag Methods "

#Region " FilterValue [3] "

    ''' <summary>Defines the Item/Grouping or Pallet [3]</summary>
    Public Enum FilterValues As Byte

        ''' <summary>Indicates It Is Container/Item (When Bit 4 = 0)</summary>
        SingleItem = &H0
        ''' <summary>Indicates It Is A Grouping (When Bit 4 = 1)</summary>
        Grouping = &H1
        ''' <summary>Indicates It Is A Pallet (When Bit 4 = 1)</summary>
        Pallet = &H2

        ''' <summary>Not Supported</summary>
        _Reserved_3 = &H3
        ''' <summary>Not Supported</summary>
        _Reserved_4 = &H4
        ''' <summary>Not Supported</summary>
        _Reserved_5 = &H5
        ''' <summary>Not Supported</summary>
        _Reserved_6 = &H6
        ''' <summary>Not Supported</summary>
        _Reserved_7 = &H7

    End Enum

    ''' <summary>Defines the Zalrero Tag Type [4]</summary>
    Public Enum TagType As Byte

        ''' <summary>Indicates that the Pontoon Tag</summary>
        Pontoon = 1
        ''' <summary>Indicates that the Aluminum Tag</summary>
        Aluminum = 2
        ''' <summary>Indicates that the Fiberglass Tag</summary>
        Fiberglass = 3
        ''' <summary>Indicates that the Trailer Tag</summary>
        Trailer = 4

        ''' <summary>Tag Is Genuine, but Type Is Not Provided (%1111)</summary>
        Unknown = 15

    End Enum

#End Region

#Region " Properties "

    ''' <summary>Defines Item (Solo or Grouping) or Pallet</summary>
    Public Property FilterValue As FilterValues
        Get
            'Validate Filter Value
            Dim _FilterValue As FilterValues = AFIToFilterValue(AFI)
            ' Throws EPCFieldOutOfRangeException when the AFI decodes outside 0 to 7.
            ValidateFilterValue(_FilterValue)
            Return _FilterValue
        End Get
        Set(ByVal Value As FilterValues)
            'Validate Filter Value
            ValidateFilterValue(Value)
            'Set Tag Access ID (Encodes to Tag Protocol Control Value)
            mProtocolControl = FilterValueToGen2PC(Value)
        End Set
    End Property

    ''' <summary>Zalrero Tag Type</summary>
    Public Property Tag_Type As TagType
        Get
            ' The tag type occupies the top four bits, 127 down to 124.
            Return GetEPCField("TagType", 127, 124)
        End Get
        Set(ByVal value As TagType)
            ' Any value from 1 to 15 is stored, including 5 to 14, which have no TagType
            ' member.
            SetEPCField("TagType", 127, 124, MinTagType, MaxTagType, value)
        End Set
    End Property

    ''' <summary>Reserved for Future Use Decodes at Bit Range 59:123</summary>
    Public Property Reserved_1 As Byte
        Get
            ' Bits 123 to 59 must decode to zero. IsValid rejects a tag with any other value
            ' here.
            Return GetEPCField(NameOf(Reserved_1), 123, 59, 0, 0)
        End Get
        Set(ByVal value As Byte)
            SetEPCField(NameOf(Reserved_1), 123, 59, 0, 0, value)
        End Set
    End Property

    ''' <summary>Zalrero Hull ID Number</summary>
    Public Property HIN As String
        Get
            ' HIN 2 is padded to five digits and HIN 4 to three, so the result is always 12
            ' characters and can be fed back to the setter. HIN_2 = 12 and HIN_4 = 3 give
            ' "ABC00012D003".
            Return HIN_1 & HIN_2.ToString.PadLeft(5, "0"c) & HIN_3 & HIN_4.ToString.PadLeft(3, "0"c)
        End Get
        Set(value As String)
            ' Null or empty input leaves all four sections unchanged without error.
            If String.IsNullOrEmpty(value) Then Exit Property
            ' Sections are written one at a time, so if a later Substring or CInt throws, the
            ' sections already assigned keep their new values.
            HIN_1 = value.Substring(0, 3)
            HIN_2 = CInt(value.Substring(3, 5))
            HIN_3 = value.Substring(8, 1)
            HIN_4 = CInt(value.Substring(9, 3))
        End Set
    End Property

    ''' <summary>Zalrero Hull ID Number 1/4 Section - 24 Bits</summary>
    ''' <remarks>HIN 1 Consist of a Three-Character Alphanumeric Code</remarks>
    Public Property HIN_1 As String
        Get
            ' HIN 1 spans 24 bits, 58 down to 35, which holds three 8-bit characters.
            Return GetEPCField("HIN 1", 58, 35, 8, AddressOf DecodeHIN1)
        End Get
        Set(ByVal value As String)
            SetEPCField("HIN 1", 58, 35, 8, AddressOf EncodeHIN1, value)
        End Set
    End Property

    ''' <summary>Zalrero Hull ID Number 2/4 Section - 17 Bits</summary>
    ''' <remarks>HIN 2 Consist of a Five-Digit Number</remarks>
    Public Property HIN_2 As Integer
        Get
            ' 17 bits hold up to 131071, enough for the five-digit maximum of 99999.
            Return GetEPCField(NameOf(HIN_2), 34, 18)
        End Get
        Set(ByVal value As Integer)
            SetEPCField(NameOf(HIN_2), 34, 18, value)
        End Set
    End Property

    ''' <summary>Zalrero Hull ID Number 3/4 Section - 8 Bits</summary>
    ''' <remarks>HIN 3 Consist of a Singe-Character Alphanumeric Code</remarks>
    Public Property HIN_3 As String
        Get
            ' Eight bits, 17 down to 10, hold one character.
            Return GetEPCField("HIN 3", 17, 10, 8, AddressOf DecodeHIN3)
        End Get
        Set(ByVal value As String)
            SetEPCField("HIN 3", 17, 10, 8, AddressOf EncodeHIN3, value)
        End Set
    End Property

    ''' <summary>Zalrero Hull ID Number 4/4 Section - 10 Bits</summary>
    ''' <remarks>HIN 4 Consist of a Three-Digit Number</remarks>
    Public Property HIN_4 As Integer
        Get
            ' The low 10 bits hold up to 1023, enough for the three-digit maximum of 999.
            Return GetEPCField("HIN 4", 9, 0)
        End Get
        Set(ByVal value As Integer)
            SetEPCField("HIN 4", 9, 0, value)
        End Set
    End Property

    ''' <summary>
    ''' Leaves out the filter value, so tags that differ only in filter value give the same
    ''' string.
    ''' </summary>
    Public ReadOnly Property UniqueData As String
        Get
            Return $"{Tag_Type.ToString}.{HIN}"
        End Get
    End Property

#End Region

#Region " Methods "

    Public Overrides Function GetEncodingString() As String
        Return $"{FilterValue:D}.{Tag_Type.ToString}.{HIN}"
    End Function

    Public Function GetDisplayString() As String
        Return $"{Tag_Type.ToString}.{HIN}"
    End Function

    Public Function GetDecodedString() As String
        Return $"zalrero-128:{GetEncodingString()}"
    End Function

    ''' <summary>
    ''' Any object that is not an NApexTag is compared as Nothing.
    ''' </summary>
    Public Overloads Function CompareTo(ByVal obj As Object) As Integer
        Return Compare(Me, TryCast(obj, NApex.NApexTag))
    End Function

    Public Overloads Function CompareTo(ByVal other As Zalrero128) As Integer Implements IComparable(Of Zalrero128).CompareTo
        Return Compare(Me, other)
    End Function

    ''' <summary>
    ''' Two tags are equal when EPCMemory.Compare returns 0.
    ''' </summary>
    Public Overloads Function Equals(ByVal other As Zalrero128) As Boolean Implements System.IEquatable(Of Zalrero128).Equals
        Return (Compare(Me, other) = 0)
    End Function

    Public Overloads Shared Function Compare(ByVal v1 As NApex.NApexTag, ByVal v2 As NApex.NApexTag) As Integer
        Return EPCMemory.Compare(v1, v2)
    End Function

    ''' <summary>
    ''' Checks run from the high bits downward and stop at the first failure. Reserved_1 must be
    ''' zero.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim _IsValid As Boolean = True
        _IsValid = IsEPCFieldInRange("TagType", 127, 124, MinTagType, MaxTagType)
        If (_IsValid) Then _IsValid = IsEPCFieldInRange(NameOf(Reserved_1), 123, 59, 0, 0)
        Try
            If (_IsValid) Then _IsValid = IsHIN1Valid(GetEPCField("HIN 1", 58, 35, 8, AddressOf DecodeHIN1))
            If (_IsValid) Then _IsValid = IsEPCFieldInRange("HIN 2", 34, 18, MinHIN2Value, MaxHIN2Value)
            If (_IsValid) Then _IsValid = IsHIN3Valid(GetEPCField("HIN 3", 17, 10, 8, AddressOf DecodeHIN3))
        Catch ex As Exception
            _IsValid = False
        End Try
        If (_IsValid) Then _IsValid = IsEPCFieldInRange("HIN 4", 9, 0, MinHIN4Value, MaxHIN4Value)
        Return _IsValid
    End Function

#End Region

#Region " Shared TryConvertTo Methods "

    ''' <summary>
    ''' Tag data is nine words: the protocol control word first, then eight words (128 bits) of
    ''' EPC data. Any other length returns Nothing.
    ''' </summary>
    Public Shared Function TryConvertTagDataToZalrero128(ByVal Data() As UInt16) As Zalrero128
        If Data Is Nothing Then Return Nothing
        If Data.Length <> 9 Then Return Nothing
        Dim Gen2PC As UInt16 = Data(0)
        Dim EPCData() As UInt16 = ArrayEx.GetSubset(Data, 1, 8)
        Return TryConvertTagDataToZalrero128(Gen2PC, EPCData)
    End Function

    Public Shared Function TryConvertTagDataToZalrero128(ByVal Gen2PC As UInt16, ByVal EPCData() As UInt16) As Zalrero128
        If EPCData Is Nothing Then Return Nothing
        If EPCData.Length <> 8 Then Return Nothing
        ' TryCast yields Nothing when the factory recognises the data as another tag type.
        Return TryCast(TryConvertTagDataToEPCEncoding(Gen2PC, EPCData), Zalrero128)
    End Function

    Public Shared Function TryConvertTagHexToZalrero128(ByVal HexString As String) As Zalrero128
        If String.IsNullOrEmpty(HexString) Then Return Nothing
        Return TryCast(TryConvertTagHexToEPCEncoding(HexString), Zalrero128)
    End Function

    Public Shared Function TryConvertRawURItoZalrero128(ByVal RawURI As String) As Zalrero128
        If String.IsNullOrEmpty(RawURI) Then Return Nothing
        Return TryCast(TryConvertRawURIToEPCEncoding(RawURI), Zalrero128)
    End Function

    ''' <summary>
    ''' Any exception from parsing is swallowed and reported as Nothing, as in the other
    ''' TryConvert methods.
    ''' </summary>
    Public Shared Function TryConvertTagHexToEPCEncoding(ByVal TagHex As String) As EPCEncoding
        Try
            Dim Instance As EPCEncoding = Nothing
            ' The Boolean result is not read. Instance stays Nothing unless the factory
            ' assigns it.
            EPCEncodingFactory.TryParseHex(TagHex, Instance)
            Return Instance
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Public Shared Function TryConvertTagDataToEPCEncoding(ByVal Gen2PC As UInt16, ByVal EPCData() As UInt16) As EPCEncoding
        Try
            ' Builds the hex form the factory parses: the PC as four hex digits, a dot, then
            ' the eight EPC words as 32 hex digits with no separator.
            Dim TagHex As String = Gen2PC.ToString("X4") & "." & ArrayEx.AsString(EPCData, "X4", "")
            Dim Instance As EPCEncoding = Nothing
            EPCEncodingFactory.TryParseHex(TagHex, Instance)
            Return Instance
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function TryConvertRawURIToEPCEncoding(ByVal RawURI As String) As EPCEncoding
        Try
            Dim Instance As EPCEncoding = Nothing
            EPCEncodingFactory.TryParseRawUri(RawURI, Instance)
            Return Instance
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

#Region " Shared Tag_Type Parse Methods "

    ''' <summary>Parses an Zalrero-128 URI String and Creates an Zalrero128 Tag Instance Object</summary>
    ''' <param name="Uri">Uri to Parse.</param>
    ''' <returns>Zalrero-128 Tag Instance</returns>
    ''' <remarks>
    ''' Throws EPCUriInvalidException if Unable to Parse URI
    ''' </remarks>
    Public Shared Function ParseTagEncodingURI(ByVal Uri As String) As Zalrero128
        ' The short form "zalrero-128:<body>" is turned into the full form so one pattern and
        ' one split position serve both. The scheme name matches case-insensitively, but the
        ' body is matched case-sensitively.
        If Text.RegularExpressions.Regex.IsMatch(Uri, Zalrero128.UriRegexPatternTagShort) Then Uri = UriNApexTagTypePrefix & Uri
        If Text.RegularExpressions.Regex.Match(Uri, UriRegexPatternTag).Success Then
            Dim uriParts As String() = Uri.Split(":"c)
            ' Because the full pattern matched, the prefix supplies exactly four
            ' colon-separated fields, and the body, which holds no colon, is element 4. Its
            ' six dot-separated parts follow the body pattern in order.
            Dim tagParts As String() = uriParts(4).Split("."c)
            ' The pattern limits the filter to one digit from 0 to 3, so CByte cannot overflow
            ' here.
            Dim FilterValue As FilterValues = CType(CByte(tagParts.Item(0)), FilterValues)
            Dim strTagType As String = tagParts.Item(1)
            ' The URI carries HIN 2 and HIN 4 without leading zeros, so they are padded back
            ' to 5 and 3 digits to form the 12-character HIN. "ABC.12.D.3" becomes
            ' "ABC00012D003".
            Dim strHIN As String = tagParts.Item(2) & tagParts.Item(3).PadLeft(5, "0"c) & tagParts.Item(4) & tagParts.Item(5).PadLeft(3, "0"c)
            Try
                Return New Zalrero128(FilterValue, CType(CByte(strTagType), TagType), strHIN)
            Catch ex As Exception
                Throw ex
            End Try
        Else
            Throw New EPCUriInvalidException(EncodingScheme, Uri)
        End If
    End Function

    ''' <summary>
    ''' Any failure, including a URI that matches but cannot build a tag, returns False with Tag
    ''' set to Nothing.
    ''' </summary>
    Public Shared Function TryParseTagEncodingURI(ByVal Str As String, ByRef Tag As Zalrero128) As Boolean
        Try
            Tag = ParseTagEncodingURI(Str)
            Return True
        Catch
            Tag = Nothing
            Return False
        End Try
    End Function

#End Region

#Region " Shared Encoding Methods "

#Region " Filter Value "

    ''' <summary>
    ''' Sets bit 3, so SingleItem 0 becomes &amp;H8, Grouping 1 becomes &amp;H9 and Pallet 2
    ''' becomes &amp;HA.
    ''' </summary>
    Public Shared Function FilterValueToAFI(ByVal FilterValue As FilterValues) As Byte
        'Convert Filter Value to AFI by ORing with &H8
        Return CByte(&H8 Or FilterValue)
    End Function

    ''' <summary>
    ''' This is the inverse of FilterValueToAFI, so &amp;H9 becomes 1 (Grouping). Bits above bit
    ''' 3 are kept, so an AFI above &amp;HF decodes to a value above 7.
    ''' </summary>
    Public Shared Function AFIToFilterValue(ByVal AFI As Byte) As FilterValues
        'Convert AFI to Filter Value by Clearing Bit 3
        Dim FilterValue As Byte = CByte(AFI And (Not &H8S))
        'Return Filter Value
        Return CType(FilterValue, FilterValues)
    End Function

    ''' <summary>
    ''' Builds a whole PC from the word count for 128 bits, the toggle bit set and the AFI. The
    ''' FilterValue setter therefore replaces every other bit the previous PC held.
    ''' </summary>
    Public Shared Function FilterValueToGen2PC(ByVal FilterValue As FilterValues) As UInt16
        Return Functions.EncodeProtocolControl(Functions.WordsForNumBits(NumBits),
                                               True,
                                               FilterValueToAFI(FilterValue))
    End Function

    Public Shared Function Gen2PCToFilterValue(Gen2PC As UInt16) As FilterValues
        Return AFIToFilterValue(Functions.GetAFIFromPC(Gen2PC))
    End Function

#End Region

#End Region

#Region " Shared IsValid Methods "

    ''' <summary>
    ''' A PC is accepted only if its length field matches 128 bits and its NSI toggle bit is
    ''' set.
    ''' </summary>
    Public Shared Function IsValidGen2PC(ByVal Gen2PC As UInt16) As Boolean
        If Functions.GetNumWordsFromPC(Gen2PC) <> Functions.WordsForNumBits(NumBits) Then Return False
        If Functions.GetNSIToggleBitFromPC(Gen2PC) <> True Then Return False
        Dim AFI As Byte = Functions.GetAFIFromPC(Gen2PC)
        Try
            ValidateFilterValue(AFIToFilterValue(AFI))
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function


#End Region

#End Region

#Region " NApexTag Overrides "

    Protected Overrides ReadOnly Property _EncodingScheme As String
        Get
            Return EncodingScheme
        End Get
    End Property

    Protected Overrides ReadOnly Property _UriTagType As String
        Get
            Return UriTagType
        End Get
    End Property

#End Region

#Region " Protected Shared Methods "

    Protected Shared Sub ValidateFilterValue(ByVal FilterValue As FilterValues)
        ' Allows 0 to 7, so the reserved values 3 to 7 pass here even though the URI pattern
        ' only admits 0 to 3.
        If (FilterValue < MinFilterValue) Or (FilterValue > MaxFilterValue) Then
            Throw New EPCFieldOutOfRangeException(EncodingScheme, "Filter Value", FilterValue, MinFilterValue, MaxFilterValue)
        End If
    End Sub

#Region " HIN 1 "

    Protected Shared Function IsHIN1Valid(ByVal _HIN1 As String) As Boolean
        ' The anchors require the whole string to be exactly three pattern characters.
        Return Text.RegularExpressions.Regex.IsMatch(_HIN1, "^" & RegexPattern_HIN1 & "$")
    End Function

    ''' <summary>
    ''' Reports False instead of throwing for null or undecodable bytes.
    ''' </summary>
    Protected Shared Function IsHIN1Valid(ByVal Encoded_HIN1 As Byte()) As Boolean
        Dim IsValid As Boolean = False
        Try
            If String.IsNullOrEmpty(DecodeHIN1(Encoded_HIN1)) = False Then
                IsValid = True
            End If
        Catch ex As Exception
            IsValid = False
        End Try
        Return IsValid
    End Function

    Protected Shared Function EncodeHIN1(ByVal HIN1 As String) As Byte()
        If String.IsNullOrEmpty(HIN1) Then Throw New EPCFieldInvalidException(EncodingScheme, "HIN 1", HIN1, "is Empty")
        If HIN1.Length < 3 Then Throw New EPCFieldInvalidException(EncodingScheme, "HIN 1", HIN1, "is Too Short")
        If HIN1.Length > 3 Then Throw New EPCFieldInvalidException(EncodingScheme, "HIN 1", HIN1, "is Too Long")
        ' Every character the pattern accepts is ASCII and encodes as one UTF-8 byte, so three
        ' characters fill exactly the 24-bit field.
        If Text.RegularExpressions.Regex.IsMatch(HIN1, "^" & RegexPattern_HIN1 & "$") = False Then
            Throw New EPCFieldInvalidException(EncodingScheme, "HIN 1", HIN1)
        End If
        Return System.Text.Encoding.UTF8.GetBytes(HIN1)
    End Function

    Protected Shared Function DecodeHIN1(ByVal Encoded_HIN1 As Byte()) As String
        If Encoded_HIN1 Is Nothing Then
            Throw New EPCFieldInvalidException(EncodingScheme, "HIN 1", Encoded_HIN1, " is Empty")
        End If
        Dim Decoded_HIN1 As String = String.Empty
        Try
            ' Default UTF-8 decoding replaces invalid byte sequences with U+FFFD rather than
            ' throwing. The pattern check below then rejects them.
            Decoded_HIN1 = System.Text.Encoding.UTF8.GetString(Encoded_HIN1)
        Catch ex As Exception
            Throw New EPCFieldInvalidException(EncodingScheme, "HIN 1", Encoded_HIN1, "HIN 1 has Invalid Character(s)")
        End Try
        If IsHIN1Valid(Decoded_HIN1) = False Then
            Throw New EPCFieldInvalidException(EncodingScheme, "HIN 1", Encoded_HIN1, "Decoded HIN 1 is Invalid")
        End If
        Return Decoded_HIN1
    End Function

#End Region

#Region " HIN 3 "

    Protected Shared Function IsHIN3Valid(ByVal _HIN3 As String) As Boolean
        Return Text.RegularExpressions.Regex.IsMatch(_HIN3, "^" & RegexPattern_HIN3 & "$")
    End Function

    Protected Shared Function IsHIN3Valid(ByVal Encoded_HIN3 As Byte()) As Boolean
        Dim IsValid As Boolean = False
        Try
            If String.IsNullOrEmpty(DecodeHIN3(Encoded_HIN3)) = False Then
                IsValid = True
            End If
        Catch ex As Exception
            IsValid = False
        End Try
        Return IsValid
    End Function

    Protected Shared Function EncodeHIN3(ByVal HIN3 As String) As Byte()
        If String.IsNullOrEmpty(HIN3) Then Throw New EPCFieldInvalidException(EncodingScheme, "HIN 3", HIN3, "is Empty")
        If HIN3.Length < 1 Then Throw New EPCFieldInvalidException(EncodingScheme, "HIN 3", HIN3, "is Too Short")
        If HIN3.Length > 1 Then Throw New EPCFieldInvalidException(EncodingScheme, "HIN 3", HIN3, "is Too Long")
        If Text.RegularExpressions.Regex.IsMatch(HIN3, "^" & RegexPattern_HIN3 & "$") = False Then
            Throw New EPCFieldInvalidException(EncodingScheme, "HIN 3", HIN3)
        End If
        Return System.Text.Encoding.UTF8.GetBytes(HIN3)
    End Function

    ''' <summary>
    ''' Follows the same rules as DecodeHIN1, but for exactly one character.
    ''' </summary>
    Protected Shared Function DecodeHIN3(ByVal Encoded_HIN3 As Byte()) As String
        Dim Decoded_HIN3 As String = String.Empty
        If Encoded_HIN3 Is Nothing Then
            Throw New EPCFieldInvalidException(EncodingScheme, "HIN 3", Encoded_HIN3, " is Empty")
        End If
        Try
            Decoded_HIN3 = System.Text.Encoding.UTF8.GetString(Encoded_HIN3)
        Catch ex As Exception
            Throw New EPCFieldInvalidException(EncodingScheme, "HIN 3", Encoded_HIN3, "HIN 3 has Invalid Character(s)")
        End Try
        If IsHIN3Valid(Decoded_HIN3) = False Then
            Throw New EPCFieldInvalidException(EncodingScheme, "HIN 3", Encoded_HIN3, "Decoded HIN 3 is Invalid")
        End If
        Return Decoded_HIN3
    End Function

#End Region

#End Region

End Class


<CLSCompliant(False)>
Public Class Zalrero128Factory
    Inherits NonEPCTagSubFactory

    ''' <summary>
    ''' There is a single shared instance, and the protected constructor stops other code from
    ''' creating more.
    ''' </summary>
    Protected Shared mInstance As New Zalrero128Factory

    Public Shared ReadOnly Property Instance As Zalrero128Factory
        Get
            Return mInstance
        End Get
    End Property

    ''' <summary>
    ''' Must run before the shared factory can build Zalrero128 tags from reads or URIs.
    ''' </summary>
    Public Shared Sub Register()
        NonEPCTagFactory.Register(mInstance)
    End Sub

    ''' <summary>
    ''' Accepts exactly the AFIs that filter values 0, 1 and 2 produce: &amp;H8, &amp;H9 and
    ''' &amp;HA.
    ''' </summary>
    Public Overrides Function IsValidAFI(AFI As Byte) As Boolean
        Select Case AFI
            Case &H8 To &HA : Return True
            Case Else : Return False
        End Select
    End Function

    ''' <summary>
    ''' Matches only the full "urn:napex:tag:zalrero-128:" form. ParseTagEncodingUri also
    ''' accepts the short form.
    ''' </summary>
    Public Overrides Function IsValidTagEncoding(Uri As String) As Boolean
        Return Text.RegularExpressions.Regex.IsMatch(Uri, Zalrero128.UriRegexPatternTag)
    End Function

    Public Overrides Function Create(ByVal Gen2PC As UInt16, EPCData() As UInt16) As NonEPCTag
        ' The size argument is never read by the overload below, so -1 has no effect.
        Return Create(-1, Gen2PC, EPCData)
    End Function

    ''' <summary>
    ''' Returns Nothing when the PC fails IsValidGen2PC or the decoded fields fail IsValid.
    ''' </summary>
    Public Overrides Function Create(ByVal NumBits As Integer, ByVal Gen2PC As UInt16, EPCData() As UInt16) As NonEPCTag

        'Check Gen2PC to Make Sure Tag is Genuine
        If Zalrero128.IsValidGen2PC(Gen2PC) = False Then
            Return Nothing
        End If

        ' The constructor throws ArgumentException for an AFI outside 8 to A. IsValidGen2PC
        ' only checks the word count and the toggle bit before this.
        Dim ZalreroTag As Zalrero128 = New Zalrero128(Gen2PC, EPCData)

        'Validate Tag Object
        If ZalreroTag.IsValid = False Then
            ZalreroTag = Nothing
        End If

        Return ZalreroTag
    End Function

    Public Overrides Function ParseTagEncodingUri(ByVal Uri As String) As NonEPCTag
        Return Zalrero128.ParseTagEncodingURI(Uri)
    End Function

    Protected Sub New()
    End Sub

End Class
