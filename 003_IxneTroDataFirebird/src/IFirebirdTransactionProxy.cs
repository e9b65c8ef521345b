/*
 * Declares Firebird-specific transaction members for COM clients. It offers commit and rollback
 * variants that keep the transaction context, plus creating a savepoint and rolling back to one by
 * name.
 */
using System.Runtime.InteropServices;

namespace IxneTro.Data.Firebird
{
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)]
    [System.Runtime.InteropServices.GuidAttribute("99292C39-07D9-42E9-BB4B-35ED9906EB1C")]
    public interface IFirebirdTransactionProxy
    {
        void CommitRetaining();

        void RollbackToSavePoint(string SavePointName);

        void RollbackRetaining();

        void Save(string SavePointName);
    }
}
