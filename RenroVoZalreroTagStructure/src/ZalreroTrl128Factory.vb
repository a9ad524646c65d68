Option Strict On
Option Explicit On

Imports RenleTro.RFID.EPCglobal.TDS
Imports System.Text.RegularExpressions
Imports RenleTro.Utility

''' <summary>
''' A single shared instance that sorts raw words and URIs into ZalreroTrl128 tags for the shared
''' tag factory.
''' </summary>
<CLSCompliant(False)>
Public Class ZalreroTrl128Factory
    Inherits NonEPCTagSubFactory

    Protected Shared mInstance As New ZalreroTrl128Factory()

    Public Shared ReadOnly Property Instance() As ZalreroTrl128Factory
        Get
            Return ZalreroTrl128Factory.mInstance
        End Get
    End Property

    ''' <summary>
    ''' The shared factory is not given this sub-factory until Register runs.
    ''' </summary>
    Public Shared Sub Register()
        NonEPCTagFactory.Register(ZalreroTrl128Factory.mInstance)
    End Sub

    Public Overrides Function IsValidAFI(ByVal AFI As Byte) As Boolean
        Select Case AFI
            ' This keeps to the same &H08 to &H0A range as the ZalreroTrl128 constructor, which
            ' is filters 0 to 2.
            Case &H8 To &HA
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Overrides Function IsValidTagEncoding(ByVal Uri As String) As Boolean
        ' Only the full "urn:napex:tag:" form is accepted here, although ParseTagEncodingUri also
        ' takes the short form.
        Return Regex.IsMatch(Uri, ZalreroTrl128.UriRegexPatternTag)
    End Function

    Public Overrides Function Create(ByVal Gen2PC As UShort, ByVal EPCData() As UShort) As NonEPCTag
        Return Create(-1, Gen2PC, EPCData)
    End Function

    ''' <summary>
    ''' NumBits is not read here. The PC word check decides the size.
    ''' </summary>
    Public Overrides Function Create(ByVal NumBits As Integer, ByVal Gen2PC As UShort, ByVal EPCData() As UShort) As NonEPCTag
        If Not ZalreroTrl128.IsValidGen2PC(Gen2PC) Then Return Nothing

        Dim _Tag As New ZalreroTrl128(Gen2PC, EPCData)
        ' An invalid PC word or field gives Nothing rather than a half-valid tag.
        If Not _Tag.IsValid() Then _Tag = Nothing
        Return _Tag
    End Function

    Public Overrides Function ParseTagEncodingUri(ByVal Uri As String) As NonEPCTag
        Return ZalreroTrl128.ParseTagEncodingURI(Uri)
    End Function


    ''' <summary>
    ''' Protected, so other code gets the factory only through Instance.
    ''' </summary>
    Protected Sub New()
        MyBase.New()
        Return
    End Sub
End Class
