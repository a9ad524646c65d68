' Controls one LLRP RFID reader from a single worker thread that issues every reader command.
' Public methods only change settings or post CtrlEvent commands to mCommandQueue, and LLRPComm
' callbacks post tag report lists and reader event notifications to mTagEventQueue. ThreadMain
' connects and configures the reader through InitEntry, then drains commands, handles a bounded
' batch of queued reports and waits. Tags reported while Running pass an optional TID filter, are
' decoded as Zalrero128 or ZalreroTrl128, are tracked by a TagManager and go out as
' RFIDCommandResponse events. State moves go through ChangeState, and entering Faulted disconnects
' so the next pass reconnects.
Imports RenleTro.RFID.EPCglobal.LLRP
Imports RenleTro.RFID.EPCglobal.TDS

Imports System.ComponentModel
Imports System.Threading
Imports RenleTro.Utility
Imports RenleTro.Threading
Imports RenleTro.Logger
Imports RenleTro.RFID.Impinj.LLRP
Imports RenroVo.Zalrero.TagStructure

''' <summary>
''' Class to control RFID Reader using LLRP Protocol.
''' 
''' Each reader supports LLRP through a socket connection.
''' The classes support asynchronous access.
''' </summary>
Public Class LLRPControl
    Inherits ThreadManager

    ''' <summary>
    ''' Every ROSpec built by BuildROSpec carries this ID. Later enable and disable calls get it
    ''' back through mROSpec.ROSpecID, and the reader event handler compares ROSpecEvent IDs against
    ''' it.
    ''' </summary>
    Protected Const ROSPEC_ID As UInt32 = 14220

    Protected Const MIN_WAKEUP_INTERVAL_MS As Int32 = 250
    Protected Const MAX_WAKEUP_INTERVAL_MS As Int32 = 1000 * 60
    Protected Const DEFAULT_WAKEUP_INTERVAL_MS As Int32 = 250
    Protected Const DEFAULT_SCAN_INTERVAL_MS As Int32 = 1000 * 10

    ''' <summary>
    ''' Timeout of the WaitAny in ThreadMain. When 250 ms pass with no shutdown, command or tag
    ''' event, the reader is probed with GetSupportedVersion, and a failed probe faults and
    ''' disconnects.
    ''' </summary>
    Protected mWakeupInterval As Int32 = DEFAULT_WAKEUP_INTERVAL_MS
    ''' <summary>
    ''' Both constructors pass this into mConfig as ROSpecTriggerDuration. Field initializers run
    ''' before the constructor bodies, so the value they see is 10000.
    ''' </summary>
    Protected mScanInterval As Int32 = DEFAULT_SCAN_INTERVAL_MS
    ''' <summary>
    ''' True from a successful InitDevice until the next Disconnect. Disconnect can run several
    ''' times in a row, because ChangeState(Faulted) and ThreadMain's catch both call it. This flag
    ''' makes ConnectionStatusChanged(False) fire only once per connection.
    ''' </summary>
    Protected mWasConnected As Boolean = False
    ''' <summary>
    ''' Caps the antenna count the reader reports in GeneralDeviceCapabilities; a reader reporting 8
    ''' antennas gives mNumAntennas 4.
    ''' </summary>
    Protected Const MAX_ANTENNAS As Integer = 4

    ''' <summary>
    ''' Connect creates this and attaches the report, event and keep-alive handlers, and Disconnect
    ''' sets it back to Nothing. While it is Nothing, IsConnected reads False and ThreadMain keeps
    ''' calling InitEntry.
    ''' </summary>
    Protected mLLRPComm As LLRPComm
    Protected mIPAddress As String
    Protected mPortName As String
    Protected mBaudRate As Int32
    ''' <summary>
    ''' Within this class only DetailedVersion is assigned, by GetReaderCapabilities; SerialNumber
    ''' reads it.
    ''' </summary>
    Protected mRdrCap As New ReaderCapabilities()

    ''' <summary>
    ''' Reader identity text built by GetReaderIdentification. It stays Nothing until the first
    ''' successful identification.
    ''' </summary>
    Protected mId As String = Nothing
    Protected mMfrNameCode As UInt32
    Protected mModelNameCode As UInt32
    Protected mFirmwareVersion As String
    ''' <summary>
    ''' InitDevice zeroes this before asking for capabilities and fails if it is still 0 afterwards.
    ''' IsValidAntennaId uses it as the upper bound.
    ''' </summary>
    Protected mNumAntennas As Int32
    ''' <summary>
    ''' Filled from the transmit power entries under UHFBandCapabilities. InitDevice needs at least
    ''' one entry, and every dBm power request is turned into an index of this table.
    ''' </summary>
    Protected mTxPowerList As New TransmitPowerTable()
    Protected mRxSensitivityList As New ReceiveSensitivityTable()

    ''' <summary>
    ''' ROSpec last sent by HandleEnableRead or HandleChangeAntennaSettings. HandleDisableRead
    ''' treats Nothing as nothing to disable.
    ''' </summary>
    Protected mROSpec As ROSpec
    ''' <summary>
    ''' Commands from caller threads for the worker. ThreadMain empties it completely on each
    ''' connected pass.
    ''' </summary>
    Protected mCommandQueue As BlockingQueue(Of CtrlEvent)
    ''' <summary>
    ''' Holds two kinds of items: List(Of TagReportData) from RO access reports, and
    ''' ReaderEventNotificationData. ThreadMain dispatches on the runtime type of the item at the
    ''' head.
    ''' </summary>
    Protected mTagEventQueue As BlockingQueue(Of Object)

    Protected mPrevState As CtrlState = CtrlState.Faulted
    ''' <summary>
    ''' ChangeState keeps mPrevState as the state just left. The controller starts in Stopped, and
    ''' HandleTagReport forwards tags only in Running.
    ''' </summary>
    Protected mCurState As CtrlState = CtrlState.Stopped
    ''' <summary>
    ''' In this class only SetReaderConfiguration reads this, during InitDevice, as the power for
    ''' all antennas before any per-antenna ROSpec is added.
    ''' </summary>
    Protected mTxPower_dBm As Double = 21.0
    Protected mRxSensitivity_dBm As Int32 = 0

    ''' <summary>
    ''' Keyed by Integer antenna id, with AntennaControl values. BuildROSpec walks it to choose
    ''' which antennas inventory and at what power. Entries survive disconnects and reconnects.
    ''' </summary>
    Protected mAntennaConfig As Hashtable = New Hashtable
    ''' <summary>
    ''' Reader mode, session and search mode for the next ROSpec build. SetRFIDConfig changes it and
    ''' BuildROSpec reads it.
    ''' </summary>
    Protected mConfig As RFIDMode

    ''' <summary>
    ''' TID filter for Running reads. Nothing turns filtering off. Otherwise the list holds the TID
    ''' strings already reported, and a tag whose TID is in it is dropped until the list is
    ''' replaced.
    ''' </summary>
    Protected mInventorySeenList As ArrayList

    ''' <summary>
    ''' ProcessEvent sets this after a successful DisableRead, and DisableReadWithWait waits on it.
    ''' It is auto-reset: one Set releases one waiter and the event returns to unsignalled.
    ''' </summary>
    Private mReadDisabled As AutoResetEvent              'this is reset when the Read is disabled
    ''' <summary>
    ''' Last read request the worker accepted. It survives Disconnect, so InitEntry resumes reading
    ''' after a reconnect and HandleChangeAntennaSettings enables the rebuilt ROSpec.
    ''' </summary>
    Private mReadEnabled As Boolean = False

    Protected Const ThreadSleep As Integer = 250

    ''' <summary>
    ''' This field and mSupVer are passed to GetSupportedVersion on every wakeup timeout in
    ''' ThreadMain.
    ''' </summary>
    Protected mCurVer As UInt16 = 0
    Protected mSupVer As UInt16 = 0

    ''' <summary>
    ''' Runs once, before the first LLRPControl is created or a shared member is used. It registers
    ''' the LLRP parameter and message factories. It also replaces whatever loggers AppLogger held
    ''' with a Debug-level debug logger and a Status-level file logger.
    ''' </summary>
    Shared Sub New()
        ParameterFactory.Register()
        MessageFactory.Register()

        Logger.AppLogger.Clear()
        Logger.AppLogger.Add(New DebugLogger(LogLevel.Debug))
        Logger.AppLogger.Add(New FileLogger(LogLevel.Status))
    End Sub

    ''' <summary>
    ''' Leaves TagLostTime at 0, so InitEntry builds the TagManager with 0 for all three timing
    ''' arguments. Reading starts in AutoSet mode, Dual_Target search and Session0.
    ''' </summary>
    Sub New(ByVal IPAddress As String)
        mIPAddress = IPAddress

        mCommandQueue = New BlockingQueue(Of CtrlEvent)(100)
        mTagEventQueue = New BlockingQueue(Of Object)(1000)

        mReadDisabled = New AutoResetEvent(False)

        mConfig = New RFIDMode(RFIDMode.RFIDModeIdentifier.AutoSet, RFIDMode.RFIDSearchMode.Dual_Target, RFIDMode.RFIDSession.Session0, mScanInterval)

    End Sub

    ''' <summary>
    ''' Same setup as the IP-only constructor, plus TagLostTime. With LostTagTimeout 4000, InitEntry
    ''' passes 4000, 2000 and 1000 to the TagManager.
    ''' </summary>
    Sub New(ByVal IPAddress As String, LostTagTimeout As Integer)
        mIPAddress = IPAddress

        mCommandQueue = New BlockingQueue(Of CtrlEvent)(100)
        mTagEventQueue = New BlockingQueue(Of Object)(1000)
        mReadDisabled = New AutoResetEvent(False)

        mConfig = New RFIDMode(RFIDMode.RFIDModeIdentifier.AutoSet, RFIDMode.RFIDSearchMode.Dual_Target, RFIDMode.RFIDSession.Session0, mScanInterval)

        TagLostTime = LostTagTimeout

    End Sub

#Region "Events"
    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
    Public Event TagsObserved As TagObservedDelegate
    Public Event ReaderEvent As ReaderEventDelegate
    Public Event RFIDCommandResponse As RFIDCommandResponseDelegate
    Public Event ReaderStateChange As ReaderStateChangeDelegate
#End Region

#Region "Properties"
    Public Property IPAddress() As String
        Get
            Return mIPAddress
        End Get
        Set(ByVal value As String)
            mIPAddress = value
        End Set
    End Property

    ''' <summary>
    ''' True only when a connection object exists and reports itself connected. ThreadMain runs
    ''' InitEntry whenever this is False.
    ''' </summary>
    Public ReadOnly Property IsConnected() As Boolean
        Get
            Return ((Not mLLRPComm Is Nothing) AndAlso mLLRPComm.IsConnected)
        End Get
    End Property

    Public ReadOnly Property Id() As String
        Get
            Return mId
        End Get
    End Property

    ''' <summary>
    ''' Maps the manufacturer code from GeneralDeviceCapabilities: 25882 gives "Impinj", and an
    ''' unlisted code such as 12345 gives "12345". Before capabilities are read the code is 0, which
    ''' gives "UNKNOWN".
    ''' </summary>
    Public ReadOnly Property MfrName() As String
        Get
            Select Case mMfrNameCode
                Case 0 : Return "UNKNOWN"
                Case 25882 : Return "Impinj"
                Case 161 : Return "Motorola"
                Case Else : Return mMfrNameCode.ToString()
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Same scheme for model codes: 2001002 gives "Speedway R420", and an unlisted code comes back
    ''' as its digits.
    ''' </summary>
    Public ReadOnly Property ModelName() As String
        Get
            Select Case mModelNameCode
                Case 0 : Return "UNKNOWN"
                Case 1000000 : Return "Speedway R1000"
                Case 1005000 : Return "Speedway R1005"
                Case 2001001 : Return "Speedway R220"
                Case 2001002 : Return "Speedway R420"
                Case 2001003 : Return "Speedway R640"
                Case Else : Return mModelNameCode.ToString()
            End Select
        End Get
    End Property

    ''' <summary>
    ''' A Nothing or empty firmware string, as before capabilities are read, reads as "UNKNOWN".
    ''' </summary>
    Public ReadOnly Property FirmwareVersion() As String
        Get
            If (Not String.IsNullOrEmpty(mFirmwareVersion)) Then
                Return mFirmwareVersion
            Else
                Return "UNKNOWN"
            End If
        End Get
    End Property

    Public ReadOnly Property NumAntennas() As Int32
        Get
            Return mNumAntennas
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "ReaderManager"
        End Get
    End Property

    ''' <summary>
    ''' True only in Idle, which follows a successful DisableRead or a connect where reading was not
    ''' requested. Running, Initializing and Faulted all read False.
    ''' </summary>
    Public ReadOnly Property IsIdle() As Boolean
        Get
            Return (mCurState = CtrlState.Idle)
        End Get
    End Property

    ''' <summary>
    ''' Comes from the Impinj detailed version parameter that GetReaderCapabilities keeps. Until
    ''' then the property returns an empty string.
    ''' </summary>
    Public ReadOnly Property SerialNumber() As String
        Get
            If Not mRdrCap Is Nothing AndAlso ((Not mRdrCap.DetailedVersion Is Nothing)) Then
                Return mRdrCap.DetailedVersion.SerialNumber()
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Joins SerialNumber and Id with a vertical bar. Both parts come from the reader only after
    ''' InitDevice has run.
    ''' </summary>
    Public ReadOnly Property ActivationKey As String
        Get
            Return SerialNumber() & "|" & Id
        End Get
    End Property
#End Region


#Region "Public Methods"
    ''' <summary>
    ''' Posts the change for the worker. HandleChangeAntennaSettings then deletes the reader's specs
    ''' and adds a ROSpec rebuilt from mAntennaConfig and mConfig. Settings made through
    ''' SetAntennaConfiguration or SetRFIDConfig reach the reader only this way or through a read
    ''' enable.
    ''' </summary>
    Public Sub ChangeAntennaConfig()
        mCommandQueue.Enqueue(New CtrlEvent(CtrlEventId.ChangeConfigSettings))
    End Sub

    ''' <summary>
    ''' Clears the table at once, not through the command queue. The reader keeps its current ROSpec
    ''' until the next rebuild, and a rebuild made while the table is empty lists no antennas.
    ''' </summary>
    Public Sub ClearAntennaConfiguration()
        mAntennaConfig.Clear()
    End Sub


    ''' <summary>
    ''' With four antennas, ids 1 to 4 pass and 0 or 5 fail. Before InitDevice reads capabilities
    ''' mNumAntennas is 0, so every id fails.
    ''' </summary>
    Public Function IsValidAntennaId(ByVal AntennaId As Integer) As Boolean
        Return ((1 <= AntennaId) AndAlso (AntennaId <= mNumAntennas))
    End Function

    'This method allows setting of one or more parameters
    Public Sub SetAntennaConfiguration(ByVal Config As AntennaConfig)
        ' The table holds AntennaControl entries (every reader of it casts to that), so the values
        ' are stored through the per-value overload.
        SetAntennaConfiguration(Config.AntennaId, Config.Enabled, Config.TxPower_dBm, Config.RxSens_dBm)
    End Sub

    ''' <summary>
    ''' An existing entry is updated in place, so an AntennaControl obtained from GetAntennaConfig
    ''' sees the change. Otherwise a new entry is added with Active False. AntId is UInt16, so a
    ''' negative id or one above 65535 throws OverflowException before anything is stored. The
    ''' values reach the reader only at the next ROSpec rebuild.
    ''' </summary>
    Public Sub SetAntennaConfiguration(ByVal AntennaId As Integer, ByVal Enabled As Boolean, ByVal TxPower_dBm As Double, ByVal RxSensitivity_dBm As Integer)
        Dim SyncAntId As Integer = AntennaId
        If mAntennaConfig.Contains(AntennaId) Then
            Dim CurAnt As AntennaControl = CType(mAntennaConfig(AntennaId), AntennaControl)
            CurAnt.AntId = SyncAntId
            CurAnt.RFIDAntenna = SyncAntId
            CurAnt.Enabled = Enabled
            CurAnt.TxPower_dBm = TxPower_dBm
            CurAnt.RxSensitivity_dBm = RxSensitivity_dBm
        Else
            Dim NewAnt As New AntennaControl
            NewAnt.AntId = SyncAntId
            NewAnt.RFIDAntenna = SyncAntId
            NewAnt.Enabled = Enabled
            NewAnt.Active = False
            NewAnt.TxPower_dBm = TxPower_dBm
            NewAnt.RxSensitivity_dBm = RxSensitivity_dBm

            mAntennaConfig.Add(AntennaId, NewAnt)
        End If
    End Sub

    ''' <summary>
    ''' Returns the stored dBm as requested, not the value BuildROSpec snaps to the reader's table.
    ''' An id without an entry returns 0.0.
    ''' </summary>
    Public Function GetAntennaTxPower(ByVal AntennaId As Integer) As Double
        If mAntennaConfig.Contains(AntennaId) Then
            If mAntennaConfig.Contains(AntennaId) Then
                Return CType(mAntennaConfig(AntennaId), AntennaControl).TxPower_dBm
            Else
                Return 0.0
            End If
        Else
            Return 0.0
        End If
    End Function


    ''' <summary>
    ''' Same lookup for receive sensitivity; an id without an entry returns 0.
    ''' </summary>
    Public Function GetAntennaRxSensitivity(ByVal AntennaId As Integer) As Integer
        If mAntennaConfig.Contains(AntennaId) Then
            If mAntennaConfig.Contains(AntennaId) Then
                Return CType(mAntennaConfig(AntennaId), AntennaControl).RxSensitivity_dBm
            Else
                Return 0
            End If
        Else
            Return 0
        End If
    End Function


    ''' <summary>
    ''' Returns the live table entry, not a copy, so changing it alters what the next ROSpec build
    ''' uses.
    ''' </summary>
    Public Function GetAntennaConfig(ByVal AntennaId As Integer) As AntennaControl
        If mAntennaConfig.Contains(AntennaId) Then
            Return CType(mAntennaConfig(AntennaId), AntennaControl)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetAntennaList() As Hashtable
        If ((mAntennaConfig IsNot Nothing) OrElse (mAntennaConfig.Count > 0)) Then
            Return mAntennaConfig
        Else
            Return Nothing
        End If


    End Function

    ''' <summary>
    ''' Writes straight into mConfig. The new values take effect at the next BuildROSpec, which
    ''' EnableRead or ChangeAntennaConfig trigger.
    ''' </summary>
    Public Sub SetRFIDConfig(ReaderMode As RFIDMode.RFIDModeIdentifier,
                             Session As RFIDMode.RFIDSession,
                             SearchMode As RFIDMode.RFIDSearchMode)
        mConfig.ReaderMode = ReaderMode
        mConfig.Session = Session
        mConfig.SearchMode = SearchMode
    End Sub

    ''' <summary>
    ''' Hands out a separate RFIDMode made by the copy constructor, so changing it does not alter
    ''' mConfig.
    ''' </summary>
    Public Function GetRFIDConfig() As RFIDMode
        Return New RFIDMode(mConfig)
    End Function


    ''' <summary>
    ''' Passing another CtrlEventId posts that command instead. The event carries no Data, so
    ''' ProcessEvent skips the filter choice and mInventorySeenList stays as it was.
    ''' </summary>
    Public Sub EnableRead(Optional ByVal ReadType As CtrlEventId = CtrlEventId.EnableRead)
        mCommandQueue.Enqueue(New CtrlEvent(ReadType))
    End Sub

    Public Sub DisableRead()
        mCommandQueue.Enqueue(New CtrlEvent(CtrlEventId.DisableRead))
    End Sub

    ''' <summary>
    ''' The event is reset before the command is posted, so a signal left from an earlier disable is
    ''' not taken for this one. The worker signals only on success, so a failed disable also ends in
    ''' a timeout and False after Timeout_ms, 1500 ms by default. Called on the worker thread itself
    ''' it always times out, because the command is processed only after this returns.
    ''' </summary>
    Public Function DisableReadWithWait(Optional ByVal Timeout_ms As Int32 = 1500) As Boolean
        Dim Retval As Boolean = False
        mReadDisabled.Reset()
        DisableRead()

        If (mReadDisabled.WaitOne(Timeout_ms)) Then
            Retval = True
        Else
            AppLogger.LogMsgUncond(LogLevel.Faulted, "Disable Read Timeout")
        End If

        Return Retval

    End Function

    ''' <summary>
    ''' Starts an empty filter, which also turns filtering on if it was off. It acts immediately
    ''' rather than through the queue.
    ''' </summary>
    Public Sub ClearInventoryFilter()
        mInventorySeenList = New ArrayList
    End Sub


