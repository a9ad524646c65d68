' Models a 128-bit tag whose EPC bits hold a tag type, a reserved field that must be zero, and a
' 17-character VIN split into one digit, ten letters or digits stored as 8-bit characters, and a
' six-digit number. Each property reads or writes its own bit range in the EPC memory kept by the
' base class. The filter value lives in the AFI of the protocol-control word, mapped as &H08 Or
' filter. Tags come from the shared EPC factory (hex, raw URI or word arrays, then cast to this
' type), from the tag-encoding URI parser, or from the public constructor that writes each field
' in turn. IsValid re-checks every field range after a tag is built from raw words.
Option Strict On
Option Explicit On
Option Infer On

Imports RenleTro.RFID.EPCglobal.TDS
Imports RenroVo.Zalrero.TagStructure.NApex
Imports System.Text.RegularExpressions
Imports RenleTro.Utility

<CLSCompliant(False)>
Public Class ZalreroTrl128
    Inherits NApexTag
    Implements IComparable(Of ZalreroTrl128)
    Implements IEquatable(Of ZalreroTrl128)

    Public Const NumBits As Integer = 128

    ''' <summary>
    ''' Only 0 to 2 have names in use; the URI pattern accepts only those three, and the raw-word
    ''' constructor admits only AFIs &amp;H08 to &amp;H0A, which map to the same three.
    ''' </summary>
    Public Enum FilterValues As Byte
        SingleItem = 0
        Grouping = 1
        Pallet = 2

        _Reserved_3 = 3
        _Reserved_4 = 4
        _Reserved_5 = 5
        _Reserved_6 = 6
        _Reserved_7 = 7

    End Enum

    ''' <summary>
    ''' The value is stored in the top four bits, so it ranges 1 to 15; values 5 to 14 have no name
    ''' and print as their number.
    ''' </summary>
    Public Enum TagType As Byte
        Pontoon = 1
        Aluminum = 2
        Fiberglass = 3
        Trailer = 4
        Unknown = 15
    End Enum

