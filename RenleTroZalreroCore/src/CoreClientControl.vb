' Keeps a station linked to a remote Core service over a WCF channel with a callback handler, and
' forwards station requests and tag observations to it. A worker loop in ThreadMain, run through
' the ThreadManager base, builds the client, authenticates with an activation key made from the
' serial number, subscribes, and pushes station status. Observations from LogObservation go into a
' bounded in-memory queue; while the link is down they are moved into a local TagObservationStore,
' and once it is up they are posted oldest first. The public proxy methods all lock the client,
' send with the current token, re-authenticate once on NotAuthorized, and on an exception close
' the channel, which signals mCoreChangedEvent so ThreadMain rebuilds the client.
Imports System.ServiceModel
Imports System.Threading
Imports RenleTro.Logger
Imports RenleTro.Threading
Imports RenleTro.Utility

Public Class CoreClientControl
    Inherits ThreadManager

#Region "Constants"
    ''' <summary>
    ''' Capacity of mTagObsQueue; LogObservation refuses new observations once this many are
    ''' waiting.
    ''' </summary>
    Private Const TAGQUEUE_MAXSIZE As Integer = 1000
    ''' <summary>
    ''' Wait timeout used by ThreadMain after a connected pass; when the wait ends without any
    ''' event, station status is sent again.
    ''' </summary>
    Private Const CLIENT_IDLE_TIME_MS As Integer = 15000
    ''' <summary>
    ''' Retry delays for authentication attempts, chosen in ThreadMain from the error code of the
    ''' last auth response.
    ''' </summary>
    Private Const CONNECT_RETRY_TIME_MS_DEFAULT As Integer = 5000
    Private Const CONNECT_RETRY_TIME_MS_NOTAUTHORIZED As Integer = 1000 * 60 'One Minute
    ''' <summary>
    ''' 1000 * 60 * 24 = 1,440,000 ms, that is 24 minutes between attempts after an
    ''' InvalidActivationKey reply.
    ''' </summary>
    Private Const CONNECT_RETRY_TIME_MS_INVALIDACTKEY As Integer = 1000 * 60 * 24
    ''' <summary>
    ''' Current delay between connect attempts; ThreadMain sets it to 1 at start so the first
    ''' attempt runs almost at once, then changes it only for the error codes it matches.
    ''' </summary>
    Private ConnectRetryTime_ms As Integer = CONNECT_RETRY_TIME_MS_DEFAULT
#End Region

#Region "Private Members"
    ''' <summary>
    ''' Endpoint configuration name; replaced by the constructors and by Restart, and read each time
    ''' ThreadMain rebuilds the client.
    ''' </summary>
    Private mEPName As String = "netTcp_CoreMain"
    ''' <summary>
    ''' Both constructors overwrite this initial value; Nothing or blank means the endpoint's
    ''' configured address is used.
    ''' </summary>
    Private mRemoteUri As String = "net.tcp://localhost:20051/RenroVo/Core"
    ''' <summary>
    ''' Current proxy; set to Nothing by CloseComm and recreated only by the constructors and
    ''' ThreadMain, so code that uses it can meet Nothing after a failure.
    ''' </summary>
    Private mCoreClient As CoreClient
    ''' <summary>
    ''' Callback context built once in Init and shared by every client that is created later.
    ''' </summary>
    Private mInstance As InstanceContext

    ''' <summary>
    ''' Base64 of the serial number's UTF-8 bytes, sent on each AuthenticateStation call.
    ''' </summary>
    Private mActivationKey As String
    ''' <summary>
    ''' Starts as a non-Nothing Unknown response so SyncLock in IsAuthorized and Authenticate has an
    ''' object to lock, and so the first real reply with another code counts as a change.
    ''' </summary>
    Private mAuthResp As New CoreAuthResponse(ErrorCode.Unknown, "")
    ''' <summary>
    ''' Token from the last auth reply, passed with every request; cleared by CloseComm.
    ''' </summary>
    Private mAuthToken As String
    Private mAntennas As String
    ''' <summary>
    ''' Last outcome recorded by SetLastError or Authenticate, exposed through LastErrorCode and
    ''' LastErrorMessage.
    ''' </summary>
    Private mLastErrCode As ErrorCode = ErrorCode.Success
    Private mLastErrMsg As String = ""
    Private mStartUpTime As DateTime
    Private mLastConnectAttempt As DateTime
    Private mStationStatus As New StationStatus
    ''' <summary>
    ''' Signaled by Restart, CloseComm, and failures in Authenticate and HandleSetStationStatus;
    ''' ThreadMain answers it by closing and rebuilding the client.
    ''' </summary>
    Private mCoreChangedEvent As New ManualResetEvent(False)
    Private mRetryAuthorizationEvent As New ManualResetEvent(False)
    ''' <summary>
    ''' Signaled by SetStationStatus and after a successful subscribe; ThreadMain sends the status
    ''' on the next connected pass.
    ''' </summary>
    Private mStationStatusEvent As New ManualResetEvent(False)
    ''' <summary>
    ''' Disk-backed store under the Data folder that keeps observations while the link is down.
    ''' </summary>
    Private mTagObservationStore As TagObservationStore
    ''' <summary>
    ''' Bounded hand-off from callers of LogObservation to the worker thread; its WaitDequeue handle
    ''' wakes ThreadMain when items arrive.
    ''' </summary>
    Private mTagObsQueue As BlockingQueue(Of Observation)
    Private mLocalDbPath As String
#End Region


#Region "Events"
    ''' <summary>
    ''' Raised from the worker thread, so handlers run there and must marshal to a UI thread
    ''' themselves.
    ''' </summary>
    Public Delegate Sub ConnectionStatusChangedDelegate(sender As Object, IsConnected As Boolean)
    Public Delegate Sub AuthenticationChangedDelegate(sender As Object, AuthRsp As CoreAuthResponse)

    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
    Public Event AuthenticationChanged As AuthenticationChangedDelegate
