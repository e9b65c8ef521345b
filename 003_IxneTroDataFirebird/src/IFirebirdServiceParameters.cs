/*
 * Declares service connection settings as COM-friendly scalars: database, data source, a dialect
 * byte, packet size, port, role, an int server type, and credentials. Parameters is exposed only
 * as a read-only object.
 */
using System.Runtime.InteropServices;

namespace IxneTro.Data.Firebird
{
    [System.Runtime.InteropServices.GuidAttribute("51615846-54A5-4D2E-96A2-43A9D03B1928")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IFirebirdServiceParameters
    {
        string Database { get; set; }
        string DataSource { get; set; }
        byte Dialect { get; set; }
        int PacketSize { get; set; }
        int Port { get; set; }
        string Role { get; set; }
        int ServerType { get; set; }
        string UserName { get; set; }
        string UserPassword { get; set; }

        object Parameters { get; }
    }
}
