' Holds a station's run state, its uptime plus the online, enabled and running flags, as a data
' contract with value equality. Copy and Reset change the instance in place, so any object holding
' a reference to it, such as StationInfo.StnStatus, sees the new values.
Imports System.Runtime.Serialization

<Serializable(),
DataContract(),
DebuggerDisplay("{ToString(),nq}")>
Public Class StationStatus
    <DataMember(Order:=0)>
    Public UpTime As TimeSpan
    <DataMember(Order:=1)>
    Public IsOnLine As Boolean
    <DataMember(Order:=2)>
    Public IsEnabled As Boolean
    <DataMember(Order:=3)>
    Public IsRunning As Boolean

    Public Sub New()
    End Sub

    ''' <summary>
    ''' There is no parameter for IsOnLine, so it is set True whatever the other arguments are.
    ''' </summary>
    Public Sub New(ByVal UpTime As TimeSpan, ByVal IsEnabled As Boolean, ByVal IsRunning As Boolean)
        Me.UpTime = UpTime
        Me.IsOnLine = True
        Me.IsEnabled = IsEnabled
        Me.IsRunning = IsRunning
    End Sub

    ''' <summary>
    ''' Overwrites this instance rather than returning a new one, so the argument must not be
    ''' Nothing.
    ''' </summary>
    Public Sub Copy(ByVal StnStatus As StationStatus)
        UpTime = StnStatus.UpTime
        IsOnLine = StnStatus.IsOnLine
        IsEnabled = StnStatus.IsEnabled
        IsRunning = StnStatus.IsRunning
    End Sub

    Public Sub Reset()
        UpTime = TimeSpan.Zero
        IsOnLine = False
        IsEnabled = False
        IsRunning = False
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("{0}, {1}, {2}", If(IsOnLine = True, "On-Line", "Off-Line"), If(IsEnabled = True, "Enabled", "Disabled"), If(IsRunning = True, "Running", "NOT Running"))
    End Function

    ''' <summary>
    ''' UpTime is part of the comparison, so two statuses with the same flags but different uptimes
    ''' are unequal. Both arguments must be non-Nothing.
    ''' </summary>
    Public Shared Function Compare(ByVal ss1 As StationStatus, ByVal ss2 As StationStatus) As Boolean
        Dim tmpRslt1, tmpRslt2, tmpRslt3, tmpRslt4 As Boolean

        tmpRslt1 = ss1.UpTime = ss2.UpTime
        tmpRslt2 = ss1.IsOnLine = ss2.IsOnLine
        tmpRslt3 = ss1.IsEnabled = ss2.IsEnabled
        tmpRslt4 = ss1.IsRunning = ss2.IsRunning

        Return tmpRslt1 And tmpRslt2 And tmpRslt3 And tmpRslt4
    End Function

    Public Function CompareTo(ByVal StnStatus As StationStatus) As Boolean
        Return Compare(Me, StnStatus)
    End Function

    ''' <summary>
    ''' Calls through the left operand, so Nothing on the left throws instead of comparing.
    ''' </summary>
    Public Shared Operator =(ByVal ss1 As StationStatus, ByVal ss2 As StationStatus) As Boolean
        Return ss1.CompareTo(ss2)
    End Operator

    Public Shared Operator <>(ByVal ss1 As StationStatus, ByVal ss2 As StationStatus) As Boolean
        Return Not ss1.CompareTo(ss2)
    End Operator
End Class
