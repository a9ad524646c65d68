Imports System.IO
Imports System.Runtime.Serialization
Imports RenleTro.Logger

''' <summary>
''' File-backed first-in first-out store of the observations kept while the station is offline.
''' Each observation is one file in the folder, named by its key; keys only grow, so the lowest
''' key is the oldest observation. What is left at a stop is found again by Open.
''' </summary>
Public Class TagObservationStore
    Private Const FILE_EXT As String = ".obs"
    Private Shared ReadOnly mSerializer As New DataContractSerializer(GetType(Observation))
    Private ReadOnly mPath As String
    Private ReadOnly mKeys As New SortedSet(Of Integer)
    Private mNextKey As Integer = 1

    Public Sub New(ByVal Path As String)
        mPath = Path
    End Sub

    Public Sub Open()
        SyncLock mKeys
            mKeys.Clear()
            For Each file As String In Directory.GetFiles(mPath, "*" & FILE_EXT)
                Dim key As Integer
                If Integer.TryParse(Path.GetFileNameWithoutExtension(file), key) Then mKeys.Add(key)
            Next
            mNextKey = If(mKeys.Count > 0, mKeys.Max + 1, 1)
        End SyncLock
    End Sub

    Public ReadOnly Property IsEmpty As Boolean
        Get
            SyncLock mKeys
                Return mKeys.Count = 0
            End SyncLock
        End Get
    End Property

    Public Sub Append(ByVal Obs As Observation)
        SyncLock mKeys
            Using fs As New FileStream(KeyFile(mNextKey), FileMode.Create)
                mSerializer.WriteObject(fs, Obs)
            End Using
            mKeys.Add(mNextKey)
            mNextKey += 1
        End SyncLock
    End Sub

    ''' <summary>
    ''' Reads the oldest observation without removing it. A file that cannot be read is dropped,
    ''' so that it does not hold back the ones behind it, and False is returned.
    ''' </summary>
    Public Function GetOldest(ByRef Key As Integer, ByRef Obs As Observation) As Boolean
        SyncLock mKeys
            If mKeys.Count = 0 Then Return False
            Key = mKeys.Min
            Try
                Using fs As New FileStream(KeyFile(Key), FileMode.Open, FileAccess.Read)
                    Obs = DirectCast(mSerializer.ReadObject(fs), Observation)
                End Using
                Return True
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.ERR, "TagObservationStore: dropping unreadable {0}: {1}", KeyFile(Key), ex.Message)
                DeleteTagObservation(Key)
                Return False
            End Try
        End SyncLock
    End Function

    Public Sub DeleteTagObservation(ByVal Key As Integer)
        SyncLock mKeys
            File.Delete(KeyFile(Key))
            mKeys.Remove(Key)
        End SyncLock
    End Sub

    Private Function KeyFile(ByVal Key As Integer) As String
        Return Path.Combine(mPath, Key.ToString("D10") & FILE_EXT)
    End Function
End Class