#Region " Encoding/decoding string "


    ''' <summary>
    ''' The getter derives the filter by clearing bit &amp;H08 of the AFI. The setter rebuilds the
    ''' whole protocol-control word, so it also rewrites the word count and toggle bit, not only the
    ''' AFI.
    ''' </summary>
    Public Property FilterValue() As FilterValues
        Get
            Dim value As FilterValues = AFIToFilterValue(Me.AFI)
            ValidateFilterValue(value)
            Return value
        End Get
        Set(ByVal value As FilterValues)
            ValidateFilterValue(value)
            Me.mProtocolControl = FilterValueToGen2PC(value)
            Return
        End Set
    End Property

    Public Const EncodingScheme As String = "ZalreroTrl-128"
    Public Const UriTagType As String = "zalrerotrl-128"

    Private Const RegexPattern_FilterValue As String = "[0-2]"

    ''' <summary>
    ''' Bits 127 to 124; the setter passes MinTagType to MaxTagType (1 to 15) as the allowed range.
    ''' </summary>
    Public Property Tag_Type() As TagType
        Get
            Return CType(GetEPCField("TagType", 127, 124), TagType)
        End Get
        Set(ByVal value As TagType)
            SetEPCField("TagType", 127, 124, MinTagType, MaxTagType, CType(value, ULong))
        End Set
    End Property

    ''' <summary>
    ''' Bits 123 to 104, 20 bits that must hold zero: both accessors pass 0 to 0 as the range, and
    ''' IsValid rejects any other value.
    ''' </summary>
    Public Property Reserved_1() As Byte
        Get
            Return CType(GetEPCField("Reserved_1", 123, 104, 0, 0), Byte)
        End Get
        Set(ByVal value As Byte)
            SetEPCField("Reserved_1", 123, 104, 0, 0, CType(value, ULong))
        End Set
    End Property

    ''' <summary>
    ''' Joins the parts into 17 characters with VIN_3 zero-padded, so VIN_1 = 1, VIN_2 =
    ''' "ABCDEFGHJK" and VIN_3 = 123 give "1ABCDEFGHJK000123". The setter needs at least 17
    ''' characters, ignores any beyond them, and writes the parts in order, so a failure in a later
    ''' part leaves earlier parts already changed.
    ''' </summary>
    Public Property VIN() As String
        Get
            Return VIN_1.ToString + VIN_2 + VIN_3.ToString.PadLeft(6, "0"c)
        End Get
        Set(ByVal value As String)
            VIN_1 = CType(value.Substring(0, 1), Integer)
            VIN_2 = value.Substring(1, 10)
            VIN_3 = CType(value.Substring(11, 6), Integer)
        End Set
    End Property

    ''' <summary>
    ''' Bits 103 to 100; this setter passes no range, while IsValid later requires 1 to 9.
    ''' </summary>
    Public Property VIN_1() As Integer
        Get
            Return CType(GetEPCField("VIN_1", 103, 100), Integer)
        End Get
        Set(ByVal value As Integer)
            SetEPCField("VIN_1", 103, 100, CType(value, ULong))
        End Set
    End Property

    ''' <summary>
    ''' Bits 99 to 20 hold 80 bits, read as ten 8-bit characters through DecodeVIN2 and written
    ''' through EncodeVIN2.
    ''' </summary>
    Public Property VIN_2() As String
        Get
            Return GetEPCField("VIN 2", 99, 20, 8, AddressOf DecodeVIN2)
        End Get
        Set(ByVal value As String)
            SetEPCField("VIN 2", 99, 20, 8, AddressOf EncodeVIN2, value)
        End Set
    End Property

    ''' <summary>
    ''' Twenty bits could hold up to 1,048,575, but the allowed range is 1 to 999,999, so the value
    ''' always fits the six padded digits in VIN.
    ''' </summary>
    Public Property VIN_3() As Integer
        Get
            Return CType(GetEPCField("VIN 3", 19, 0), Integer)
        End Get
        Set(ByVal value As Integer)
            SetEPCField("VIN 3", 19, 0, CType(value, ULong))
        End Set
    End Property


    Public Const UriRegexPatternPrefix As String = "urn:napex:tag:" + UriTagType + ":"

    Private Const RegexPattern_TagType As String = "([1-9]|1[0-5])"
    Private Const RegexPattern_VIN1 As String = "([0-9])"
    Private Const RegexPattern_VIN2 As String = "([A-Za-z0-9]{10})"
    ''' <summary>
    ''' Six digits with leading zeros, every value except 000000, which is the 1 to 999,999 range.
    ''' </summary>
    Private Const RegexPattern_VIN3 As String = "(00000[1-9]|0000[1-9][0-9]|000[1-9][0-9]{2}|00[1-9][0-9]{3}|0[1-9][0-9]{4}|[1-9][0-9]{5})"
    Public Const UriRegexPatternTagBody As String = RegexPattern_FilterValue + "\." + RegexPattern_TagType + "\." + RegexPattern_VIN1 + "\." + RegexPattern_VIN2 + "\." + RegexPattern_VIN3
    ''' <summary>
    ''' The prefix is matched case-insensitively and the body case-sensitively, so
    ''' "URN:NAPEX:TAG:ZalreroTrl-128:2.4.1.ABCDEFGHJK.000123" matches.
    ''' </summary>
    Public Const UriRegexPatternTag As String = "^(?i)" + UriRegexPatternPrefix + "(?-i)" + UriRegexPatternTagBody + "$"
    ''' <summary>
    ''' The same body with only the tag-type name in front and no urn prefix.
    ''' </summary>
    Public Const UriRegexPatternTagShort As String = "^(?i)" + UriTagType + ":" + "(?-i)" + UriRegexPatternTagBody + "$"
#End Region

#Region " Unique data "

    ''' <summary>
    ''' The filter value is left out, so two tags that differ only in filter give the same string.
    ''' </summary>
    Public ReadOnly Property UniqueData() As String
        Get
            Return String.Format("{0}.{1}", Tag_Type.ToString(), VIN)
        End Get
    End Property

    ''' <summary>
    ''' An argument that is not an NApexTag reaches Compare as Nothing.
    ''' </summary>
    Public Shadows Function CompareTo(ByVal obj As Object) As Integer
        Return Compare(Me, TryCast(obj, NApexTag))
    End Function

    ''' <summary>
    ''' Equality is defined by the same comparison as ordering, so Equals and CompareTo always
    ''' agree.
    ''' </summary>
    Public Function Equals(ByVal other As ZalreroTrl128) As Boolean Implements IEquatable(Of ZalreroTrl128).Equals
        Return Compare(Me, other) = 0
    End Function

    Public Shadows Function CompareTo(ByVal other As ZalreroTrl128) As Integer Implements IComparable(Of ZalreroTrl128).CompareTo
        Return Compare(Me, other)
    End Function

    Public Shadows Shared Function Compare(ByVal v1 As NApexTag, ByVal v2 As NApexTag) As Integer
        Return EPCMemory.Compare(v1, v2)
    End Function


#End Region

#Region " String "

#End Region

#Region " Constructors "


    Public Sub New(ByVal ZalreroTrlTag As ZalreroTrl128)
        Me.New(ZalreroTrlTag.ProtocolControl, ZalreroTrlTag.GetEPCData())
    End Sub

    Public Sub New(ByVal epcTag As EPCEncoding)
        Me.New(CType(epcTag, EPCMemory).ProtocolControl, CType(epcTag, EPCMemory).GetEPCData())
    End Sub

    ''' <summary>
    ''' The base constructor gets the AFI, then setting FilterValue rewrites the protocol-control
    ''' word. The VIN is split as in the VIN setter, so it needs at least 17 characters with numeric
    ''' first and last six.
    ''' </summary>
    Public Sub New(ByVal FilterValue As FilterValues, ByVal Tag_Type As TagType, ByVal VIN As String)
        MyBase.New(NumBits, FilterValueToAFI(FilterValue))
        Me.FilterValue = FilterValue
        Me.Tag_Type = Tag_Type
        VIN_1 = CType(VIN.Substring(0, 1), Integer)
        VIN_2 = VIN.Substring(1, 10)
        VIN_3 = CType(VIN.Substring(11, 6), Integer)
    End Sub

