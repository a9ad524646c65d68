// Stand-in for the maker's RenleTro.RFID.EPCglobal.LLRP library (not served by any registry): the LLRP
// message, parameter and enum types that LLRPControl builds or reads, with only the members it uses.
// LLRPComm (LLRPComm.cs) carries them to the stand-in reader (stubs/RfidReader) as plain text lines.
using System.Collections.Generic;

namespace RenleTro.RFID.EPCglobal.LLRP
{
    public enum ParameterType
    {
        Custom, Identification, GeneralDeviceCapabilities, ReceiveSensitivityTableEntry, RegulatoryCapabilities,
        UHFBandCapabilities, TransmitPowerLevelTableEntry, ReaderEventNotificationSpec, AntennaConfiguration,
        RFReceiver, RFTransmitter, C1G2InventoryCommand, C1G2RFControl, C1G2SingulationControl, GPIPortCurrentState,
        GPOWriteData, ROBoundarySpec, ROSpecStartTrigger, ROSpecStopTrigger, AISpec, AISpecStopTrigger,
        InventoryParameterSpec, ROReportSpec, TagReportContentSelector, C1G2EPCMemorySelector, ROSpec,
        AccessSpec, AccessSpecStopTrigger, AccessCommand, C1G2TagSpec, C1G2TargetTag, C1G2Write, AccessReportSpec,
        TagReportData, EPC96, EPCData, AntennaID, PeakRSSI, C1G2PC, AccessSpecID, C1G2ReadOpSpecResult,
        ReaderEventNotificationData, ROSpecEvent, AISpecEvent, AntennaEvent, ConnectionAttemptEvent, ConnectionCloseEvent
    }

    public enum StatusCode : ushort { M_Success = 0, M_FieldError = 101, R_DeviceError = 401 }
    public enum GetReaderConfigRequestedData { All = 0, Identification = 1 }
    public enum GetReaderCapabilitiesRequestedData { All = 0 }
    public enum IdentificationType { MAC_EUI64 = 0, EPC = 1 }
    public enum NotificationEventType { ReportBufferFillWarning = 2, ReaderExceptionEvent = 3, AISpecEvent = 5, AntennaEvent = 6, ROSpecEvent = 4 }
    public enum GPIPortState { Low = 0, High = 1, Unknown = 2 }
    public enum ROSpecStartTriggerType { Null = 0, Immediate = 1 }
    public enum ROSpecStopTriggerType { Null = 0, Duration = 1 }
    public enum AISpecStopTriggerType { Null = 0, Duration = 1 }
    public enum AirProtocols { Unspecified = 0, EPCGlobalClass1Gen2 = 1 }
    public enum ROReportTriggerType { None = 0, Upon_N_Tags_Or_End_Of_AISpec = 1, Upon_N_Tags_Or_End_Of_ROSpec = 2 }
    public enum ROSpecState { Disabled = 0, Inactive = 1, Active = 2 }
    public enum AccessSpecState { Disabled = 0, Active = 1 }
    public enum AccessSpecStopTriggerType { Null = 0, Operation_Count = 1 }
    public enum AccessReportTriggerType { Whenever_ROReport_Is_Generated = 0, End_Of_AccessSpec = 1 }
    public enum C1G2MemoryBank { Reserved = 0, EPC = 1, TID = 2, User = 3 }
    public enum C1G2ReadResultType { Success = 0, Nonspecific_Tag_Error = 1 }
    public enum ROSpecEventType { Start_Of_ROSpec = 0, End_Of_ROSpec = 1, Preemption_Of_ROSpec = 2 }
    public enum AISpecEventType { End_Of_AISpec = 0 }
    public enum AntennaEventType { Antenna_Disconnected = 0, Antenna_Connected = 1 }
    public enum ConnectionAttemptStatusType { Success = 0, Failed_Reason_Other = 4 }

    public class LLRPStatus
    {
        public StatusCode StatusCode;
        public string ErrorDescription = "";
        public LLRPStatus(StatusCode code, string description = "") { StatusCode = code; ErrorDescription = description; }
        public override string ToString() => $"{StatusCode}: {ErrorDescription}";
    }

