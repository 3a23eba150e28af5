/*
 * Returns a new info with status NotUseGuardServer, so its Message becomes that status's enum
 * name.
 */
using System.Net.Sockets;
using GuardServerProvider.Class;
using GuardServerProvider;

namespace GuardServerProvider.Methods
{
    public class GuardServerSchedule
    {
        public static GuardServerInfo ExecuteImplement(string gsConfigPath)
        {
            return new GuardServerInfo()
            {
                Status = LicenseCode.NotUseGuardServer
            };
        }
    }
}