#End Region

#Region "Private Fields"
    Private thetime As String = Now.Hour.ToString & ":" & Now.Minute.ToString & ":" & Now.Second.ToString & "." & Now.Millisecond.ToString
    Protected mTagMgr As TagManager
    Protected TagLostTime As Integer
#End Region

#Region "Thread Main"
    ''' <summary>
    ''' Runs the controller until ShutdownEvent is set. Each pass either tries to connect and
    ''' configure the reader or, when connected, services commands, then tag traffic, then sleeps
    ''' until something arrives. An exception anywhere in a pass faults and disconnects; the loop
    ''' carries on, so the next pass reconnects through InitEntry.
    ''' </summary>
    Protected Overrides Sub ThreadMain()
        ' The order of this array fixes the WaitAny results handled below: 0 is shutdown, 1 a
        ' command and 2 a tag event.
        Dim WaitHandles() As WaitHandle = New WaitHandle() {ShutdownEvent, mCommandQueue.WaitDequeue, mTagEventQueue.WaitDequeue}
        Dim Shutdown As Boolean = False
        Dim WhichWait As Integer = -1
        Dim NumProcessed As Int32 = 0


        Do While (Not Shutdown)
            Try
                'Start with a Connect (will check if already connected.
                If (Not ShutdownEvent.WaitOne(100)) Then
                    ' While disconnected, each pass makes one InitEntry attempt. A failed connect
                    ' faults and sleeps 1 s, so with the 100 ms shutdown wait retries come roughly
                    ' every 1.1 s.
                    If (Not IsConnected) Then
                        InitEntry()

                    Else
                        NumProcessed = 0
                        ' Every queued command runs before any tag event, so a DisableRead posted
                        ' during a burst of reports is applied before those reports are handled.
                        While Not mCommandQueue.IsEmpty()
                            ProcessEvent(mCommandQueue.Dequeue())
                        End While

                        ' Handles at most 51 items per pass, since NumProcessed runs from 0 to 50.
                        ' This lets the command queue be checked again while reports keep
                        ' arriving.
                        While Not mTagEventQueue.IsEmpty AndAlso NumProcessed <= 50
                            If TypeOf mTagEventQueue.Peek() Is List(Of TagReportData) Then
                                HandleTagReport(CType(mTagEventQueue.Dequeue(), List(Of TagReportData)))
                            ElseIf TypeOf mTagEventQueue.Peek() Is ReaderEventNotificationData Then
                                HandleReaderEvent(CType(mTagEventQueue.Dequeue(), ReaderEventNotificationData))
                            End If

                            NumProcessed += 1
                        End While

                        ' Wakes early on shutdown, a new command or a new tag event. Only the
                        ' timeout case needs work here, because the top of the loop handles the
                        ' others.
                        WhichWait = WaitHandle.WaitAny(WaitHandles, mWakeupInterval)
                        Select Case WhichWait
                            Case 0
                                'Shutdown requested
                            Case 1
                                'Command requested (handle at top of loop)
                            Case 2
                                'New Tag Event
                            Case WaitHandle.WaitTimeout
                                ' Liveness probe: after mWakeupInterval with no traffic, a failed
                                ' version query is treated as a lost reader.
                                If (mLLRPComm IsNot Nothing) AndAlso (Not mLLRPComm.GetSupportedVersion(mCurVer, mSupVer)) Then
                                    ChangeState(CtrlState.Faulted)
                                    Disconnect()
                                End If

                        End Select
                    End If
                Else
                    Shutdown = True
                End If
            Catch ex As Exception
                ChangeState(CtrlState.Faulted)
                Disconnect()
                AppLogger.LogMsg(LogLevel.Critical, "LLRPControl: Exception in ThreadMain: {0}", ex.Message)
            End Try
        Loop

        ' Reached only after shutdown. Disconnect resets and closes a still-connected reader
        ' before the final Stopped state is reported.
        Disconnect()
        ChangeState(CtrlState.Stopped)
    End Sub


    ''' <summary>
    ''' Called only from ThreadMain, on the worker thread, for each dequeued command. ROSpecStopped
    ''' and ProcessTimeout are accepted and do nothing, and GetReaderStatus has no case, so it is
    ''' ignored.
    ''' </summary>
    Private Sub ProcessEvent(ByVal Ev As CtrlEvent)

        Select Case Ev.EventId
            Case CtrlEventId.ChangeConfigSettings
                ' HandleChangeAntennaSettings may already have faulted on a failed delete;
                ' ChangeState ignores the repeated request.
                If (Not HandleChangeAntennaSettings()) Then
                    ChangeState(CtrlState.Faulted)
                End If

            Case CtrlEventId.EnableRead
                AppLogger.LogMsg(LogLevel.Debug, "in LLRPControl.ProcessEvent: Read Enabled")

                ' Only a CtrlEvent built with an InventoryFilterType as Data reaches this. None
                ' turns filtering off, ClearFilter starts an empty list, and FilterNoClear keeps
                ' the current list or starts one if there is none.
                If (Ev.Data IsNot Nothing) Then
                    Select Case CType(Ev.Data, InventoryFilterType)
                        Case InventoryFilterType.None
                            mInventorySeenList = Nothing

                        Case InventoryFilterType.ClearFilter
                            mInventorySeenList = New ArrayList

                        Case InventoryFilterType.FilterNoClear
                            If mInventorySeenList Is Nothing Then
                                mInventorySeenList = New ArrayList
                            End If
                    End Select

                End If

                ' An EnableRead while already Running changes only the filter and does not rebuild
                ' the ROSpec. From Idle the reader gets a freshly built ROSpec.
                If (mCurState <> CtrlState.Running) Then
                    If HandleEnableRead() Then
                        mReadEnabled = True
                        AppLogger.LogMsg(LogLevel.Debug, " Enable Read for {0}", mIPAddress)
                        ChangeState(CtrlState.Running)
                    Else
                        ChangeState(CtrlState.Faulted)
                    End If
                End If

            Case CtrlEventId.DisableRead
                ' On success the state becomes Idle before mReadDisabled is set. A
                ' DisableReadWithWait caller that wakes therefore already sees IsIdle as True.
                If (HandleDisableRead()) Then
                    mReadEnabled = False
                    ChangeState(CtrlState.Idle)
                    mReadDisabled.Set()
                Else
                    ChangeState(CtrlState.Faulted)
                End If

            Case CtrlEventId.ReaderFault
                ChangeState(CtrlState.Faulted)

            Case CtrlEventId.ROSpecStopped

            Case CtrlEventId.ProcessTimeout

        End Select
    End Sub
#End Region

#Region "State Control"
    ''' <summary>
    ''' Requests for the current state are ignored, so repeated faults raise one event.
    ''' ReaderStateChange is raised before the fields change, so a handler still sees the old state
    ''' through IsIdle. The exit and entry hooks then run, and any exception from the swap is logged
    ''' here rather than thrown.
    ''' </summary>
    Protected Sub ChangeState(ByVal NewState As CtrlState)
        If (mCurState <> NewState) Then
            RaiseEvent ReaderStateChange(Me, NewState)
            Try
                OnStateExit(mCurState)
                mPrevState = mCurState
                mCurState = NewState
                OnStateEntry(mCurState)
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.Critical, "Exception in LLRPControl.ChangeState: {0}", ex)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Only Faulted has an entry action. Entering Faulted disconnects, so the next ThreadMain pass
    ''' finds no connection and runs InitEntry.
    ''' </summary>
    Protected Sub OnStateEntry(ByVal EnteringState As CtrlState)
        Try
            Select Case EnteringState
                Case CtrlState.Faulted
                    Disconnect()

                Case CtrlState.Initializing

                Case CtrlState.Idle

                Case CtrlState.Running

                Case CtrlState.Reading
                Case CtrlState.ReadingForDiagnostics

                Case CtrlState.Stopped

            End Select
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Critical, "Exception in LLRPControl.OnStateEntry: {0}", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Every exit case is empty, so leaving a state has no side effect.
    ''' </summary>
    Protected Sub OnStateExit(ByVal ExitingState As CtrlState)
        Try
            Select Case ExitingState
                Case CtrlState.Initializing

                Case CtrlState.Idle

                Case CtrlState.Running

                Case CtrlState.Reading

                Case CtrlState.ReadingForDiagnostics

                Case CtrlState.Stopped

                Case CtrlState.Faulted

            End Select
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Critical, "Exception in LLRPControl.OnStateExit: {0}", ex)
        End Try
    End Sub
