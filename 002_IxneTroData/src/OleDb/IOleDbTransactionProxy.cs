/*
 * Declares an IUnknown-only COM interface with two ways to start an OLE DB transaction.
 */
using System;
using System.Runtime.InteropServices;
using System.Data;

namespace IxneTro.Data.OleDb
{
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("B424D7D9-9DAD-42F0-8BA2-C44F4809FC4E")]
    public interface IOleDbTransactionProxy
    {
        void BeginTransaction();

        /// <summary>
        /// Takes the isolation level as a plain integer, not an enum.
        /// </summary>
        void BeginWithIsoLevel(int IsolationLevel);
    }
}
