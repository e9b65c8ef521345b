/*
 * Declares the COM-facing backup service: an indexed list of backup files with their lengths, the
 * Factor, Options and Verbose settings, and Start. As an IUnknown interface, its member order
 * fixes the vtable layout, so reordering members breaks existing clients.
 */
using System.Runtime.InteropServices;

namespace IxneTro.Data.Firebird
{
    [System.Runtime.InteropServices.GuidAttribute("9868C795-8D8E-4E72-84E0-282CCAEE8C9F")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IFirebirdBackup
    {
        int GetBackupFileCount();
        string GetBackupFileName(int index);
        int GetBackupFileLength(int index);
        void AddBackupFile(string Name, int Length);
        void RemoveBackupFile(string Name, bool CaseSensitive);

        void ClearBackupFiles();

        int Factor { get; set; }
        int Options { get; set; }
        bool Verbose { get; set; }

        void Start();
    }
}