#End Region

#Region " TDS Conversions "

    ''' <summary>
    ''' Expects nine words: the protocol-control word, then eight EPC words for 128 bits. Any other
    ''' length yields Nothing rather than an exception.
    ''' </summary>
    Public Shared Function TryConvertTagDataToZalreroTrl128(ByVal Data() As UInt16) As ZalreroTrl128
        If Data Is Nothing Then Return Nothing

        If Data.Length <> 9 Then
            Return Nothing
        End If

        Dim Gen2PC As UInt16 = Data(0)

        Dim EPCData() As UInt16 = ArrayEx.GetSubset(Data, 1, 8)
        Return TryConvertTagDataToZalreroTrl128(Gen2PC, EPCData)
    End Function

    Public Shared Function TryConvertTagDataToZalreroTrl128(ByVal Gen2PC As UInt16, ByVal EPCData As UInt16()) As ZalreroTrl128
        If EPCData Is Nothing Then Return Nothing
        If EPCData.Length <> 8 Then Return Nothing ' Invalid Length

        ' The factory may build a different tag type from the same words; TryCast turns that into
        ' Nothing.
        Return TryCast(TryConvertTagDataToEPCEncoding(Gen2PC, EPCData), ZalreroTrl128)
    End Function

    Public Shared Function TryConvertTagHexToZalreroTrl128(ByVal HexString As String) As ZalreroTrl128
        If String.IsNullOrEmpty(HexString) Then Return Nothing

        Return TryCast(TryConvertTagHexToEPCEncoding(HexString), ZalreroTrl128)
    End Function

    Public Shared Function TryConvertRawURItoZalreroTrl128(ByVal RawURI As String) As ZalreroTrl128
        If String.IsNullOrEmpty(RawURI) Then Return Nothing
        Return TryCast(TryConvertRawURIToEPCEncoding(RawURI), ZalreroTrl128)
    End Function


    Public Shared Function TryConvertTagHexToEPCEncoding(ByVal TagHex As String) As EPCEncoding
        ' Any exception from parsing is swallowed and reported as Nothing.
        Try
            Dim enc As EPCEncoding = Nothing
            EPCEncodingFactory.TryParseHex(TagHex, enc)
            Return enc
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function TryConvertTagDataToEPCEncoding(ByVal Gen2PC As UInt16, ByVal EPCData() As UInt16) As EPCEncoding
        Try
            ' Four hex digits for the PC, a dot, then four per EPC word with no separator, e.g. PC
            ' &H1234 with words &H0001 and &H00AB gives "1234.000100AB".
            Dim TagHex As String = Gen2PC.ToString("X4") + "." + ArrayEx.AsString(EPCData, "X4", "")
            Dim enc As EPCEncoding = Nothing
            EPCEncodingFactory.TryParseHex(TagHex, enc)
            Return enc

        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    Public Shared Function TryConvertRawURIToEPCEncoding(ByVal RawURI As String) As EPCEncoding
        Try
            Dim enc As EPCEncoding = Nothing
            EPCEncodingFactory.TryParseRawUri(RawURI, enc)
            Return enc

        Catch ex As Exception
            Return Nothing
        End Try
    End Function


