' Reads reference tables from the database and returns each one as a DataSet, either the whole
' table or only the rows that match one key. Callers use the public GetLookup method. It switches
' on an Enums.LookUpType value and passes TableID, unchanged, to a private getter for the matching
' table. Every getter builds a "Select *" statement and appends a Where clause only when the key
' is non-empty. Depending on the table, it formats the key with FormatIdForSQL, PrepareStringForSP
' or PrepareGUIDForSP, then runs the statement through the inherited GetDataSet. The inherited
' UseTransactions flag decides whether the inherited Token is passed, and any failure is rethrown
' as a plain Exception that carries the original's full text.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Globalization
Imports EI.Controls


Imports Spotlight.Data
Imports Spotlight.Data.SQLFunctions
Imports Spotlight.Shared

Namespace ClientServices.Utilities
    ''' <summary>
    ''' Holds one private query method per reference table, plus the GetLookup dispatcher.
    ''' Serializable lets runtime formatters serialize instances, which also requires the inherited
    ''' DataServices state to be serializable.
    ''' </summary>
    <Serializable()> Public Class LookUp
        Inherits Spotlight.Data.DataServices
#Region "Lookups"
        ''' <summary>
        ''' Returns TL_AssetTransactionType. With an empty TableID it returns every row; otherwise
        ''' it returns the rows whose TransactionType_ID equals the key parsed as a whole number.
        ''' </summary>
        Private Function GetAssetTransactionType(Optional ByVal TableID As String = "") As DataSet
            ' Starts as Nothing. Both GetDataSet branches assign it, so Nothing comes back only if
            ' GetDataSet itself returns Nothing.
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_AssetTransactionType"
                ' In Visual Basic a Nothing string compares equal to "", so an omitted argument
                ' and an explicit Nothing both skip the filter, and FormatIdForSQL is never handed
                ' Nothing.
                If Not TableID = "" Then
                    ' FormatIdForSQL rewrites the key as a plain integer literal, so " 15 " gives
                    ' "Select * FROM TL_AssetTransactionType Where TransactionType_ID = 15". A key
                    ' such as "15a" throws a FormatException, which the Catch below rewraps.
                    strSQL = strSQL + " Where TransactionType_ID = " & FormatIdForSQL(TableID)
                End If

                ' UseTransactions is inherited. When it is true, the GetDataSet overload without a
                ' token runs; when it is false, the inherited Token is passed first. The
                ' statement, the Nothing parameter argument and the name "AssetTransactionType"
                ' are identical on both paths.
                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "AssetTransactionType")
                Else
                    ' Token here is the inherited member. This class declares no token field of
                    ' its own.
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "AssetTransactionType")
                End If

            Catch ex As Exception
                ' Rethrows as a plain Exception whose message is the original's ToString text,
                ' type name and stack trace included. Callers therefore cannot catch a
                ' FormatException or a database exception by its own type.
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Returns TL_AssetType rows, narrowed to one AssetType_ID when a key is given. The key
        ''' must parse as a 64-bit integer or the call throws.
        ''' </summary>
        Private Function GetAssetType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_AssetType"
                If Not TableID = "" Then
                    ' Leading zeros vanish in the parse: TableID "007" becomes 7, giving "Select *
                    ' FROM TL_AssetType Where AssetType_ID = 7".
                    strSQL = strSQL + " Where AssetType_ID = " & FormatIdForSQL(TableID)
                End If

                ' Same switch as every getter in this class. On the UseTransactions path no token
                ' is handed to GetDataSet.
                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "AssetType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "AssetType")
                End If

            Catch ex As Exception
                ' Failures from FormatIdForSQL and from GetDataSet are wrapped alike, so a
                ' malformed key and a database error reach the caller as the same exception type.
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function


        ''' <summary>
        ''' Returns TL_Sector rows. Unlike the numeric getters, the key goes through
        ''' PrepareStringForSP rather than FormatIdForSQL, so a non-numeric Sector_ID causes no
        ''' parse error here.
        ''' </summary>
        Private Function GetSector(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_Sector"
                If Not TableID = "" Then
                    ' The output of PrepareStringForSP is concatenated straight after "Sector_ID =
                    ' ", so that output has to be a complete SQL literal on its own.
                    strSQL = strSQL + " Where Sector_ID = " & PrepareStringForSP(TableID)
                End If

                ' The result is requested under the name "Sector" on both branches.
                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "Sector")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "Sector")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Returns TL_MajorSector rows, keyed on MajorSector_ID through PrepareStringForSP in the
        ''' same way as GetSector.
        ''' </summary>
        Private Function GetMajorSector(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_MajorSector"
                If Not TableID = "" Then
                    ' With an empty TableID the statement stays "Select * FROM TL_MajorSector" and
                    ' every row is returned.
                    strSQL = strSQL + " Where MajorSector_ID = " & PrepareStringForSP(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "MajorSector")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "MajorSector")
                End If

            Catch ex As Exception
                ' A failure inside PrepareStringForSP also lands here and is rewrapped like a
                ' database error.
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function


        ''' <summary>
        ''' Returns TL_Currency rows. The filter column is CurrencyCode rather than an _ID column,
        ''' and its value passes through PrepareStringForSP, so codes are treated as text, not
        ''' numbers.
        ''' </summary>
        Private Function GetCurrencyType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_Currency"
                If Not TableID = "" Then
                    ' No space precedes the equals sign here, which SQL accepts, so the clause
                    ' reads "Where CurrencyCode= " followed by the prepared literal.
                    strSQL = strSQL + " Where CurrencyCode= " & PrepareStringForSP(TableID)
                End If

                If UseTransactions Then
                    ' The name handed to GetDataSet is "CurrencyType", not the table name
                    ' TL_Currency. Code that looks the result up by that name must use
                    ' "CurrencyType".
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "CurrencyType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "CurrencyType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function


        ''' <summary>
        ''' Returns TL_AccountStatus rows, optionally only those whose AccountStatus_ID matches a
        ''' numeric key.
        ''' </summary>
        Private Function GetAccountStatus(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_AccountStatus"
                If Not TableID = "" Then
                    ' A signed key is accepted: "-3" parses and is written back as "-3". A decimal
                    ' key such as "3.0" is rejected by FormatIdForSQL before any query runs.
                    strSQL = strSQL + " Where AccountStatus_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "AccountStatus")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "AccountStatus")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function


        ''' <summary>
        ''' Returns TL_TermType rows, filtered on TermType_ID when a key is supplied.
        ''' </summary>
        Private Function GetTermType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_TermType"
                If Not TableID = "" Then
                    ' A key past the Int64 range, for example "9223372036854775808", makes
                    ' Long.Parse throw OverflowException. That exception is then wrapped by the
                    ' Catch below.
                    strSQL = strSQL + " Where TermType_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "TermType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "TermType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Returns TL_CardType rows, filtered on CardType_ID by a numeric key.
        ''' </summary>
        Private Function GetCardType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_CardType"
                If Not TableID = "" Then
                    ' A leading plus sign is accepted and dropped, so "+4" yields "Where
                    ' CardType_ID = 4".
                    strSQL = strSQL + " Where CardType_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "CardType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "CardType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Returns TL_PhoneType rows, filtered on PhoneType_ID by a numeric key.
        ''' </summary>
        Private Function GetPhoneType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_PhoneType"
                If Not TableID = "" Then
                    ' NumberStyles.Integer does not allow thousands separators, so "1,000" fails
                    ' to parse while "1000" passes.
                    strSQL = strSQL + " Where PhoneType_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "PhoneType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "PhoneType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Returns TL_TobaccoType rows, filtered on TobaccoType_ID by a numeric key.
        ''' </summary>
        Private Function GetTobaccoType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_TobaccoType"
                If Not TableID = "" Then
                    ' Surrounding whitespace in the key is ignored, so " 2" and "2 " both produce
                    ' "TobaccoType_ID = 2".
                    strSQL = strSQL + " Where TobaccoType_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "TobaccoType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "TobaccoType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Returns TL_Occ rows under the name "Occupation". The Occ_ID key is formatted by
        ''' PrepareGUIDForSP and is not parsed as a number.
        ''' </summary>
        Private Function GetOccupation(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_Occ"
                If Not TableID = "" Then
                    ' Only the key formatting differs from the numeric getters; the empty-key rule
                    ' and the transaction switch stay the same.
                    strSQL = strSQL + " Where Occ_ID = " & PrepareGUIDForSP(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "Occupation")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "Occupation")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Reads T_Instrument, the one table here without a TL_ or LD_ prefix, keyed on
        ''' Instrument_ID through PrepareGUIDForSP.
        ''' </summary>
        Private Function GetInstrument(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM T_Instrument"
                If Not TableID = "" Then
                    ' Because the key is not run through FormatIdForSQL, this getter raises no
                    ' FormatException for non-numeric keys.
                    strSQL = strSQL + " Where Instrument_ID = " & PrepareGUIDForSP(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "Instrument")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "Instrument")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Returns TL_NotesType rows, filtered on NotesType_ID by a numeric key.
        ''' </summary>
        Private Function GetNotesType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_NotesType"
                If Not TableID = "" Then
                    ' An all-blank key such as "  " is not equal to "", so it reaches
                    ' FormatIdForSQL, trims to empty and throws a FormatException.
                    strSQL = strSQL + " Where NotesType_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "NotesType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "NotesType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet

        End Function

        ''' <summary>
        ''' Returns TL_DocType rows under the name "DocType". The key column is DocumentType_ID, not
        ''' DocType_ID, and its value is formatted by PrepareGUIDForSP.
        ''' </summary>
        Private Function GetDocType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_DocType"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where DocumentType_ID = " & PrepareGUIDForSP(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "DocType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "DocType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet

        End Function

        ''' <summary>
        ''' Returns TL_Race rows, filtered on Race_ID by a numeric key.
        ''' </summary>
        Private Function GetRace(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_Race"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where Race_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "Race")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "Race")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Returns TL_PreferredMail rows. The key column is written PreferredMail_Id, with a
        ''' lower-case d, in the filter.
        ''' </summary>
        Private Function GetPreferredMail(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_PreferredMail"
                If Not TableID = "" Then
                    ' Example: TableID "1" gives "Select * FROM TL_PreferredMail Where
                    ' PreferredMail_Id = 1".
                    strSQL = strSQL + " Where PreferredMail_Id = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "PreferredMail")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "PreferredMail")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Reads TL_Marital but asks GetDataSet for the name "MaritalStatus", filtering on
        ''' Marital_ID by a numeric key.
        ''' </summary>
        Private Function GetMaritalStatus(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_Marital"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where Marital_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "MaritalStatus")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "MaritalStatus")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet

        End Function
        ''' <summary>
        ''' Returns TL_Religion rows, filtered on Religion_ID by a numeric key.
        ''' </summary>
        Private Function GetReligion(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_Religion"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where Religion_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "Religion")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "Religion")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet

        End Function
        ''' <summary>
        ''' Returns TL_Institution rows, filtered on Institution_ID by a numeric key.
        ''' </summary>
        Private Function GetInstitution(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_Institution"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where Institution_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "Institution")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "Institution")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Returns TL_ContribFreq rows, filtered on ContribFreq_ID by a numeric key.
        ''' </summary>
        Private Function GetContribFreq(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_ContribFreq"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where ContribFreq_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "ContribFreq")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "ContribFreq")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Reads TL_Bank, filtered on Bank_ID, and names the result "BankType". GetLookup reaches
        ''' it through Enums.LookUpType.Bank.
        ''' </summary>
        Private Function GetBankType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_Bank"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where Bank_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "BankType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "BankType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Returns TL_PolicyStatus rows, filtered on PolicyStatus_ID by a numeric key.
        ''' </summary>
        Private Function GetPolicyStatus(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_PolicyStatus"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where PolicyStatus_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "PolicyStatus")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "PolicyStatus")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Returns TL_CommissionType rows. GetLookup maps Enums.LookUpType.Commission to this
        ''' method.
        ''' </summary>
        Private Function GetCommissionType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_CommissionType"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where CommissionType_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "CommissionType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "CommissionType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Returns TL_BudgetType rows. GetLookup maps Enums.LookUpType.Budget to this method.
        ''' </summary>
        Private Function GetBudgetType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_BudgetType"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where BudgetType_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "BudgetType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "BudgetType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Reads TL_PersonalityType, filtered on PersonalityType_ID, under the shorter name
        ''' "Personality".
        ''' </summary>
        Private Function GetPersonality(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_PersonalityType"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where PersonalityType_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "Personality")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "Personality")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Returns TL_SexType rows, filtered on SexType_ID by a numeric key.
        ''' </summary>
        Private Function GetSexType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_SexType"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where SexType_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "SexType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "SexType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Returns TL_LeadSource rows, filtered on LeadSource_ID by a numeric key.
        ''' </summary>
        Private Function GetLeadSource(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_LeadSource"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where LeadSource_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "LeadSource")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "LeadSource")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Returns TL_Title rows, filtered on Title_ID by a numeric key.
        ''' </summary>
        Private Function GetTitle(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_Title"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where Title_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "Title")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "Title")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Returns TL_ActivityType rows, filtered on ActivityType_ID by a numeric key.
        ''' </summary>
        Private Function GetActivityType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_ActivityType"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where ActivityType_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "ActivityType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "ActivityType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Returns TL_SmokerType rows, filtered on SmokerType_ID by a numeric key.
        ''' </summary>
        Private Function GetSmokerType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_SmokerType"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where SmokerType_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "SmokerType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "SmokerType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Returns TL_Nationality rows, filtered on Nationality_ID by a numeric key.
        ''' </summary>
        Private Function GetNationality(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_Nationality"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where Nationality_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "Nationality")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "Nationality")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Returns TL_Language rows, filtered on Language_ID by a numeric key.
        ''' </summary>
        Private Function GetLanguage(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_Language"

                ' The filter is added only for a non-empty key, so GetLookup with no TableID
                ' returns every language row.
                If Not TableID = "" Then
                    strSQL = strSQL + " Where Language_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "Language")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "Language")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Returns TL_BenefitType rows, filtered on BenefitType_ID by a numeric key.
        ''' </summary>
        Private Function GetBenefitType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_BenefitType"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where BenefitType_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "BenefitType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "BenefitType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Returns TL_BankAccountTypes rows, keyed on BankAccountType_ID through PrepareGUIDForSP.
        ''' It is the one getter that declares a Token parameter, and GetLookup fills that parameter
        ''' from the inherited Token.
        ''' </summary>
        Private Function GetBankAccountTypes(ByVal Token As String, Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_BankAccountTypes"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where BankAccountType_ID = " & PrepareGUIDForSP(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "BankAccountTypes")
                Else
                    ' Inside this method the parameter named Token hides the inherited member, so
                    ' MyClass.Token is written to reach the instance's own value.
                    objDataSet = GetDataSet(MyClass.Token, CommandType.Text, strSQL, Nothing, "BankAccountTypes")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Reads TL_AddType, filtered on AddType_ID, and names the result "AddressType".
        ''' </summary>
        Private Function GetAddressType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_AddType"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where AddType_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "AddressType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "AddressType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function


        ''' <summary>
        ''' Returns TL_ClientType rows, filtered on ClientType_ID by a numeric key.
        ''' </summary>
        Private Function GetClientType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_ClientType"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where ClientType_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "ClientType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "ClientType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Returns TL_RecordType rows, filtered on RecordType_ID by a numeric key.
        ''' </summary>
        Private Function GetRecordType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_RecordType"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where RecordType_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "RecordType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "RecordType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Returns TL_UserDefCat rows. The filter column is UserDefCat itself, with no _ID suffix,
        ''' and its value goes through PrepareStringForSP.
        ''' </summary>
        Private Function GetUserDefCat(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_UserDefCat"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where UserDefCat = " & PrepareStringForSP(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "UserDefCat")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "UserDefCat")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Returns TL_CoType rows. GetLookup maps Enums.LookUpType.Co to this method.
        ''' </summary>
        Private Function GetCoType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_CoType"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where CoType_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "CoType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "CoType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Returns TL_Pos rows, keyed on Pos_ID through PrepareGUIDForSP rather than a numeric
        ''' parse.
        ''' </summary>
        Private Function GetPos(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_Pos"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where Pos_ID = " & PrepareGUIDForSP(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "Pos")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "Pos")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Returns TL_Country rows, keyed on Country_ID through PrepareGUIDForSP.
        ''' </summary>
        Private Function GetCountry(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_Country"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where Country_ID = " & PrepareGUIDForSP(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "Country")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "Country")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Returns TL_PaymentType rows, keyed on PaymentType_ID through PrepareGUIDForSP.
        ''' </summary>
        Private Function GetPaymentType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_PaymentType"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where PaymentType_ID = " & PrepareGUIDForSP(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "PaymentType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "PaymentType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Returns TL_CoverType rows, optionally only one CoverType_ID, sorted by column F0.
        ''' </summary>
        Private Function GetCoverType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_CoverType"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where CoverType_ID = " & FormatIdForSQL(TableID)

                End If
                ' ORDER BY is appended after the optional Where so the clauses stay in valid SQL
                ' order. Key "3" gives "Select * FROM TL_CoverType Where CoverType_ID = 3 ORDER BY
                ' F0", and an empty key gives "Select * FROM TL_CoverType ORDER BY F0".
                strSQL = strSQL + " ORDER BY F0"

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "CoverType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "CoverType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Returns TL_AnnuitySource rows, optionally only one AnnuitySource_ID, sorted by column F0
        ''' as in GetCoverType.
        ''' </summary>
        Private Function GetAnnuitySource(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_AnnuitySource"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where AnnuitySource_ID = " & FormatIdForSQL(TableID)

                End If
                ' This line must stay after the Where block. Moving it earlier would place ORDER
                ' BY before Where whenever a key is given.
                strSQL = strSQL + " ORDER BY F0"

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "AnnuitySource")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "AnnuitySource")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Reads LD_LType and matches the optional strTableID against LEAD_TYP_CD after parsing it
        ''' as an integer, so type codes must be numeric strings.
        ''' </summary>
        Private Function GetLeadType(Optional ByVal strTableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM LD_LType"
                ' strTableID follows the same rule as TableID elsewhere: Nothing equals "", so no
                ' filter is added.
                If Not strTableID = "" Then
                    strSQL = strSQL + " Where LEAD_TYP_CD = " & FormatIdForSQL(strTableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "LeadType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "LeadType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Reads LD_LStatus, and the key column is ACTIVITY_CD. GetLookup reaches it through
        ''' Enums.LookUpType.LeadStatus.
        ''' </summary>
        Private Function GetLeadStatus(Optional ByVal strTableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM LD_LStatus"
                If Not strTableID = "" Then
                    strSQL = strSQL + " Where ACTIVITY_CD = " & FormatIdForSQL(strTableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "LeadStatus")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "LeadStatus")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Reads LD_LBusinessUnit, filtered on BUS_UNT_CD by a numeric key.
        ''' </summary>
        Private Function GetLeadBusinessUnit(Optional ByVal strTableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM LD_LBusinessUnit"
                If Not strTableID = "" Then
                    strSQL = strSQL + " Where BUS_UNT_CD = " & FormatIdForSQL(strTableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "LeadBusinessUnit")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "LeadBusinessUnit")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Reads LD_LNewBusinessUnit, filtered on NUB_BUS_UNT_CD by a numeric key. GetLookup maps
        ''' Enums.LookUpType.LeadnewBusinessUnit here.
        ''' </summary>
        Private Function GetLeadNewBusinessUnit(Optional ByVal strTableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM LD_LNewBusinessUnit"
                If Not strTableID = "" Then
                    strSQL = strSQL + " Where NUB_BUS_UNT_CD = " & FormatIdForSQL(strTableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "LeadNewBusinessUnit")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "LeadNewBusinessUnit")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Reads LD_LNewBusinessType, filtered on NUB_TYP_CD by a numeric key.
        ''' </summary>
        Private Function GetLeadNewBusinessType(Optional ByVal strTableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM LD_LNewBusinessType"
                If Not strTableID = "" Then
                    strSQL = strSQL + " Where NUB_TYP_CD = " & FormatIdForSQL(strTableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "LeadNewBusinessType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "LeadNewBusinessType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Reads LD_LPolicyType, filtered on POL_TYP_CD by a numeric key.
        ''' </summary>
        Private Function GetLeadPolicyType(Optional ByVal strTableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM LD_LPolicyType"
                If Not strTableID = "" Then
                    strSQL = strSQL + " Where POL_TYP_CD = " & FormatIdForSQL(strTableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "LeadPolicyType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "LeadPolicyType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Reads TL_RiskPreference, filtered on RiskPreference_ID, under the name "RiskPreference".
        ''' GetLookup maps Enums.LookUpType.RiskPreference to it.
        ''' </summary>
        Private Function GetRiskPreferenceType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_RiskPreference"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where RiskPreference_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "RiskPreference")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "RiskPreference")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Returns TL_Education rows, filtered on Education_ID by a numeric key.
        ''' </summary>
        Private Function GetEducation(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_Education"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where Education_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "Education")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "Education")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Reads TL_Avocations, filtered on Avocation_ID, and names the result "Avocation" in the
        ''' singular.
        ''' </summary>
        Private Function GetAvocationType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_Avocations"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where Avocation_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "Avocation")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "Avocation")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Returns TL_RelationshipType rows, filtered on RelationshipType_ID by a numeric key.
        ''' </summary>
        Private Function GetRelationshipType(Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                Dim strSQL As String = "Select * FROM TL_RelationshipType"
                If Not TableID = "" Then
                    strSQL = strSQL + " Where RelationshipType_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "RelationshipType")
                Else
                    objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "RelationshipType")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Returns TL_LogEventType rows under the plural name "LogEventTypes". The result is
        ''' assigned to the function name instead of a local, and Visual Basic returns that implicit
        ''' variable at End Function.
        ''' </summary>
        Private Function GetLogEventType(Optional ByVal TableID As String = "") As DataSet
            Try
                ' The trailing space here plus the leading space of the Where text gives a double
                ' space, which SQL ignores.
                Dim strSQL As String = "Select * FROM TL_LogEventType "
                If Not TableID = "" Then
                    strSQL = strSQL + " Where LogEventType_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    GetLogEventType = GetDataSet(CommandType.Text, strSQL, Nothing, "LogEventTypes")
                Else
                    GetLogEventType = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "LogEventTypes")
                End If

            Catch ex As Exception
                ' As elsewhere, the failure is rethrown, so the implicit function-name result is
                ' never returned on error.
                Throw New Exception(ex.ToString)
            End Try
        End Function

        ''' <summary>
        ''' Returns TL_FeeYear rows under the name "FeeYears". Like GetLogEventType, it returns
        ''' through the implicit function-name variable rather than a local.
        ''' </summary>
        Private Function GetFeeYear(Optional ByVal TableID As String = "") As DataSet
            Try
                Dim strSQL As String = "Select * FROM TL_FeeYear"
                If Not TableID = "" Then
                    ' Example: TableID "12" gives "Select * FROM TL_FeeYear Where FeeYear_ID =
                    ' 12".
                    strSQL = strSQL + " Where FeeYear_ID = " & FormatIdForSQL(TableID)
                End If

                If UseTransactions Then
                    GetFeeYear = GetDataSet(CommandType.Text, strSQL, Nothing, "FeeYears")
                Else
                    GetFeeYear = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "FeeYears")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Function
#End Region

        ''' <summary>
        ''' The only public entry point. It maps the requested lookup type to its private getter and
        ''' passes TableID through untouched, so an empty TableID returns a whole table and a key
        ''' returns the matching rows. LookUpID is ByRef but never assigned, so the caller's
        ''' variable keeps its value.
        ''' </summary>
        Public Function GetLookup(ByRef LookUpID As Enums.LookUpType, Optional ByVal TableID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                ' There is no Case Else. A LookUpType value without a matching Case leaves
                ' objDataSet as Nothing, and the caller gets Nothing with no exception.
                Select Case LookUpID
                    Case Enums.LookUpType.ClientType
                        objDataSet = GetClientType(TableID)
                    Case Enums.LookUpType.MaritalStatus
                        objDataSet = GetMaritalStatus(TableID)
                    Case Enums.LookUpType.Pos
                        objDataSet = GetPos(TableID)
                    Case Enums.LookUpType.RecordType
                        objDataSet = GetRecordType(TableID)
                    Case Enums.LookUpType.UserDefCat
                        objDataSet = GetUserDefCat(TableID)
                    Case Enums.LookUpType.AddressType
                        objDataSet = GetAddressType(TableID)
                    Case Enums.LookUpType.BankAccountTypes
                        ' This is the one case that passes Token explicitly, to fill that getter's
                        ' extra parameter.
                        objDataSet = GetBankAccountTypes(Token, TableID)
                    Case Enums.LookUpType.BenefitType
                        objDataSet = GetBenefitType(TableID)
                    Case Enums.LookUpType.Language
                        objDataSet = GetLanguage(TableID)
                    Case Enums.LookUpType.SexType
                        objDataSet = GetSexType(TableID)
                    Case Enums.LookUpType.Nationality
                        objDataSet = GetNationality(TableID)
                    Case Enums.LookUpType.SmokerType
                        objDataSet = GetSmokerType(TableID)
                    Case Enums.LookUpType.Title
                        objDataSet = GetTitle(TableID)
                    Case Enums.LookUpType.LeadSource
                        objDataSet = GetLeadSource(TableID)
                    Case Enums.LookUpType.Co
                        objDataSet = GetCoType(TableID)
                    Case Enums.LookUpType.Personality
                        objDataSet = GetPersonality(TableID)
                    Case Enums.LookUpType.Budget
                        objDataSet = GetBudgetType(TableID)
                    Case Enums.LookUpType.Commission
                        objDataSet = GetCommissionType(TableID)
                    Case Enums.LookUpType.PolicyStatus
                        objDataSet = GetPolicyStatus(TableID)
                    Case Enums.LookUpType.Bank
                        objDataSet = GetBankType(TableID)
                    Case Enums.LookUpType.ContribFreq
                        objDataSet = GetContribFreq(TableID)
                    Case Enums.LookUpType.Institution
                        objDataSet = GetInstitution(TableID)
                    Case Enums.LookUpType.Religion
                        objDataSet = GetReligion(TableID)
                    Case Enums.LookUpType.PreferredMail
                        objDataSet = GetPreferredMail(TableID)
                    Case Enums.LookUpType.Race
                        objDataSet = GetRace(TableID)
                    Case Enums.LookUpType.doctype
                        objDataSet = GetDocType(TableID)
                    Case Enums.LookUpType.PhoneType
                        objDataSet = GetPhoneType(TableID)
                    Case Enums.LookUpType.NotesType
                        objDataSet = GetNotesType(TableID)
                    Case Enums.LookUpType.AssetTransactionType
                        objDataSet = GetAssetTransactionType(TableID)
                    Case Enums.LookUpType.TobaccoType
                        objDataSet = GetTobaccoType(TableID)
                    Case Enums.LookUpType.Occupation
                        ' Occupation, Instrument, doctype, Pos, Country, PaymentType and
                        ' BankAccountTypes reach getters that format keys with PrepareGUIDForSP,
                        ' so their keys skip the numeric parse.
                        objDataSet = GetOccupation(TableID)
                    Case Enums.LookUpType.Instrument
                        objDataSet = GetInstrument(TableID)
                    Case Enums.LookUpType.ActivityType
                        objDataSet = GetActivityType(TableID)
                    Case Enums.LookUpType.AccountStatus
                        objDataSet = GetAccountStatus(TableID)
                    Case Enums.LookUpType.TermType
                        objDataSet = GetTermType(TableID)
                    Case Enums.LookUpType.CardType
                        objDataSet = GetCardType(TableID)
                    Case Enums.LookUpType.AssetType
                        objDataSet = GetAssetType(TableID)
                    Case Enums.LookUpType.MajorSector
                        objDataSet = GetMajorSector(TableID)
                    Case Enums.LookUpType.Sector
                        objDataSet = GetSector(TableID)
                    Case Enums.LookUpType.CurrencyType
                        objDataSet = GetCurrencyType(TableID)
                    Case Enums.LookUpType.Country
                        objDataSet = GetCountry(TableID)
                    Case Enums.LookUpType.PaymentType
                        objDataSet = GetPaymentType(TableID)
                    Case Enums.LookUpType.CoverType
                        ' CoverType and AnnuitySource are the only cases whose rows come back
                        ' ordered, by F0.
                        objDataSet = GetCoverType(TableID)
                    Case Enums.LookUpType.AnnuitySource
                        objDataSet = GetAnnuitySource(TableID)
                    Case Enums.LookUpType.LeadType
                        objDataSet = GetLeadType(TableID)
                    Case Enums.LookUpType.LeadStatus
                        objDataSet = GetLeadStatus(TableID)
                    Case Enums.LookUpType.LeadBusinessUnit
                        objDataSet = GetLeadBusinessUnit(TableID)
                    Case Enums.LookUpType.LeadNewBusinessType
                        objDataSet = GetLeadNewBusinessType(TableID)
                    Case Enums.LookUpType.LeadnewBusinessUnit
                        objDataSet = GetLeadNewBusinessUnit(TableID)
                    Case Enums.LookUpType.LeadPolicyType
                        objDataSet = GetLeadPolicyType(TableID)
                    Case Enums.LookUpType.Avocation
                        objDataSet = GetAvocationType(TableID)
                    Case Enums.LookUpType.RelationshipType
                        objDataSet = GetRelationshipType(TableID)
                    Case Enums.LookUpType.LogEventType
                        ' LogEventType and FeeYear reach getters that return through the function
                        ' name; from here they behave like the others.
                        objDataSet = GetLogEventType(TableID)
                    Case Enums.LookUpType.Education
                        objDataSet = GetEducation(TableID)
                    Case Enums.LookUpType.FeeYear
                        objDataSet = GetFeeYear(TableID)
                    Case Enums.LookUpType.RiskPreference
                        objDataSet = GetRiskPreferenceType(TableID)

                End Select
            Catch ex As Exception
                ' Getter failures are already wrapped once, so wrapping again nests them. The
                ' final message holds "System.Exception: " followed by the original's ToString
                ' text and both stack traces.
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' Normalizes a key to an invariant-culture integer literal made only of digits and an
        ''' optional leading minus. For example, " +0042 " becomes "42" and "-7" stays "-7", while
        ''' "4.2", "1,000" or "" throw FormatException and values past the Int64 range throw
        ''' OverflowException.
        ''' </summary>
        Private Shared Function FormatIdForSQL(ByVal Value As String) As String
            ' NumberStyles.Integer permits only surrounding whitespace and a leading sign, and
            ' InvariantCulture keeps parsing and output from depending on the thread's regional
            ' settings.
            Return Long.Parse(Value.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Forwards the token and trace flag to DataServices. This class keeps no state of its own,
        ''' so the Token used on the non-transaction path is the inherited one.
        ''' </summary>
        Public Sub New(ByVal Token As String, ByVal LogTrace As Boolean)
            MyBase.New(Token, LogTrace)
        End Sub

        ''' <summary>
        ''' Forwards an existing DataTransaction to DataServices. Nothing in this class is set here,
        ''' so the value of UseTransactions that the getters check is left to the base class.
        ''' </summary>
        Public Sub New(ByVal Transaction As DataTransaction)
            MyBase.New(Transaction)
        End Sub
    End Class
End Namespace
