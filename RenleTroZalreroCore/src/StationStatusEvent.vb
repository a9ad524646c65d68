''' <summary>
''' Describes a change in a station's status, with Timestamp taken when the event is created. The
''' three-argument constructor keeps NewStatus as passed but compares the online, enabled and
''' running flags against a default status when either side is Nothing; for example, an old status
''' of Nothing and a new online status give IsOnLineChanged True. No constructor sets
''' ReaderOnLineChanged. AnyStateChanges is True if any of the four flags is set.
''' </summary>
Public Class StationStatusEvent
    Public Timestamp As Date = Date.Now

    Public StnMaster As StationMaster

    Public NewStatus As StationStatus

    Public IsOnLineChanged As Boolean
    Public IsEnabledChanged As Boolean
    Public IsRunningChanged As Boolean

    Public ReaderOnLineChanged As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal StnConfig As StationMaster)
        StnMaster = StnConfig
    End Sub

    Public Sub New(StnConfig As StationMaster, ByVal OldStnStatus As StationStatus, ByVal NewStnStatus As StationStatus)
        StnMaster = StnConfig

        NewStatus = NewStnStatus

        If OldStnStatus Is Nothing Then OldStnStatus = New StationStatus

        If NewStnStatus Is Nothing Then NewStnStatus = New StationStatus

        IsOnLineChanged = OldStnStatus.IsOnLine <> NewStnStatus.IsOnLine
        IsEnabledChanged = OldStnStatus.IsEnabled <> NewStnStatus.IsEnabled
        IsRunningChanged = OldStnStatus.IsRunning <> NewStnStatus.IsRunning

    End Sub

    Public Function AnyStateChanges() As Boolean
        Return IsOnLineChanged OrElse IsEnabledChanged OrElse IsRunningChanged OrElse ReaderOnLineChanged
    End Function

End Class