#End Region

#Region " Parsing functions "
    Public Shared Function ParseTagEncodingURI(ByVal Uri As String) As ZalreroTrl128

        ' A short-form URI gets the NApex prefix prepended so both forms go through the full
        ' pattern below.
        If Regex.IsMatch(Uri, UriRegexPatternTagShort) Then
            Uri = UriNApexTagTypePrefix + Uri
        End If


        Dim rawURIRegEx As Match = Regex.Match(Uri, UriRegexPatternTag)
        If rawURIRegEx.Success Then

            ' The full prefix has four colon-separated parts, so the dotted body is at index 4.
            Dim parts() As String = Uri.Split(CType(":", Char))


            ' The body splits into filter, tag type and the three VIN parts, e.g.
            ' "2.4.1.ABCDEFGHJK.000123" gives VIN "1ABCDEFGHJK000123".
            Dim uriParts() As String = parts(4).Split(CType(".", Char))

            ' Filter and tag type are numeric text here; the regex match guarantees they convert.
            Dim FilterValue As FilterValues = CType(uriParts(0), FilterValues)
            Dim Tag_Type As String = uriParts(1)
            Dim _VIN As String = uriParts(2) + uriParts(3) + uriParts(4)

            Try
                Return New ZalreroTrl128(FilterValue, CType(Tag_Type, TagType), _VIN)

            Catch ex As Exception
                Throw ex
            End Try
        Else
            ' A URI that matches neither form throws; TryParseTagEncodingURI turns this into
            ' False.
            Throw New EPCUriInvalidException(EncodingScheme, Uri)
        End If
    End Function

    ''' <summary>
    ''' Any exception from parsing or construction gives False with Tag set to Nothing.
    ''' </summary>
    Public Shared Function TryParseTagEncodingURI(ByVal Str As String, ByRef Tag As ZalreroTrl128) As Boolean
        Try
            Tag = ParseTagEncodingURI(Str)
            Return True

        Catch ex As Exception
            Tag = Nothing
            Return False
        End Try
    End Function

#End Region

#Region " AFI/Filter Value translation "
    Public Shared Function FilterValueToAFI(ByVal FilterValue As FilterValues) As Byte
        ' Filter 2 gives &H08 Or 2 = &H0A.
        Return CType(&H8 Or FilterValue, Byte)
    End Function

    Public Shared Function AFIToFilterValue(ByVal AFI As Byte) As FilterValues
        ' Only bit &H08 is cleared, so &H0A gives 2 but &H1A gives 18, which ValidateFilterValue
        ' rejects.
        Return CType(AFI And Not &H8, FilterValues)
    End Function
#End Region

#Region " Gen2PC translation "
    Public Shared Function FilterValueToGen2PC(ByVal FilterValue As FilterValues) As UInt16
        ' The word carries the word count for 128 bits, the toggle bit set, and the filter's AFI.
        Return Functions.EncodeProtocolControl(Functions.WordsForNumBits(NumBits), True, FilterValueToAFI(FilterValue))
    End Function

    Public Shared Function Gen2PCToFilterValue(ByVal Gen2PC As UInt16) As FilterValues
        Return AFIToFilterValue(Functions.GetAFIFromPC(Gen2PC))
    End Function

    ''' <summary>
    ''' All three checks must pass: word count for 128 bits, toggle bit set, and a filter of 0 to 7
    ''' after clearing &amp;H08; AFI &amp;H1A fails the last.
    ''' </summary>
    Public Shared Function IsValidGen2PC(ByVal Gen2PC As UInt16) As Boolean
        If Functions.GetNumWordsFromPC(Gen2PC) <> Functions.WordsForNumBits(NumBits) Then Return False
        If Not Functions.GetNSIToggleBitFromPC(Gen2PC) Then Return False

        Dim AFI As Byte = Functions.GetAFIFromPC(Gen2PC)
        Try
            ValidateFilterValue(AFIToFilterValue(AFI))
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

#End Region

    ''' <summary>
    ''' Fields are checked from the highest bits down, and checking stops at the first failure. A
    ''' VIN 2 decode exception counts as invalid, not as an error.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim _IsValid As Boolean = True

        _IsValid = IsEPCFieldInRange("TagType", 127, 124, MinTagType, MaxTagType)

        If _IsValid Then _IsValid = IsEPCFieldInRange("Reserved_1", 123, 104, 0, 0)

        If _IsValid Then _IsValid = IsEPCFieldInRange("VIN 1", 103, 100, MinVIN1Value, MaxVIN1Value)

        If _IsValid Then
            Try
                _IsValid = IsVIN2Valid(GetEPCField("VIN 2", 99, 20, 8, AddressOf DecodeVIN2))
            Catch ex As Exception
                _IsValid = False
            End Try
        End If

        If _IsValid Then _IsValid = IsEPCFieldInRange("VIN 3", 19, 0, MinVIN3Value, MaxVIN3Value)


        Return _IsValid
    End Function


    Public Overrides Function GetEncodingString() As String
        ' The filter prints as its number through the D format, while the tag type prints by enum
        ' name.
        Return String.Format("{0:D}.{1}.{2}", FilterValue, Tag_Type.ToString(), VIN)
    End Function

    Public Function GetDisplayString() As String
        Return String.Format("{0}.{1}", Tag_Type.ToString(), VIN)
    End Function

    Public Function GetDecodedString() As String
        ' Prefixes the encoding string with the lower-case tag-type name and a colon.
        Return UriTagType + ":" + GetEncodingString()
    End Function


