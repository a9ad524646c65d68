using System;
using LogixInterfaceDotNet;
using Xunit;

namespace LogixInterfaceDotNet.Tests
{
    public class LogixControllerTests
    {
        private static LogixController OpenController(string address)
        {
            var plc = new LogixController(address);
            plc.OpenDevice();
            return plc;
        }

        [Fact]
        public void EachTagKindWrittenReadsBackWithItsType()
        {
            var plc = OpenController("127.0.0.1/kinds");
            var values = new object[] { true, (sbyte)-5, (byte)250, (short)-1234, (ushort)60000, -123456, 4000000000u,
                                        -5000000000L, 18000000000000000000UL, 1.5f, 2.25, "boat 42" };
            for (int i = 0; i < values.Length; i++)
            {
                string name = "Tag" + i;
                plc.WriteTag(name, values[i]);
                Type type = plc.GetTagType(name);
                Assert.Equal(values[i].GetType(), type);
                Assert.Equal(values[i], plc.ReadTag(name, type));
            }

            plc.WriteDIntArray("Counts", new[] { 1, 2, 3 });
            Assert.Equal(new[] { 1, 2, 3 }, plc.ReadDIntArray("Counts", 3));
            plc.WriteTag("Counts", new[] { 4, 5, 6 });   // a typed array through the any-type write
            Assert.Equal(new[] { 4, 5, 6 }, plc.ReadDIntArray("Counts", 3));
            plc.WriteStringArray("Names", new[] { "a", "bc" });
            Assert.Equal(new[] { "a", "bc" }, plc.ReadStringArray("Names", 2));
            plc.WriteBoolArray("Flags", new[] { true, false, true });
            Assert.Equal(new[] { true, false, true }, plc.ReadBoolArray("Flags", 3));
        }

        [Fact]
        public void UnknownTagAndClosedDeviceRaiseCIPErrors()
        {
            var plc = OpenController("127.0.0.1/errors");
            var unknown = Assert.Throws<CIPErrorException>(() => plc.ReadDInt("NoSuchTag"));
            Assert.Equal(CIPErrorCode.PathDestinationUnknown, unknown.ErrorCode);
            Assert.Equal("Path destination unknown", unknown.ErrorString);

            plc.WriteDInt("Value", 7);
            Assert.Equal(CIPErrorCode.InvalidParameterValue, Assert.Throws<CIPErrorException>(() => plc.ReadReal("Value")).ErrorCode);
            Assert.Equal(CIPErrorCode.NotEnoughData, Assert.Throws<CIPErrorException>(() => plc.ReadDIntArray("Value", 2)).ErrorCode);

            plc.CloseDevice();
            Assert.False(plc.IsConnected());
            Assert.Equal(CIPErrorCode.ConnectionFailure, Assert.Throws<CIPErrorException>(() => plc.ReadDInt("Value")).ErrorCode);
            ((IDisposable)plc).Dispose();
        }

        [Fact]
        public void TagsLiveInThePlcAcrossControllers()
        {
            var writer = OpenController("127.0.0.1/shared");
            writer.WriteLReal("Speed", 12.5);
            ((IDisposable)writer).Dispose();
            var reader = OpenController("127.0.0.1/shared");
            Assert.Equal(12.5, reader.ReadLReal("Speed"));
            Assert.Throws<CIPErrorException>(() => OpenController("127.0.0.1/other").ReadLReal("Speed"));
        }

        [Fact]
        public void CipTypeNamesMapToDotNetTypes()
        {
            Assert.Equal(typeof(int), LogixController.GetCIPType("dint"));
            Assert.Equal(typeof(string), LogixController.GetCIPType("STRING"));
            Assert.Equal(typeof(long), LogixController.GetCIPType("LINT"));
            var plc = OpenController("127.0.0.1/ciptypes");
            plc.WriteLWord("Mask", 18000000000000000000UL);
            Assert.Equal(18000000000000000000UL, plc.ReadTag("Mask", LogixController.GetCIPType("LWORD")));
            Assert.Equal("True", LogixController.CIPTypeToString(true, typeof(bool)));
            Assert.True(LogixController.IsValidCIPType(typeof(double)));
            Assert.False(LogixController.IsValidCIPType(typeof(decimal)));
        }
    }
}