#End Region

    ''' <summary>
    ''' Returns the Base64 text of SerialNumber's UTF-8 bytes, for example "AB" becomes "QUI="; on
    ''' an exception, such as a Nothing serial number, it logs and returns Nothing.
    ''' </summary>
    Private Function CreateActivationKeyFromSerialNumber(SerialNumber As String) As String
        Dim ret As String = Nothing
        Try
            ret = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(SerialNumber))
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERR, "Failed to Encrypt SerialNumber: {0}-{1}", SerialNumber, ex.Message)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Builds the shared data folder as CommonApplicationData\company\product, with characters
    ''' illegal in file names replaced by "_"; the Static local keeps the result, so later calls
    ''' return the first value.
    ''' </summary>
    Public Shared Function GetCommonAppDataPath() As String
        Static Dir As String = Nothing
        If Dir Is Nothing Then
            Dir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            Dir = IO.Path.Combine(Dir, Misc.RemoveIllegalCharsInFileName(My.Application.Info.CompanyName, "_"))
            Dir = IO.Path.Combine(Dir, Misc.RemoveIllegalCharsInFileName(My.Application.Info.ProductName, "_"))
        End If
        Return Dir
    End Function

    ''' <summary>
    ''' Sets up the key, callback context, queue, data folder and local store; any exception is only
    ''' logged, so fields after the failing step stay Nothing and the constructor goes on.
    ''' </summary>
    Private Sub Init(ByVal EndPointName As String, ByVal SerialNumber As String)
        Try
            AppLogger.LogMsg(LogLevel.DEBUG, "CoreClientControl.Init - Start")
            mActivationKey = CreateActivationKeyFromSerialNumber(SerialNumber)
            mEPName = EndPointName

            mInstance = New InstanceContext(New CoreCallbackHandler)

            mTagObsQueue = New BlockingQueue(Of Observation)(TAGQUEUE_MAXSIZE)
            mLocalDbPath = IO.Path.GetFullPath(IO.Path.Combine(GetCommonAppDataPath(), "Data"))

            ' CreateDirectory also creates missing parent folders, so the company and product
            ' levels appear on first run.
            If Not IO.Directory.Exists(mLocalDbPath) Then
                IO.Directory.CreateDirectory(mLocalDbPath)
            End If

            mTagObservationStore = New TagObservationStore(mLocalDbPath)
            AppLogger.LogMsg(LogLevel.DEBUG, "CoreClientControl.Init - End")

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERR, "Error in CoreClientControl.Init:  error: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Uses only the named endpoint configuration; mRemoteUri is Nothing here, so rebuilds in
    ''' ThreadMain take the configured address as well.
    ''' </summary>
    Public Sub New(EndPointName As String, SerialNumber As String)
        Init(EndPointName, SerialNumber)
        mRemoteUri = Nothing
        AppLogger.LogMsg(LogLevel.DEBUG, "CoreClientControl.New(EndPointName As String, SerialNumber As String)  mEPName", mEPName.ToString)
        mCoreClient = New CoreClient(mInstance, mEPName)
    End Sub
    ''' <summary>
    ''' A blank or whitespace RemoteUri falls back to the configured address, the same choice
    ''' ThreadMain makes when it rebuilds the client.
    ''' </summary>
    Public Sub New(EndPointName As String, RemoteUri As String, SerialNumber As String)
        Init(EndPointName, SerialNumber)
        mRemoteUri = RemoteUri
        If String.IsNullOrWhiteSpace(mRemoteUri) Then
            mCoreClient = New CoreClient(mInstance, mEPName)
        Else
            mCoreClient = New CoreClient(mInstance, mEPName, RemoteUri)
        End If
    End Sub

    ''' <summary>
    ''' Does not touch the channel; it stores the new settings and signals mCoreChangedEvent, and
    ''' ThreadMain then closes the old client, builds one from these values and authenticates with
    ''' the new key.
    ''' </summary>
    Public Sub Restart(EndPointName As String, RemoteUri As String, SerialNumber As String)
        mEPName = EndPointName
        mRemoteUri = RemoteUri
        mActivationKey = CreateActivationKeyFromSerialNumber(SerialNumber)
        mCoreChangedEvent.Set()
    End Sub

    ''' <summary>
    ''' True only when a client exists, its channel is Opened and the last auth reply was not an
    ''' error; CloseComm sets the client to Nothing, which makes this False at once.
    ''' </summary>
    Public ReadOnly Property IsConnected As Boolean
        Get
            Return (mCoreClient IsNot Nothing AndAlso mCoreClient.State = CommunicationState.Opened AndAlso IsAuthorized())
        End Get
    End Property

    ''' <summary>
    ''' Counts from the start of ThreadMain; before the thread runs mStartUpTime still holds its
    ''' default DateTime value.
    ''' </summary>
    Public ReadOnly Property UpTime As TimeSpan
        Get
            Return DateTime.Now - mStartUpTime
        End Get
    End Property

    Public ReadOnly Property LastErrorCode As ErrorCode
        Get
            Return mLastErrCode
        End Get
    End Property

    Public ReadOnly Property LastErrorMessage As String
        Get
            Return mLastErrMsg
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Core Client Ctrl"
        End Get
    End Property
