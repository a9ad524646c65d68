' Holds a station's configuration as a data contract and gives it value equality. The IPAddress
' property normalizes every assignment through FormatIPAddress and stores the result in
' mIPAddress, which the copy constructor reads directly. Compare drives CompareTo and the = and <>
' operators, so all three agree on which fields count.
Imports System.Runtime.Serialization

<Serializable(),
DataContract(),
DebuggerDisplay("{ToString(),nq}")>
Public Class StationMaster
    Inherits CoreMessage

    <DataMember(Order:=0, IsRequired:=True)>
    Public Name As String = Nothing
    <DataMember(Order:=1, IsRequired:=True)>
    Public StationType As String = Nothing
    <DataMember(Order:=2, IsRequired:=False)>
    Public Description As String = Nothing
    <DataMember(Order:=3, IsRequired:=False)>
    Public CreationDate As Date
    <DataMember(Order:=4, IsRequired:=False)>
    Public ActivationKey As String

    ''' <summary>
    ''' Only the property is a data member, so deserialization goes through the setter and incoming
    ''' addresses are normalized too.
    ''' </summary>
    <DataMember(Order:=5, IsRequired:=True)>
    Public Property IPAddress() As String
        Set(ByVal Value As String)
            ' A malformed or Nothing value is stored as Nothing rather than as typed. For example,
            ' "0:0:0:0:0:0:0:1" is stored as "::1".
            mIPAddress = FormatIPAddress(Value)
        End Set
        Get
            Return mIPAddress
        End Get
    End Property

    <DataMember(Order:=6, IsRequired:=False)>
    Public AuthToken As String = Nothing

    <DataMember(Order:=7, IsRequired:=False)>
    Public AuthTimestamp As Date

    <DataMember(Order:=8, IsRequired:=False)>
    Public LicenseKey As String

    ''' <summary>
    ''' Not a data member, so it is left out of serialized messages, and the copy constructor does
    ''' not copy it either.
    ''' </summary>
    Public subscriber As ICoreServiceEvents

    Protected mIPAddress As String = Nothing

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Sets ErrCode and ErrMsg directly instead of going through the base constructor.
    ''' </summary>
    Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
        Me.ErrCode = ErrCode
        Me.ErrMsg = ErrMsg
    End Sub

    Public Sub New(ByVal Name As String, ByVal Description As String, ByVal IPAddress As String)
        Me.Name = Name
        Me.Description = Description
        Me.IPAddress = IPAddress
    End Sub

    ''' <summary>
    ''' Copies mIPAddress without parsing it again and also copies the error fields. The subscriber
    ''' field stays Nothing.
    ''' </summary>
    Public Sub New(ByVal StnMaster As StationMaster)
        Name = StnMaster.Name
        StationType = StnMaster.StationType
        Description = StnMaster.Description
        CreationDate = StnMaster.CreationDate
        ActivationKey = StnMaster.ActivationKey
        mIPAddress = StnMaster.mIPAddress
        AuthToken = StnMaster.AuthToken
        AuthTimestamp = StnMaster.AuthTimestamp
        LicenseKey = StnMaster.LicenseKey

        ErrCode = StnMaster.ErrCode
        ErrMsg = StnMaster.ErrMsg
    End Sub

    Public Overrides Function ToString() As String
        Return String.Join(", ", New String() {Name, StationType, Description, IPAddress, CreationDate.ToString()})
    End Function

    ''' <summary>
    ''' IPAddress.Parse throws on Nothing or malformed text, and the catch turns both cases into
    ''' Nothing.
    ''' </summary>
    Protected Shared Function FormatIPAddress(ByVal IPAddress As String) As String
        Try
            Return Net.IPAddress.Parse(IPAddress).ToString
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Compares eight fields, leaving out CreationDate, subscriber and the error fields. VB string
    ''' equality treats Nothing and an empty string as equal. And evaluates every term and both
    ''' arguments are dereferenced, so neither argument may be Nothing.
    ''' </summary>
    Public Shared Function Compare(ByVal sc1 As StationMaster, ByVal sc2 As StationMaster) As Boolean
        Dim tmpRslt1, tmpRslt2, tmpRslt3, tmpRslt4, tmpRslt5, tmpRslt6, tmpRslt7, tmpRslt8 As Boolean

        tmpRslt1 = sc1.Name = sc2.Name
        tmpRslt2 = sc1.StationType = sc2.StationType

        tmpRslt3 = sc1.Description = sc2.Description
        tmpRslt4 = sc1.IPAddress = sc2.IPAddress
        tmpRslt5 = sc1.ActivationKey = sc2.ActivationKey
        tmpRslt6 = sc1.AuthToken = sc2.AuthToken
        tmpRslt7 = sc1.AuthTimestamp = sc2.AuthTimestamp
        tmpRslt8 = sc1.LicenseKey = sc2.LicenseKey

        Return tmpRslt1 And tmpRslt2 And tmpRslt3 And tmpRslt4 And tmpRslt5 And tmpRslt6 And tmpRslt7 And tmpRslt8
    End Function

    Public Function CompareTo(ByVal StnConfig As StationMaster) As Boolean
        Return Compare(Me, StnConfig)
    End Function

    ''' <summary>
    ''' Calls through the left operand, so Nothing on the left raises NullReferenceException instead
    ''' of returning False.
    ''' </summary>
    Public Shared Operator =(ByVal sc1 As StationMaster, ByVal sc2 As StationMaster) As Boolean
        Return sc1.CompareTo(sc2)
    End Operator

    Public Shared Operator <>(ByVal sc1 As StationMaster, ByVal sc2 As StationMaster) As Boolean
        Return Not sc1.CompareTo(sc2)
    End Operator

End Class