    // ---------------------------------------------------------------- parameters
    public class Parameter
    {
        public Parameter(ParameterType type) { Type = type; }
        public ParameterType Type { get; }
        public List<Parameter> SubParameters { get; } = new List<Parameter>();
        public override string ToString() => Type.ToString();
    }

    /// <summary>A vendor parameter; ParameterSubtype says which (values of RenleTro.RFID.Impinj.LLRP.ParameterSubtype).</summary>
    public class CustomParameter : Parameter
    {
        public CustomParameter(uint subtype) : base(ParameterType.Custom) { ParameterSubtype = subtype; }
        public uint ParameterSubtype { get; }
    }

    public class Identification : Parameter
    {
        public Identification(IdentificationType idType, IEnumerable<byte> readerId) : base(ParameterType.Identification)
        { IDType = idType; ReaderID = new List<byte>(readerId); }
        public IdentificationType IDType;
        public List<byte> ReaderID;
    }

    public class GeneralDeviceCapabilities : Parameter
    {
        public GeneralDeviceCapabilities() : base(ParameterType.GeneralDeviceCapabilities) { }
        public uint DeviceManufacturerName;
        public uint ModelName;
        public string ReaderFirmwareVersion;
        public ushort MaxNumberOfAntennaSupported;
    }

    public class ReceiveSensitivityTableEntry : Parameter
    {
        public ReceiveSensitivityTableEntry(ushort index, short value) : base(ParameterType.ReceiveSensitivityTableEntry)
        { Index = index; ReceiveSensitivityValue = value; }
        public ushort Index;
        public short ReceiveSensitivityValue;
    }

    public class RegulatoryCapabilities : Parameter { public RegulatoryCapabilities() : base(ParameterType.RegulatoryCapabilities) { } }
    public class UHFBandCapabilities : Parameter { public UHFBandCapabilities() : base(ParameterType.UHFBandCapabilities) { } }

    /// <summary>One power level: TransmitPowerValue is in hundredths of a dBm.</summary>
    public class TransmitPowerLevelTableEntry : Parameter
    {
        public TransmitPowerLevelTableEntry(ushort index, short value) : base(ParameterType.TransmitPowerLevelTableEntry)
        { Index = index; TransmitPowerValue = value; }
        public ushort Index;
        public short TransmitPowerValue;
    }

    public class EventNotificationState
    {
        public EventNotificationState(NotificationEventType eventType, bool enabled) { EventType = eventType; NotificationState = enabled; }
        public NotificationEventType EventType;
        public bool NotificationState;
    }

    public class ReaderEventNotificationSpec : Parameter
    {
        public ReaderEventNotificationSpec() : base(ParameterType.ReaderEventNotificationSpec) { }
        public List<EventNotificationState> EventNotificationState { get; } = new List<EventNotificationState>();
    }

    /// <summary>The settings of one antenna; AntennaID 0 means every antenna.</summary>
    public class AntennaConfiguration : Parameter
    {
        public AntennaConfiguration(ushort antennaId) : base(ParameterType.AntennaConfiguration) { AntennaId = antennaId; }
        public ushort AntennaId;
        public List<RFReceiver> RFReceiver { get; } = new List<RFReceiver>();
        public List<RFTransmitter> RFTransmitter { get; } = new List<RFTransmitter>();
        public List<Parameter> AirProtocolInventoryCommandSettings { get; } = new List<Parameter>();
    }

    public class RFReceiver : Parameter
    {
        public RFReceiver(ushort receiverSensitivity) : base(ParameterType.RFReceiver) { ReceiverSensitivity = receiverSensitivity; }
        public ushort ReceiverSensitivity;
    }

    /// <summary>TransmitPower is an index into the reader's transmit power table.</summary>
    public class RFTransmitter : Parameter
    {
        public RFTransmitter(ushort hopTableId, ushort channelIndex, ushort transmitPower) : base(ParameterType.RFTransmitter)
        { HopTableID = hopTableId; ChannelIndex = channelIndex; TransmitPower = transmitPower; }
        public ushort HopTableID, ChannelIndex, TransmitPower;
    }

