/*
 * Declares the callbacks a COM client implements and assigns to IFirebirdScriptProxy.Events. Each
 * callback receives the statement type as an int, along with the command or its text and a reader.
 */
using System.Runtime.InteropServices;

namespace IxneTro.Data.Firebird
{
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)]
    [System.Runtime.InteropServices.GuidAttribute("515EA3EC-9669-4FEB-BCF2-6BB35FC113E9")]
    public interface IFirebirdScriptEvents
    {
        void CommandExecuting(IDbCommandProxy Command, int StatementType);
        void CommandExecuted(string CommandText, IDataReaderProxy DataReader, int StatementType);
    }
}
