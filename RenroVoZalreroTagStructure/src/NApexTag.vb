Imports RenleTro.RFID.EPCglobal.TDS

Namespace NApex

    ''' <summary>
    ''' Base of the tags coded under an AFI and named by the napex tag URI,
    ''' urn:napex:tag:[tag type]:[encoding string].
    ''' </summary>
    <CLSCompliant(False)>
    Public MustInherit Class NApexTag
        Inherits NonEPCTag

        ''' <summary>Start of every napex tag URI (urn:napex:tag:)</summary>
        Public Const UriNApexTagTypePrefix As String = "urn:napex:tag:"

        Protected Sub New()
        End Sub

        ''' <summary>NumBits of zero data under a PC with the toggle set and the given AFI.</summary>
        Protected Sub New(ByVal NumBits As Integer, ByVal AFI As Byte)
            MyBase.New(NumBits, AFI)
        End Sub

        Protected Sub InitNApexTag(ByVal NumBits As Integer, ByVal Gen2PC As UInt16, ByVal EPCData() As UInt16)
            InitEPCMemory(NumBits, Gen2PC, EPCData)
        End Sub

        Protected MustOverride ReadOnly Property _EncodingScheme As String

        Protected MustOverride ReadOnly Property _UriTagType As String

        Public Overrides Function GetTagUriString() As String
            Return UriNApexTagTypePrefix & _UriTagType & ":" & GetEncodingString()
        End Function

        Public Overrides Function ToString() As String
            Return GetTagUriString()
        End Function

    End Class

End Namespace