    public class C1G2InventoryCommand : Parameter
    {
        public C1G2InventoryCommand(bool tagInventoryStateAware) : base(ParameterType.C1G2InventoryCommand) { TagInventoryStateAware = tagInventoryStateAware; }
        public bool TagInventoryStateAware;
    }

    public class C1G2RFControl : Parameter
    {
        public C1G2RFControl(ushort modeIndex, ushort tari) : base(ParameterType.C1G2RFControl) { ModeIndex = modeIndex; Tari = tari; }
        public ushort ModeIndex, Tari;
    }

    public class C1G2SingulationControl : Parameter
    {
        public C1G2SingulationControl(byte session, ushort tagPopulation, uint tagTransitTime) : base(ParameterType.C1G2SingulationControl)
        { Session = session; TagPopulation = tagPopulation; TagTransitTime = tagTransitTime; }
        public byte Session;
        public ushort TagPopulation;
        public uint TagTransitTime;
    }

    public class GPIPortCurrentState : Parameter
    {
        public GPIPortCurrentState(ushort portNum, bool config, GPIPortState state) : base(ParameterType.GPIPortCurrentState)
        { GPIPortNum = portNum; Config = config; State = state; }
        public ushort GPIPortNum;
        public bool Config;
        public GPIPortState State;
    }

    public class GPOWriteData : Parameter
    {
        public GPOWriteData(ushort portNum, bool data) : base(ParameterType.GPOWriteData) { GPOPortNumber = portNum; GPOData = data; }
        public ushort GPOPortNumber;
        public bool GPOData;
    }

    public class ROSpecStartTrigger : Parameter
    {
        public ROSpecStartTrigger(ROSpecStartTriggerType triggerType) : base(ParameterType.ROSpecStartTrigger) { ROSpecStartTriggerType = triggerType; }
        public ROSpecStartTriggerType ROSpecStartTriggerType;
    }

    public class ROSpecStopTrigger : Parameter
    {
        public ROSpecStopTrigger(ROSpecStopTriggerType triggerType, uint durationValue) : base(ParameterType.ROSpecStopTrigger)
        { ROSpecStopTriggerType = triggerType; DurationTriggerValue = durationValue; }
        public ROSpecStopTriggerType ROSpecStopTriggerType;
        public uint DurationTriggerValue;
    }

    public class ROBoundarySpec : Parameter
    {
        public ROBoundarySpec() : base(ParameterType.ROBoundarySpec) { }
        public ROSpecStartTrigger ROSpecStartTrigger;
        public ROSpecStopTrigger ROSpecStopTrigger;
    }

    public class AISpecStopTrigger : Parameter
    {
        public AISpecStopTrigger(AISpecStopTriggerType triggerType, uint durationValue) : base(ParameterType.AISpecStopTrigger)
        { AISpecStopTriggerType = triggerType; DurationTrigger = durationValue; }
        public AISpecStopTriggerType AISpecStopTriggerType;
        public uint DurationTrigger;
    }

    public class AISpec : Parameter
    {
        public AISpec() : base(ParameterType.AISpec) { }
        public List<ushort> AntennaIDs { get; } = new List<ushort>();
    }

    public class InventoryParameterSpec : Parameter
    {
        public InventoryParameterSpec(ushort specId, AirProtocols protocol) : base(ParameterType.InventoryParameterSpec)
        { InventoryParameterSpecID = specId; ProtocolID = protocol; }
        public ushort InventoryParameterSpecID;
        public AirProtocols ProtocolID;
    }

    public class TagReportContentSelector : Parameter
    {
        public TagReportContentSelector() : base(ParameterType.TagReportContentSelector) { }
        public bool EnableROSpecID, EnableSpecIndex, EnableInventoryParameterSpecID, EnableAntennaID, EnableChannelIndex,
            EnablePeakRSSI, EnableFirstSeenTimestamp, EnableLastSeenTimestamp, EnableTagSeenCount, EnableAccessSpecID;
    }