#End Region

#Region "Control: Start Connection to Reader"
    ''' <summary>
    ''' Enters Initializing, connects if an address is set, then runs InitDevice. On success it
    ''' starts a TagManager for this connection, raises ConnectionStatusChanged(True) and resumes
    ''' reading if it was requested. If InitDevice fails, the link is dropped and the state stays
    ''' Initializing until the next pass retries.
    ''' </summary>
    Private Sub InitEntry()
        ChangeState(CtrlState.Initializing)
        ' Both tag factories are registered on every connect attempt, before the connection is
        ' opened.
        Zalrero128Factory.Register()
        ZalreroTrl128Factory.Register()

        Dim IsConnected As Boolean = False


        If (Not String.IsNullOrEmpty(mIPAddress)) Then
            IsConnected = Connect(mIPAddress)
        End If

        'If we either didn't specify an IP Address or couldn't find the LLRP socket on it, fault and retry later
        If (Not IsConnected AndAlso Not Me.IsConnected) Then
            ChangeState(CtrlState.Faulted)
            Thread.Sleep(1000) 'back off for a bit before retrying.
            Exit Sub
        End If

        If (InitDevice()) Then
            mWasConnected = True
            ' The three timing arguments are TagLostTime, its half and its quarter; TagLostTime
            ' 4000 gives 4000, 2000 and 1000. This TagManager lives only as long as the
            ' connection, and Disconnect shuts it down.
            mTagMgr = New TagManager(0, TagLostTime, TagLostTime / 2, TagLostTime / 4)
            ' Batches from TagTimedOut become TagReadLost responses in mTagMgr_HandleTagTimedOut.
            AddHandler mTagMgr.TagTimedOut, AddressOf mTagMgr_HandleTagTimedOut
            mTagMgr.Start()

            RaiseEvent ConnectionStatusChanged(True)

            ' mReadEnabled keeps the host's last read request across a reconnect, so reading is
            ' resumed as EnableRead does (Running, or Faulted if that fails), or the state is Idle.
            If (mReadEnabled) Then
                ChangeState(If(HandleEnableRead(), CtrlState.Running, CtrlState.Faulted))
            Else
                ChangeState(CtrlState.Idle)
            End If

        Else
            Disconnect()

        End If
    End Sub

    ''' <summary>
    ''' Creates the LLRPComm once and attaches its three handlers. A reused object is disconnected
    ''' first, so ConnectAndWait starts from a closed link. Success is read back from IsConnected
    ''' rather than from ConnectAndWait.
    ''' </summary>
    Private Function Connect(IPAddress As String) As Boolean
        If (mLLRPComm Is Nothing) Then
            mLLRPComm = New LLRPComm()

            AddHandler mLLRPComm.OnRoAccessReportReceived, AddressOf mLLRPComm_OnROAccessReportReceived
            AddHandler mLLRPComm.OnReaderEventNotification, AddressOf mLLRPComm_OnReaderEventNotification
            AddHandler mLLRPComm.OnKeepAlive, AddressOf mLLRPComm_OnKeepAlive
        Else
            mLLRPComm.Disconnect()
        End If


        mLLRPComm.ConnectAndWait(IPAddress)

        Return mLLRPComm.IsConnected

    End Function

    ''' <summary>
    ''' Tears down in a fixed order. First the loss is announced once. Then the TagManager is
    ''' stopped with its handler detached, so no timeout events follow. Last, the reader handlers
    ''' are detached and a still-open link is reset and closed. Resetting before closing leaves the
    ''' reader without this session's ROSpecs. Exceptions are logged rather than thrown, because
    ''' Disconnect runs from catch blocks and from state entry.
    ''' </summary>
    Private Sub Disconnect()
        Try
            If (mWasConnected) Then
                mWasConnected = False
                RaiseEvent ConnectionStatusChanged(False)
            End If


            If (mTagMgr IsNot Nothing) Then
                RemoveHandler mTagMgr.TagTimedOut, AddressOf mTagMgr_HandleTagTimedOut
                mTagMgr.ShutdownWithWait(2000)
            End If
            Thread.Sleep(2100)
            mTagMgr = Nothing

            If (mLLRPComm IsNot Nothing) Then
                RemoveHandler mLLRPComm.OnRoAccessReportReceived, AddressOf mLLRPComm_OnROAccessReportReceived
                RemoveHandler mLLRPComm.OnReaderEventNotification, AddressOf mLLRPComm_OnReaderEventNotification
                RemoveHandler mLLRPComm.OnKeepAlive, AddressOf mLLRPComm_OnKeepAlive

                If (mLLRPComm.IsConnected) Then
                    ResetDevice()
                    mLLRPComm.Disconnect()
                End If
                ' Because the object is dropped, the next Connect creates a new one and attaches
                ' fresh handlers.
                mLLRPComm = Nothing
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Critical, "Exception in LLRPControl.Disconnect: {0}", ex)
        End Try

    End Sub


    ''' <summary>
    ''' Each step runs only if every earlier one succeeded. The order is: reset, Impinj extensions,
    ''' capabilities, identification, a check for at least one antenna and one power entry, reader
    ''' configuration, and last event and report enabling. mNumAntennas is zeroed first so that
    ''' capabilities lacking GeneralDeviceCapabilities fail the check.
    ''' </summary>
    Protected Function InitDevice() As Boolean
        Dim Retval As Boolean = False

        mNumAntennas = 0
        Retval = ResetDevice()

        If (Retval) Then
            Retval = EnableImpinjExtensions()
        End If

        If (Retval) Then
            Retval = GetReaderCapabilities()
        End If

        If (Retval) Then
            Retval = GetReaderIdentification()
        End If

        If (Retval) Then
            ' Assert the acquisition of capabilities: reader capabilities and transmit power table present
            Retval = ((mNumAntennas > 0) AndAlso (mTxPowerList.Count > 0))
        End If

        If (Retval) Then
            Retval = SetReaderConfiguration()
        End If

        If (Retval) Then
            Retval = mLLRPComm.EnableEventsAndReports()
        End If

        Return Retval
    End Function

    ''' <summary>
    ''' A factory reset, then deletion of all ROSpecs, which LLRP addresses with ID 0; the delete is
    ''' skipped if the reset fails. It runs both when a new link is configured and before an open
    ''' link is closed.
    ''' </summary>
    Protected Function ResetDevice() As Boolean
        Dim Retval As Boolean = False

        Retval = mLLRPComm.ResetToFactoryDefaults()

        If (Retval) Then
            Retval = mLLRPComm.DeleteROSpec(0)
        End If


        Return Retval
    End Function

    ''' <summary>
    ''' Sends the Impinj enable-extensions message and succeeds only on a typed response whose
    ''' status code is 0. A non-zero status is logged at Faulted, and a missing response is logged
    ''' as a command time out.
    ''' </summary>
    Protected Function EnableImpinjExtensions() As Boolean
        'EnableImpinjExtensions
        Dim Cmd As New IMPINJ_ENABLE_EXTENSIONS(0)
        Dim Response As Message = Nothing
        Dim ErrMsg As ERROR_MESSAGE = Nothing

        mLLRPComm.SendMessage(Cmd, Response, ErrMsg)

        Dim retVal As Boolean = False

        If ((Not Response Is Nothing)) Then
            Dim EnableExtensionsResponse As IMPINJ_ENABLE_EXTENSIONS_RESPONSE = Nothing
            EnableExtensionsResponse = CType(Response, IMPINJ_ENABLE_EXTENSIONS_RESPONSE)

            If ((Not EnableExtensionsResponse Is Nothing)) Then
                If (EnableExtensionsResponse.LLRPStatus.StatusCode = 0) Then
                    retVal = True
                Else
                    AppLogger.LogMsg(LogLevel.Faulted, "ReaderManager.EnableImpinjExtensions Error: {0}", EnableExtensionsResponse.LLRPStatus.ToString())
                End If
            End If
        Else
            ErrMsg = CType(Response, ERROR_MESSAGE)

            If ((Not ErrMsg Is Nothing)) Then
                AppLogger.LogMsg(LogLevel.Faulted, "ReaderManager.EnableImpinjExtensions - ERROR_MSG: {0}:{1} - {2}", CType(ErrMsg.LLRPStatus.StatusCode, UInt16), ErrMsg.LLRPStatus.StatusCode.ToString(), ErrMsg.LLRPStatus.ErrorDescription)
            Else
                AppLogger.LogMsg(LogLevel.Critical, "Command Time Out: Set Reader Config: EnableImpinjExtensions")
            End If

        End If

        Return retVal
    End Function


    ''' <summary>
    ''' Requests only the Identification data and formats its ReaderID bytes into mId according to
    ''' the ID type. A response that lacks an Identification parameter still returns True and leaves
    ''' mId unchanged.
    ''' </summary>
    Protected Function GetReaderIdentification() As Boolean

        Dim ParamList As List(Of Parameter) = Nothing
        If (mLLRPComm.GetReaderConfig(GetReaderConfigRequestedData.Identification, ParamList)) Then
            For Each Param In ParamList
                Select Case Param.Type
                    Case ParameterType.Identification
                        Dim Ident As Identification = CType(Param, Identification)
                        Select Case (Ident.IDType)
                            Case IdentificationType.MAC_EUI64
                                mId = ArrayEx.AsString(Ident.ReaderID.ToArray(), "X2", "-")
                            Case IdentificationType.EPC
                                ' The bit count is the byte count times 8, so a 12-byte ID gives
                                ' text starting "raw:96.x", followed by the bytes in "X2" form.
                                mId = String.Format("raw:{0}.x{1}", Ident.ReaderID.Count * 8, ArrayEx.AsString(Ident.ReaderID.ToArray(), "X2"))
                            Case Else
                                mId = ArrayEx.AsString(Ident.ReaderID.ToArray(), "X2", " ")
                        End Select
                End Select
            Next
            Return True
        Else
            AppLogger.LogMsg(LogLevel.Critical, "Command Time Out: GetReaderConfig")
            Return False
        End If
    End Function


    ''' <summary>
    ''' Clears both tables first, so a reconnect does not mix in entries from an earlier reader.
    ''' General capabilities give the codes, firmware, capped antenna count and receive sensitivity
    ''' entries. Regulatory capabilities give the transmit power entries, nested under
    ''' UHFBandCapabilities. An Impinj detailed version custom parameter is kept for SerialNumber.
    ''' False is returned only when the request itself fails.
    ''' </summary>
    Protected Function GetReaderCapabilities() As Boolean
        mTxPowerList.Clear()
        mRxSensitivityList.Clear()

        Dim ParamList As List(Of Parameter) = Nothing
        If (mLLRPComm.GetReaderCapabilities(GetReaderCapabilitiesRequestedData.All, ParamList)) Then
            For Each outerParam In ParamList
                Select Case outerParam.Type
                    Case ParameterType.GeneralDeviceCapabilities
                        Dim GenDevCap As GeneralDeviceCapabilities = CType(outerParam, GeneralDeviceCapabilities)
                        mMfrNameCode = GenDevCap.DeviceManufacturerName
                        mModelNameCode = GenDevCap.ModelName
                        mFirmwareVersion = GenDevCap.ReaderFirmwareVersion
                        mNumAntennas = Math.Min(CInt(GenDevCap.MaxNumberOfAntennaSupported), MAX_ANTENNAS)

                        For Each innerParam In GenDevCap.SubParameters
                            If innerParam.Type = ParameterType.ReceiveSensitivityTableEntry Then
                                Dim rxSensEntry As ReceiveSensitivityTableEntry = CType(innerParam, ReceiveSensitivityTableEntry)
                                ' Entries are stored under the reader's own index, which
                                ' BuildROSpec later looks up again from a dBm value.
                                mRxSensitivityList.Add(rxSensEntry.Index, rxSensEntry.ReceiveSensitivityValue)
                            End If
                        Next

                    Case ParameterType.RegulatoryCapabilities
                        Dim Reg As RegulatoryCapabilities = CType(outerParam, RegulatoryCapabilities)
                        For Each innerparam In Reg.SubParameters
                            If innerparam.Type = ParameterType.UHFBandCapabilities Then
                                Dim RFCap As UHFBandCapabilities = CType(innerparam, UHFBandCapabilities)
                                For Each UhfRFCapParam In RFCap.SubParameters
                                    If UhfRFCapParam.Type = ParameterType.TransmitPowerLevelTableEntry Then
                                        Dim txPwrEntry As TransmitPowerLevelTableEntry = CType(UhfRFCapParam, TransmitPowerLevelTableEntry)
                                        mTxPowerList.Add(txPwrEntry.Index, txPwrEntry.TransmitPowerValue)
                                    End If
                                Next
                            End If
                        Next
                    Case ParameterType.Custom
                        Dim CustomParam As CustomParameter = CType(outerParam, CustomParameter)
                        Select Case CustomParam.ParameterSubtype
                            Case Global.RenleTro.RFID.Impinj.LLRP.ParameterSubtype.ImpinjDetailedVersion
                                mRdrCap.DetailedVersion = CType(CustomParam, ImpinjDetailedVersion)
                        End Select

                End Select
            Next
            Return True
        Else
            AppLogger.LogMsg(LogLevel.Critical, "Command Time Out: GetReaderCapabilities")
            Return False
        End If


    End Function

    ''' <summary>
    ''' Sends one SET_READER_CONFIG with two parts. The first turns on notifications for ROSpec,
    ''' report buffer fill, reader exception, AISpec and antenna events. The second is an antenna
    ''' configuration for ID 0 with the power from mTxPower_dBm, receiver index 1, AutoSet mode and
    ''' dual-target search. Success needs a SET_READER_CONFIG_RESPONSE with status 0.
    ''' </summary>
    Protected Function SetReaderConfiguration() As Boolean
        'Create the Event Notification Spec
        Dim rdrEventNtfSpec As New ReaderEventNotificationSpec
        rdrEventNtfSpec.EventNotificationState.Add(New EventNotificationState(NotificationEventType.ROSpecEvent, True))
        rdrEventNtfSpec.EventNotificationState.Add(New EventNotificationState(NotificationEventType.ReportBufferFillWarning, True))
        rdrEventNtfSpec.EventNotificationState.Add(New EventNotificationState(NotificationEventType.ReaderExceptionEvent, True))
        rdrEventNtfSpec.EventNotificationState.Add(New EventNotificationState(NotificationEventType.AISpecEvent, True))
        rdrEventNtfSpec.EventNotificationState.Add(New EventNotificationState(NotificationEventType.AntennaEvent, True))

        ' Converts 21.0 dBm into an index of the power table read by GetReaderCapabilities, since
        ' RFTransmitter takes a table index rather than dBm.
        Dim txPowerIndex As UInt16 = mTxPowerList.GetTxPowerIndex(mTxPower_dBm)
        Dim RxSensitivityIndex As UInt16 = mRxSensitivityList.GetRxSensitivityIndex(mRxSensitivity_dBm)


        Dim antCfg As New AntennaConfiguration(0) ' zero => all antennas
        antCfg.RFReceiver.Add(New RFReceiver(1))
        antCfg.RFTransmitter.Add(New RFTransmitter(1, 0, txPowerIndex))

        Dim c1g2InvCmd As New C1G2InventoryCommand(False)
        c1g2InvCmd.SubParameters.Add(New C1G2RFControl(CType(RFIDMode.RFIDModeIdentifier.AutoSet, UInt16), 0))
        c1g2InvCmd.SubParameters.Add(New C1G2SingulationControl(1, 10, 0))
        c1g2InvCmd.SubParameters.Add(New ImpinjInventorySearchMode(ImpinjInventorySearchType.DualTargetBtoAThenAToB))

        antCfg.AirProtocolInventoryCommandSettings.Add(c1g2InvCmd)

        Dim gpiStateA As New GPIPortCurrentState(3, True, GPIPortState.Low)
        Dim gpiStateB As New GPIPortCurrentState(4, True, GPIPortState.Low)

        Dim gpoCfgA As New ImpinjAdvancedGPOConfiguration(1, ImpinjGPOMode.LLRPConnectionStatus)
        Dim gpoCfgB As New ImpinjAdvancedGPOConfiguration(2, ImpinjGPOMode.ReaderInventoryStatus)


        'Construct the complete reader configuration
        Dim SET_READER_CONFIG As New SET_READER_CONFIG(0, False)
        SET_READER_CONFIG.SubParameters.Add(rdrEventNtfSpec)
        SET_READER_CONFIG.SubParameters.Add(antCfg)

        Dim _Response As Message = Nothing
        Dim ErrMsg As ERROR_MESSAGE = Nothing

        mLLRPComm.SendMessage(SET_READER_CONFIG, _Response)

        Dim retVal As Boolean = False

        If ((Not _Response Is Nothing)) Then
            Dim RspSetReaderConfig As SET_READER_CONFIG_RESPONSE = Nothing
            RspSetReaderConfig = CType(_Response, SET_READER_CONFIG_RESPONSE)

            If ((Not RspSetReaderConfig Is Nothing)) Then
                If (RspSetReaderConfig.LLRPStatus.StatusCode = 0) Then
                    retVal = True
                Else
                    AppLogger.LogMsg(LogLevel.Faulted, "ReaderManager.SetReaderConfiguration Error: {0}", RspSetReaderConfig.LLRPStatus.ToString())
                End If
            End If
        Else
            ErrMsg = CType(_Response, ERROR_MESSAGE)

            If ((Not ErrMsg Is Nothing)) Then
                AppLogger.LogMsg(LogLevel.Faulted, "ReaderManager.SetReaderConfiguration - ERROR_MSG: {0}:{1} - {2}", CType(ErrMsg.LLRPStatus.StatusCode, UInt16), ErrMsg.LLRPStatus.StatusCode.ToString(), ErrMsg.LLRPStatus.ErrorDescription)
            Else
                AppLogger.LogMsg(LogLevel.Critical, "Command Time Out: SetReaderConfiguration")
            End If
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Drives one GPO port through its own SET_READER_CONFIG. Success needs a
    ''' SET_READER_CONFIG_RESPONSE with status 0; TryCast turns any other response type into False
    ''' without a log entry.
    ''' </summary>
    Protected Function SetGPOWriteData(ByVal PortNum As UInt16, ByVal State As Boolean) As Boolean

        'Construct the reader configuration
        Dim rdrCfg As New GPOWriteData(PortNum, State)

        Dim SET_READER_CONFIG As New SET_READER_CONFIG(0, False)
        SET_READER_CONFIG.SubParameters.Add(rdrCfg)
        Dim ReadResponse As Message = Nothing
        Dim ReadErrMsg As ERROR_MESSAGE = Nothing
        mLLRPComm.SendMessage(SET_READER_CONFIG, ReadResponse)

        Dim retVal As Boolean = False

        If ((Not ReadResponse Is Nothing)) Then
            Dim RspSetReaderConfig As SET_READER_CONFIG_RESPONSE = TryCast(ReadResponse, SET_READER_CONFIG_RESPONSE)

            If ((Not RspSetReaderConfig Is Nothing)) Then
                If (RspSetReaderConfig.LLRPStatus.StatusCode = 0) Then
                    retVal = True
                Else
                    AppLogger.LogMsg(LogLevel.Faulted, "ReaderManager.SetGPOWriteData Error: {0}", RspSetReaderConfig.LLRPStatus.ToString())
                End If
            End If
        ElseIf ((Not ReadErrMsg Is Nothing)) Then
            AppLogger.LogMsg(LogLevel.Faulted, "ReaderManager.SetGPOWriteData - ERROR_MSG: {0}:{1} - {2}", CType(ReadErrMsg.LLRPStatus.StatusCode, UInt16), ReadErrMsg.LLRPStatus.StatusCode.ToString(), ReadErrMsg.LLRPStatus.ErrorDescription)
        Else
            AppLogger.LogMsg(LogLevel.Critical, "Command Time Out: SetGPOWriteData")
        End If

        Return retVal

    End Function

    ''' <summary>
    ''' With no connection object there is nothing on the reader to delete, so True is returned.
    ''' Both deletes use ID 0, which LLRP treats as every spec of that kind.
    ''' </summary>
    Protected Function DeleteAllSpecs() As Boolean
        Dim RetVal As Boolean = True

        If (mLLRPComm IsNot Nothing) Then
            RetVal = mLLRPComm.DeleteAccessSpec(0)
            RetVal = mLLRPComm.DeleteROSpec(0)
        End If

        Return RetVal


    End Function
#End Region

#Region "LLRP Listening Events"
    ''' <summary>
    ''' Called when Tags are Inventoyed
    ''' TagReportData: EPC, spec, antenna, etc.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="ROAccessReport"></param>
    Protected Sub mLLRPComm_OnROAccessReportReceived(ByVal sender As LLRPComm, ByVal ROAccessReport As RO_ACCESS_REPORT)
        ' Only queues the report's list, so all decoding and state checks happen on the worker
        ' thread in HandleTagReport. Exceptions are swallowed here, so they never reach LLRPComm.
        ' HandleTagReport clears this same list object after use.
        Try
            If (ROAccessReport IsNot Nothing) Then
                Dim Count As Integer = ROAccessReport.TagReportData.Count
                mTagEventQueue.Enqueue(ROAccessReport.TagReportData, 50)
            End If

        Catch ex As Exception

        End Try
    End Sub

    Protected Sub mLLRPComm_OnReaderEventNotification(ByVal sender As LLRPComm, ByVal ReaderEventNtfData As ReaderEventNotificationData)
        Dim EventString As String = Nothing
        If (ReaderEventNtfData IsNot Nothing) Then
            ' Queued for HandleReaderEvent on the worker thread, which logs the parameters and
            ' acts on End_Of_ROSpec.
            mTagEventQueue.Enqueue(ReaderEventNtfData, 50)
        End If

        For Each P As Parameter In ReaderEventNtfData.SubParameters
            EventString = Nothing

            Select Case P.Type
                Case ParameterType.ROSpecEvent
                    Dim roSpecEvent As ROSpecEvent = CType(P, ROSpecEvent)
                    EventString = String.Format("RO Spec Event: #{0}: {1} ({2})", roSpecEvent.ROSpecID, roSpecEvent.EventType, roSpecEvent.PreemptingROSpecID)
                    If (roSpecEvent.ROSpecID = mROSpec.ROSpecID) AndAlso (roSpecEvent.EventType = ROSpecEventType.End_Of_ROSpec) Then
                        'Success, the RFID read may have been disabled.
                    End If


                Case ParameterType.AntennaEvent
                    Dim antEvent As AntennaEvent = CType(P, AntennaEvent)
                    EventString = String.Format("Antenna Event: #{0}: {1}", antEvent.AntennaID, antEvent.EventType)

                Case ParameterType.ConnectionAttemptEvent
                    Dim ConAttempt As ConnectionAttemptEvent = CType(P, ConnectionAttemptEvent)
                    EventString = String.Format("ConnectionAttemptEvent: {0}", ConAttempt.Status)

                Case ParameterType.ConnectionCloseEvent
                    Dim ConClose As ConnectionCloseEvent = CType(P, ConnectionCloseEvent)
                    EventString = String.Format("ConnectionCloseEvent")

                Case ParameterType.AISpecEvent
                Case Else
                    EventString = P.ToString()
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Keep-alives need no action. The handler still exists so Connect and Disconnect can attach
    ''' and detach it along with the other two.
    ''' </summary>
    Protected Sub mLLRPComm_OnKeepAlive(ByVal sender As LLRPComm)
    End Sub
