Imports RenleTro.Threading

''' <summary>
''' Keeps the tags the reader has read, each with the time it was last read. AddTag tells a new tag
''' from a re-read, and TagTimedOut is raised for the tags not read again within the lost time.
''' </summary>
Public Class TagManager
    Inherits ThreadManager

    Public Enum TagStatus
        [New]
        ReRead
        ReReadPreviouslyObserved
    End Enum

    Public Event TagTimedOut(ByVal sender As Object, ByVal TagList As List(Of String))

    Private ReadOnly mRememberTime_ms As Integer
    Private ReadOnly mLostTime_ms As Integer
    Private ReadOnly mReReadTime_ms As Integer
    Private ReadOnly mCheckInterval_ms As Integer
    Private ReadOnly mTags As New Dictionary(Of String, DateTime)
    Private ReadOnly mLostTags As New Dictionary(Of String, DateTime)

    ''' <param name="RememberTime_ms">How long a lost tag is remembered: read again within it, it is
    ''' ReReadPreviouslyObserved, not New (0 forgets it at once).</param>
    ''' <param name="LostTime_ms">A tag not read again within this time is lost.</param>
    ''' <param name="ReReadTime_ms">A read within this time of the tag's last read is a ReRead; a later
    ''' one, before the tag is lost, is ReReadPreviouslyObserved.</param>
    ''' <param name="CheckInterval_ms">How often the thread looks for lost tags.</param>
    Public Sub New(ByVal RememberTime_ms As Integer, ByVal LostTime_ms As Integer, ByVal ReReadTime_ms As Integer, ByVal CheckInterval_ms As Integer)
        mRememberTime_ms = RememberTime_ms
        mLostTime_ms = LostTime_ms
        mReReadTime_ms = ReReadTime_ms
        mCheckInterval_ms = CheckInterval_ms
    End Sub

    Public Overrides ReadOnly Property Name As String
        Get
            Return "TagManager"
        End Get
    End Property

    Public ReadOnly Property TagManagerCount As Integer
        Get
            SyncLock mTags
                Return mTags.Count
            End SyncLock
        End Get
    End Property

    Public Function AddTag(ByVal TagHex As String) As TagStatus
        Dim ReadTime As DateTime = DateTime.UtcNow
        Dim LastRead As DateTime
        Dim Status As TagStatus = TagStatus.New

        SyncLock mTags
            If mTags.TryGetValue(TagHex, LastRead) Then
                Status = If((ReadTime - LastRead).TotalMilliseconds <= mReReadTime_ms, TagStatus.ReRead, TagStatus.ReReadPreviouslyObserved)
            ElseIf mLostTags.Remove(TagHex) Then
                Status = TagStatus.ReReadPreviouslyObserved
            End If
            mTags(TagHex) = ReadTime
        End SyncLock

        Return Status
    End Function

    Protected Overrides Sub ThreadMain()
        Do While Not ShutdownEvent.WaitOne(Math.Max(mCheckInterval_ms, 10))
            Dim CheckTime As DateTime = DateTime.UtcNow
            Dim LostList As New List(Of String)

            SyncLock mTags
                For Each Entry In mTags
                    If (CheckTime - Entry.Value).TotalMilliseconds > mLostTime_ms Then LostList.Add(Entry.Key)
                Next
                For Each TagHex In LostList
                    mTags.Remove(TagHex)
                    mLostTags(TagHex) = CheckTime
                Next
                For Each TagHex In mLostTags.Where(Function(e) (CheckTime - e.Value).TotalMilliseconds >= mRememberTime_ms).Select(Function(e) e.Key).ToList()
                    mLostTags.Remove(TagHex)
                Next
            End SyncLock

            If LostList.Count > 0 Then RaiseEvent TagTimedOut(Me, LostList)
        Loop
    End Sub
End Class
