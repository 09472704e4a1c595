// Stand-in of wininet.dll's InternetGetConnectedState, which Methods.IsConnected calls (a Windows
// DLL, not to be had under Mono): whether a network interface is up; no connection flags.
// Compiled into Publics.
using System.Net.NetworkInformation;

namespace Publics
{
    public partial class Methods
    {
        private static bool InternetGetConnectedState(out int Description, int ReservedValue)
        {
            Description = 0;
            return NetworkInterface.GetIsNetworkAvailable();
        }
    }
}