#Region "Request Proxies"
    ''' <summary>
    ''' Returns the server's version text, or a fixed message when not connected or when the call
    ''' throws; a throw also closes the channel so ThreadMain reconnects.
    ''' </summary>
    Public Function GetVersion() As String
        Dim ret As String = String.Empty

        Try
            If Me.IsConnected Then
                SyncLock mCoreClient
                    ret = mCoreClient.GetVersion()
                End SyncLock
            Else
                ret = "Station is not Connected or Authorized to Core"
            End If
        Catch ex As Exception
            ret = "Error Getting Version."
            CloseComm()
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Template for the proxies below: while connected the call runs under a lock on the client so
    ''' the worker thread and callers never share the channel at once.
    ''' </summary>
    Public Function StationMaster_GetAll(ByRef StnMstrList As StationMasterListResponse) As Boolean
        StnMstrList = Nothing
        Try
            If Me.IsConnected Then
                SyncLock mCoreClient
                    StnMstrList = mCoreClient.StationMaster_GetAll(mAuthToken)
                    ' An expired token is renewed once and the request sent again; the second
                    ' reply is kept whatever its code.
                    If StnMstrList.ErrCode = ErrorCode.NotAuthorized Then
                        If Authenticate() Then
                            StnMstrList = mCoreClient.StationMaster_GetAll(mAuthToken)
                        End If

                    End If

                End SyncLock
            Else
                StnMstrList = New StationMasterListResponse(ErrorCode.NotAuthorized, "Station is not Connected or Authorized to Core")
            End If
        Catch ex As Exception
            ' Closing sets the client to Nothing and signals mCoreChangedEvent, so ThreadMain
            ' rebuilds the channel and later calls see IsConnected as False until then.
            CloseComm()
            AppLogger.LogMsg(LogLevel.ERR, "Exception in CoreClientControl.StationMaster_GetAll  Error: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try
        ' Only reached as Nothing after an exception, so a channel failure reports ServerFault to
        ' the caller.
        If StnMstrList Is Nothing Then StnMstrList = New StationMasterListResponse(ErrorCode.ServerFault, "Unable to Connect to Server")
        ' The Boolean result mirrors the reply; the caller reads details from the ByRef argument.
        Return (Not StnMstrList.IsError)
    End Function

    ''' <summary>
    ''' Same lock, renew and close pattern as StationMaster_GetAll; this one leaves LastErrorCode
    ''' unchanged.
    ''' </summary>
    Public Function StationMaster_Update(_StationMaster As StationMaster, ByRef Reply As CoreResponse) As Boolean
        Reply = Nothing
        Try
            If Me.IsConnected Then
                SyncLock mCoreClient
                    Reply = mCoreClient.StationMaster_Update(mAuthToken, _StationMaster)
                    If Reply.ErrCode = ErrorCode.NotAuthorized Then
                        If Authenticate() Then
                            Reply = mCoreClient.StationMaster_Update(mAuthToken, _StationMaster)
                        End If
                    End If
                End SyncLock
            Else
                Reply = New CoreResponse(ErrorCode.NotAuthorized, "Station is not Connected or Authorized to Core")
            End If
        Catch ex As Exception
            CloseComm()
            AppLogger.LogMsg(LogLevel.ERR, "Exception in CoreClientControl.StationMaster_Update:  Error: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try

        If Reply Is Nothing Then Reply = New CoreResponse(ErrorCode.ServerFault, "Unable to Connect to Server")
        Return (Not Reply.IsError)
    End Function

    ''' <summary>
    ''' Does not block or talk to the server: the observation is handed to the worker thread, and
    ''' False means the queue already holds TAGQUEUE_MAXSIZE (1000) items and this one is dropped.
    ''' </summary>
    Public Function LogObservation(Obs As Observation) As Boolean
        If Not mTagObsQueue.IsFull Then
            AppLogger.LogMsg(LogLevel.DEBUG, "CoreClientControl.LogObservation - mTagObsQueue.Enqueue(Obs.Clone()")
            mTagObsQueue.Enqueue(Obs.Clone)
            Return True
        Else
            AppLogger.LogMsgUncond(LogLevel.DEBUG, "CoreClientControl.LogObservation:  TagObsQueue is FULL! - " + mTagObsQueue.Count.ToString)
            Return False
        End If
    End Function

#Region "Asset Method"
    ''' <summary>
    ''' Same pattern as the other proxies; the final reply, including the fallback ServerFault, is
    ''' recorded through SetLastError.
    ''' </summary>
    Public Function AssetMaster_Upsert(_Asset As Asset,
                                        ByRef Reply As CoreResponse) As Boolean
        Reply = Nothing
        Try
            If Me.IsConnected Then
                SyncLock mCoreClient
                    Reply = mCoreClient.AssetMaster_Upsert(mAuthToken, _Asset)
                    If Reply.ErrCode = ErrorCode.NotAuthorized Then
                        If Authenticate() Then
                            Reply = mCoreClient.AssetMaster_Upsert(mAuthToken, _Asset)
                        End If
                    End If
                End SyncLock
            Else
                Reply = New CoreResponse(ErrorCode.NotAuthorized, "Station is not Connected or Authorized to Core")
            End If
        Catch ex As Exception
            CloseComm()
            AppLogger.LogMsg(LogLevel.ERR, "Exception in CoreClientControl.AssetMaster_Upsert:  Error: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try

        If Reply Is Nothing Then Reply = New CoreResponse(ErrorCode.ServerFault, "Unable to Connect to Server")
        ' Makes the outcome readable later through LastErrorCode and LastErrorMessage.
        SetLastError(Reply)
        Return (Not Reply.IsError)
    End Function

    ''' <summary>
    ''' Reads one asset; Asset itself carries the error code, so a failure comes back as an Asset
    ''' built from ErrorCode and message.
    ''' </summary>
    Public Function AssetMaster_GetByAssetId(AssetId As String,
                                             ByRef Reply As Asset) As Boolean
        Reply = Nothing
        Try
            If Me.IsConnected Then
                SyncLock mCoreClient
                    Reply = mCoreClient.AssetMaster_GetByAssetId(mAuthToken, AssetId)
                    If Reply.ErrCode = ErrorCode.NotAuthorized Then
                        If Authenticate() Then
                            Reply = mCoreClient.AssetMaster_GetByAssetId(mAuthToken, AssetId)
                        End If
                    End If
                End SyncLock
            Else
                Reply = New Asset(ErrorCode.NotAuthorized, "Station is not Connected or Authorized to Core")
            End If
        Catch ex As Exception
            CloseComm()
            AppLogger.LogMsg(LogLevel.ERR, "Exception in CoreClientControl.AssetMaster_GetByAssetId  Error: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try
        If Reply Is Nothing Then Reply = New Asset(ErrorCode.ServerFault, "Unable to Connect to Server")
        Return (Not Reply.IsError)
    End Function

    ''' <summary>
    ''' Lists assets with the given status; LastErrorCode is left unchanged.
    ''' </summary>
    Public Function AssetMaster_GetByStatus(Status As String,
                                             ByRef Reply As AssetListResp) As Boolean
        Reply = Nothing
        Try
            If Me.IsConnected Then
                SyncLock mCoreClient
                    Reply = mCoreClient.AssetMaster_GetByStatus(mAuthToken, Status)
                    If Reply.ErrCode = ErrorCode.NotAuthorized Then
                        If Authenticate() Then
                            Reply = mCoreClient.AssetMaster_GetByStatus(mAuthToken, Status)
                        End If
                    End If
                End SyncLock
            Else
                Reply = New AssetListResp(ErrorCode.NotAuthorized, "Station is not Connected or Authorized to Core")
            End If
        Catch ex As Exception
            CloseComm()
            AppLogger.LogMsg(LogLevel.ERR, "Exception in CoreClientControl.AssetMaster_GetByStatus  Error: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try
        If Reply Is Nothing Then Reply = New AssetListResp(ErrorCode.ServerFault, "Unable to Connect to Server")
        Return (Not Reply.IsError)
    End Function
    ''' <summary>
    ''' Lists assets by load date; LastErrorCode is left unchanged.
    ''' </summary>
    Public Function AssetMaster_GetByLoadDate(LoadDate As DateTime,
                                             ByRef Reply As AssetListResp) As Boolean
        Reply = Nothing
        Try
            If Me.IsConnected Then
                SyncLock mCoreClient
                    Reply = mCoreClient.AssetMaster_GetByLoadDate(mAuthToken, LoadDate)
                    If Reply.ErrCode = ErrorCode.NotAuthorized Then
                        If Authenticate() Then
                            Reply = mCoreClient.AssetMaster_GetByLoadDate(mAuthToken, LoadDate)
                        End If
                    End If
                End SyncLock
            Else
                Reply = New AssetListResp(ErrorCode.NotAuthorized, "Station is not Connected or Authorized to Core")
            End If
        Catch ex As Exception
            CloseComm()
            AppLogger.LogMsg(LogLevel.ERR, "Exception in CoreClientControl.AssetMaster_GetByLoadDate  Error: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try
        If Reply Is Nothing Then Reply = New AssetListResp(ErrorCode.ServerFault, "Unable to Connect to Server")
        Return (Not Reply.IsError)
    End Function

#End Region

#Region "Shipping Method"
    ''' <summary>
    ''' Writes a shipping master record; the final reply is recorded through SetLastError.
    ''' </summary>
    Public Function ShippingMstr_Upsert(_ShipMstr As Shipping.ShippingMstr,
                                        ByRef Reply As CoreResponse) As Boolean
        Reply = Nothing
        Try
            If Me.IsConnected Then
                SyncLock mCoreClient
                    Reply = mCoreClient.ShippingMstr_Upsert(mAuthToken, _ShipMstr)
                    If Reply.ErrCode = ErrorCode.NotAuthorized Then
                        If Authenticate() Then
                            Reply = mCoreClient.ShippingMstr_Upsert(mAuthToken, _ShipMstr)
                        End If
                    End If
                End SyncLock
            Else
                Reply = New CoreResponse(ErrorCode.NotAuthorized, "Station is not Connected or Authorized to Core")
            End If
        Catch ex As Exception
            CloseComm()
            AppLogger.LogMsg(LogLevel.ERR, "Exception in CoreClientControl.ShippingMstr_Upsert:  Error: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try

        If Reply Is Nothing Then Reply = New CoreResponse(ErrorCode.ServerFault, "Unable to Connect to Server")
        SetLastError(Reply)
        Return (Not Reply.IsError)
    End Function

    ''' <summary>
    ''' Deletes by ship group; the final reply is recorded through SetLastError.
    ''' </summary>
    Public Function ShippingMstr_Delete(_ShipGroup As String,
                                        ByRef Reply As CoreResponse) As Boolean
        Reply = Nothing
        Try
            If Me.IsConnected Then
                SyncLock mCoreClient
                    Reply = mCoreClient.ShippingMstr_Delete(mAuthToken, _ShipGroup)
                    If Reply.ErrCode = ErrorCode.NotAuthorized Then
                        If Authenticate() Then
                            Reply = mCoreClient.ShippingMstr_Delete(mAuthToken, _ShipGroup)
                        End If
                    End If
                End SyncLock
            Else
                Reply = New CoreResponse(ErrorCode.NotAuthorized, "Station is not Connected or Authorized to Core")
            End If
        Catch ex As Exception
            CloseComm()
            AppLogger.LogMsg(LogLevel.ERR, "Exception in CoreClientControl.ShippingMstr_Delete:  Error: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try
        If Reply Is Nothing Then Reply = New CoreResponse(ErrorCode.ServerFault, "Unable to Connect to Server")
        SetLastError(Reply)
        Return (Not Reply.IsError)
    End Function

    ''' <summary>
    ''' Returns every shipping master record in one response; LastErrorCode is left unchanged.
    ''' </summary>
    Public Function ShippingMstr_GetAll(ByRef Reply As Shipping.ShippingMstrResp) As Boolean
        Reply = Nothing
        Try
            If Me.IsConnected Then
                SyncLock mCoreClient
                    Reply = mCoreClient.ShippingMstr_GetAll(mAuthToken)
                    If Reply.ErrCode = ErrorCode.NotAuthorized Then
                        If Authenticate() Then
                            Reply = mCoreClient.ShippingMstr_GetAll(mAuthToken)
                        End If
                    End If
                End SyncLock
            Else
                Reply = New Shipping.ShippingMstrResp(ErrorCode.NotAuthorized, "Station is not Connected or Authorized to Core")
            End If
        Catch ex As Exception
            CloseComm()
            AppLogger.LogMsg(LogLevel.ERR, "Exception in CoreClientControl.ShippingMstr_GetAll  Error: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try
        If Reply Is Nothing Then Reply = New Shipping.ShippingMstrResp(ErrorCode.ServerFault, "Unable to Connect to Server")
        Return (Not Reply.IsError)
    End Function

    ''' <summary>
    ''' Shipping master lookup by ship group; LastErrorCode is left unchanged.
    ''' </summary>
    Public Function ShippingMstr_GetByShipGroup(ShipGroup As String,
                                                ByRef Reply As Shipping.ShippingMstrResp) As Boolean
        Reply = Nothing
        Try
            If Me.IsConnected Then
                SyncLock mCoreClient
                    Reply = mCoreClient.ShippingMstr_GetByShipGroup(mAuthToken, ShipGroup)
                    If Reply.ErrCode = ErrorCode.NotAuthorized Then
                        If Authenticate() Then
                            Reply = mCoreClient.ShippingMstr_GetByShipGroup(mAuthToken, ShipGroup)
                        End If
                    End If
                End SyncLock
            Else
                Reply = New Shipping.ShippingMstrResp(ErrorCode.NotAuthorized, "Station is not Connected or Authorized to Core")
            End If
        Catch ex As Exception
            CloseComm()
            AppLogger.LogMsg(LogLevel.ERR, "Exception in CoreClientControl.ShippingMstr_GetByShipGroup  Error: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try
        If Reply Is Nothing Then Reply = New Shipping.ShippingMstrResp(ErrorCode.ServerFault, "Unable to Connect to Server")
        Return (Not Reply.IsError)
    End Function
    ''' <summary>
    ''' Shipping master lookup by load/ship status text; LastErrorCode is left unchanged.
    ''' </summary>
    Public Function ShippingMstr_GetByLoadShipStatus(LoadShipStatus As String,
                                                ByRef Reply As Shipping.ShippingMstrResp) As Boolean
        Reply = Nothing
        Try
            If Me.IsConnected Then
                SyncLock mCoreClient
                    Reply = mCoreClient.ShippingMstr_GetByLoadShipStatus(mAuthToken, LoadShipStatus)
                    If Reply.ErrCode = ErrorCode.NotAuthorized Then
                        If Authenticate() Then
                            Reply = mCoreClient.ShippingMstr_GetByLoadShipStatus(mAuthToken, LoadShipStatus)
                        End If
                    End If
                End SyncLock
            Else
                Reply = New Shipping.ShippingMstrResp(ErrorCode.NotAuthorized, "Station is not Connected or Authorized to Core")
            End If
        Catch ex As Exception
            CloseComm()
            AppLogger.LogMsg(LogLevel.ERR, "Exception in CoreClientControl.ShippingMstr_GetByLoadShipStatus  Error: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try
        If Reply Is Nothing Then Reply = New Shipping.ShippingMstrResp(ErrorCode.ServerFault, "Unable to Connect to Server")
        Return (Not Reply.IsError)
    End Function

#Region "ShippingDtl"
    ''' <summary>
    ''' Writes a shipping detail record; the final reply is recorded through SetLastError.
    ''' </summary>
    Public Function ShippingDtl_Upsert(_ShipDtl As Shipping.ShippingDtl,
                                        ByRef Reply As CoreResponse) As Boolean
        Reply = Nothing
        Try
            If Me.IsConnected Then
                SyncLock mCoreClient
                    Reply = mCoreClient.ShippingDtl_Upsert(mAuthToken, _ShipDtl)
                    If Reply.ErrCode = ErrorCode.NotAuthorized Then
                        If Authenticate() Then
                            Reply = mCoreClient.ShippingDtl_Upsert(mAuthToken, _ShipDtl)
                        End If
                    End If
                End SyncLock
            Else
                Reply = New CoreResponse(ErrorCode.NotAuthorized, "Station is not Connected or Authorized to Core")
            End If
        Catch ex As Exception
            CloseComm()
            AppLogger.LogMsg(LogLevel.ERR, "Exception in CoreClientControl.ShippingDtl_Upsert:  Error: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try

        If Reply Is Nothing Then Reply = New CoreResponse(ErrorCode.ServerFault, "Unable to Connect to Server")
        SetLastError(Reply)
        Return (Not Reply.IsError)
    End Function

    ''' <summary>
    ''' Detail lookup keyed by ship group together with the HIN/VIN value; LastErrorCode is left
    ''' unchanged.
    ''' </summary>
    Public Function ShippingDtl_GetByShipGroup_HIN_VIN(ShipGroup As String, HINVIN As String,
                                                       ByRef Reply As Shipping.ShippingDtlResp) As Boolean
        Reply = Nothing
        Try
            If Me.IsConnected Then
                SyncLock mCoreClient
                    Reply = mCoreClient.ShippingDtl_GetByShipGroup_HIN_VIN(mAuthToken, ShipGroup, HINVIN)
                    If Reply.ErrCode = ErrorCode.NotAuthorized Then
                        If Authenticate() Then
                            Reply = mCoreClient.ShippingDtl_GetByShipGroup_HIN_VIN(mAuthToken, ShipGroup, HINVIN)
                        End If
                    End If
                End SyncLock
            Else
                Reply = New Shipping.ShippingDtlResp(ErrorCode.NotAuthorized, "Station is not Connected or Authorized to Core")
            End If
        Catch ex As Exception
            CloseComm()
            AppLogger.LogMsg(LogLevel.ERR, "Exception in CoreClientControl.ShippingDtl_GetByShipGroup_HIN_VIN  Error: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try
        If Reply Is Nothing Then Reply = New Shipping.ShippingDtlResp(ErrorCode.ServerFault, "Unable to Connect to Server")
        Return (Not Reply.IsError)
    End Function

    ''' <summary>
    ''' Detail lookup by ship group alone; LastErrorCode is left unchanged.
    ''' </summary>
    Public Function ShippingDtl_GetByShipGroup(ShipGroup As String,
                                                       ByRef Reply As Shipping.ShippingDtlResp) As Boolean
        Reply = Nothing
        Try
            If Me.IsConnected Then
                SyncLock mCoreClient
                    Reply = mCoreClient.ShippingDtl_GetByShipGroup(mAuthToken, ShipGroup)
                    If Reply.ErrCode = ErrorCode.NotAuthorized Then
                        If Authenticate() Then
                            Reply = mCoreClient.ShippingDtl_GetByShipGroup(mAuthToken, ShipGroup)
                        End If
                    End If
                End SyncLock
            Else
                Reply = New Shipping.ShippingDtlResp(ErrorCode.NotAuthorized, "Station is not Connected or Authorized to Core")
            End If
        Catch ex As Exception
            CloseComm()
            AppLogger.LogMsg(LogLevel.ERR, "Exception in CoreClientControl.ShippingDtl_GetByShipGroup  Error: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try
        If Reply Is Nothing Then Reply = New Shipping.ShippingDtlResp(ErrorCode.ServerFault, "Unable to Connect to Server")
        Return (Not Reply.IsError)
    End Function

    ''' <summary>
    ''' Fetches shipments for several ship groups in one request; the list goes to the server as
    ''' given.
    ''' </summary>
    Public Function Shipments_GetByShipGroups(ShipGroups As List(Of String),
                                                       ByRef Reply As Shipping.Shipments) As Boolean
        Reply = Nothing
        Try
            If Me.IsConnected Then
                SyncLock mCoreClient
                    Reply = mCoreClient.Shipments_GetByShipGroups(mAuthToken, ShipGroups)
                    If Reply.ErrCode = ErrorCode.NotAuthorized Then
                        If Authenticate() Then
                            Reply = mCoreClient.Shipments_GetByShipGroups(mAuthToken, ShipGroups)
                        End If
                    End If
                End SyncLock
            Else
                Reply = New Shipping.Shipments(ErrorCode.NotAuthorized, "Station is not Connected or Authorized to Core")
            End If
        Catch ex As Exception
            CloseComm()
            AppLogger.LogMsg(LogLevel.ERR, "Exception in CoreClientControl.Shipments_GetByShipGroups  Error: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try
        If Reply Is Nothing Then Reply = New Shipping.Shipments(ErrorCode.ServerFault, "Unable to Connect to Server")
        Return (Not Reply.IsError)
    End Function
#End Region

#End Region

#Region "LabelPrint Method"

    ''' <summary>
    ''' Adds a label print record; the final reply is recorded through SetLastError.
    ''' </summary>
    Public Function PrintLabel_Insert(TheLabel As LabelPrint, ByRef Reply As CoreResponse) As Boolean

        Reply = Nothing
        Try
            If Me.IsConnected Then
                SyncLock mCoreClient
                    Reply = mCoreClient.PrintLabel_Insert(mAuthToken, TheLabel)
                    If Reply.ErrCode = ErrorCode.NotAuthorized Then
                        If Authenticate() Then
                            Reply = mCoreClient.PrintLabel_Insert(mAuthToken, TheLabel)
                        End If
                    End If
                End SyncLock
            Else
                Reply = New CoreResponse(ErrorCode.NotAuthorized, "Station is not Connected or Authorized to Core")
            End If
        Catch ex As Exception
            CloseComm()
            AppLogger.LogMsg(LogLevel.ERR, "Exception in CoreClientControl.PrintLabel_Insert:  Error: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try
        If Reply Is Nothing Then Reply = New CoreResponse(ErrorCode.ServerFault, "Unable to Connect to Server")
        SetLastError(Reply)
        Return (Not Reply.IsError)
    End Function

    ''' <summary>
    ''' Updates a label print record; the final reply is recorded through SetLastError.
    ''' </summary>
    Public Function PrintLabel_Update(TheLabel As LabelPrint, ByRef Reply As CoreResponse) As Boolean
        Reply = Nothing
        Try
            If Me.IsConnected Then
                SyncLock mCoreClient
                    Reply = mCoreClient.PrintLabel_Update(mAuthToken, TheLabel)
                    If Reply.ErrCode = ErrorCode.NotAuthorized Then
                        If Authenticate() Then
                            Reply = mCoreClient.PrintLabel_Update(mAuthToken, TheLabel)
                        End If
                    End If
                End SyncLock
            Else
                Reply = New CoreResponse(ErrorCode.NotAuthorized, "Station is not Connected or Authorized to Core")
            End If
        Catch ex As Exception
            CloseComm()
            AppLogger.LogMsg(LogLevel.ERR, "Exception in CoreClientControl.PrintLabel_Update:  Error: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try
        If Reply Is Nothing Then Reply = New CoreResponse(ErrorCode.ServerFault, "Unable to Connect to Server")
        SetLastError(Reply)
        Return (Not Reply.IsError)
    End Function
    ''' <summary>
    ''' Removes label print records by asset id; the final reply is recorded through SetLastError.
    ''' </summary>
    Public Function PrintLabel_Delete(_AssetId As String, ByRef Reply As CoreResponse) As Boolean
        Reply = Nothing
        Try
            If Me.IsConnected Then
                SyncLock mCoreClient
                    Reply = mCoreClient.PrintLabel_Delete(mAuthToken, _AssetId)
                    If Reply.ErrCode = ErrorCode.NotAuthorized Then
                        If Authenticate() Then
                            Reply = mCoreClient.PrintLabel_Delete(mAuthToken, _AssetId)
                        End If
                    End If
                End SyncLock
            Else
                Reply = New CoreResponse(ErrorCode.NotAuthorized, "Station is not Connected or Authorized to Core")
            End If
        Catch ex As Exception
            CloseComm()
            AppLogger.LogMsg(LogLevel.ERR, "Exception in CoreClientControl.PrintLabel_Delete:  Error: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try
        If Reply Is Nothing Then Reply = New CoreResponse(ErrorCode.ServerFault, "Unable to Connect to Server")
        SetLastError(Reply)
        Return (Not Reply.IsError)
    End Function

    ''' <summary>
    ''' Lists label records filtered by their print flag; LastErrorCode is left unchanged.
    ''' </summary>
    Public Function PrintLabel_GetByPrintLabel(_PrintLabel As Boolean, ByRef Reply As LabelPrintListResp) As Boolean
        Reply = Nothing
        Try
            If Me.IsConnected Then
                SyncLock mCoreClient
                    Reply = mCoreClient.PrintLabel_GetByPrintLabel(mAuthToken, _PrintLabel)
                    If Reply.ErrCode = ErrorCode.NotAuthorized Then
                        If Authenticate() Then
                            Reply = mCoreClient.PrintLabel_GetByPrintLabel(mAuthToken, _PrintLabel)
                        End If
                    End If
                End SyncLock
            Else
                Reply = New LabelPrintListResp(ErrorCode.NotAuthorized, "Station is not Connected or Authorized to Core")
            End If
        Catch ex As Exception
            CloseComm()
            AppLogger.LogMsg(LogLevel.ERR, "Exception in CoreClientControl.PrintLabel_GetByPrintLabel  Error: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try
        If Reply Is Nothing Then Reply = New LabelPrintListResp(ErrorCode.ServerFault, "Unable to Connect to Server")
        Return (Not Reply.IsError)
    End Function

    ''' <summary>
    ''' Lists label records filtered by their reprint flag; LastErrorCode is left unchanged.
    ''' </summary>
    Public Function PrintLabel_GetByReprintLabel(_RePrintLabel As Boolean, ByRef Reply As LabelPrintListResp) As Boolean
        Reply = Nothing
        Try
            If Me.IsConnected Then
                SyncLock mCoreClient
                    Reply = mCoreClient.PrintLabel_GetByReprintLabel(mAuthToken, _RePrintLabel)
                    If Reply.ErrCode = ErrorCode.NotAuthorized Then
                        If Authenticate() Then
                            Reply = mCoreClient.PrintLabel_GetByReprintLabel(mAuthToken, _RePrintLabel)
                        End If
                    End If
                End SyncLock
            Else
                Reply = New LabelPrintListResp(ErrorCode.NotAuthorized, "Station is not Connected or Authorized to Core")
            End If
        Catch ex As Exception
            CloseComm()
            AppLogger.LogMsg(LogLevel.ERR, "Exception in CoreClientControl.PrintLabel_GetByReprintLabel  Error: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try
        If Reply Is Nothing Then Reply = New LabelPrintListResp(ErrorCode.ServerFault, "Unable to Connect to Server")
        Return (Not Reply.IsError)
    End Function
    ''' <summary>
    ''' Lists label records for one asset id; LastErrorCode is left unchanged.
    ''' </summary>
    Public Function PrintLabel_GetByAssetId(_AssetId As String, ByRef Reply As LabelPrintListResp) As Boolean
        Reply = Nothing
        Try
            If Me.IsConnected Then
                SyncLock mCoreClient
                    Reply = mCoreClient.PrintLabel_GetByAssetId(mAuthToken, _AssetId)
                    If Reply.ErrCode = ErrorCode.NotAuthorized Then
                        If Authenticate() Then
                            Reply = mCoreClient.PrintLabel_GetByAssetId(mAuthToken, _AssetId)
                        End If
                    End If
                End SyncLock
            Else
                Reply = New LabelPrintListResp(ErrorCode.NotAuthorized, "Station is not Connected or Authorized to Core")
            End If
        Catch ex As Exception
            CloseComm()
            AppLogger.LogMsg(LogLevel.ERR, "Exception in CoreClientControl.PrintLabel_GetByAssetId  Error: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try
        If Reply Is Nothing Then Reply = New LabelPrintListResp(ErrorCode.ServerFault, "Unable to Connect to Server")
        Return (Not Reply.IsError)
    End Function

#End Region

    ''' <summary>
    ''' Posts at once on the caller's thread, skipping the queue and local store, so it fails with
    ''' NotAuthorized rather than being kept when the link is down.
    ''' </summary>
    Public Function LogDeactivate(obs As Observation, ByRef reply As CoreResponse) As Boolean
        Return SendObservation(obs, reply)
    End Function

    ''' <summary>
    ''' Stores the flags and signals the worker; ThreadMain sends them on its next connected pass,
    ''' and the latest values win if this is called several times first.
    ''' </summary>
    Public Sub SetStationStatus(IsEnabled As Boolean, IsRunning As Boolean)
        mStationStatus.IsEnabled = IsEnabled
        mStationStatus.IsRunning = IsRunning
        mStationStatusEvent.Set()
    End Sub

#Region "Internal Methods"

#Region "ThreadMain"
    ''' <summary>
    ''' Loops until ShutdownEvent: rebuilds the client when mCoreChangedEvent is set, authenticates
    ''' and subscribes when not connected, and when connected sends status and drains stored then
    ''' queued observations.
    ''' </summary>
    Protected Overrides Sub ThreadMain()

        mStartUpTime = DateTime.Now
        ' Ten seconds in the past, so the first attempt is not treated as recent.
        mLastConnectAttempt = DateTime.Now.Subtract(New TimeSpan(0, 0, 10))
        mTagObservationStore.Open()

        Dim PostTryCnt As Integer = 0
        ' WaitAny wakes on any of these; the ManualResetEvents stay signaled until reset, and
        ' mStationStatusEvent is reset only in the connected branch.
        Dim WaitEvents() As WaitHandle = New WaitHandle() {mStationStatusEvent,
                                                                                                 mTagObsQueue.WaitDequeue, mRetryAuthorizationEvent,
                                                                                                 mCoreChangedEvent,
                                                                                                 ShutdownEvent}
        Dim Shutdown As Boolean = False
        Dim reported As Boolean = False
        ' 5000 ms wait while not yet connected; the connected branch raises it to
        ' CLIENT_IDLE_TIME_MS for later passes.
        Dim dwStorageSleepTime As Integer = CONNECT_RETRY_TIME_MS_DEFAULT
        'NOTE: A non repeating timer leaks, since we access the elapsed property from  a different thread
        Dim ConnectStopWatch As New Stopwatch
        ConnectRetryTime_ms = 1
        ConnectStopWatch.Start()

        AppLogger.LogMsg(LogLevel.DEBUG, "CoreClientControl.ThreadMain - Start")
        Do

            Try
                PostTryCnt = 0

                ' On shutdown the whole in-memory queue is written to the store so nothing queued
                ' is lost, and the loop ends after this pass.
                If ShutdownEvent.WaitOne(10, False) Then
                    Shutdown = True
                    If Not mTagObsQueue.IsEmpty Then StoreTagQueue(mTagObsQueue.Count)

                Else
                    ' Restart and failed calls signal this event. The old channel is closed first,
                    ' and the event is reset before the client is rebuilt. The new client takes
                    ' mEPName and the remote URI, if one was given, and the stopwatch restarts so the next attempt waits for
                    ' ConnectRetryTime_ms.
                    If mCoreChangedEvent.WaitOne(0, False) Then
                        CloseComm()
                        mCoreChangedEvent.Reset()
                        RaiseEvent ConnectionStatusChanged(Me, False)
                        mCoreClient = If(String.IsNullOrWhiteSpace(mRemoteUri), New CoreClient(mInstance, mEPName), New CoreClient(mInstance, mEPName, mRemoteUri))
                        ConnectStopWatch = Stopwatch.StartNew
                    End If
                    ' Disconnected branch: authenticate when the retry delay has passed, and
                    ' meanwhile keep moving queued observations into the store.
                    If Not IsConnected Then

                        AppLogger.LogMsg(LogLevel.DEBUG, "CoreClientControl.ThreadMain - If (Not IsConnected)")
                        ' reported is True only after a successful subscribe, so a lost link
                        ' raises one ConnectionStatusChanged(False) and restarts the delay before
                        ' the next attempt.
                        If reported Then
                            ConnectStopWatch = Stopwatch.StartNew
                            RaiseEvent ConnectionStatusChanged(Me, False)
                            reported = False
                        End If


                        ' Example: after a NotAuthorized reply ConnectRetryTime_ms is 60000, so
                        ' the next Authenticate runs once the stopwatch passes 60 seconds.
                        If ConnectStopWatch.ElapsedMilliseconds > ConnectRetryTime_ms Then

                            ' Reset stops the stopwatch; every branch below either restarts it or
                            ' leaves it stopped because the link is up.
                            ConnectStopWatch.Reset()
                            SyncLock mCoreClient
                                AppLogger.LogMsg(LogLevel.DEBUG, "CoreClientControl.ThreadMain - Before Authenticate()")
                                Authenticate()
                            End SyncLock
                            If mAuthResp Is Nothing Then
                                AppLogger.LogMsg(LogLevel.DEBUG, "CoreClientControl.ThreadMain - Not Authenticate - ConnectStopWatch  StartNew")
                                ConnectStopWatch = Stopwatch.StartNew
                            Else
                                AppLogger.LogMsg(LogLevel.DEBUG, "CoreClientControl.ThreadMain - Authenticated - RaiseEvent AuthenticationChanged")
                                ' Raised after every attempt, in addition to the change-only event
                                ' inside Authenticate, so listeners may see the same reply twice.
                                RaiseEvent AuthenticationChanged(Me, mAuthResp)
                                If mAuthResp.IsError Then
                                    Select Case mAuthResp.ErrCode
                                        Case ErrorCode.NotAuthorized
                                            ConnectRetryTime_ms = CONNECT_RETRY_TIME_MS_NOTAUTHORIZED
                                        Case ErrorCode.InvalidActivationKey
                                            ConnectRetryTime_ms = CONNECT_RETRY_TIME_MS_INVALIDACTKEY
                                        Case ErrorCode.DatabaseError
                                            ConnectRetryTime_ms = CONNECT_RETRY_TIME_MS_DEFAULT
                                        Case ErrorCode.ServerFault
                                            ConnectRetryTime_ms = CONNECT_RETRY_TIME_MS_DEFAULT
                                        ' InvalidStationNumber and unlisted codes keep the current
                                        ' delay, which is 1 ms if no earlier reply changed it.
                                        Case ErrorCode.InvalidStationNumber
                                        Case Else
                                    End Select
                                    ConnectStopWatch = Stopwatch.StartNew
                                Else
                                    ' Authentication alone is not enough: a failed subscribe
                                    ' closes the channel and waits out the delay again.
                                    If Not Subscribe() Then
                                        ConnectStopWatch = Stopwatch.StartNew
                                        AppLogger.LogMsg(LogLevel.DEBUG, "CoreClientControl.ThreadMain - Subscribe Failed")
                                    Else
                                        reported = True
                                        AppLogger.LogMsg(LogLevel.DEBUG, "CoreClientControl.ThreadMain - Subscribe OK")
                                        ' Forces the current station status out on the next
                                        ' connected pass.
                                        mStationStatusEvent.Set()
                                        AppLogger.LogMsg(LogLevel.DEBUG, "CoreClientControl.ThreadMain - mAuthResp.IsError =False    - RaiseEvent ConnectionStatusChanged")
                                        RaiseEvent ConnectionStatusChanged(Me, True)
                                    End If
                                End If

                            End If
                        End If

                        If Not mTagObsQueue.IsEmpty Then
                            AppLogger.LogMsg(LogLevel.DEBUG, "CoreClientControl.TreadMain - Before  mTagObservationStore.Append(mTagObsQueue.Dequeue()")
                            ' StoreTagQueue(25) moves up to 26 items per pass, since its loop
                            ' allows storeCount to equal the limit before stopping.
                            StoreTagQueue(25)
                        End If

                    Else
                        ' Connected branch: station status first, then observations, so the server
                        ' learns the station state before any backlog.
                        If mStationStatusEvent.WaitOne(0, False) Then
                            mStationStatusEvent.Reset()
                            HandleSetStationStatus()
                        End If

                        If Not mTagObservationStore.IsEmpty Then

                            ' New queue items are appended behind the stored backlog first,
                            ' keeping oldest-first order when posting.
                            StoreTagQueue(25)
                            Dim obsKey As Integer = 0
                            Dim obs As Observation = Nothing
                            Dim reply As CoreResponse = Nothing
                            ' At most 26 send attempts per pass; a failed send leaves the record
                            ' in the store, so the same oldest record is tried again on the next
                            ' attempt.
                            While Not mTagObservationStore.IsEmpty AndAlso PostTryCnt <= 25
                                PostTryCnt += 1
                                If mTagObservationStore.GetOldest(obsKey, obs) Then
                                    AppLogger.LogMsgUncond(LogLevel.DEBUG, "CoreClientControl.ThreadMain (get from TagObsvStore):  Station: {0}  TagId: {1};  Lat: {2};  Long: {3}; ObvType: {4}", obs.StationName, obs.TagId, obs.Latitude.ToString, obs.Longitude.ToString, obs.ObsTypeAsString)
                                    SendObservation(obs, reply)
                                    If reply IsNot Nothing AndAlso Not reply.IsError Then
                                        ' Deleted only after the server accepts it, so a crash
                                        ' between send and delete can post the same observation
                                        ' twice.
                                        mTagObservationStore.DeleteTagObservation(obsKey)
                                    End If
                                End If
                            End While
                        End If

                        ' Queue items are sent directly only once the store is empty, so they
                        ' never overtake stored ones.
                        If mTagObservationStore.IsEmpty Then
                            PostTryCnt = 0
                            While Not mTagObsQueue.IsEmpty AndAlso PostTryCnt <= 25
                                PostTryCnt += 1
                                Dim reply As CoreResponse = Nothing
                                ' Peek leaves the item in the queue until the server accepts it,
                                ' so a failure keeps it at the front.
                                SendObservation(mTagObsQueue.Peek(), reply)
                                If reply IsNot Nothing AndAlso Not reply.IsError Then
                                    mTagObsQueue.Dequeue()
                                End If
                            End While

                        End If

                        dwStorageSleepTime = CLIENT_IDLE_TIME_MS

                    End If

                    ' A timeout with no event set while connected resends station status, so the
                    ' server hears from the station at least every CLIENT_IDLE_TIME_MS.
                    If WaitHandle.WaitAny(WaitEvents, dwStorageSleepTime, False) = WaitHandle.WaitTimeout AndAlso IsConnected Then
                        HandleSetStationStatus()
                    End If
                End If

            Catch ex As Exception
                ' Exceptions end only the current pass; the loop continues until Shutdown is True.
                AppLogger.LogMsg(LogLevel.Exc, "CoreClientControl: Exception in ThreadMain: {0}", ex)
            End Try

        Loop While Not Shutdown

        ' Logs off and closes the channel as the thread ends.
        CloseComm()

    End Sub
#End Region

#Region "TagStore"

    ''' <summary>
    ''' Moves items from the in-memory queue to the disk store; the &lt;= test lets up to
    ''' MaxTransactions + 1 items move, e.g. 26 for 25, and it returns how many were moved.
    ''' </summary>
    Private Function StoreTagQueue(MaxTransactions As Integer) As Integer

        Dim storeCount As Integer = 0

        While Not mTagObsQueue.IsEmpty AndAlso storeCount <= MaxTransactions
            storeCount += 1
            mTagObservationStore.Append(mTagObsQueue.Dequeue())
        End While

        Return storeCount
    End Function

#End Region

#End Region
    ''' <summary>
    ''' Shared by LogDeactivate and ThreadMain; it always returns a reply, ServerFault after an
    ''' exception, and records it through SetLastError.
    ''' </summary>
    Private Function SendObservation(Obs As Observation, ByRef reply As CoreResponse) As Boolean

        reply = Nothing
        Try

            If IsConnected Then
                SyncLock mCoreClient
                    reply = mCoreClient.LogObservation(mAuthToken, Obs)
                    If reply.ErrCode = ErrorCode.NotAuthorized Then
                        If Authenticate() Then
                            reply = mCoreClient.LogObservation(mAuthToken, Obs)
                        End If
                    End If
                End SyncLock
            Else
                reply = New CoreResponse(ErrorCode.NotAuthorized, "Station is not Connected or Authorized to Core")
            End If
        Catch ex As Exception

            'Kill it if something goes wrong
            CloseComm()
        End Try

        If reply Is Nothing Then reply = New CoreResponse(ErrorCode.ServerFault, "Unable to Connect to Server")
        SetLastError(reply)
        Return (Not reply.IsError)
    End Function

    ''' <summary>
    ''' Reads the auth reply under its lock so a reply being replaced in Authenticate is not read
    ''' halfway.
    ''' </summary>
    Private Function IsAuthorized() As Boolean
        SyncLock mAuthResp
            Return (mAuthResp IsNot Nothing AndAlso
                (Not mAuthResp.IsError))
        End SyncLock
    End Function

    ''' <summary>
    ''' Takes the shared CoreMessage base, so both proxy replies and auth replies can be recorded.
    ''' </summary>
    Private Sub SetLastError(Msg As CoreMessage)
        mLastErrCode = Msg.ErrCode
        mLastErrMsg = Msg.ErrMsg
    End Sub

    ''' <summary>
    ''' Registers the callback channel; a failure closes the channel so ThreadMain rebuilds it
    ''' before trying again.
    ''' </summary>
    Private Function Subscribe() As Boolean
        Try
            mCoreClient.Subscribe()
            Return True
        Catch ex As Exception
            CloseComm()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Logs off only while still connected, since StationLogOff needs a valid token; a faulted
    ''' channel cannot be closed and is aborted instead.
    ''' </summary>
    Private Sub CloseComm()
        Try
            If mCoreClient IsNot Nothing Then
                If Not mCoreClient.State = CommunicationState.Faulted Then
                    If IsConnected Then mCoreClient.StationLogOff(mAuthToken)
                    mCoreClient.Close()
                Else
                    mCoreClient.Abort()
                End If

            End If

        Catch ex As Exception
            ' Close may throw on a channel that failed mid-call, so Abort is tried as a fallback
            ' and its own failure ignored.
            Try
                mCoreClient.Abort()
            Catch abortEx As Exception
                ' Under Mono, Abort first builds a channel that was never made, which fails while Core is down.
            End Try
        Finally
            ' mCoreClient is always Nothing afterwards and the token is cleared, so IsConnected is
            ' False. In this class, only ThreadMain creates a new client, told to by the event.
            mCoreClient = Nothing
            mCoreChangedEvent.Set()
        End Try
        ' Clearing the token after the channel is gone makes every request until the next
        ' Authenticate go out without one.
        mAuthToken = Nothing
    End Sub

    ''' <summary>
    ''' Sends the activation key, stores the reply and its token, and raises AuthenticationChanged
    ''' only when the error code differs from before, e.g. Unknown to Success raises it, Success to
    ''' Success does not.
    ''' </summary>
    Private Function Authenticate() As Boolean
        Dim ret As Boolean = False
        Try
            ' Read before the lock so the comparison uses the reply that was current on entry.
            Dim prevStatus As ErrorCode = mAuthResp.ErrCode
            SyncLock mAuthResp
                AppLogger.LogMsg(LogLevel.DEBUG, "CoreClientControl.Authenticate - Endpong: {0} ", mCoreClient.Endpoint.Address.ToString)
                mAuthResp = mCoreClient.AuthenticateStation(mActivationKey)
                ret = Not mAuthResp.IsError
                mAuthToken = mAuthResp.AuthToken
                If prevStatus <> mAuthResp.ErrCode Then
                    RaiseEvent AuthenticationChanged(Me, mAuthResp)
                End If
                SetLastError(mAuthResp)
                AppLogger.LogMsg(LogLevel.DEBUG, "CoreClientControl.Authenticate - mAuthResp.IsError: {0}    authMsg: {1}", mAuthResp.IsError.ToString, mAuthResp.ErrMsg)
            End SyncLock

        Catch ex As Exception
            mLastErrCode = ErrorCode.NoResponse
            mLastErrMsg = ex.Message
            mCoreChangedEvent.Set()
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Sends mStationStatus only while authorized; a NotAuthorized reply triggers one
    ''' re-authentication and resend, and the second reply is not checked.
    ''' </summary>
    Private Sub HandleSetStationStatus()
        Try
            If IsAuthorized() Then
                Dim reply As CoreResponse = mCoreClient.SetStationStatus(mAuthToken, mStationStatus)
                If reply.ErrCode = ErrorCode.NotAuthorized Then
                    If Authenticate() Then
                        mCoreClient.SetStationStatus(mAuthToken, mStationStatus)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Signals a rebuild rather than closing here, so ThreadMain closes the old channel on
            ' its next pass.
            AppLogger.LogMsg(LogLevel.ERR, "CoreClientControl.HandleSetStationStatus - Handle Error Closing Comm")
            mCoreChangedEvent.Set()
        End Try
    End Sub
#End Region

End Class
