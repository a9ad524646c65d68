// Stand-in for Microsoft.WindowsAPICodePack.Net.NetworkListManager (the Windows network list
// service): connected to the internet when one of the machine's own network interfaces, other
// than loopback and tunnels, is up and has an address.
using System.Linq;
using System.Net.NetworkInformation;

namespace Microsoft.WindowsAPICodePack.Net
{
    public static class NetworkListManager
    {
        public static bool IsConnectedToInternet
        {
            get
            {
                return NetworkInterface.GetAllNetworkInterfaces().Any(n =>
                    n.OperationalStatus == OperationalStatus.Up &&
                    n.NetworkInterfaceType != NetworkInterfaceType.Loopback &&
                    n.NetworkInterfaceType != NetworkInterfaceType.Tunnel &&
                    n.GetIPProperties().UnicastAddresses.Count > 0);
            }
        }
    }
}
