// Stand-in for the maker's RenleTro.RFID.Impinj.LLRP library (not served by any registry): the vendor
// extension messages and parameters that LLRPControl builds or reads, with only the members it uses.
using System.Collections.Generic;
using RenleTro.RFID.EPCglobal.LLRP;

namespace RenleTro.RFID.Impinj.LLRP
{
    public enum ParameterSubtype : uint
    {
        ImpinjInventorySearchMode = 23, ImpinjDetailedVersion = 29, ImpinjAdvancedGPOConfiguration = 33,
        ImpinjTagReportContentSelector = 50, ImpinjEnableSerializedTID = 51, ImpinjSerializedTID = 52
    }

    public enum ImpinjInventorySearchType { ReaderSelected = 0, SingleTarget = 1, DualTargetBtoAThenAToB = 2, SingleTargetWithSuppression = 3 }
    public enum ImpinjGPOMode { Normal = 0, Pulsed = 1, ReaderOperationalStatus = 2, LLRPConnectionStatus = 3, ReaderInventoryStatus = 4 }
    public enum ImpinjSerializedTIDMode { Disabled = 0, Enabled = 1 }

    /// <summary>
    /// The library's decoder registries. The stand-in's text wire (LLRPComm) builds its objects
    /// directly, so registering has nothing to add.
    /// </summary>
    public static class ParameterFactory { public static void Register() { } }

    public static class MessageFactory { public static void Register() { } }

    public class IMPINJ_ENABLE_EXTENSIONS : Message { public IMPINJ_ENABLE_EXTENSIONS(uint messageId) : base(messageId) { } }

    public class IMPINJ_ENABLE_EXTENSIONS_RESPONSE : StatusMessage { public IMPINJ_ENABLE_EXTENSIONS_RESPONSE(LLRPStatus status) : base(status) { } }

    public class ImpinjDetailedVersion : CustomParameter
    {
        public ImpinjDetailedVersion(string modelName, string serialNumber, string softwareVersion)
            : base((uint)Impinj.LLRP.ParameterSubtype.ImpinjDetailedVersion)
        { ModelName = modelName; SerialNumber = serialNumber; SoftwareVersion = softwareVersion; }
        public string ModelName, SoftwareVersion;
        public string SerialNumber { get; }
    }

    public class ImpinjInventorySearchMode : CustomParameter
    {
        public ImpinjInventorySearchMode(ImpinjInventorySearchType mode) : base((uint)Impinj.LLRP.ParameterSubtype.ImpinjInventorySearchMode)
        { InventorySearchMode = mode; }
        public ImpinjInventorySearchType InventorySearchMode;
    }

    public class ImpinjAdvancedGPOConfiguration : CustomParameter
    {
        public ImpinjAdvancedGPOConfiguration(ushort portNum, ImpinjGPOMode mode) : base((uint)Impinj.LLRP.ParameterSubtype.ImpinjAdvancedGPOConfiguration)
        { GPOPortNum = portNum; GPOMode = mode; }
        public ushort GPOPortNum;
        public ImpinjGPOMode GPOMode;
    }

    public class ImpinjTagReportContentSelector : CustomParameter
    {
        public ImpinjTagReportContentSelector() : base((uint)Impinj.LLRP.ParameterSubtype.ImpinjTagReportContentSelector) { }
    }

    public class ImpinjEnableSerializedTID : CustomParameter
    {
        public ImpinjEnableSerializedTID(ImpinjSerializedTIDMode mode) : base((uint)Impinj.LLRP.ParameterSubtype.ImpinjEnableSerializedTID)
        { SerializedTIDMode = mode; }
        public ImpinjSerializedTIDMode SerializedTIDMode;
    }

    public class ImpinjSerializedTID : CustomParameter
    {
        public ImpinjSerializedTID(IEnumerable<ushort> tid) : base((uint)Impinj.LLRP.ParameterSubtype.ImpinjSerializedTID)
        { TID = new List<ushort>(tid); }
        public List<ushort> TID;
    }
}