    public class C1G2EPCMemorySelector : Parameter
    {
        public C1G2EPCMemorySelector(bool enableCRC, bool enablePCBits) : base(ParameterType.C1G2EPCMemorySelector)
        { EnableCRC = enableCRC; EnablePCBits = enablePCBits; }
        public bool EnableCRC, EnablePCBits;
    }

    public class ROReportSpec : Parameter
    {
        public ROReportSpec(ROReportTriggerType trigger, ushort n) : base(ParameterType.ROReportSpec) { ROReportTrigger = trigger; N = n; }
        public ROReportTriggerType ROReportTrigger;
        public ushort N;
    }

    public class ROSpec : Parameter
    {
        public ROSpec(uint roSpecId, byte priority, ROSpecState state) : base(ParameterType.ROSpec)
        { ROSpecID = roSpecId; Priority = priority; CurrentState = state; }
        public uint ROSpecID;
        public byte Priority;
        public ROSpecState CurrentState;
    }

    public class AccessSpecStopTrigger : Parameter
    {
        public AccessSpecStopTrigger(AccessSpecStopTriggerType triggerType, ushort operationCount) : base(ParameterType.AccessSpecStopTrigger)
        { AccessSpecStopTriggerType = triggerType; OperationCountValue = operationCount; }
        public AccessSpecStopTriggerType AccessSpecStopTriggerType;
        public ushort OperationCountValue;
    }

    public class C1G2TagSpec : Parameter { public C1G2TagSpec() : base(ParameterType.C1G2TagSpec) { } }
    public class AccessCommand : Parameter { public AccessCommand() : base(ParameterType.AccessCommand) { } }

    public class C1G2TargetTag : Parameter
    {
        public C1G2TargetTag(C1G2MemoryBank bank, bool match, ushort pointer, ushort maskBitCount, byte[] mask, ushort dataBitCount, byte[] data)
            : base(ParameterType.C1G2TargetTag)
        { MB = bank; Match = match; Pointer = pointer; MaskBitCount = maskBitCount; TagMask = mask; DataBitCount = dataBitCount; TagData = data; }
        public C1G2MemoryBank MB;
        public bool Match;
        public ushort Pointer, MaskBitCount, DataBitCount;
        public byte[] TagMask, TagData;
    }

    public class C1G2Write : Parameter
    {
        public C1G2Write(ushort opSpecId, uint accessPassword, C1G2MemoryBank bank, ushort wordPointer, List<ushort> writeData)
            : base(ParameterType.C1G2Write)
        { OpSpecID = opSpecId; AccessPassword = accessPassword; MB = bank; WordPointer = wordPointer; WriteData = writeData; }
        public ushort OpSpecID, WordPointer;
        public uint AccessPassword;
        public C1G2MemoryBank MB;
        public List<ushort> WriteData;
    }

    public class AccessReportSpec : Parameter
    {
        public AccessReportSpec(AccessReportTriggerType trigger) : base(ParameterType.AccessReportSpec) { AccessReportTrigger = trigger; }
        public AccessReportTriggerType AccessReportTrigger;
    }

    public class AccessSpec : Parameter
    {
        public AccessSpec(uint accessSpecId, ushort antennaId, AirProtocols protocol, AccessSpecState state, uint roSpecId)
            : base(ParameterType.AccessSpec)
        { AccessSpecId = accessSpecId; AntennaID = antennaId; ProtocolID = protocol; CurrentState = state; ROSpecID = roSpecId; }
        public uint AccessSpecId, ROSpecID;
        public ushort AntennaID;
        public AirProtocols ProtocolID;
        public AccessSpecState CurrentState;
    }

    // ---------------------------------------------------------------- tag reports and reader events
    public class TagReportData : Parameter { public TagReportData() : base(ParameterType.TagReportData) { } }