#End Region

#Region "LLRP RFID Reader Functions"
    'Helper methods for constructing scan hardware configuration settings
    Protected Function BuildAntennaConfiguration(ByVal AntennaId As UInt16, ByVal TxPower_dBm As Double, ByVal RxSensitivity_dBm As Integer, ByVal C1G2IC As C1G2InventoryCommand) As AntennaConfiguration
        'Translate the TxPower & RxSensitivity
        TxPower_dBm = mTxPowerList.FindClosestTxPower(TxPower_dBm)
        RxSensitivity_dBm = mRxSensitivityList.FindClosestRxSensitivity(RxSensitivity_dBm)

        ' Before this line the requested dBm values are replaced by what the FindClosest lookups
        ' return. Those values are then turned back into table indexes for the receiver and the
        ' transmitter.
        Dim antennaCfg As New AntennaConfiguration(AntennaId)
        antennaCfg.RFReceiver.Add(New RFReceiver(mRxSensitivityList.GetRxSensitivityIndex(RxSensitivity_dBm)))
        antennaCfg.RFTransmitter.Add(New RFTransmitter(1, 0, mTxPowerList.GetTxPowerIndex(TxPower_dBm)))
        ' BuildROSpec passes the same C1G2InventoryCommand object for every antenna, so all
        ' antennas of one ROSpec share it.
        antennaCfg.AirProtocolInventoryCommandSettings.Add(C1G2IC)

        Return (antennaCfg)

    End Function

    ''' <summary>
    ''' The ROSpec starts as soon as it is enabled and has a Null stop trigger, so under LLRP it
    ''' runs until it is disabled or deleted; its AISpec has no stop trigger either. Every enabled
    ''' mAntennaConfig entry adds its id and its own AntennaConfiguration. Hashtable enumeration
    ''' order is unspecified, so antenna order is not fixed. The spec is created Disabled, and
    ''' HandleEnableRead enables it after AddROSpec.
    ''' </summary>
    Protected Function BuildROSpec(ByVal Config As RFIDMode) As ROSpec
        Dim roBndSpec As New ROBoundarySpec()
        roBndSpec.ROSpecStartTrigger = New ROSpecStartTrigger(ROSpecStartTriggerType.Immediate)
        roBndSpec.ROSpecStopTrigger = New ROSpecStopTrigger(ROSpecStopTriggerType.Null, 0)

        'Configure the AI Boundary Spec
        Dim aiStopTrigger As New AISpecStopTrigger(AISpecStopTriggerType.Null, 0)

        Dim C1G2InvCmd As New C1G2InventoryCommand(False)
        C1G2InvCmd.SubParameters.Add(New C1G2RFControl(CType(Config.ReaderMode, UInt16), 0))
        C1G2InvCmd.SubParameters.Add(New C1G2SingulationControl(Config.Session, 10, 0))    'was 100

        ' Any search mode not listed falls back to ReaderSelected, the same as Reader_Selected.
        Select Case Config.SearchMode
            Case RFIDMode.RFIDSearchMode.Dual_Target
                C1G2InvCmd.SubParameters.Add(New ImpinjInventorySearchMode(ImpinjInventorySearchType.DualTargetBtoAThenAToB))

            Case RFIDMode.RFIDSearchMode.Reader_Selected
                C1G2InvCmd.SubParameters.Add(New ImpinjInventorySearchMode(ImpinjInventorySearchType.ReaderSelected))

            Case RFIDMode.RFIDSearchMode.Single_Target
                C1G2InvCmd.SubParameters.Add(New ImpinjInventorySearchMode(ImpinjInventorySearchType.SingleTarget))

            Case RFIDMode.RFIDSearchMode.Single_Target_With_Suppression
                C1G2InvCmd.SubParameters.Add(New ImpinjInventorySearchMode(ImpinjInventorySearchType.SingleTargetWithSuppression))

            Case Else
                C1G2InvCmd.SubParameters.Add(New ImpinjInventorySearchMode(ImpinjInventorySearchType.ReaderSelected))

        End Select

        Dim aiSpec As New AISpec
        Dim invParamSpec As New InventoryParameterSpec(1, AirProtocols.EPCGlobalClass1Gen2)

        'Loop through all the antennas defined for the reader and build the reader settings
        Dim enumerator As IDictionaryEnumerator = mAntennaConfig.GetEnumerator()

        While (enumerator.MoveNext)

            Dim item As Object = enumerator.Current
            Dim de As DictionaryEntry
            If item Is Nothing Then
                de = New DictionaryEntry()
            Else
                de = CType(item, DictionaryEntry)
            End If

            Dim Ant As AntennaControl = CType(de.Value, AntennaControl)
            ' A disabled antenna is left out of both AntennaIDs and the inventory parameters, so
            ' this ROSpec does not use it.
            If Ant.Enabled Then
                invParamSpec.SubParameters.Add(BuildAntennaConfiguration(Ant.AntId, Ant.TxPower_dBm, Ant.RxSensitivity_dBm, C1G2InvCmd))
                aiSpec.AntennaIDs.Add(Ant.AntId)
            End If

        End While


        'Assemble the Reader Spec
        aiSpec.SubParameters.Add(aiStopTrigger)
        aiSpec.SubParameters.Add(invParamSpec)


        'Build the Report Spec
        Dim tagReportContentSelector As New TagReportContentSelector()
        ' The enabled fields are the ones HandleTagReport reads back: antenna id, peak RSSI and
        ' the AccessSpec id. Timestamps, channel index and seen counts are not requested.
        tagReportContentSelector.EnableAccessSpecID = True
        tagReportContentSelector.EnableAntennaID = True
        tagReportContentSelector.EnableChannelIndex = False
        tagReportContentSelector.EnableFirstSeenTimestamp = False
        tagReportContentSelector.EnableInventoryParameterSpecID = False
        tagReportContentSelector.EnableLastSeenTimestamp = False
        tagReportContentSelector.EnablePeakRSSI = True
        tagReportContentSelector.EnableROSpecID = False
        tagReportContentSelector.EnableSpecIndex = False
        tagReportContentSelector.EnableTagSeenCount = False

        Dim c1g2EpcMemSel As New C1G2EPCMemorySelector(False, True)
        tagReportContentSelector.SubParameters.Add(c1g2EpcMemSel)

        Dim ImpinjTagRptContSel As New ImpinjTagReportContentSelector
        ' Asks the reader for each tag's serialized TID. HandleTagReport turns it into the TID
        ' words the inventory filter keys on.
        ImpinjTagRptContSel.SubParameters.Add(New ImpinjEnableSerializedTID(ImpinjSerializedTIDMode.Enabled))

        ' Upon_N_Tags_Or_End_Of_ROSpec with N of 1 makes the reader send a report after every tag,
        ' as well as at the end of the ROSpec.
        Dim roRptSpec As New ROReportSpec(ROReportTriggerType.Upon_N_Tags_Or_End_Of_ROSpec, 1)
        roRptSpec.SubParameters.Add(tagReportContentSelector)
        roRptSpec.SubParameters.Add(ImpinjTagRptContSel)

        Dim newSpec As New ROSpec(ROSPEC_ID, 0, ROSpecState.Disabled)
        newSpec.SubParameters.Add(roBndSpec)
        newSpec.SubParameters.Add(aiSpec)
        newSpec.SubParameters.Add(roRptSpec)

        Return (newSpec)
    End Function

    ''' <summary>
    ''' Builds a write AccessSpec that stops after one operation and targets a tag through two
    ''' filters. One filter matches the whole given TID. The other compares EPC bank bits from
    ''' offset 16 against TagDataToWrite. The C1G2Write then puts TagDataToWrite's full data into
    ''' the EPC bank. The spec is created Disabled and is tied to ROSpecId and AntennaId.
    ''' </summary>
    Protected Function BuildTagWriteAccessSpec(ByVal TIDToEncode As List(Of UInt16), ByVal TagDataToWrite As EPCEncoding, AccessSpecId As UInt32, ByVal OpSpecId As UInt16, ByVal AntennaId As UInt16, ByVal ROSpecId As UInt32) As AccessSpec
        'Configure the access spec stop trigger
        Dim accessSpecStopTrigger As New AccessSpecStopTrigger(AccessSpecStopTriggerType.Operation_Count, 1)

        'Configure the tag specification
        Dim bw As New ByteWriter()
        bw.Write(TIDToEncode)

        Dim c1g2TagSpec As New C1G2TagSpec()

        'TID Match
        Dim NumBitsTID As UInt16 = CType(TIDToEncode.Count * 16, UInt16)
        ' The mask covers every compared bit: a 6-word TID is 96 bits and gives a 12-byte mask of
        ' 0xFF, so all 96 bits must match.
        Dim EPCMask(CType(NumBitsTID / 8, UInt16) - 1) As Byte
        For maskIndex As Integer = 0 To EPCMask.Length - 1 Step 1
            EPCMask(maskIndex) = 255
        Next
        c1g2TagSpec.SubParameters.Add(New C1G2TargetTag(C1G2MemoryBank.TID, True, 0, NumBitsTID, EPCMask, NumBitsTID, bw.Data))

        'EPC Match
        '********************************************************************************
        Dim NumBitsEPC As UInt16 = CType(TagDataToWrite.NumBits, UInt16)

        ' The EPC mask is built the same way from NumBits; 128 bits give 16 bytes of 0xFF.
        Dim EPCMemMask(CType(NumBitsEPC / 8, UInt16) - 1) As Byte
        For maskIndex As Integer = 0 To EPCMemMask.Length - 1 Step 1
            EPCMemMask(maskIndex) = 255
        Next

        c1g2TagSpec.SubParameters.Add(New C1G2TargetTag(C1G2MemoryBank.EPC, False, 16, NumBitsEPC, EPCMemMask, NumBitsEPC, TagDataToWrite.GetFullDataAsBytes()))

        '********************************************************************************
        'Write the tag data  - Just want to modify the EPC Memory Bank
        Dim EPCData As New List(Of UInt16)(TagDataToWrite.GetFullData())

        'BANK: 0 RES     1 EPC     2 TID     3 USER
        Dim accessCmd As New AccessCommand()
        accessCmd.SubParameters.Add(c1g2TagSpec)
        'Write OpSpec
        accessCmd.SubParameters.Add(New C1G2Write(OpSpecId, 0, C1G2MemoryBank.EPC, 1, EPCData)) 'We want to start from bit 0 of EPC Memory (EPC Code word Start Addr)

        Dim accessReportSpec As New AccessReportSpec(AccessReportTriggerType.Whenever_ROReport_Is_Generated)

        Dim accessSpec As New AccessSpec(AccessSpecId, AntennaId, AirProtocols.EPCGlobalClass1Gen2, AccessSpecState.Disabled, ROSpecId)
        accessSpec.SubParameters.Add(accessSpecStopTrigger)
        accessSpec.SubParameters.Add(accessCmd)
        accessSpec.SubParameters.Add(accessReportSpec)

        Return accessSpec
    End Function

    ''' <summary>
    ''' Runs on the worker thread for each queued report list. Each TagReportData is reduced to
    ''' antenna id, PC bits, EPC words, peak RSSI and TID words, and these are reset per entry so
    ''' nothing carries over from the previous tag. EPC96 and EPCData both supply the EPC words.
    ''' Tags are collected only in Running; in any other state except Idle, entries are skipped.
    ''' </summary>
    Protected Sub HandleTagReport(ByVal TRDList As List(Of TagReportData))
        If TRDList Is Nothing Then
            AppLogger.LogMsg(LogLevel.Critical, "ReaderManager.HandleTagReport: TRDList is Nothing")
            Exit Sub
        End If

        Try
            Dim AntId As UInt16 = 0
            Dim PCBits As UInt16 = 0
            Dim EPCWords() As UInt16 = Nothing
            Dim ParamData As ArrayList = Nothing
            Dim TIDList As List(Of UInt16) = Nothing
            Dim RSSI As SByte = 0

            Dim TagList As ArrayList = New ArrayList

            For Each TRD As TagReportData In TRDList
                AntId = 0
                PCBits = 0
                EPCWords = Nothing
                ParamData = Nothing
                RSSI = 0

                For Each P As Parameter In TRD.SubParameters
                    Select Case P.Type
                        Case ParameterType.AntennaID
                            AntId = CType(P, AntennaID).AntennaID
                        Case ParameterType.EPC96
                            EPCWords = CType(P, EPC96).EPCAsWords
                        Case ParameterType.EPCData
                            EPCWords = CType(P, EPCData).EPCAsWords
                        Case ParameterType.PeakRSSI
                            RSSI = CType(P, PeakRSSI).PeakRSSI

                        Case ParameterType.C1G2PC
                            PCBits = CType(P, C1G2PC).PCBits
                        Case ParameterType.AccessSpecID
                            Dim AccessSpecIDParam As AccessSpecID = TryCast(P, AccessSpecID)
                            If (AccessSpecIDParam IsNot Nothing) Then
                                Dim readID As UInt32 = AccessSpecIDParam.AccessSpecID 'Read Access Spec ID, if necessary

                            End If

                        Case ParameterType.Custom
                            Select Case CType(P, CustomParameter).ParameterSubtype
                                Case Global.RenleTro.RFID.Impinj.LLRP.ParameterSubtype.ImpinjSerializedTID
                                    ' A TID with no words leaves ParamData Nothing, so the
                                    ' TagActivity has no TID and its SerializedTIDString is
                                    ' Nothing.
                                    TIDList = CType(P, ImpinjSerializedTID).TID
                                    If (TIDList.Count > 0) Then
                                        ParamData = New ArrayList
                                        For Each WrdVal As UInt16 In TIDList
                                            ParamData.Add(WrdVal)
                                        Next
                                    End If
                            End Select

                        'Handle if we read more than the TID
                        Case ParameterType.C1G2ReadOpSpecResult
                            Dim c1g2ReadOp As C1G2ReadOpSpecResult = CType(P, C1G2ReadOpSpecResult)
                            If (c1g2ReadOp.Result = C1G2ReadResultType.Success) Then
                                For Each Wrd As UInt16 In c1g2ReadOp.ReadData
                                    ParamData.Add(Wrd)
                                Next
                            End If

                    End Select
                Next

                'We require an EPC Value to assume we read a tag
                Dim TagData As EPCEncoding = Nothing
                If EPCWords IsNot Nothing Then
                    TagData = EPCEncodingFactory.Create(PCBits, EPCWords)
                End If

                Select Case mCurState
                    Case CtrlState.Idle
                        ' Return leaves the whole method, so the rest of the list is dropped and
                        ' TRDList.Clear is skipped.
                        Return
                    Case CtrlState.Running
                        Dim TagActivity As New TagActivity(TagData, AntId, RSSI, ParamData)

                        ' With the filter on, each TID is reported once until the list is
                        ' replaced. Tags without a TID all share the Nothing key, so only the
                        ' first of them gets through.
                        If (mInventorySeenList IsNot Nothing) Then
                            'We don't want to add a tag if it's in the seen list
                            If (Not mInventorySeenList.Contains(TagActivity.SerializedTIDString())) Then
                                mInventorySeenList.Add(TagActivity.SerializedTIDString)
                                TagList.Add(TagActivity)
                            End If
                        Else
                            TagList.Add(TagActivity)
                        End If
                End Select
            Next

            Select Case mCurState
                Case CtrlState.Running
                    ' Called once per report list with every tag that passed, including an empty
                    ' list when all tags were filtered out.
                    HandleReadingTagReport(TagList)
            End Select
            ' Clears the report's own list after use; this is skipped when an exception is caught.
            TRDList.Clear()

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Exception in ReaderManager.HandleTagReport: {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Logs one Debug line per sub-parameter. The only action taken is on End_Of_ROSpec while
    ''' Reading, which calls HandleReadingTagReport with Nothing and so takes its no-tag branch.
    ''' </summary>
    Protected Sub HandleReaderEvent(e As ReaderEventNotificationData)
        Dim EventString As String = Nothing
        For Each P As Parameter In e.SubParameters
            EventString = Nothing

            Select Case P.Type
                Case ParameterType.ROSpecEvent
                    Dim roSpecEvent As ROSpecEvent = CType(P, ROSpecEvent)
                    EventString = String.Format("RO Spec Event: #{0}: {1} ({2})", roSpecEvent.ROSpecID, roSpecEvent.EventType, roSpecEvent.PreemptingROSpecID)
                    If (roSpecEvent.EventType = ROSpecEventType.End_Of_ROSpec) Then
                        Select Case mCurState
                            Case CtrlState.Reading
                                HandleReadingTagReport(Nothing) 'break out of the read state with no tags particularly easy if we're reading a tag and we disable the ROSpec after reading.

                        End Select
                    End If

                Case ParameterType.AISpecEvent
                    Dim aiSpecEvent As AISpecEvent = CType(P, AISpecEvent)
                    EventString = String.Format("AI Spec Event: #{0}: {1} ({2})", aiSpecEvent.ROSpecID, aiSpecEvent.EventType, aiSpecEvent.SpecIndex)

                Case ParameterType.AntennaEvent
                    Dim antEvent As AntennaEvent = CType(P, AntennaEvent)
                    EventString = String.Format("Antenna Event: #{0}: {1}", antEvent.AntennaID, antEvent.EventType)

                Case ParameterType.ConnectionAttemptEvent
                    Dim ConAttempt As ConnectionAttemptEvent = CType(P, ConnectionAttemptEvent)
                    EventString = String.Format("ConnectionAttemptEvent: {0}", ConAttempt.Status)

                Case ParameterType.ConnectionCloseEvent
                    Dim ConClose As ConnectionCloseEvent = CType(P, ConnectionCloseEvent)
                    EventString = String.Format("ConnectionCloseEvent")


                Case Else
                    EventString = P.ToString()
            End Select

            AppLogger.LogMsg(LogLevel.Debug, EventString)
        Next

    End Sub

    ''' <summary>
    ''' Turns each TagActivity into one RFIDResponse. A recognised tag is recorded in the TagManager
    ''' and marked TagRead_New or TagRead_ReRead from the returned status; an unrecognised one gets
    ''' InvalidTagTypeRead. Responses reach subscribers only through rspList, so a Nothing or empty
    ''' list raises nothing. Example: a new Zalrero128 tag followed by an unknown tag gives one
    ''' event with TagRead_New, then InvalidTagTypeRead.
    ''' </summary>
    Private Sub HandleReadingTagReport(TagList As ArrayList)

        AppLogger.LogMsg(LogLevel.Debug, "LLRPControl.HandleReadingTagReport - Start")

        Dim thisResponse As New RFIDResponse
        Dim tagStatus As TagManager.TagStatus = TagManager.TagStatus.New
        Dim rspList As New List(Of RFIDResponse)

        If (TagList Is Nothing) OrElse (TagList.Count = 0) Then

            thisResponse.ErrCode = RFIDResponse.ErrorCode.NoTag
            thisResponse.ErrMsg = "No Tag Read"
        Else
            If (TagList.Count > 0) Then
                For Each item As TagActivity In TagList
                    thisResponse = New RFIDResponse
                    Dim smoker128Tag As Zalrero128 = Nothing
                    Dim smokerTrl128Tag As ZalreroTrl128 = Nothing
                    Dim tagHex As String = item.EPCTag.GetHexStringFull

                    ' Each tag is tried as Zalrero128 first and as ZalreroTrl128 only if that
                    ' fails. Only a recognised tag is recorded in the TagManager, so only
                    ' recognised tags can later time out.
                    Try
                        smoker128Tag = Zalrero128.TryConvertTagHexToZalrero128(tagHex)
                    Catch ex As Exception

                    End Try
                    If smoker128Tag Is Nothing Then
                        ' Exceptions from this second conversion are not caught here. They end the
                        ' whole batch in HandleTagReport's catch.
                        smokerTrl128Tag = ZalreroTrl128.TryConvertTagHexToZalreroTrl128(tagHex)
                    End If

                    If smoker128Tag IsNot Nothing Then
                        ' The full hex string is the TagManager key, and mTagMgr_HandleTagTimedOut
                        ' receives the same strings back.
                        tagStatus = mTagMgr.AddTag(item.EPCTag.GetHexStringFull)
                        thisResponse.SmokerTag = smoker128Tag

                    ElseIf smokerTrl128Tag IsNot Nothing Then
                        tagStatus = mTagMgr.AddTag(item.EPCTag.GetHexStringFull)
                        thisResponse.SmokerTrlTag = smokerTrl128Tag

                    End If

                    If (smoker128Tag Is Nothing) AndAlso (smokerTrl128Tag Is Nothing) Then
                        thisResponse.ErrCode = RFIDResponse.ErrorCode.InvalidTagTypeRead
                    Else
                        Select Case tagStatus
                            Case TagManager.TagStatus.New
                                thisResponse.ErrCode = RFIDResponse.ErrorCode.TagRead_New
                                thisResponse.ErrMsg = "ZalreRo Tag Read - New"
                            ' Both re-read statuses map to TagRead_ReRead.
                            Case TagManager.TagStatus.ReRead, TagManager.TagStatus.ReReadPreviouslyObserved
                                thisResponse.ErrCode = RFIDResponse.ErrorCode.TagRead_ReRead
                                thisResponse.ErrMsg = "ZalreRo Tag Read - ReRead"
                        End Select
                    End If

                    rspList.Add(thisResponse)
                Next
            Else
                If (mTagMgr.TagManagerCount = 0) Then
                    thisResponse.ErrCode = RFIDResponse.ErrorCode.NoRecentTags
                    thisResponse.ErrMsg = "No Tags have been Read Recently"
                End If
            End If
        End If

        If (rspList.Count > 0) Then
            RaiseEvent RFIDCommandResponse(Me, rspList)
        End If

    End Sub

    ''' <summary>
    ''' Runs for each batch of tags the TagManager reports as timed out, given as the hex strings
    ''' AddTag received. Each string is decoded again in the same order as on a read, with both
    ''' conversions guarded. Every response carries TagReadLost, and a string that decodes as
    ''' neither type keeps its hex in the message. One event covers the whole batch.
    ''' </summary>
    Protected Sub mTagMgr_HandleTagTimedOut(sender As Object, TDList As List(Of String))
        Dim rspList As New List(Of RFIDResponse)
        Dim rsp As New RFIDResponse
        Dim tagStatus As TagManager.TagStatus = TagManager.TagStatus.New
        Dim smoker128Tag As Zalrero128 = Nothing
        Dim smokerTrl128Tag As ZalreroTrl128 = Nothing

        For Each tagHex As String In TDList
            rsp = New RFIDResponse
            smoker128Tag = Nothing
            smokerTrl128Tag = Nothing
            Try
                smoker128Tag = Zalrero128.TryConvertTagHexToZalrero128(tagHex)
            Catch ex As Exception

            End Try

            If smoker128Tag Is Nothing Then
                Try
                    smokerTrl128Tag = ZalreroTrl128.TryConvertTagHexToZalreroTrl128(tagHex)
                Catch ex As Exception

                End Try
            End If

            If smoker128Tag IsNot Nothing Then
                rsp.SmokerTag = smoker128Tag
                rsp.ErrMsg = "Tag Out of RFID field."

            ElseIf smokerTrl128Tag IsNot Nothing Then
                rsp.SmokerTrlTag = smokerTrl128Tag
                rsp.ErrMsg = "Tag Out of RFID field."
            Else
                rsp.ErrMsg = "Tag Out of RFID field.  Tag: " & tagHex
            End If

            rsp.ErrCode = RFIDResponse.ErrorCode.TagReadLost

            rspList.Add(rsp)
        Next

        If (rspList.Count > 0) Then
            RaiseEvent RFIDCommandResponse(Me, rspList)
        End If
    End Sub

    ''' <summary>
    ''' Deletes all specs, then adds a ROSpec rebuilt from current settings. The new ROSpec is
    ''' enabled only if reading was enabled, so an idle reader stays idle with the new spec loaded
    ''' but disabled. A failed delete faults here and returns False.
    ''' </summary>
    Protected Function HandleChangeAntennaSettings() As Boolean
        Dim RetVal As Boolean = False

        If (DeleteAllSpecs()) Then
            mROSpec = BuildROSpec(mConfig)
            RetVal = mLLRPComm.AddROSpec(mROSpec)

            If (mReadEnabled) Then
                If (RetVal) Then
                    RetVal = mLLRPComm.EnableROSpec(mROSpec.ROSpecID)
                End If
            End If
        Else
            ChangeState(CtrlState.Faulted)
        End If

        Return RetVal

    End Function

    ''' <summary>
    ''' Deletes all specs, builds a ROSpec from mConfig and mAntennaConfig, adds it and enables it,
    ''' each step only if the previous one succeeded. An exception from AddROSpec is logged and
    ''' counts as failure. A failed delete returns False without building anything.
    ''' </summary>
    Protected Function HandleEnableRead() As Boolean
        Dim RetVal As Boolean = False

        If (DeleteAllSpecs()) Then
            'Re-configure the entire reader
            mROSpec = BuildROSpec(mConfig)
            AppLogger.LogMsg(LogLevel.Debug, "LLRPControl.HandleEnableRead: {0}", mIPAddress)

            Try
                RetVal = mLLRPComm.AddROSpec(mROSpec)
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.Error, "LLRPControl.HandleEnableRead: {0};  Error = {1}", mIPAddress, ex.Message & vbCrLf & ex.ToString)

            End Try

            If (RetVal) Then
                RetVal = mLLRPComm.EnableROSpec(mROSpec.ROSpecID)
            End If
        End If

        AppLogger.LogMsg(LogLevel.Debug, "LLRPControl.HandleEnableRead: {0}", mIPAddress)
        Return RetVal
    End Function

    ''' <summary>
    ''' Clears the tag queue first, so reports and events already queued are not handled after reads
    ''' were asked to stop. With no ROSpec or no connection there is nothing to stop and the call
    ''' succeeds. An exception gives False, which ProcessEvent turns into Faulted.
    ''' </summary>
    Protected Function HandleDisableRead() As Boolean
        Dim _success As Boolean = False

        Try
            AppLogger.LogMsg(LogLevel.Debug, "LLRPControl.HandleDisableRead:  Start: {0}", mIPAddress)
            mTagEventQueue.Clear()

            If (mROSpec IsNot Nothing) AndAlso (mLLRPComm IsNot Nothing) Then
                _success = mLLRPComm.DisableROSpec(mROSpec.ROSpecID)
                _success = DeleteAllSpecs()

            Else
                _success = True
            End If
        Catch ex As Exception
            _success = False
            AppLogger.LogMsg(LogLevel.Error, "LLRPControl.HandleDisableRead: {0};  Error = {1}", mIPAddress, ex.Message & vbCrLf & ex.ToString)

        End Try


        AppLogger.LogMsg(LogLevel.Debug, "LLRPControl.HandleDisableRead:  End {0}", mIPAddress)

        Return _success
    End Function

#End Region


#Region "Nested Classes"
    ''' <summary>
    ''' Holder for one read result. With a TID, ToString gives for antenna 2 "Ant: 2 - TID: " plus
    ''' the TID, then " - EPC: " plus TagID. A Nothing or blank TID gives TagID alone.
    ''' </summary>
    Public Class RFIDItem
        Public TagID As String
        Public TagTID As String
        Public AntennaId As Int32
        Public RSSI As Int32

        Public Sub New()

        End Sub

        Public Sub New(ByVal TagId As String, ByVal AntennaId As Int32)
            ' Chains with TagTID Nothing, and RSSI stays at its default of 0.
            Me.New(TagId, Nothing, AntennaId)
        End Sub

        Public Sub New(ByVal TagId As String, ByVal TagTID As String, ByVal AntennaId As Int32)
            Me.TagID = TagId
            Me.TagTID = TagTID
            Me.AntennaId = AntennaId
        End Sub

        Public Sub New(ByVal TagId As String, ByVal TagTID As String, ByVal AntennaId As Int32, ByVal RSSI As Int32)
            Me.TagID = TagId
            Me.TagTID = TagTID
            Me.AntennaId = AntennaId
            Me.RSSI = RSSI
        End Sub

        Public Overrides Function ToString() As String
            If TagTID Is Nothing OrElse (TagTID.Trim = "") Then
                Return TagID
            Else
                Return "Ant: " & AntennaId.ToString & " - " & "TID: " & TagTID & " - " & "EPC: " & TagID
            End If
        End Function
    End Class


    ''' <summary>
    ''' Holds the three inventory choices BuildROSpec reads. ReaderMode's numeric value is cast to
    ''' UInt16 and sent as the C1G2RFControl mode, so AutoSet goes out as 1000 and MaxThroughput as
    ''' 0. Session goes into C1G2SingulationControl, and SearchMode picks the Impinj search type.
    ''' </summary>
    Public Class RFIDMode
        Public Enum RFIDModeIdentifier
            MaxThroughput = 0
            HybridMode = 1
            DenseReader_M4 = 2
            DenseReader_M8 = 3
            MaxMiller = 4

            AutoSet = 1000
            AutoSet_Statid = 1002
            AutoSet_Static_Fast = 1003
            AutoSet_Static_DRM = 1004

        End Enum

        Public Enum RFIDSearchMode
            Reader_Selected = 0
            Single_Target = 1
            Dual_Target = 2
            Single_Target_With_Suppression = 3
        End Enum

        Public Enum RFIDSession
            Session0 = 0
            Session1 = 1
            Session2 = 2
            Session3 = 3
        End Enum

        Public ReaderMode As RFIDModeIdentifier
        Public SearchMode As RFIDSearchMode
        Public Session As RFIDSession
        Public ROSpecTriggerDuration As UInt32 = 0

        ''' <summary>
        ''' Defaults to Single_Target, whereas LLRPControl's own constructors start with
        ''' Dual_Target.
        ''' </summary>
        Public Sub New()
            ReaderMode = RFIDModeIdentifier.AutoSet
            SearchMode = RFIDSearchMode.Single_Target
            Session = RFIDSession.Session0

        End Sub

        Public Sub New(ByVal ReaderMode As RFIDModeIdentifier,
                       ByVal SearchMode As RFIDSearchMode,
                       ByVal Session As RFIDSession,
                       ByVal ROSpec_TriggerDuration As UInt32)
            Me.ReaderMode = ReaderMode
            Me.SearchMode = SearchMode
            Me.Session = Session
            ROSpecTriggerDuration = ROSpec_TriggerDuration
        End Sub

        ''' <summary>
        ''' Copies ReaderMode, SearchMode and Session; GetRFIDConfig uses it to hand out a separate
        ''' object.
        ''' </summary>
        Public Sub New(NewValue As RFIDMode)
            ReaderMode = NewValue.ReaderMode
            SearchMode = NewValue.SearchMode
            Session = NewValue.Session
        End Sub

        ''' <summary>
        ''' For the controller's starting mode this gives "AutoSet - Dual_Target - Session0".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ReaderMode.ToString & " - " & SearchMode.ToString & " - " & Session.ToString
        End Function
    End Class


    Public Class AntennaStatus
        Public Active As Boolean
        Public TxPower_dBm As Double
        Public RxSensitivity_dBm As Integer

        Sub New(ByVal Active As Boolean,
                ByVal TxPower_dBm As Double,
                ByVal RxSens_dBm As Integer)

            Me.Active = Active
            Me.TxPower_dBm = TxPower_dBm
            Me.RxSensitivity_dBm = RxSens_dBm
        End Sub
    End Class

    ''' <summary>
    ''' Value type of mAntennaConfig. SetAntennaConfiguration fills it, and BuildROSpec reads AntId,
    ''' Enabled, TxPower_dBm and RxSensitivity_dBm. A new entry starts with Active False.
    ''' </summary>
    Public Class AntennaControl
        Public AntId As UInt16
        Public RFIDAntenna As UInt16
        Public Enabled As Boolean
        Public Active As Boolean
        Public TxPower_dBm As Double
        Public RxSensitivity_dBm As Integer
        Public TagQueue As BlockingQueue(Of TagActivity)

        Public Sub New()

        End Sub

    End Class

    ''' <summary>
    ''' Input bundle for SetAntennaConfiguration(AntennaConfig), which copies its four values into
    ''' the table entry. The bundle itself is not stored.
    ''' </summary>
    Public Class AntennaConfig
        Public AntennaId As Int32
        Public TxPower_dBm As Double    '= 20.0
        Public RxSens_dBm As Int32      '= 695
        Public Enabled As Boolean

        Public Sub New(ByVal AntennaId As Int32,
                       ByVal TxPower_dBm As Double,
                       ByVal RxSens_dBm As Int32,
                       ByVal Enabled As Boolean)

            Me.AntennaId = AntennaId
            Me.TxPower_dBm = TxPower_dBm
            Me.RxSens_dBm = RxSens_dBm
            Me.Enabled = Enabled
        End Sub
    End Class


    ''' <summary>
    ''' One tag read while Running: EPC, antenna, peak RSSI and TID words. HandleTagReport builds
    ''' it, and HandleReadingTagReport reads EPCTag. The constructors copy the TID and user-memory
    ''' lists into new ArrayLists, so later changes to the caller's lists do not reach this object.
    ''' </summary>
    Public Class TagActivity
        Public EPCTag As EPCEncoding
        Public Antenna As Int32
        Public RSSI As SByte

        Public SerializedTID As ArrayList

        Public UserMem As ArrayList


        Public Sub New(ByVal Tag As EPCMemory,
                       ByVal Ant As Int32,
                       ByVal RSSI As SByte)

            Me.New(Tag, Ant, RSSI, Nothing, Nothing)
        End Sub

        Public Sub New(ByVal Tag As EPCMemory,
                       ByVal Ant As Int32,
                       ByVal RSSI As SByte,
                       ByVal SerializedTID As ArrayList)

            Me.New(Tag, Ant, RSSI, SerializedTID, Nothing)
        End Sub

        Public Sub New(ByVal Tag As EPCMemory,
                       ByVal Ant As Int32,
                       ByVal RSSI As SByte,
                       ByVal SerializedTID As ArrayList,
                       ByVal UserMem As ArrayList)
            Me.EPCTag = EPCEncodingFactory.Create(Tag)
            Me.Antenna = Ant
            Me.RSSI = RSSI

            If (SerializedTID IsNot Nothing) Then
                Me.SerializedTID = New ArrayList
                For Each WrdVal In SerializedTID
                    Me.SerializedTID.Add(WrdVal)
                Next
            End If

            If (UserMem IsNot Nothing) Then
                Me.UserMem = New ArrayList
                For Each WrdVal In UserMem
                    Me.UserMem.Add(WrdVal)
                Next

            End If
        End Sub

        ''' <summary>
        ''' Needs SerializedTID to be set and to hold UInt16 values, as HandleTagReport supplies. A
        ''' Nothing list throws NullReferenceException here.
        ''' </summary>
        Public Function SerializedTIDAsBytes() As Byte()
            Dim Wtr As New ByteWriter
            Dim WrdAry() As UInt16 = CType(SerializedTID.ToArray(GetType(UInt16)), UInt16())
            Wtr.Write(WrdAry)

            Return Wtr.Data
        End Function

        ''' <summary>
        ''' Returns Nothing for a missing or empty TID; otherwise the words are formatted with "X4"
        ''' by ArrayEx.AsString. This string is the key of the inventory filter.
        ''' </summary>
        Public Function SerializedTIDString() As String
            If (SerializedTID Is Nothing) OrElse (SerializedTID.Count = 0) Then
                Return Nothing
            Else
                Dim WrdAry() As UInt16 = CType(SerializedTID.ToArray(GetType(UInt16)), UInt16())
                Return ArrayEx.AsString(WrdAry, "X4")
            End If
        End Function

        ''' <summary>
        ''' Any exception while formatting makes ToString return Nothing rather than throw. With no
        ''' EPC, none of the fields are added.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim Ret As String = ""
            Try
                If EPCTag IsNot Nothing Then

                    Ret = "EPC: " & EPCTag.ToString & "; Ant: " & Antenna.ToString & "; RSSI: " & RSSI.ToString & "; "

                    If (Not SerializedTID Is Nothing) Then
                        Ret &= "TID: " & SerializedTIDString() & "; "
                    End If

                    If (Not UserMem Is Nothing) Then
                        Dim UserMemoryHexString As String = ArrayEx.AsString(CType(UserMem.ToArray(GetType(UInt16)), UInt16()), "X4")
                        Ret &= "UM: " & UserMemoryHexString & "; "
                    End If
                End If
            Catch ex As Exception
                Dim msg As String = ex.Message
                Ret = Nothing
            End Try

            Return Ret
        End Function
    End Class

    Public Class ReaderCapabilities
        Public MaxSupportedAntennas As Int32
        Public DeviceManufacturer As UInt32
        Public ModelName As UInt32
        Public FirmwareVersion As String
        Public DetailedVersion As ImpinjDetailedVersion
    End Class

    ''' <summary>
    ''' Like TagActivity, but it also records UserMemoryWordCount: a 4-word user memory list gives
    ''' 4, and it is 0 when none is given. The constructors copy the lists they receive.
    ''' </summary>
    Public Class TagData
        Public EPCTag As EPCEncoding

        Public Antenna As Int32
        Public RSSI As SByte


        Public SerializedTID As ArrayList

        Public UserMemoryWordCount As Integer

        Public UserMemory As ArrayList

        Public Sub New()

        End Sub

        Public Sub New(ByVal Tag As EPCMemory,
                       ByVal Ant As Int32,
                       ByVal RSSI As SByte)

            Me.New(Tag, Ant, RSSI, Nothing, Nothing)
        End Sub

        Public Sub New(ByVal Tag As EPCEncoding,
                       ByVal Ant As Int32,
                       ByVal RSSI As SByte)

            Me.New(Tag, Ant, RSSI, Nothing, Nothing)
        End Sub

        Public Sub New(ByVal Tag As EPCMemory,
                       ByVal Ant As Int32,
                       ByVal RSSI As SByte,
                       ByVal SerializedTID As ArrayList)

            Me.New(Tag, Ant, RSSI, SerializedTID, Nothing)
        End Sub

        Public Sub New(ByVal Tag As EPCMemory,
                       ByVal Ant As Int32,
                       ByVal RSSI As SByte,
                       ByVal SerializedTID As ArrayList,
                       ByVal UserMemory As ArrayList)
            Me.EPCTag = EPCEncodingFactory.Create(Tag)
            Me.Antenna = Ant
            Me.RSSI = RSSI


            Me.UserMemoryWordCount = 0

            If (SerializedTID IsNot Nothing) Then
                Me.SerializedTID = New ArrayList
                For Each WrdVal In SerializedTID
                    Me.SerializedTID.Add(WrdVal)
                Next
            End If

            If (UserMemory IsNot Nothing) Then
                UserMemoryWordCount = UserMemory.Count
                Me.UserMemory = New ArrayList
                For Each WrdVal In UserMemory
                    Me.UserMemory.Add(WrdVal)
                Next

            End If
        End Sub

        ''' <summary>
        ''' Nothing for a missing or empty TID; otherwise the same "X4" formatting as TagActivity.
        ''' </summary>
        Public ReadOnly Property SerializedTIDString() As String
            Get
                If (SerializedTID Is Nothing) OrElse (SerializedTID.Count = 0) Then
                    Return Nothing
                Else
                    Dim WrdAry() As UInt16 = CType(SerializedTID.ToArray(GetType(UInt16)), UInt16())
                    Return ArrayEx.AsString(WrdAry, "X4")

                End If
            End Get
        End Property

        Public ReadOnly Property UserMemoryHexString() As String
            Get
                If (UserMemory Is Nothing) OrElse (UserMemory.Count = 0) Then
                    Return Nothing
                Else
                    Dim WrdAry() As UInt16 = CType(UserMemory.ToArray(GetType(UInt16)), UInt16())

                    Return ArrayEx.AsString(WrdAry, "X4")
                End If
            End Get
        End Property
    End Class

    Public Class InventoryRequest
        Public TagTimeout_ms As Integer

        Public Sub New(ByVal TagTimeout_ms As Integer)
            Me.TagTimeout_ms = TagTimeout_ms
        End Sub
    End Class

    ''' <summary>
    ''' The completion flag is a manual-reset event. Once SetComplete runs, IsComplete stays True
    ''' and every later wait returns at once, because this class never resets it. IsComplete polls
    ''' with a zero timeout.
    ''' </summary>
    Public Class ReadTagRequest
        Public AntennaId As Int32
        Public TagDataList As ArrayList
        Public DurationTime_ms As UInt32
        Protected mReadCompleteEvent As ManualResetEvent

        Public Sub New(ByVal DurationTime_ms As UInt32)
            Me.DurationTime_ms = DurationTime_ms
            TagDataList = New ArrayList
            mReadCompleteEvent = New ManualResetEvent(False)
        End Sub

        Public ReadOnly Property IsComplete() As Boolean
            Get
                Return mReadCompleteEvent.WaitOne(0)
            End Get
        End Property

        Public ReadOnly Property WaitHandle() As WaitHandle
            Get
                Return mReadCompleteEvent
            End Get
        End Property

        Public Function WaitForComplete(ByVal Timeout_ms As Integer) As Boolean
            Return mReadCompleteEvent.WaitOne(Timeout_ms)
        End Function

        Public Sub SetComplete()
            mReadCompleteEvent.Set()
        End Sub

    End Class

    ''' <summary>
    ''' The handlers in this class set at most one of SmokerTag and SmokerTrlTag, whichever
    ''' conversion succeeds first. A new response starts as Success with an empty message.
    ''' </summary>
    Public Class RFIDResponse
        Public SmokerTag As Zalrero128
        Public SmokerTrlTag As ZalreroTrl128
        Public ErrCode As ErrorCode = RFIDResponse.ErrorCode.Success
        Public ErrMsg As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal ErrCode As RFIDResponse.ErrorCode, ByVal ErrMsg As String)
            Me.ErrCode = ErrCode
            Me.ErrMsg = ErrMsg
        End Sub

        ''' <summary>
        ''' True for every code other than Success, including TagRead_New and TagRead_ReRead.
        ''' </summary>
        Public ReadOnly Property IsError() As Boolean
            Get
                Return (ErrorCode.Success <> ErrCode)
            End Get
        End Property

        ''' <summary>
        ''' Values after Success are implicit and consecutive: WeakTag is 1, TagRead_New 3,
        ''' TagRead_ReRead 4, InvalidTagTypeRead 5 and TagReadLost 8. Reordering the members changes
        ''' these numbers.
        ''' </summary>
        Public Enum ErrorCode
            Success = 0

            WeakTag
            TagReadNotRaw 'Read a tag but it doesn't look like a cold chain tag
            TagRead_New
            TagRead_ReRead
            InvalidTagTypeRead 'Read a tag of the wrong type.
            WrongTagRead
            NoTag 'No tag to be read => ReadTagWrite is still occuring.
            TagReadLost
            NoRecentTags  'No tags have been read recently
            MultipleTags
            ReadVerificationFail 'Wrong tag read
            WriteFailure 'Tag read/connection lost?
            Timeout
            InvalidRequest 'Invalid request (Write non number tag, etc)
            ReaderControlIsBusy
            ReaderFailure  'Connection problem, reader will be restarted.
        End Enum
    End Class

    ''' <summary>
    ''' The public constructors set ReadType from their arguments. An antenna alone gives
    ''' ReadForRawTag, a TagActivity gives ReadVerify, and an Integer duration gives
    ''' ReadForDiagnostics. The private constructor sets the shared defaults.
    ''' </summary>
    Public Class ReadRequest
        Public AntennaNumber As Integer
        Public TagToVerify As TagActivity
        Public ReadType As ReadRequestType
        Public Duration As Integer

        Public Enum ReadRequestType
            ReadForRawTag
            ReadVerify
            ReadForDiagnostics
        End Enum

        Private Sub New(ByVal AntennaNum As Integer, ByVal RequestType As ReadRequestType)
            AntennaNumber = AntennaNum
            TagToVerify = Nothing
            ReadType = RequestType
            Duration = 0
        End Sub

        Public Sub New(ByVal AntennaNum As Integer)
            Me.New(AntennaNum, ReadRequestType.ReadForRawTag)
        End Sub

        Public Sub New(ByVal AntennaNum As Integer, ByVal TagToVerify As TagActivity)
            Me.New(AntennaNum, ReadRequestType.ReadVerify)
            Me.TagToVerify = TagToVerify
        End Sub

        Public Sub New(ByVal AntennaNum As Integer, ByVal ReadDuration As Integer)
            Me.New(AntennaNum, ReadRequestType.ReadForDiagnostics)
            Duration = ReadDuration
        End Sub
    End Class
#End Region


    Public Delegate Sub ConnectionStatusChangedDelegate(ByVal IsConnected As Boolean)
    Public Delegate Sub TagObservedDelegate(ByVal sender As Object, ByVal TagActivity As System.Collections.ArrayList)
    Public Delegate Sub ReaderEventDelegate(ByVal sender As Object, ByVal Message As String)
    Public Delegate Sub RFIDCommandResponseDelegate(ByVal sender As Object, ByVal RFIDRspLst As List(Of RFIDResponse))
    ''' <summary>
    ''' ChangeState raises this with the new state while mCurState still holds the old one.
    ''' </summary>
    Public Delegate Sub ReaderStateChangeDelegate(ByVal sender As LLRPControl, ByVal ReaderState As CtrlState)

    ''' <summary>
    ''' ProcessEvent handles every id here except GetReaderStatus. ROSpecStopped and ProcessTimeout
    ''' are accepted but take no action.
    ''' </summary>
    Public Enum CtrlEventId
        ChangeConfigSettings

        EnableRead
        DisableRead
        ROSpecStopped
        ProcessTimeout
        ReaderFault
        GetReaderStatus
    End Enum

    ''' <summary>
    ''' Read from the Data of an EnableRead command to decide what happens to mInventorySeenList.
    ''' </summary>
    Public Enum InventoryFilterType
        None
        ClearFilter
        FilterNoClear
    End Enum

    ''' <summary>
    ''' ToString gives, for example, "EnableRead: ClearFilter", or only the id name when Data is
    ''' Nothing.
    ''' </summary>
    Public Class CtrlEvent
        Public EventId As CtrlEventId
        Public Data As Object
        Public Sub New(EventId As CtrlEventId)
            Me.New(EventId, Nothing)
        End Sub

        Public Sub New(ByVal EventId As CtrlEventId, ByVal Data As Object)
            Me.EventId = EventId
            Me.Data = Data
        End Sub

        Public Overrides Function ToString() As String
            Dim Result As String
            Result = EventId.ToString()

            If (Me.Data IsNot Nothing) Then
                Result += ": " & Me.Data.ToString()
            End If

            Return Result
        End Function
    End Class

    ''' <summary>
    ''' ProcessEvent and InitEntry move the controller among Initializing, Idle, Running and
    ''' Faulted. ThreadMain sets Stopped when it exits.
    ''' </summary>
    Public Enum CtrlState
        Initializing
        Idle
        Running
        Reading
        ReadingForDiagnostics
        Stopped
        Faulted
    End Enum

End Class
