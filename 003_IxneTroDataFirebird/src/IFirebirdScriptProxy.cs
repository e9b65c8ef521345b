/*
 * Declares a COM-facing script runner. Parse takes script text and returns an int, and parsed
 * statements are read back by count and index. Execute and Clear act on the held script, while
 * Connection and the Events callback object are assigned by the caller.
 */
using System.Runtime.InteropServices;

namespace IxneTro.Data.Firebird
{
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)]
    [System.Runtime.InteropServices.GuidAttribute("8C38FC81-CCB8-47B3-BF95-F4C6C6D0C106")]
    public interface IFirebirdScriptProxy
    {
        int Parse(string Script);

        int GetSqlStatementCount();
        string GetSqlStatement(int index);

        void Execute();
        void Clear();

        int GetSqlStatementType(string SqlStatement);
        IDbConnectionProxy Connection { get; set; }
        IxneTro.Data.Firebird.IFirebirdScriptEvents Events { get; set; }
    }
}
