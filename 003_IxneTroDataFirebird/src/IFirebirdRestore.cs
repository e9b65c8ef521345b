/*
 * Declares the COM-facing restore service: the same indexed backup-file list as IFirebirdBackup,
 * plus Options, PageBuffers, PageSize, Verbose and Start. Files are handled by count and index
 * rather than as a collection, a shape COM clients can call directly.
 */
using System.Runtime.InteropServices;

namespace IxneTro.Data.Firebird
{
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)]
    [System.Runtime.InteropServices.GuidAttribute("DDF5A272-1AB4-442F-8769-19134C418180")]
    public interface IFirebirdRestore
    {
        int GetBackupFileCount();

        string GetBackupFileName(int index);
        int GetBackupFileLength(int index);
        void AddBackupFile(string Name, int Length);
        void RemoveBackupFile(string Name, bool CaseSensitive);

        void ClearBackupFiles();

        int Options { get; set; }
        int PageBuffers { get; set; }
        int PageSize { get; set; }
        bool Verbose { get; set; }

        void Start();
    }
}
