using System;
using System.Collections.Concurrent;
using System.Device.Location;
using System.Globalization;
using System.Net;
using System.Net.Sockets;
using System.Text;
using LocationControllerDriver;
using Xunit;

namespace LocationControllerDriver.Tests
{
    public class LocationControllerTests
    {
        private const int TimeoutMS = 5000;

        /// <summary>An RLN frame as the program's LocationLoopbackServer builds it; fresh data or none.</summary>
        private static string Frame(double latitude, double longitude, bool fresh)
        {
            string lat = latitude.ToString("+00.0000000;-00.0000000", CultureInfo.InvariantCulture).Replace(".", "");
            string lon = longitude.ToString("+000.0000000;-000.0000000", CultureInfo.InvariantCulture).Replace(".", "");
            return ">RLN52583000" + lat + lon + "+000916010006+0000000010000000000000000000000000000000000000000000000000000" + (fresh ? "2" : "0") + ";ID=0001;*4C<";
        }

        [Fact]
        public void TcpFramesRaiseAcquiredThenLostAfterTheLostCount()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var controller = new TAIPLocationController("GPS", 10, "127.0.0.1", ((IPEndPoint)listener.LocalEndpoint).Port) { LocationLostCount = 2 };
            var acquired = new BlockingCollection<LocationAcquiredEventArgs>();
            var lost = new BlockingCollection<LocationLostEventArgs>();
            controller.LocationAcquired += (s, e) => acquired.Add(e);
            controller.LocationLost += (s, e) => lost.Add(e);
            try
            {
                controller.Start();
                using (TcpClient client = listener.AcceptTcpClient())
                {
                    NetworkStream stream = client.GetStream();
                    byte[] two = Encoding.ASCII.GetBytes(Frame(12.5, -98.7654321, true) + "\r\n" + Frame(-33.25, 151.125, true));
                    stream.Write(two, 0, two.Length);

                    Assert.True(acquired.TryTake(out var first, TimeoutMS));
                    Assert.True(first.firstAcquisition);
                    Assert.Equal(12.5, first.location.latitude, 7);
                    Assert.Equal(-98.7654321, first.location.longitude, 7);
                    Assert.True(acquired.TryTake(out var second, TimeoutMS));
                    Assert.False(second.firstAcquisition);
                    Assert.Equal(-33.25, second.location.latitude, 7);
                    Assert.Equal(151.125, second.location.longitude, 7);

                    // Lost on the loss report after LocationLostCount of them, and only once.
                    byte[] notAvailable = Encoding.ASCII.GetBytes(Frame(0, 0, false) + Frame(0, 0, false));
                    stream.Write(notAvailable, 0, notAvailable.Length);
                    Assert.False(lost.TryTake(out _, 300));
                    stream.Write(notAvailable, 0, notAvailable.Length);
                    Assert.True(lost.TryTake(out var gone, TimeoutMS));
                    Assert.Equal(-33.25, gone.lastKnownLocation.latitude, 7);
                    Assert.False(controller.LocationValid);
                    Assert.False(lost.TryTake(out _, 300));
                }
            }
            finally
            {
                controller.Stop();
                listener.Stop();
            }
        }

        [Fact]
        public void NativeControllerReportsTheServicePositionAndItsLoss()
        {
            var controller = new NativeLocationController { LocationCheckInterval = 10, LocationLostCount = 1 };
            var acquired = new BlockingCollection<LocationAcquiredEventArgs>();
            var lost = new BlockingCollection<LocationLostEventArgs>();
            controller.LocationAcquired += (s, e) => acquired.Add(e);
            controller.LocationLost += (s, e) => lost.Add(e);
            GeoCoordinateWatcher.GivenLocation = new GeoCoordinate(47.25, -122.5);
            try
            {
                controller.Start();
                Assert.True(acquired.TryTake(out var fix, TimeoutMS));
                Assert.Equal(47.25, fix.location.latitude);
                Assert.Equal(-122.5, fix.location.longitude);

                GeoCoordinateWatcher.GivenLocation = GeoCoordinate.Unknown;
                Assert.True(lost.TryTake(out var gone, TimeoutMS));
                Assert.Equal(47.25, gone.lastKnownLocation.latitude);
            }
            finally
            {
                controller.Stop();
                GeoCoordinateWatcher.GivenLocation = GeoCoordinate.Unknown;
            }
        }
    }
}