#Region " Specialization "

#Region " Template implementation "
    Protected Overrides ReadOnly Property _EncodingScheme() As String
        Get
            Return EncodingScheme
        End Get
    End Property

    Protected Overrides ReadOnly Property _UriTagType() As String
        Get
            Return UriTagType
        End Get
    End Property

#End Region

#End Region

#Region " Current properties "

#End Region

#Region " Parts "
    Public Const MinFilterValue As Byte = 0
    Public Const MaxFilterValue As Byte = 7

    Protected Shared Sub ValidateFilterValue(ByVal FilterValue As FilterValues)
        ' FilterValues is a Byte enum and cannot be negative, so only the upper bound can fail.
        If (FilterValue < MinFilterValue Or FilterValue > MaxFilterValue) Then
            Throw New EPCFieldOutOfRangeException(EncodingScheme, "Filter Value", FilterValue, MinFilterValue, MaxFilterValue)
        End If

    End Sub

#Region " Tag Type "
    Public Const MinTagType As Short = 1
    Public Const MaxTagType As Short = &HF
#End Region

#Region " Encoded 'VIN_1' field "

    Public Const MinVIN1Value As Integer = 1
    Public Const MaxVIN1Value As Integer = 9

#End Region

#Region " Encoded 'VIN_2' field "

    Public Const MinVIN2Char As Byte = 48
    Public Const MaxVIN2Char As Byte = 122
    Public Const MaxVIN2Length As Byte = 10

    ''' <summary>
    ''' Exactly ten ASCII letters or digits; any other length fails.
    ''' </summary>
    Protected Shared Function IsVIN2Valid(ByVal _VIN2 As String) As Boolean

        Return Regex.IsMatch(_VIN2, "^([A-Za-z0-9]{10})$")

    End Function

    ''' <summary>
    ''' True only when decoding succeeds and gives a non-empty string; every exception becomes
    ''' False.
    ''' </summary>
    Protected Shared Function IsVIN2Valid(ByVal Encoded_VIN2() As Byte) As Boolean
        Dim _IsValid As Boolean = False

        Try
            Dim _Part As String = String.Empty

            _Part = DecodeVIN2(Encoded_VIN2)

            If Not String.IsNullOrEmpty(_Part) Then
                _IsValid = True
            End If
        Catch ex As Exception
            _IsValid = False
        End Try

        Return _IsValid
    End Function

    ''' <summary>
    ''' After the checks, every character is ASCII, so UTF-8 gives exactly ten bytes, matching the
    ''' 80-bit field.
    ''' </summary>
    Protected Shared Function EncodeVIN2(ByVal _Part As String) As Byte()
        If String.IsNullOrEmpty(_Part) Then Throw New EPCFieldInvalidException(EncodingScheme, "VIN 2", _Part, "is Empty")
        If _Part.Length < 10 Then Throw New EPCFieldInvalidException(EncodingScheme, "VIN 2", _Part, "is Too Short")
        If _Part.Length > 10 Then Throw New EPCFieldInvalidException(EncodingScheme, "VIN 2", _Part, "is Too Long")
        If Not Regex.IsMatch(_Part, "^([A-Za-z0-9]{10})$") Then Throw New EPCFieldInvalidException(EncodingScheme, "VIN 2", _Part)

        Return System.Text.Encoding.UTF8.GetBytes(_Part)
    End Function

    Protected Shared Function DecodeVIN2(ByVal Encoded_VIN2() As Byte) As String
        If Encoded_VIN2 Is Nothing Then Throw New EPCFieldInvalidException(EncodingScheme, "VIN 2", Encoded_VIN2, " is Empty")

        Dim _Part As String = String.Empty

        Try
            ' Encoding.UTF8 replaces invalid byte sequences rather than throwing, so such bytes
            ' are rejected by the pattern check below instead.
            _Part = System.Text.Encoding.UTF8.GetString(Encoded_VIN2)

        Catch ex As Exception
            Throw New EPCFieldInvalidException(EncodingScheme, "VIN 2", Encoded_VIN2, "VIN 2 has Invalid Character(s)")
        End Try

        If Not IsVIN2Valid(_Part) Then Throw New EPCFieldInvalidException(EncodingScheme, "VIN 2", Encoded_VIN2, "Decoded VIN 2 is Invalid")

        Return _Part
    End Function

    Public Const MinVIN3Value As Integer = 1
    Public Const MaxVIN3Value As Integer = 999999

#End Region


#End Region

#Region " Construction "

    ''' <summary>
    ''' Goes through the checked constructor below with a fixed protocol-control word and eight zero
    ''' EPC words.
    ''' </summary>
    Protected Friend Sub New()
        Me.New(CType(&H4508, UInt16), New UInt16() {0, 0, 0, 0, 0, 0, 0, 0})
        Return
    End Sub

    Protected Friend Sub New(ByVal Gen2PC As UInt16, ByVal EPCData() As UInt16)
        MyBase.New()
        ' The AFI is checked before InitNApexTag, so a bad protocol-control word throws before any
        ' tag data is set.
        Dim AFI As Byte = Functions.GetAFIFromPC(Gen2PC)

        ' This range must stay in step with ZalreroTrl128Factory.IsValidAFI.
        Select Case AFI
            Case &H8 To &HA
            Case Else : Throw New ArgumentException(String.Format("Invalid Gen2PC ({0:X4}) for EPC Tag (AFI = {1:X2}).", Gen2PC, AFI), "Gen2PC")
        End Select

        Me.InitNApexTag(NumBits, Gen2PC, EPCData)
    End Sub

#End Region

End Class
