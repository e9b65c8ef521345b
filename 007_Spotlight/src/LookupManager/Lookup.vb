' Maps lookup codes from outside systems to rows of local lookup tables, using the
' LUM_LookupMapping table and the LUM_ stored procedures. Each method follows one pattern: it
' sizes the inherited IDBDataParameter array, fills it only when ProviderType is SQL, and then
' calls an inherited data method. When UseTransactions is True it calls the overload without
' Token; otherwise it passes Token. GetSpotlightID builds on GetList: it reads the matching
' mapping row, derives the local table's column names, and queries that table for its integer ID.
' Every failure is rethrown as a plain System.Exception carrying the original exception's text.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports Spotlight.Data

Namespace LookupManager

#Region "Base"

    ''' <summary>
    ''' Inherits its connection, transaction and parameter handling from DataServices, so
    ''' IDBDataParameter, ProviderType, UseTransactions and Token are shared base state that each
    ''' method overwrites before its call.
    ''' </summary>
    <Serializable()> _
    Public Class Lookup
        Inherits Spotlight.Data.DataServices

        ''' <summary>
        ''' Every argument defaults to an empty string, and that empty string is still sent as a
        ''' parameter value, so whether an empty value acts as "match anything" is decided by
        ''' LUM_GetList. The result table is named "List".
        ''' </summary>
        Public Function GetList(Optional ByVal ThirdParty As String = "", Optional ByVal ThirdPartyLookupTable As String = "", Optional ByVal ThirdPartyLookupID As String = "", Optional ByVal ThirdPartyLookupDescription As String = "", Optional ByVal LocalLookupTable As String = "", Optional ByVal LocalLookupTableGUID As String = "") As DataSet

            Dim ds As DataSet = Nothing
            Try
                With SQLFunctions
                    'Generate Result As Data Set
                    InitializeIDbDataParamters(6)
                    ' Only the SQL provider case fills the slots; for any other ProviderType the
                    ' six slots stay as InitializeIDbDataParamters left them.
                    Select Case ProviderType
                        Case Spotlight.Data.ProviderType.SQL
                            ' Values longer than the declared VarChar sizes (50, or 100 for the
                            ' description) are bound with that size.
                            IDBDataParameter(0) = Spotlight.Data.SQLFunctions.InitializeParameter("@ThirdParty", SqlDbType.VarChar, 50, ThirdParty)
                            IDBDataParameter(1) = Spotlight.Data.SQLFunctions.InitializeParameter("@ThirdPartyLookupTable", SqlDbType.VarChar, 50, ThirdPartyLookupTable)
                            IDBDataParameter(2) = Spotlight.Data.SQLFunctions.InitializeParameter("@ThirdPartyLookupID", SqlDbType.VarChar, 50, ThirdPartyLookupID)
                            IDBDataParameter(3) = Spotlight.Data.SQLFunctions.InitializeParameter("@ThirdPartyLookupDescription", SqlDbType.VarChar, 100, ThirdPartyLookupDescription)
                            IDBDataParameter(4) = Spotlight.Data.SQLFunctions.InitializeParameter("@LocalLookupTable", SqlDbType.VarChar, 50, LocalLookupTable)
                            IDBDataParameter(5) = Spotlight.Data.SQLFunctions.InitializeParameter("@LocalLookupTableGUID", SqlDbType.VarChar, 50, LocalLookupTableGUID)
                    End Select

                    If UseTransactions = True Then
                        ds = GetDataSet(CommandType.StoredProcedure, "LUM_GetList", IDBDataParameter, "List")
                    Else
                        ds = GetDataSet(Token, CommandType.StoredProcedure, "LUM_GetList", IDBDataParameter, "List")
                    End If
                End With
            Catch ex As System.Exception
                ' Wrapping with ex.ToString() keeps the inner stack trace in the message but loses
                ' the original exception type, so callers can only catch System.Exception.
                Throw New System.Exception(ex.ToString())
            End Try
            Return ds
        End Function

        ''' <summary>
        ''' Finds the mapping rows for one local lookup row, given the local table name and that
        ''' row's code in the table's _ID column.
        ''' </summary>
        Public Function Get3rdPartyItem(ByVal LocalLookupTable As String, ByVal LocalLookupTableCode As String) As DataSet

            Dim ds As DataSet = Nothing
            Try

                ' Mid is 1-based, so this drops the first three characters of the table name; for
                ' example "tblState" gives "State", so the columns used become StateGUID_ID and
                ' State_ID. Passing Len as the length is more than remains, and Mid simply stops
                ' at the end. A name shorter than four characters gives an empty LookupName.
                Dim LookupName As String = Mid(LocalLookupTable, 4, Len(LocalLookupTable))

                ' Joins a mapping row to a local row when the mapping's LocalLookupTableGUID
                ' equals the local row's GUID column. Table and column names go through
                ' QuoteIdentifier, and the two values go through PrepareStringForSP, because they
                ' are concatenated into the text rather than bound as parameters.
                Dim strSQL As String = "SELECT LU.ThirdParty , LU.ThirdPartyLookupTable, LU.ThirdPartyLookupID, LU.ThirdPartyLookupDescription, LU.LocalLookupTableGUID FROM LUM_LookupMapping LU, " & QuoteIdentifier(LocalLookupTable) & " SL WHERE LU.LocalLookupTable = " & Spotlight.Data.SQLFunctions.PrepareStringForSP(LocalLookupTable) & " AND LU.LocalLookupTableGUID = SL." & QuoteIdentifier(LookupName & "GUID_ID") & " AND SL." & QuoteIdentifier(LookupName & "_ID") & " = " & Spotlight.Data.SQLFunctions.PrepareStringForSP(LocalLookupTableCode)

                'Generate Result As Data Set
                If UseTransactions = True Then
                    ' The empty table name leaves naming of the result table to GetDataSet.
                    ds = GetDataSet(CommandType.Text, strSQL, Nothing, "")
                Else
                    ds = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "")
                End If

            Catch ex As System.Exception
                Throw New System.Exception(ex.ToString())
            End Try
            Return ds
        End Function

        ''' <summary>
        ''' Returns -1 when no mapping row matches, or when the mapped GUID has no row in the local
        ''' table; otherwise it returns the local row's _ID value.
        ''' </summary>
        Public Function GetSpotlightID(ByVal ThirdParty As String, ByVal ThirdPartyLookupTable As String, ByVal ThirdPartyLookupTableID As String) As Integer
            Dim LocalLookupID As Integer = -1
            Try
                ' Filters only on the three third-party fields; the local table name and GUID are
                ' read from the returned mapping row.
                Dim ds As DataSet = GetList(ThirdParty, ThirdPartyLookupTable, ThirdPartyLookupTableID, "", "", "")

                With SQLFunctions
                    If Spotlight.Data.SQLFunctions.HasData(ds, 0) Then
                        ' The local table name comes from the mapping row itself, and its first
                        ' three characters are cut off as in Get3rdPartyItem to build the column
                        ' names.
                        Dim SLTable As String = Mid(CStr(Spotlight.Data.SQLFunctions.GetFieldValue(ds, "LocalLookupTable")), 4, Len(Spotlight.Data.SQLFunctions.GetFieldValue(ds, "LocalLookupTable"))).ToString()
                        ' IIf evaluates both branches, so GetFieldValue is called twice; a Nothing
                        ' value becomes an empty string before it is formatted as a GUID literal.
                        Dim GUID As String = IIf(Spotlight.Data.SQLFunctions.GetFieldValue(ds, "LocalLookupTableGUID") Is Nothing, "", Spotlight.Data.SQLFunctions.GetFieldValue(ds, "LocalLookupTableGUID")).ToString()
                        ' The GUID is formatted with PrepareGUIDForSP rather than
                        ' PrepareStringForSP, because it is compared against the local table's
                        ' GUID column.
                        Dim strsql As String = CStr("SELECT " & QuoteIdentifier(SLTable & "_ID") & " FROM " & QuoteIdentifier(CStr(Spotlight.Data.SQLFunctions.GetFieldValue(ds, "LocalLookupTable"))) & " WHERE " & QuoteIdentifier(SLTable & "Guid_ID") & " = " & Spotlight.Data.SQLFunctions.PrepareGUIDForSP(GUID))
                        If UseTransactions = True Then
                            ' ds is reused, so after this line it holds the local table's result
                            ' rather than the mapping rows.
                            ds = GetDataSet(CommandType.Text, strsql, Nothing, "")
                        Else
                            ds = GetDataSet(Token, CommandType.Text, strsql, Nothing, "")
                        End If
                        If Spotlight.Data.SQLFunctions.HasData(ds, 0) Then
                            ' CInt throws if the _ID value cannot be converted to an Integer, and
                            ' that error is rewrapped by the Catch below.
                            LocalLookupID = CInt(Spotlight.Data.SQLFunctions.GetFieldValue(ds, SLTable & "_ID"))
                        End If
                    End If
                End With
            Catch ex As System.Exception
                Throw New System.Exception(ex.ToString())
            End Try
            Return LocalLookupID
        End Function

        ''' <summary>
        ''' Adds one mapping through LUM_InsertRecord with the same six parameters as GetList.
        ''' </summary>
        Public Function Insert3rdPartyItem(Optional ByVal ThirdParty As String = "", Optional ByVal ThirdPartyLookupTable As String = "", Optional ByVal ThirdPartyLookupID As String = "", Optional ByVal ThirdPartyLookupDescription As String = "", Optional ByVal LocalLookupTable As String = "", Optional ByVal LocalLookupTableGUID As String = "") As Boolean
            'Return Value
            Dim Inserted As Boolean = False

            Try

                With SQLFunctions
                    InitializeIDbDataParamters(6)
                    Select Case ProviderType
                        Case Spotlight.Data.ProviderType.SQL
                            IDBDataParameter(0) = Spotlight.Data.SQLFunctions.InitializeParameter("@ThirdParty", SqlDbType.VarChar, 50, ThirdParty)
                            IDBDataParameter(1) = Spotlight.Data.SQLFunctions.InitializeParameter("@ThirdPartyLookupTable", SqlDbType.VarChar, 50, ThirdPartyLookupTable)
                            IDBDataParameter(2) = Spotlight.Data.SQLFunctions.InitializeParameter("@ThirdPartyLookupID", SqlDbType.VarChar, 50, ThirdPartyLookupID)
                            IDBDataParameter(3) = Spotlight.Data.SQLFunctions.InitializeParameter("@ThirdPartyLookupDescription", SqlDbType.VarChar, 100, ThirdPartyLookupDescription)
                            IDBDataParameter(4) = Spotlight.Data.SQLFunctions.InitializeParameter("@LocalLookupTable", SqlDbType.VarChar, 50, LocalLookupTable)
                            IDBDataParameter(5) = Spotlight.Data.SQLFunctions.InitializeParameter("@LocalLookupTableGUID", SqlDbType.VarChar, 50, LocalLookupTableGUID)
                    End Select

                    'Execute query
                    Dim ds As DataSet
                    If UseTransactions = True Then
                        InsertData(CommandType.StoredProcedure, "LUM_InsertRecord", IDBDataParameter, ds)
                    Else
                        InsertData(Token, CommandType.StoredProcedure, "LUM_InsertRecord", IDBDataParameter, ds)
                    End If
                    ' Inserted becomes True as soon as InsertData returns without throwing; no row
                    ' count or returned data is checked.
                    Inserted = True

                End With

            Catch ex As System.Exception
                Throw New System.Exception(ex.ToString())
            End Try

            Return Inserted

        End Function

        ''' <summary>
        ''' Lookup_ID selects the mapping row to change and is bound as VarChar(50) like the other
        ''' fields. The Boolean result comes directly from UpdateData.
        ''' </summary>
        Public Function Update3rdPartyItem(ByVal Lookup_ID As String, Optional ByVal ThirdParty As String = "", Optional ByVal ThirdPartyLookupTable As String = "", Optional ByVal ThirdPartyLookupID As String = "", Optional ByVal ThirdPartyLookupDescription As String = "", Optional ByVal LocalLookupTable As String = "", Optional ByVal LocalLookupTableGUID As String = "") As Boolean
            'Return Value
            Dim Updated As Boolean = False

            Try

                With SQLFunctions
                    ' Seven slots are needed here because Lookup_ID comes first and shifts the six
                    ' mapping fields one position up from their order in GetList.
                    InitializeIDbDataParamters(7)
                    Select Case ProviderType
                        Case Spotlight.Data.ProviderType.SQL
                            IDBDataParameter(0) = Spotlight.Data.SQLFunctions.InitializeParameter("@Lookup_ID", SqlDbType.VarChar, 50, Lookup_ID)
                            IDBDataParameter(1) = Spotlight.Data.SQLFunctions.InitializeParameter("@ThirdParty", SqlDbType.VarChar, 50, ThirdParty)
                            IDBDataParameter(2) = Spotlight.Data.SQLFunctions.InitializeParameter("@ThirdPartyLookupTable", SqlDbType.VarChar, 50, ThirdPartyLookupTable)
                            IDBDataParameter(3) = Spotlight.Data.SQLFunctions.InitializeParameter("@ThirdPartyLookupID", SqlDbType.VarChar, 50, ThirdPartyLookupID)
                            IDBDataParameter(4) = Spotlight.Data.SQLFunctions.InitializeParameter("@ThirdPartyLookupDescription", SqlDbType.VarChar, 100, ThirdPartyLookupDescription)
                            IDBDataParameter(5) = Spotlight.Data.SQLFunctions.InitializeParameter("@LocalLookupTable", SqlDbType.VarChar, 50, LocalLookupTable)
                            IDBDataParameter(6) = Spotlight.Data.SQLFunctions.InitializeParameter("@LocalLookupTableGUID", SqlDbType.VarChar, 50, LocalLookupTableGUID)
                    End Select

                    If UseTransactions = True Then
                        Updated = UpdateData(CommandType.StoredProcedure, "LUM_UpdateRecord", IDBDataParameter)
                    Else
                        Updated = UpdateData(Token, CommandType.StoredProcedure, "LUM_UpdateRecord", IDBDataParameter)
                    End If

                End With

            Catch ex As System.Exception
                Throw New System.Exception(ex.ToString())
            End Try

            Return Updated

        End Function

        ''' <summary>
        ''' Removes one mapping by Lookup_ID; the delete procedure runs through UpdateData, whose
        ''' Boolean is returned unchanged.
        ''' </summary>
        Public Function Delete3rdPartyItem(ByVal Lookup_ID As String) As Boolean
            'Return Value
            Dim Deleted As Boolean = False

            Try

                With SQLFunctions
                    InitializeIDbDataParamters(1)
                    Select Case ProviderType
                        Case Spotlight.Data.ProviderType.SQL
                            IDBDataParameter(0) = Spotlight.Data.SQLFunctions.InitializeParameter("@Lookup_ID", SqlDbType.VarChar, 50, Lookup_ID)
                    End Select

                    If UseTransactions = True Then
                        Deleted = UpdateData(CommandType.StoredProcedure, "LUM_DeleteRecord", IDBDataParameter)
                    Else
                        Deleted = UpdateData(Token, CommandType.StoredProcedure, "LUM_DeleteRecord", IDBDataParameter)
                    End If

                End With

            Catch ex As System.Exception
                Throw New System.Exception(ex.ToString())
            End Try

            Return Deleted

        End Function

        ''' <summary>
        ''' Wraps a name in square brackets and doubles any closing bracket inside it, so a name
        ''' such as "a]b" becomes "[a]]b]". Nothing is treated as an empty name and becomes "[]".
        ''' </summary>
        Private Shared Function QuoteIdentifier(ByVal Name As String) As String
            Return "[" & If(Name, "").Replace("]", "]]") & "]"
        End Function

        ''' <summary>
        ''' Builds the object for calls that pass Token, with LogTrace handed on to the base class.
        ''' </summary>
        Public Sub New(ByVal Token As String, ByVal LogTrace As Boolean)
            MyBase.New(Token, LogTrace)
        End Sub

        ''' <summary>
        ''' Builds the object around an existing DataTransaction, whose use is decided by the base
        ''' class.
        ''' </summary>
        Public Sub New(ByVal Transaction As Spotlight.Data.DataTransaction)
            MyBase.New(Transaction)
        End Sub

    End Class

#End Region

End Namespace
