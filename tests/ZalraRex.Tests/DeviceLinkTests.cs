using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using Xunit;
using ZalraRex;

namespace ZalraRex.Tests
{
    public class DeviceLinkTests
    {
        private const int TimeoutMS = 5000;

        private static int FreePort()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        /// <summary>Sends one command line and reads the answer up to the server's line ending.</summary>
        private static string Ask(NetworkStream stream, string command)
        {
            byte[] bytes = Encoding.ASCII.GetBytes(command + "\r");
            stream.Write(bytes, 0, bytes.Length);
            var answer = new StringBuilder();
            int b;
            while ((b = stream.ReadByte()) >= 0 && b != '\r')
            {
                answer.Append((char)b);
            }
            return answer.ToString();
        }

        [Fact]
        public void IODebugServerOverTcpListsGetsSetsAndForcesItsPoints()
        {
            var input = new InputPoint(true, 1, "In1", "Part present", 0);
            var output = new OutputPoint(2, "Out1", "Clamp", false);
            // The constructor's own write of Off may come late; only the write of On counts.
            var written = new BlockingCollection<int>();
            output.WriteBack += (address, state, name) => { if (state) written.Add(address); };
            int port = FreePort();
            var server = new IODebugServer(IPAddress.Loopback, port, new[] { input }, new[] { output });
            server.Begin();
            try
            {
                using (var client = new TcpClient("127.0.0.1", port))
                {
                    NetworkStream stream = client.GetStream();
                    stream.ReadTimeout = TimeoutMS;
                    Assert.Equal("[{Type=Input,Address=1,Label=Part present,State=On,IsForced=False},{Type=Output,Address=2,Label=Clamp,State=Off,IsForced=False}]", Ask(stream, "IO_LIST"));
                    Assert.Equal("{Type=Input,Address=1,Label=Part present,State=On,IsForced=False}", Ask(stream, "GET_IO,1,Input"));

                    Assert.Equal("{Type=Output,Address=2,Label=Clamp,State=Off,IsForced=False}", Ask(stream, "SET_IO,2,Output,On"));
                    Assert.True(written.TryTake(out int address, TimeoutMS));
                    Assert.Equal(2, address);

                    Assert.Equal("{Type=Input,Address=1,Label=Part present,State=Off,IsForced=True}", Ask(stream, "FORCE_IO,1,Input,Off"));
                    Assert.Equal("Error,GET_IO,", Ask(stream, "GET_IO,1"));
                    Assert.Equal("Error,GET_IO,9,Output,", Ask(stream, "GET_IO,9,Output"));
                    Assert.Equal("Error,SET_IO,1,Input,On,", Ask(stream, "SET_IO,1,Input,On"));
                }
            }
            finally
            {
                // Handing the server another link disconnects the listening one.
                server.SetByteStreamConnection(new SocketConnection("idle", "\r"));
            }
        }

        [Fact]
        public void RSLinxTagManagerWritesATagAndReadsItBack()
        {
            var speed = new Tag(7, "Speed");
            var manager = new RSLinxTagManager("Linx", "Line1", 10, new List<Tag> { speed });
            var updated = new BlockingCollection<List<Tag>>();
            manager.UpdateTagStatusEvent += updated.Add;
            manager.Connect();
            try
            {
                manager.WriteTag(speed, 42);
                Assert.True(updated.TryTake(out _, TimeoutMS));
                Assert.Equal(42, speed.Value);
                Assert.Equal(42, manager.ReadTag(speed));
            }
            finally
            {
                manager.Disconnect();
            }
        }
    }
}