    public class EPC96 : Parameter
    {
        public EPC96(ushort[] words) : base(ParameterType.EPC96) { EPCAsWords = words; }
        public ushort[] EPCAsWords;
    }

    public class EPCData : Parameter
    {
        public EPCData(ushort[] words) : base(ParameterType.EPCData) { EPCAsWords = words; }
        public ushort[] EPCAsWords;
    }

    public class AntennaID : Parameter
    {
        public AntennaID(ushort antennaId) : base(ParameterType.AntennaID) { AntennaId = antennaId; }
        public ushort AntennaId;
    }

    public class PeakRSSI : Parameter
    {
        public PeakRSSI(sbyte rssi) : base(ParameterType.PeakRSSI) { PeakRssi = rssi; }
        public sbyte PeakRssi;
    }

    public class C1G2PC : Parameter
    {
        public C1G2PC(ushort pcBits) : base(ParameterType.C1G2PC) { PCBits = pcBits; }
        public ushort PCBits;
    }

    public class AccessSpecID : Parameter
    {
        public AccessSpecID(uint id) : base(ParameterType.AccessSpecID) { AccessSpecId = id; }
        public uint AccessSpecId;
    }

    public class C1G2ReadOpSpecResult : Parameter
    {
        public C1G2ReadOpSpecResult() : base(ParameterType.C1G2ReadOpSpecResult) { }
        public C1G2ReadResultType Result;
        public List<ushort> ReadData = new List<ushort>();
    }

    public class ReaderEventNotificationData : Parameter
    {
        public ReaderEventNotificationData(Parameter evt) : base(ParameterType.ReaderEventNotificationData) { SubParameters.Add(evt); }
    }

    public class ROSpecEvent : Parameter
    {
        public ROSpecEvent(ROSpecEventType eventType, uint roSpecId) : base(ParameterType.ROSpecEvent) { EventType = eventType; ROSpecID = roSpecId; }
        public ROSpecEventType EventType;
        public uint ROSpecID, PreemptingROSpecID;
    }

    public class AISpecEvent : Parameter
    {
        public AISpecEvent() : base(ParameterType.AISpecEvent) { }
        public AISpecEventType EventType;
        public uint ROSpecID;
        public ushort SpecIndex;
    }

    public class AntennaEvent : Parameter
    {
        public AntennaEvent() : base(ParameterType.AntennaEvent) { }
        public AntennaEventType EventType;
        public ushort AntennaID;
    }

    public class ConnectionAttemptEvent : Parameter
    {
        public ConnectionAttemptEvent(ConnectionAttemptStatusType status) : base(ParameterType.ConnectionAttemptEvent) { Status = status; }
        public ConnectionAttemptStatusType Status;
    }

    public class ConnectionCloseEvent : Parameter { public ConnectionCloseEvent() : base(ParameterType.ConnectionCloseEvent) { } }

    // ---------------------------------------------------------------- messages
    public class Message
    {
        public Message(uint messageId = 0) { MSG_ID = messageId; }
        public uint MSG_ID;
        public List<Parameter> SubParameters { get; } = new List<Parameter>();
    }

    /// <summary>A response message carrying the reader's status.</summary>
    public class StatusMessage : Message
    {
        public StatusMessage(LLRPStatus status) { LLRPStatus = status; }
        public LLRPStatus LLRPStatus;
    }

    public class ERROR_MESSAGE : StatusMessage { public ERROR_MESSAGE(LLRPStatus status) : base(status) { } }
    public class SET_READER_CONFIG_RESPONSE : StatusMessage { public SET_READER_CONFIG_RESPONSE(LLRPStatus status) : base(status) { } }

    public class SET_READER_CONFIG : Message
    {
        public SET_READER_CONFIG(uint messageId, bool resetToFactoryDefault) : base(messageId) { ResetToFactoryDefault = resetToFactoryDefault; }
        public bool ResetToFactoryDefault;
    }

    public class RO_ACCESS_REPORT : Message
    {
        public List<TagReportData> TagReportData { get; } = new List<TagReportData>();
    }
}
