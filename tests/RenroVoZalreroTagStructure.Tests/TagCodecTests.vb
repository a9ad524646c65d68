Public Class TagCodecTests

    Shared Sub New()
        Zalrero128Factory.Register()
        ZalreroTrl128Factory.Register()
    End Sub

    ' Encodes from fields, checks the bit layout, then decodes from PC+words, hex, raw URI and tag URI.
    Private Shared Sub AssertRoundTrips(Of T As EPCMemory)(tag As T, pc As UShort, epcHex As String, tagUri As String,
                                                         fromData As Func(Of UShort(), T), fromHex As Func(Of String, T),
                                                         fromRaw As Func(Of String, T), parseUri As Func(Of String, T))
        Assert.Equal($"{pc:X4}.{epcHex}", tag.GetHexStringFull())
        Dim words = tag.GetEPCData()
        For Each decoded In {fromData({pc}.Concat(words).ToArray()), fromHex(tag.GetHexStringFull()),
                             fromRaw($"urn:epc:raw:128.x{pc And &HFF:X2}.x{epcHex}"), parseUri(tagUri)}
            Assert.NotNull(decoded)
            Assert.Equal(tag.GetHexStringFull(), decoded.GetHexStringFull())
        Next
        Dim parsed As EPCEncoding = Nothing
        Assert.True(EPCEncodingFactory.TryParse(tagUri, parsed))
        Assert.IsType(Of T)(parsed)
    End Sub

    <Fact>
    Public Sub HinTagEncodesAndDecodesInEveryForm()
        Dim tag As New Zalrero128(Zalrero128.FilterValues.Grouping, Zalrero128.TagType.Fiberglass, "ABC12345D678")
        AssertRoundTrips(tag, &H4109US, "3000000000000000020A1218C0E512A6", "urn:napex:tag:zalrero-128:1.3.ABC.12345.D.678",
                         AddressOf Zalrero128.TryConvertTagDataToZalrero128, AddressOf Zalrero128.TryConvertTagHexToZalrero128,
                         AddressOf Zalrero128.TryConvertRawURItoZalrero128, AddressOf Zalrero128.ParseTagEncodingURI)
        Dim back = Zalrero128.TryConvertTagHexToZalrero128(tag.GetHexStringFull())
        Assert.Equal(("ABC12345D678", Zalrero128.TagType.Fiberglass, Zalrero128.FilterValues.Grouping), (back.HIN, back.Tag_Type, back.FilterValue))
        Assert.Equal("urn:napex:tag:zalrero-128:1.Fiberglass.ABC12345D678", back.GetTagUriString())
        Assert.Equal(tag, Zalrero128.ParseTagEncodingURI("zalrero-128:1.3.ABC.12345.D.678"))
        For Each hin In {"ZAL10001A626", "ZAL01050A105"}
            Dim pontoon As New Zalrero128(Zalrero128.FilterValues.SingleItem, Zalrero128.TagType.Pontoon, hin)
            Assert.Equal(pontoon, Zalrero128.ParseTagEncodingURI($"urn:napex:tag:zalrero-128:0.1.ZAL.{pontoon.HIN_2}.A.{pontoon.HIN_4}"))
        Next
        Assert.Null(ZalreroTrl128.TryConvertTagHexToZalreroTrl128(tag.GetHexStringFull()))
    End Sub

    <Fact>
    Public Sub VinTagEncodesAndDecodesInEveryForm()
        Dim tag As New ZalreroTrl128(ZalreroTrl128.FilterValues.Pallet, ZalreroTrl128.TagType.Trailer, "5ABCDEFGHJK000123")
        AssertRoundTrips(tag, &H410AUS, "400000541424344454647484A4B0007B", "urn:napex:tag:zalrerotrl-128:2.4.5.ABCDEFGHJK.000123",
                         AddressOf ZalreroTrl128.TryConvertTagDataToZalreroTrl128, AddressOf ZalreroTrl128.TryConvertTagHexToZalreroTrl128,
                         AddressOf ZalreroTrl128.TryConvertRawURItoZalreroTrl128, AddressOf ZalreroTrl128.ParseTagEncodingURI)
        Dim back = ZalreroTrl128.TryConvertRawURItoZalreroTrl128("urn:epc:raw:128.x0A.x400000541424344454647484A4B0007B")
        Assert.Equal(("5ABCDEFGHJK000123", ZalreroTrl128.TagType.Trailer, ZalreroTrl128.FilterValues.Pallet), (back.VIN, back.Tag_Type, back.FilterValue))
        Assert.Null(Zalrero128.TryConvertTagHexToZalrero128(tag.GetHexStringFull()))
    End Sub

    <Fact>
    Public Sub ReservedBitsWrongPcAndBadUrisAreRefused()
        Dim hinTag = New Zalrero128(Zalrero128.FilterValues.SingleItem, Zalrero128.TagType.Pontoon, "ABC12345D678")
        ' Reserved_1 is bits 123..59 (65 bits): its top bit (word 0) and its bottom bit (word 4).
        For Each bit In {(0, &H800US), (4, &H800US)}
            Dim words = hinTag.GetEPCData()
            words(bit.Item1) = words(bit.Item1) Or bit.Item2
            Assert.Null(Zalrero128.TryConvertTagDataToZalrero128(hinTag.ProtocolControl, words))
            Assert.IsType(Of EPCMemory)(EPCEncodingFactory.Create(hinTag.ProtocolControl, words))
        Next
        Dim vinWords = New ZalreroTrl128(ZalreroTrl128.FilterValues.SingleItem, ZalreroTrl128.TagType.Trailer, "5ABCDEFGHJK000123").GetEPCData()
        vinWords(1) = vinWords(1) Or &H100US ' Reserved_1 bit 104
        Assert.Null(ZalreroTrl128.TryConvertTagDataToZalreroTrl128(&H4108US, vinWords))
        ' Wrong length in the PC, toggle bit clear, AFI outside 8..A.
        For Each pc In {&H3908US, &H4008US, &H410BUS}
            Assert.Null(Zalrero128.TryConvertTagDataToZalrero128(pc, hinTag.GetEPCData()))
        Next
        Dim parsed As Zalrero128 = Nothing
        Assert.False(Zalrero128.TryParseTagEncodingURI("urn:napex:tag:zalrero-128:4.1.ABC.12345.D.678", parsed))
        ' Filter 3 gives an AFI outside 8..A, which the tag's own PC check refuses.
        Assert.False(Zalrero128.TryParseTagEncodingURI("urn:napex:tag:zalrero-128:3.1.ABC.12345.D.678", parsed))
        Assert.Throws(Of EPCUriInvalidException)(Function() ZalreroTrl128.ParseTagEncodingURI("urn:napex:tag:zalrerotrl-128:3.4.5.ABCDEFGHJK.000123"))
        Assert.Throws(Of EPCUriInvalidException)(Function() ZalreroTrl128.ParseTagEncodingURI("urn:napex:tag:zalrerotrl-128:1.4.5.ABCDEFGHJK.000000"))
        Assert.Null(Zalrero128.TryConvertRawURItoZalrero128("urn:epc:raw:96.x09.x3000000000000000020A1218"))
        Assert.Throws(Of EPCFieldOutOfRangeException)(Sub() hinTag.Tag_Type = 0)
    End Sub

End Class
