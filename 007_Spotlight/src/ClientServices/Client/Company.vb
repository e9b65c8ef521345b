Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlTypes
Imports System.Xml.Serialization
Imports Spotlight.Data.SQLFunctions

Namespace ClientServices.Client

    ''' <summary>
    ''' Serializable company record that holds firm-specific details on top of the inherited client
    ''' data. It loads itself from a joined query result through SetPropertyValues and writes back
    ''' through the cs4_InsertCompany or cs4_UpdateCompany stored procedures, chosen in Update by
    ''' ClassMode. Every public setter marks the inherited IsDirty flag, and Update uses that flag
    ''' to decide whether a database write is needed at all.
    ''' </summary>
    <Serializable()> _
    Public Class Company
        Inherits Client


#Region "Class Members"

        ''' <summary>
        ''' Core identity fields. String setters normalise them to trimmed, non-Nothing text; the
        ''' Long ids hold whatever the caller or the loaded row supplies.
        ''' </summary>
        Private m_strCompanyName As String
        Private m_dtmEstablishedDate As Date
        Private m_lngCompanyType_ID As Long
        Private m_strTradeName As String
        Private m_strRegistrationNo As String
        Private m_strVatNo As String
        Private m_strNature As String
        Private m_lngPrefferedMail_ID As Long

        ''' <summary>
        ''' Trading and headcount details. TotalPayRoll is a Double here but is sent as
        ''' SqlDbType.Money, so the database side fixes the precision.
        ''' </summary>
        Private m_strAssociateCo As String
        Private m_lngCloseRet As Long
        Private m_strAbbrevName As String
        Private m_strCompetitor As String
        Private m_strFinancialYearEnd As String
        Private m_dblTotalPayRoll As Double
        Private m_lngNumberEmployees As Long
        Private m_lngNumberTradeUnion As Long

        ''' <summary>
        ''' Contact-cycle dates and reasons. These columns come from T_Contact rather than T_CO in
        ''' GetCompany's join.
        ''' </summary>
        Private m_dtmLastContact As Date
        Private m_dtmNextContact As Date
        Private m_dtmReviewDate As Date
        Private m_strReasonContact As String
        Private m_strReasonReview As String
        ''' <summary>
        ''' Has no setter: it is written only inside SetPropertyValues, directly to the field, and
        ''' is passed back unchanged on update.
        ''' </summary>
        Private m_dtmLastUpdateDate As Date

        ''' <summary>
        ''' Banking flags, loaded from and saved to T_Contact alongside the contact dates.
        ''' </summary>
        Private m_blnTelephoneBanking As Boolean
        Private m_blnInternetBanking As Boolean
        Private m_blnOffShoreBanking As Boolean

        Public Property CompanyName() As String
            Get
                Return m_strCompanyName
            End Get
            Set(ByVal Value As String)
                ' IIf evaluates both branches and returns Object, so .Trim is late-bound on either
                ' "" or Value; Nothing becomes "" and "  Acme Ltd  " becomes "Acme Ltd". The same
                ' pattern is repeated in most string setters below.
                m_strCompanyName = IIf((Value Is Nothing), "", Value).Trim

                ' Set on every assignment, even when the value is unchanged, so loading through
                ' these setters in SetPropertyValues also leaves the object dirty until Refresh
                ' clears it.
                MyBase.IsDirty = True
            End Set
        End Property

        Public Property EstablishedDate() As Date
            Get
                Return m_dtmEstablishedDate
            End Get
            Set(ByVal Value As Date)
                m_dtmEstablishedDate = Value
                MyBase.IsDirty = True
            End Set
        End Property

        Public Property PrefferedMailID() As Long
            Get
                Return m_lngPrefferedMail_ID
            End Get
            Set(ByVal Value As Long)
                m_lngPrefferedMail_ID = Value
                MyBase.IsDirty = True
            End Set
        End Property

        Public Property CompanyType() As Long
            Get
                Return m_lngCompanyType_ID
            End Get
            Set(ByVal Value As Long)
                m_lngCompanyType_ID = Value
                MyBase.IsDirty = True
            End Set
        End Property

        Public Property TradeName() As String
            Get
                Return m_strTradeName
            End Get
            Set(ByVal Value As String)
                m_strTradeName = IIf((Value Is Nothing), "", Value).Trim
                MyBase.IsDirty = True
            End Set
        End Property

        Public Property RegistrationNo() As String
            Get
                Return m_strRegistrationNo
            End Get
            Set(ByVal Value As String)
                m_strRegistrationNo = IIf((Value Is Nothing), "", Value).Trim
                MyBase.IsDirty = True
            End Set
        End Property

        Public Property VatNo() As String
            Get
                Return m_strVatNo
            End Get
            Set(ByVal Value As String)
                m_strVatNo = IIf((Value Is Nothing), "", Value).Trim
                MyBase.IsDirty = True
            End Set
        End Property

        Public Property Nature() As String
            Get
                Return m_strNature
            End Get
            Set(ByVal Value As String)
                m_strNature = IIf((Value Is Nothing), "", Value).Trim
                MyBase.IsDirty = True
            End Set
        End Property

        Public Property AssociateCo() As String
            Get
                Return m_strAssociateCo
            End Get
            Set(ByVal Value As String)
                m_strAssociateCo = IIf((Value Is Nothing), "", Value).Trim
                MyBase.IsDirty = True
            End Set
        End Property

        Public Property CloseRet() As Long
            Get
                Return m_lngCloseRet
            End Get
            Set(ByVal Value As Long)
                m_lngCloseRet = Value
                MyBase.IsDirty = True
            End Set
        End Property

        Public Property AbbrevName() As String
            Get
                Return m_strAbbrevName
            End Get
            Set(ByVal Value As String)
                m_strAbbrevName = IIf((Value Is Nothing), "", Value).Trim
                MyBase.IsDirty = True
            End Set
        End Property

        Public Property Competitor() As String
            Get
                Return m_strCompetitor
            End Get
            Set(ByVal Value As String)
                m_strCompetitor = IIf((Value Is Nothing), "", Value).Trim
                MyBase.IsDirty = True
            End Set
        End Property

        Public Property FinancialYearEnd() As String
            Get
                Return m_strFinancialYearEnd
            End Get
            Set(ByVal Value As String)
                ' Sent later as VarChar(6), so anything longer than six characters after trimming
                ' depends on how the parameter helper and the procedure treat the excess.
                m_strFinancialYearEnd = IIf((Value Is Nothing), "", Value).Trim
                MyBase.IsDirty = True
            End Set
        End Property

        Public Property TotalPayRoll() As Double
            Get
                Return m_dblTotalPayRoll
            End Get
            Set(ByVal Value As Double)
                m_dblTotalPayRoll = Value
                MyBase.IsDirty = True
            End Set
        End Property

        Public Property NumberEmployees() As Long
            Get
                Return m_lngNumberEmployees
            End Get
            Set(ByVal Value As Long)
                m_lngNumberEmployees = Value
                MyBase.IsDirty = True
            End Set
        End Property

        Public Property NumberTradeUnion() As Long
            Get
                Return m_lngNumberTradeUnion
            End Get
            Set(ByVal Value As Long)
                m_lngNumberTradeUnion = Value
                MyBase.IsDirty = True
            End Set
        End Property

        Public Property LastContact() As Date
            Get
                Return m_dtmLastContact
            End Get
            Set(ByVal Value As Date)
                m_dtmLastContact = Value
                MyBase.IsDirty = True
            End Set
        End Property

        Public Property NextContact() As Date
            Get
                Return m_dtmNextContact
            End Get
            Set(ByVal Value As Date)
                m_dtmNextContact = Value
                MyBase.IsDirty = True
            End Set
        End Property

        Public Property ReviewDate() As Date
            Get
                Return m_dtmReviewDate
            End Get
            Set(ByVal Value As Date)
                m_dtmReviewDate = Value
                MyBase.IsDirty = True
            End Set
        End Property

        Public Property ReasonContact() As String
            Get
                Return m_strReasonContact
            End Get
            Set(ByVal Value As String)
                m_strReasonContact = IIf((Value Is Nothing), "", Value).Trim
                MyBase.IsDirty = True
            End Set
        End Property

        Public Property ReasonReview() As String
            Get
                Return m_strReasonReview
            End Get
            Set(ByVal Value As String)
                ' Unlike the other string setters, this one stores Value exactly as given, so
                ' Nothing stays Nothing and surrounding spaces are kept.
                m_strReasonReview = Value
                MyBase.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Read-only to callers; the value only changes when a row is loaded by SetPropertyValues.
        ''' </summary>
        Public ReadOnly Property LastUpdateDate() As Date
            Get
                Return m_dtmLastUpdateDate
            End Get
        End Property

        Public Property TelephoneBanking() As Boolean
            Get
                Return m_blnTelephoneBanking
            End Get
            Set(ByVal Value As Boolean)
                m_blnTelephoneBanking = Value
                MyBase.IsDirty = True
            End Set
        End Property

        Public Property InternetBanking() As Boolean
            Get
                Return m_blnInternetBanking
            End Get
            Set(ByVal Value As Boolean)
                m_blnInternetBanking = Value
                MyBase.IsDirty = True
            End Set
        End Property

        Public Property OffShoreBanking() As Boolean
            Get
                Return m_blnOffShoreBanking
            End Get
            Set(ByVal Value As Boolean)
                m_blnOffShoreBanking = Value
                MyBase.IsDirty = True
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Convenience wrapper around CreateCompany that returns the new client id instead of a
        ''' Boolean. It starts the id at NullString, lets CreateCompany overwrite it through its
        ''' ByRef first argument, and returns whatever is left, so a caller sees NullString when the
        ''' insert produced no row with a CLID.
        ''' </summary>
        Public Function CreateCompany2(ByVal CompanyName As String, ByVal RecordType_ID As Integer, ByVal UserGroupCLID As String, Optional ByVal EstablishedDate As Date = #12:00:00 AM#, Optional ByVal Language_ID As Integer = -1, Optional ByVal PrefferedMail_ID As Integer = -1, Optional ByVal CompanyType_ID As Integer = -1, Optional ByVal ClientType_ID As Integer = -1, Optional ByVal PrimaryRecord As Boolean = False, Optional ByVal TradeName As String = "", Optional ByVal RegistrationNo As String = "", Optional ByVal VATNo As String = "", Optional ByVal Nature As String = "", Optional ByVal AssociateCo As String = "", Optional ByVal CloseRet As Integer = 0, Optional ByVal AbbrevName As String = "", Optional ByVal Competitor As String = "", Optional ByVal ReferenceNumber As String = "", Optional ByVal ClientCode As String = "", Optional ByVal CommRecipient As Boolean = False, Optional ByVal ClientCurrency As String = "", Optional ByVal FinancialYearEnd As String = "", Optional ByVal TotalPayroll As Double = 0, Optional ByVal NumberEmployees As Integer = 0, Optional ByVal NumberTradeUnion As Integer = 0, Optional ByVal LastContact As Date = #12:00:00 AM#, Optional ByVal NextContact As Date = #12:00:00 AM#, Optional ByVal ReviewDate As Date = #12:00:00 AM#, Optional ByVal ReasonContact As String = "", Optional ByVal ReasonReview As String = "", Optional ByVal LastUpdateDate As Date = #12:00:00 AM#, Optional ByVal TelephoneBanking As Boolean = False, Optional ByVal InternetBanking As Boolean = False, Optional ByVal OffshoreBanking As Boolean = False, Optional ByVal Rem_CLID As String = "") As String

            Dim strReturnValue As String = NullString
            Dim strCLID As String

            Try

                strCLID = NullString

                Dim StrRet As String = CreateCompany(strCLID, CompanyName, RecordType_ID, UserGroupCLID, EstablishedDate, Language_ID, PrefferedMail_ID, CompanyType_ID, ClientType_ID, PrimaryRecord, TradeName, RegistrationNo, VATNo, Nature, AssociateCo, CloseRet, AbbrevName, Competitor, ReferenceNumber, ClientCode, CommRecipient, ClientCurrency, FinancialYearEnd, TotalPayroll, NumberEmployees, NumberTradeUnion, LastContact, NextContact, ReviewDate, ReasonContact, ReasonReview, LastUpdateDate, TelephoneBanking, InternetBanking, OffshoreBanking, Rem_CLID)
                ' The id comes from the ByRef argument, not from CreateCompany's Boolean result.
                strReturnValue = strCLID

            Catch ex As Exception
                ' Re-throws as a plain Exception whose message is the full text of the original,
                ' including its stack trace; callers cannot catch the original exception type.
                Throw New Exception(ex.ToString)
            End Try

            Return strReturnValue

        End Function

        ''' <summary>
        ''' Inserts a company through cs4_InsertCompany and on success writes the new CLID back into
        ''' ID. Optional ids default to -1 and dates to midnight of the default Date. It returns
        ''' True when InsertData reports success, even if no result row carried a CLID; in that case
        ''' ID keeps the value it came in with.
        ''' </summary>
        Public Function CreateCompany(ByRef ID As String, ByVal CompanyName As String, ByVal RecordType_ID As Integer, ByVal UserGroupCLID As String, Optional ByVal EstablishedDate As Date = #12:00:00 AM#, Optional ByVal Language_ID As Integer = -1, Optional ByVal PrefferedMail_ID As Integer = -1, Optional ByVal CompanyType_ID As Integer = -1, Optional ByVal ClientType_ID As Integer = -1, Optional ByVal PrimaryRecord As Boolean = False, Optional ByVal TradeName As String = "", Optional ByVal RegistrationNo As String = "", Optional ByVal VATNo As String = "", Optional ByVal Nature As String = "", Optional ByVal AssociateCo As String = "", Optional ByVal CloseRet As Integer = 0, Optional ByVal AbbrevName As String = "", Optional ByVal Competitor As String = "", Optional ByVal ReferenceNumber As String = "", Optional ByVal ClientCode As String = "", Optional ByVal CommRecipient As Boolean = False, Optional ByVal ClientCurrency As String = "", Optional ByVal FinancialYearEnd As String = "", Optional ByVal TotalPayroll As Double = 0, Optional ByVal NumberEmployees As Integer = 0, Optional ByVal NumberTradeUnion As Integer = 0, Optional ByVal LastContact As Date = #12:00:00 AM#, Optional ByVal NextContact As Date = #12:00:00 AM#, Optional ByVal ReviewDate As Date = #12:00:00 AM#, Optional ByVal ReasonContact As String = "", Optional ByVal ReasonReview As String = "", Optional ByVal LastUpdateDate As Date = #12:00:00 AM#, Optional ByVal TelephoneBanking As Boolean = False, Optional ByVal InternetBanking As Boolean = False, Optional ByVal OffshoreBanking As Boolean = False, Optional ByVal Rem_CLID As String = "") As Boolean

            Dim dsResult As DataSet = Nothing
            Dim blnRecordCreated As Boolean = False
            Dim blnReturnValue As Boolean = False

            ' The group check runs before the Try, so its exception reaches the caller unwrapped.
            ' A blank group skips validation here and falls back to the login's parent CLID when
            ' the parameter is built.
            If UserGroupCLID.Trim.Length > 0 Then
                If Not ValidateGroupIDForInsert(UserGroupCLID) Then
                    Throw New System.Exception("You are trying to add a client into a usergroup that is not valid. Contact your systems admisitrator.")
                End If
            End If

            Try
                With SQLFunctions

                    ' The count must equal the highest index used below plus one (0 to 35 gives
                    ' 36). Adding a parameter means raising this number too.
                    InitializeIDbDataParamters(36)

                    ' Parameters are only built for the SQL provider; for any other ProviderType
                    ' the array is left as initialised and the procedure call still runs.
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            ' Slot order follows the array index, and the names must match the
                            ' stored procedure's parameters. The id goes in as @COID here, while
                            ' UpdateCompany uses @CLID.
                            IDBDataParameter(0) = .InitializeParameter("@COID", SqlDbType.VarChar, 50, ID)
                            IDBDataParameter(1) = .InitializeParameter("@CompanyName", SqlDbType.VarChar, 50, CompanyName)
                            IDBDataParameter(2) = .InitializeParameter("@EstablishedDate", SqlDbType.DateTime, 8, EstablishedDate)
                            ' The -1 default ids (language, mail, company type, record type,
                            ' client type) are the ones passed with the extra True argument to
                            ' InitializeParameter.
                            IDBDataParameter(3) = .InitializeParameter("@Language", SqlDbType.Int, 4, Language_ID, True)
                            IDBDataParameter(4) = .InitializeParameter("@PrefferedMail", SqlDbType.Int, 4, PrefferedMail_ID, True)
                            IDBDataParameter(5) = .InitializeParameter("@CompanyType", SqlDbType.Int, 4, CompanyType_ID, True)
                            IDBDataParameter(6) = .InitializeParameter("@RecordType", SqlDbType.Int, 4, RecordType_ID, True)
                            IDBDataParameter(7) = .InitializeParameter("@ClientType", SqlDbType.Int, 4, ClientType_ID, True)
                            IDBDataParameter(8) = .InitializeParameter("@PrimaryRecord", SqlDbType.Bit, 1, PrimaryRecord)
                            ' Picks the caller's group when it is non-blank after trimming,
                            ' otherwise GetLoginParentCLID; both IIf branches are evaluated either
                            ' way.
                            IDBDataParameter(9) = .InitializeParameter("@UserGroupCLID", SqlDbType.VarChar, 255, IIf(UserGroupCLID.Trim.Length > 0, UserGroupCLID, GetLoginParentCLID))
                            IDBDataParameter(10) = .InitializeParameter("@TradeName", SqlDbType.VarChar, 50, TradeName)
                            IDBDataParameter(11) = .InitializeParameter("@RegistrationNumber", SqlDbType.VarChar, 50, RegistrationNo)
                            IDBDataParameter(12) = .InitializeParameter("@VATNumber", SqlDbType.VarChar, 25, VATNo)
                            IDBDataParameter(13) = .InitializeParameter("@Nature", SqlDbType.Text, 16, Nature)
                            IDBDataParameter(14) = .InitializeParameter("@AssociateCo", SqlDbType.VarChar, 50, AssociateCo)
                            IDBDataParameter(15) = .InitializeParameter("@CloseRet", SqlDbType.Int, 4, CloseRet)
                            IDBDataParameter(16) = .InitializeParameter("@AbbrevName", SqlDbType.VarChar, 25, AbbrevName)
                            IDBDataParameter(17) = .InitializeParameter("@Competitor", SqlDbType.Text, 16, Competitor)
                            IDBDataParameter(18) = .InitializeParameter("@ReferenceNumber", SqlDbType.VarChar, 50, ReferenceNumber)
                            IDBDataParameter(19) = .InitializeParameter("@ClientCode", SqlDbType.VarChar, 50, ClientCode)
                            IDBDataParameter(20) = .InitializeParameter("@CommRecipient", SqlDbType.Bit, 1, CommRecipient)
                            IDBDataParameter(21) = .InitializeParameter("@ClientCurrency", SqlDbType.VarChar, 3, ClientCurrency)
                            IDBDataParameter(22) = .InitializeParameter("@FinancialYearEnd", SqlDbType.VarChar, 6, FinancialYearEnd)
                            IDBDataParameter(23) = .InitializeParameter("@TotalPayroll", SqlDbType.Money, 8, TotalPayroll)
                            IDBDataParameter(24) = .InitializeParameter("@NumberEmployees", SqlDbType.Int, 4, NumberEmployees)
                            IDBDataParameter(25) = .InitializeParameter("@NumberTradeUnion", SqlDbType.Int, 4, NumberTradeUnion)
                            IDBDataParameter(26) = .InitializeParameter("@LastContact", SqlDbType.DateTime, 8, LastContact)
                            IDBDataParameter(27) = .InitializeParameter("@NextContact", SqlDbType.DateTime, 8, NextContact)
                            IDBDataParameter(28) = .InitializeParameter("@ReviewDate", SqlDbType.DateTime, 8, ReviewDate)
                            IDBDataParameter(29) = .InitializeParameter("@ReasonContact", SqlDbType.Text, 16, ReasonContact)
                            IDBDataParameter(30) = .InitializeParameter("@ReasonReview", SqlDbType.Text, 16, ReasonReview)
                            IDBDataParameter(31) = .InitializeParameter("@LastUpdateDate", SqlDbType.DateTime, 8, LastUpdateDate)
                            IDBDataParameter(32) = .InitializeParameter("@TelephoneBanking", SqlDbType.Bit, 1, TelephoneBanking)
                            IDBDataParameter(33) = .InitializeParameter("@InternetBanking", SqlDbType.Bit, 1, InternetBanking)
                            IDBDataParameter(34) = .InitializeParameter("@OffshoreBanking", SqlDbType.Bit, 1, OffshoreBanking)
                            IDBDataParameter(35) = .InitializeParameter("@Rem_CLID", SqlDbType.VarChar, 20, Rem_CLID)
                    End Select

                    ' Chooses between the two InsertData overloads: one without the Token and one
                    ' that takes it. The same split appears in every data call in this class.
                    If UseTransactions Then
                        blnRecordCreated = InsertData(CommandType.StoredProcedure, "cs4_InsertCompany", IDBDataParameter, dsResult)
                    Else
                        blnRecordCreated = InsertData(Token, CommandType.StoredProcedure, "cs4_InsertCompany", IDBDataParameter, dsResult)
                    End If

                    If blnRecordCreated Then

                        ' Only table 0 is checked; the first row's CLID column becomes the new id.
                        If .HasData(dsResult, 0) Then
                            ID = .GetFieldValue(dsResult, "CLID").ToString
                        End If

                        blnReturnValue = True
                    End If

                End With

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                ' Clearing the local reference in Finally runs on both the success and failure
                ' paths.
                dsResult = Nothing
            End Try

            Return blnReturnValue
        End Function

        ''' <summary>
        ''' Builds an ad hoc SELECT that joins T_CO, T_Client and T_Contact, always scoped to
        ''' GroupCLID and excluding rows with fdelete = 1 or RecordType_ID 7. The column aliases are
        ''' the names SetPropertyValues reads, so renaming an alias here breaks loading. The inner
        ''' joins mean a company lacking either the client or the contact row is not returned.
        ''' </summary>
        Public Function GetCompany(ByVal GroupCLID As String, Optional ByVal ID As String = NullString, Optional ByVal CompanyName As String = NullString, Optional ByVal EstablishedDate As Date = #12:00:00 AM#, Optional ByVal ReferenceNumber As String = "", Optional ByVal RegistrationNo As String = "") As DataSet

            Dim dsResult As DataSet = Nothing
            Dim strSQL As String

            Try
                strSQL = "SELECT T_Client.CLID AS ID, T_Client.Name AS CompanyName, T_CO.Established AS EstablishedDate, T_CO.CoType_ID AS CompanyType_ID, T_Client.ClientType_ID, T_Client.fPrimaryRecord AS PrimaryRecord, " _
                       & "T_Client.Rem_CLID, T_CO.TradeName, T_CO.RegistrationNo, T_CO.VatNo, T_CO.Nature, T_CO.AssociateCo, T_CO.CloseRet, T_CO.AbbrevName, T_CO.Competitor, T_Client.RefNum AS ReferenceNumber, " _
                       & "T_Client.ClientCode, T_Client.fCommRecipient AS CommRecipient, T_Client.ClientCurrency, T_CO.FYE AS FinancialYearEnd, T_CO.Payroll AS TotalPayroll, T_CO.Employees AS NumberEmployees, T_CO.TradeUnion AS NumberTradeUnion, " _
                       & "T_Contact.LastContact, T_Contact.NextContact, T_Contact.ReviewDate, T_Contact.ReasonContact, T_Contact.ReasonReview, T_Contact.Language_ID, T_Contact.PreferredMail_ID, " _
                       & "T_Contact.LastUpdateDate, T_Contact.TelephoneBanking, T_Contact.InternetBanking, T_Contact.OffshoreBanking, T_Client.RecordType_ID " _
                       & "FROM T_CO INNER JOIN T_Client ON T_CO.CLID = T_Client.CLID INNER JOIN T_Contact ON T_Client.CLID = T_Contact.CLID " _
                       & "WHERE T_Client.fdelete <> 1 And T_Client.RecordType_ID <> 7 And T_Client.UserGroup_CLID = " & PrepareGUIDForSP(GroupCLID)

                ' A non-blank ID takes precedence: when it is given, the name, date, reference and
                ' registration filters are ignored entirely.
                If ID.Trim.Length > 0 Then
                    strSQL = strSQL & " And T_Client.CLID = " & PrepareGUIDForSP(ID)
                Else
                    If CompanyName.Trim.Length > 0 Then
                        ' Single quotes are doubled before the value is embedded, so "O'Brien%"
                        ' becomes Like 'O''Brien%'. The value is used as a LIKE pattern, so % and
                        ' _ from the caller act as wildcards; without them the match is exact
                        ' apart from collation.
                        strSQL = strSQL & " And T_Client.Name Like '" & CompanyName.Trim.Replace("'", "''") & "'"
                    End If
                    ' The date filter is added only when EstablishedDate differs from the default
                    ' midnight value, so that default means "no date filter".
                    If IsDate(EstablishedDate) And EstablishedDate <> #12:00:00 AM# Then
                        strSQL = strSQL & " And T_CO.Established = " & PrepareDateForSP(EstablishedDate, False)
                    End If
                    If ReferenceNumber.Trim.Length > 0 Then
                        strSQL = strSQL & " And T_Client.RefNum Like '" & ReferenceNumber.Trim.Replace("'", "''") & "'"
                    End If
                    If RegistrationNo.Trim.Length > 0 Then
                        strSQL = strSQL & " And T_CO.RegistrationNo Like '" & RegistrationNo.Trim.Replace("'", "''") & "'"
                    End If
                End If

                If UseTransactions Then
                    ' Runs as CommandType.Text with no parameters, because every value is already
                    ' inlined into strSQL. The result table is named "Company".
                    dsResult = GetDataSet(CommandType.Text, strSQL, Nothing, "Company")
                Else
                    dsResult = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "Company")
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try

            Return dsResult

        End Function

        ''' <summary>
        ''' Calls cs4_SearchCompany and returns the result as an XML string rather than a DataSet.
        ''' When there is no data it returns an XML error document instead of an empty string, so
        ''' callers must inspect the content to tell the two outcomes apart.
        ''' </summary>
        Public Function SearchCompany(ByVal UserGroupCLID As String, Optional ByVal CompanyName As String = "") As String

            Dim strReturnValue As String = ""
            Dim dsResult As DataSet = Nothing

            Try

                With SQLFunctions
                    InitializeIDbDataParamters(2)

                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            ' Both values are passed as VarChar(255). A blank CompanyName is
                            ' passed through as-is; how it filters is decided inside the
                            ' procedure.
                            IDBDataParameter(0) = .InitializeParameter("@UserGroupCLID", SqlDbType.VarChar, 255, UserGroupCLID)
                            IDBDataParameter(1) = .InitializeParameter("@Name", SqlDbType.VarChar, 255, CompanyName)
                    End Select

                    If UseTransactions Then
                        dsResult = GetDataSet(CommandType.StoredProcedure, "cs4_SearchCompany", IDBDataParameter, "Company")
                    Else
                        dsResult = GetDataSet(Token, CommandType.StoredProcedure, "cs4_SearchCompany", IDBDataParameter, "Company")
                    End If

                    If .HasData(dsResult, 0) Then
                        ' Renames the DataSet's default root element. Replace changes every
                        ' occurrence of the text NewDataSet, including any inside the data itself.
                        strReturnValue = dsResult.GetXml.Replace("NewDataSet", "XML")
                        ' GetXml writes Boolean columns as false/true; these two replacements turn
                        ' fDelete into 0/1 and leave every other Boolean column untouched.
                        strReturnValue = strReturnValue.Replace("<fDelete>false</fDelete>", "<fDelete>0</fDelete>")
                        strReturnValue = strReturnValue.Replace("<fDelete>true</fDelete>", "<fDelete>1</fDelete>")
                    Else
                        strReturnValue = "<XML><Error>Your search result did not return any data. Please redefine your search.</Error></XML>"
                    End If
                End With

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                dsResult = Nothing
            End Try

            Return strReturnValue

        End Function

        ''' <summary>
        ''' Sends every company field to cs4_UpdateCompany and returns UpdateData's result. It has
        ''' no optional parameters, so callers must supply full current values, which Update does
        ''' from the properties.
        ''' </summary>
        Public Function UpdateCompany(ByVal ID As String, ByVal CompanyName As String, ByVal EstablishedDate As Date, ByVal Language_ID As Integer, ByVal PrefferedMail_ID As Integer, ByVal CompanyType_ID As Integer, ByVal ClientType_ID As Integer, ByVal PrimaryRecord As Boolean, ByVal TradeName As String, ByVal RegistrationNo As String, ByVal VATNo As String, ByVal Nature As String, ByVal AssociateCo As String, ByVal CloseRet As Integer, ByVal AbbrevName As String, ByVal Competitor As String, ByVal ReferenceNumber As String, ByVal ClientCode As String, ByVal CommRecipient As Boolean, ByVal ClientCurrency As String, ByVal FinancialYearEnd As String, ByVal TotalPayroll As Double, ByVal NumberEmployees As Integer, ByVal NumberTradeUnion As Integer, ByVal LastContact As Date, ByVal NextContact As Date, ByVal ReviewDate As Date, ByVal ReasonContact As String, ByVal ReasonReview As String, ByVal LastUpdateDate As Date, ByVal TelephoneBanking As Boolean, ByVal InternetBanking As Boolean, ByVal OffshoreBanking As Boolean, ByVal Rem_CLID As String, ByVal RecordType_ID As Integer) As Boolean

            Dim blnUpdatedData As Boolean = False

            Try
                With SQLFunctions

                    ' 35 slots (0 to 34). Compared with CreateCompany there is no @UserGroupCLID,
                    ' the id is @CLID, and @RecordType_ID is last.
                    InitializeIDbDataParamters(35)

                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            ' The id is sent as VarChar(255) here but as VarChar(50) under @COID
                            ' in CreateCompany.
                            IDBDataParameter(0) = .InitializeParameter("@CLID", SqlDbType.VarChar, 255, ID)
                            IDBDataParameter(1) = .InitializeParameter("@CompanyName", SqlDbType.VarChar, 50, CompanyName)
                            IDBDataParameter(2) = .InitializeParameter("@EstablishedDate", SqlDbType.DateTime, 8, EstablishedDate)
                            IDBDataParameter(3) = .InitializeParameter("@Language", SqlDbType.Int, 4, Language_ID, True)
                            IDBDataParameter(4) = .InitializeParameter("@PrefferedMail", SqlDbType.Int, 4, PrefferedMail_ID, True)
                            IDBDataParameter(5) = .InitializeParameter("@CompanyType", SqlDbType.Int, 4, CompanyType_ID, True)
                            IDBDataParameter(6) = .InitializeParameter("@ClientType", SqlDbType.Int, 4, ClientType_ID, True)
                            IDBDataParameter(7) = .InitializeParameter("@PrimaryRecord", SqlDbType.Bit, 1, PrimaryRecord)
                            IDBDataParameter(8) = .InitializeParameter("@TradeName", SqlDbType.VarChar, 50, TradeName)
                            IDBDataParameter(9) = .InitializeParameter("@RegistrationNumber", SqlDbType.VarChar, 50, RegistrationNo)
                            IDBDataParameter(10) = .InitializeParameter("@VATNumber", SqlDbType.VarChar, 25, VATNo)
                            IDBDataParameter(11) = .InitializeParameter("@Nature", SqlDbType.Text, 16, Nature)
                            IDBDataParameter(12) = .InitializeParameter("@AssociateCo", SqlDbType.VarChar, 50, AssociateCo)
                            IDBDataParameter(13) = .InitializeParameter("@CloseRet", SqlDbType.Int, 4, CloseRet)
                            IDBDataParameter(14) = .InitializeParameter("@AbbrevName", SqlDbType.VarChar, 25, AbbrevName)
                            IDBDataParameter(15) = .InitializeParameter("@Competitor", SqlDbType.Text, 16, Competitor)
                            IDBDataParameter(16) = .InitializeParameter("@ReferenceNumber", SqlDbType.VarChar, 50, ReferenceNumber)
                            IDBDataParameter(17) = .InitializeParameter("@ClientCode", SqlDbType.VarChar, 50, ClientCode)
                            IDBDataParameter(18) = .InitializeParameter("@CommRecipient", SqlDbType.Bit, 1, CommRecipient)
                            IDBDataParameter(19) = .InitializeParameter("@ClientCurrency", SqlDbType.VarChar, 3, ClientCurrency)
                            IDBDataParameter(20) = .InitializeParameter("@FinancialYearEnd", SqlDbType.VarChar, 6, FinancialYearEnd)
                            IDBDataParameter(21) = .InitializeParameter("@TotalPayroll", SqlDbType.Money, 8, TotalPayroll)
                            IDBDataParameter(22) = .InitializeParameter("@NumberEmployees", SqlDbType.Int, 4, NumberEmployees)
                            IDBDataParameter(23) = .InitializeParameter("@NumberTradeUnion", SqlDbType.Int, 4, NumberTradeUnion)
                            IDBDataParameter(24) = .InitializeParameter("@LastContact", SqlDbType.DateTime, 8, LastContact)
                            IDBDataParameter(25) = .InitializeParameter("@NextContact", SqlDbType.DateTime, 8, NextContact)
                            IDBDataParameter(26) = .InitializeParameter("@ReviewDate", SqlDbType.DateTime, 8, ReviewDate)
                            IDBDataParameter(27) = .InitializeParameter("@ReasonContact", SqlDbType.Text, 16, ReasonContact)
                            IDBDataParameter(28) = .InitializeParameter("@ReasonReview", SqlDbType.Text, 16, ReasonReview)
                            IDBDataParameter(29) = .InitializeParameter("@LastUpdateDate", SqlDbType.DateTime, 8, LastUpdateDate)
                            IDBDataParameter(30) = .InitializeParameter("@TelephoneBanking", SqlDbType.Bit, 1, TelephoneBanking)
                            IDBDataParameter(31) = .InitializeParameter("@InternetBanking", SqlDbType.Bit, 1, InternetBanking)
                            IDBDataParameter(32) = .InitializeParameter("@OffshoreBanking", SqlDbType.Bit, 1, OffshoreBanking)
                            IDBDataParameter(33) = .InitializeParameter("@Rem_CLID", SqlDbType.VarChar, 20, Rem_CLID)
                            ' Unlike the other ids, RecordType_ID is passed without the extra True
                            ' argument.
                            IDBDataParameter(34) = .InitializeParameter("@RecordType_ID", SqlDbType.Int, 4, RecordType_ID)
                    End Select

                    If UseTransactions Then
                        blnUpdatedData = UpdateData(CommandType.StoredProcedure, "cs4_UpdateCompany", IDBDataParameter)
                    Else
                        blnUpdatedData = UpdateData(Token, CommandType.StoredProcedure, "cs4_UpdateCompany", IDBDataParameter)
                    End If

                End With

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try

            Return blnUpdatedData

        End Function

        ''' <summary>
        ''' Copies the current row of a GetCompany result into this object through the public
        ''' setters, so strings are trimmed and IsDirty ends up True. It finishes by switching
        ''' ClassMode to Edit, which makes a later Update call UpdateCompany rather than
        ''' CreateCompany. It returns True once all assignments succeed; any missing column or
        ''' failed conversion surfaces as a wrapped exception.
        ''' </summary>
        Public Overrides Function SetPropertyValues(ByVal objDataSet As DataSet) As Boolean

            Dim blnReturnValue As Boolean = False

            Try

                With SQLFunctions

                    ' Record type is assigned twice: first to the field with the extra True
                    ' argument, then through RecordTypeID at the end without it.
                    m_intRecordTypeID = .GetFieldValue(objDataSet, "RecordType_ID", True)
                    CompanyName = .GetFieldValue(objDataSet, "CompanyName")
                    EstablishedDate = .GetFieldValue(objDataSet, "EstablishedDate")
                    LanguageID = .GetFieldValue(objDataSet, "Language_ID", True)

                    CompanyType = .GetFieldValue(objDataSet, "CompanyType_ID", True)
                    ClientType = .GetFieldValue(objDataSet, "ClientType_ID", True)
                    IsPrimaryRecord = .GetFieldValue(objDataSet, "PrimaryRecord")
                    TradeName = .GetFieldValue(objDataSet, "TradeName")
                    RegistrationNo = .GetFieldValue(objDataSet, "RegistrationNo")
                    VatNo = .GetFieldValue(objDataSet, "VatNo")
                    Nature = .GetFieldValue(objDataSet, "Nature")
                    PrefferedMailID = .GetFieldValue(objDataSet, "PreferredMail_ID", True)
                    AssociateCo = .GetFieldValue(objDataSet, "AssociateCo")
                    ' Assigned into Long properties from the Object returned by GetFieldValue,
                    ' relying on VB's implicit conversion; a value that cannot convert throws and
                    ' is wrapped below.
                    CloseRet = .GetFieldValue(objDataSet, "CloseRet")
                    AbbrevName = .GetFieldValue(objDataSet, "AbbrevName")
                    Competitor = .GetFieldValue(objDataSet, "Competitor")
                    ReferenceNumber = .GetFieldValue(objDataSet, "ReferenceNumber")
                    ClientCode = .GetFieldValue(objDataSet, "ClientCode")
                    IsCommRecipient = .GetFieldValue(objDataSet, "CommRecipient")
                    ClientCurrency = .GetFieldValue(objDataSet, "ClientCurrency")
                    FinancialYearEnd = .GetFieldValue(objDataSet, "FinancialYearEnd")
                    TotalPayRoll = .GetFieldValue(objDataSet, "TotalPayroll")
                    NumberEmployees = .GetFieldValue(objDataSet, "NumberEmployees")
                    NumberTradeUnion = .GetFieldValue(objDataSet, "NumberTradeUnion")
                    LastContact = .GetFieldValue(objDataSet, "LastContact")
                    NextContact = .GetFieldValue(objDataSet, "NextContact")
                    ReviewDate = .GetFieldValue(objDataSet, "ReviewDate")
                    ReasonContact = .GetFieldValue(objDataSet, "ReasonContact")
                    ReasonReview = .GetFieldValue(objDataSet, "ReasonReview")
                    TelephoneBanking = .GetFieldValue(objDataSet, "TelephoneBanking")
                    InternetBanking = .GetFieldValue(objDataSet, "InternetBanking")
                    OffShoreBanking = .GetFieldValue(objDataSet, "OffshoreBanking")
                    Rem_CLID = .GetFieldValue(objDataSet, "Rem_CLID")
                    ' Written straight to the field because the LastUpdateDate property has no
                    ' setter.
                    m_dtmLastUpdateDate = .GetFieldValue(objDataSet, "LastUpdateDate")

                    RecordTypeID = .GetFieldValue(objDataSet, "RecordType_ID")
                    ClassMode = Data.ClassMode.Edit

                    blnReturnValue = True

                End With

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try

            Return blnReturnValue

        End Function

        ''' <summary>
        ''' Reloads this object from the database for the given group and client id. It returns
        ''' False, leaving the properties unchanged, when GetCompany finds no row. On success it
        ''' clears IsDirty, which undoes the dirty flag the setters raised while loading.
        ''' </summary>
        Public Overrides Function Refresh(ByVal GroupCLID As String, ByVal CLID As String) As Boolean

            Dim dsResult As DataSet = Nothing
            Dim blnReturnValue As Boolean = False

            Try
                ' The inherited id field is set first, and the query below uses Me.CLID rather
                ' than the parameter.
                m_strCLID = CLID
                dsResult = GetCompany(GroupCLID, Me.CLID)

                If SQLFunctions.HasData(dsResult, 0) Then
                    If SetPropertyValues(dsResult) Then
                        MyBase.IsDirty = False
                        blnReturnValue = True
                    End If
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try

            Return blnReturnValue

        End Function

        ''' <summary>
        ''' Saves the object according to ClassMode, then saves the inherited collections. When
        ''' nothing is dirty the company row is skipped but UpdateCollections still runs. For a
        ''' ClassMode other than Edit or Insert, no branch sets the flag, so the method returns
        ''' False without touching the collections.
        ''' </summary>
        Public Overrides Function Update() As Boolean

            Dim blnUpdateRecord As Boolean = False
            Dim blnReturnValue As Boolean = False

            Try
                If MyBase.IsDirty Then
                    Select Case ClassMode
                        Case Data.ClassMode.Edit
                            ' Passes the current property values in UpdateCompany's positional
                            ' order; the order of arguments must match its parameter list exactly.
                            If UpdateCompany(CLID, CompanyName, EstablishedDate, LanguageID, PrefferedMailID, CompanyType, ClientType, IsPrimaryRecord, TradeName, _
                                             RegistrationNo, VatNo, Nature, AssociateCo, CloseRet, AbbrevName, Competitor, ReferenceNumber, ClientCode, _
                                             IsCommRecipient, ClientCurrency, FinancialYearEnd, TotalPayRoll, NumberEmployees, NumberTradeUnion, LastContact, _
                                             NextContact, ReviewDate, ReasonContact, ReasonReview, LastUpdateDate, TelephoneBanking, InternetBanking, _
                                             OffShoreBanking, Rem_CLID, Me.RecordTypeID) Then
                                MyBase.IsDirty = False
                                blnUpdateRecord = True
                            End If
                        Case Data.ClassMode.Insert
                            ' The group comes from GroupID and the record type from the field that
                            ' SetPropertyValues or a base class sets.
                            If CreateCompany(CLID, CompanyName, m_intRecordTypeID, GroupID, EstablishedDate, LanguageID, PrefferedMailID, CompanyType, ClientType, IsPrimaryRecord, TradeName, _
                                             RegistrationNo, VatNo, Nature, AssociateCo, CloseRet, AbbrevName, Competitor, ReferenceNumber, ClientCode, IsCommRecipient, ClientCurrency, FinancialYearEnd, _
                                             TotalPayRoll, NumberEmployees, NumberTradeUnion, LastContact, NextContact, ReviewDate, ReasonContact, ReasonReview, LastUpdateDate, _
                                             TelephoneBanking, InternetBanking, OffShoreBanking, Rem_CLID) Then
                                MyBase.IsDirty = False
                                blnUpdateRecord = True
                                ' Switching to Edit after a successful insert makes the next
                                ' Update modify the new row instead of inserting a duplicate.
                                ClassMode = Data.ClassMode.Edit
                            End If
                    End Select
                Else
                    blnUpdateRecord = True
                End If

                If blnUpdateRecord Then
                    ' The collections are saved only after the company row succeeded, and their
                    ' result becomes the overall result: a row saved with failing collections
                    ' returns False.
                    blnUpdateRecord = UpdateCollections()
                End If

                blnReturnValue = blnUpdateRecord

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try

            Return blnReturnValue

        End Function

        ''' <summary>
        ''' Forwards the token and trace flag to the base Client constructor of the same shape; this
        ''' class adds no setup of its own.
        ''' </summary>
        Public Sub New(ByVal Token As String, ByVal LogTrace As Boolean)
            MyBase.New(Token, LogTrace)
        End Sub

        ''' <summary>
        ''' Forwards the shared DataTransaction to the base Client constructor.
        ''' </summary>
        Public Sub New(ByVal Transaction As Data.DataTransaction)
            MyBase.New(Transaction)
        End Sub


    End Class


End Namespace
