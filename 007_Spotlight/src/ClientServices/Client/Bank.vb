' Keeps one bank or card account record in memory and moves it to and from the database through
' stored procedures, using the data access helpers it inherits from DataServices. A loaded object
' is filled by Refresh, which calls GetBanks and hands the first row to SetPropertyValues; that
' clears IsDirty and sets ClassMode to Edit. Each property setter marks the object dirty, and
' Update then chooses UpdateBank in Edit mode or CreateBank in Insert mode. CreateBank2,
' UpdateBank, DeleteBank and GetBanks can also be called directly with explicit values instead of
' the object's fields.
Imports Spotlight.Data
Namespace ClientServices.Client
<Serializable()> _
Public Class Bank
    Inherits DataServices
    ''' <summary>
    ''' Starts as a new GUID from either constructor and is replaced only by SetPropertyValues or
    ''' Refresh; it is written here directly because the BankID property has no setter.
    ''' </summary>
    Private m_strBankId As String
    Private m_intTLBankID As Integer
    Private m_strBranch As String
    Private m_strBranchCode As String
    Private m_strNumber As String
    Private m_strBankType As String
    Private m_strDescription As String
    Private m_strSubProductCode As String
    Private m_decBalance As Decimal
    Private m_decAvailBalance As Decimal
    Private m_decODLimit As Decimal
    Private m_decMinBalance As Decimal
    Private m_decAccruedInterest As Decimal
    Private m_decDRInterestRate As Decimal
    Private m_decCRInterestRate As Decimal
    ''' <summary>
    ''' Integer ID that CreateBank sends as a VarChar parameter and UpdateBank sends as an Int
    ''' parameter.
    ''' </summary>
    Private m_intCardType_ID As Integer
    Private m_decMinPayDue As Decimal
    Private m_decExtCRBalance As Decimal
    Private m_decAvailExtCR As Decimal
    ''' <summary>
    ''' Holds the Date default, 1 January 0001, until a value is assigned; SetPropertyValues leaves
    ''' it untouched when the column is DBNull.
    ''' </summary>
    Private m_dtmPayDueDate As Date
    Private m_strPaymentTypeID As String

#Region "Property Accessor"
    Public Property PaymentType() As String
        Get
            Return m_strPaymentTypeID
        End Get
        Set(ByVal Value As String)
            ' String setters map Nothing to an empty string and trim the rest, so " 0042 " is
            ' stored as "0042"; the getters never return Nothing once a value has been set.
            m_strPaymentTypeID = IIf(Value Is Nothing, "", Value).Trim
            ' The setter compares nothing, so assigning the current value again still marks the
            ' object dirty, and Update will then write the whole record.
            IsDirty = True
        End Set
    End Property
    Public Property PayDueDate() As Date
        Get
            Return m_dtmPayDueDate
        End Get
        Set(ByVal Value As Date)
            m_dtmPayDueDate = Value
            IsDirty = True
        End Set
    End Property
    ''' <summary>
    ''' The property is spelled AvailExtistingCredit, while the column and parameter are AvailExtCR;
    ''' SetPropertyValues and Update link the two names.
    ''' </summary>
    Public Property AvailExtistingCredit() As Decimal
        Get
            Return m_decAvailExtCR
        End Get
        Set(ByVal Value As Decimal)
            m_decAvailExtCR = Value
            IsDirty = True
        End Set
    End Property
    Public Property ExtistingCreditBalance() As Decimal
        Get
            Return m_decExtCRBalance
        End Get
        Set(ByVal Value As Decimal)
            m_decExtCRBalance = Value
            IsDirty = True
        End Set
    End Property
    Public Property MinPayDue() As Decimal
        Get
            Return m_decMinPayDue
        End Get
        Set(ByVal Value As Decimal)
            m_decMinPayDue = Value
            IsDirty = True
        End Set
    End Property
    Public Property CardType() As Integer
        Get
            Return m_intCardType_ID
        End Get
        Set(ByVal Value As Integer)
            m_intCardType_ID = Value
            IsDirty = True
        End Set
    End Property

    Public Property CRInterestRate() As Decimal
        Get
            Return m_decCRInterestRate
        End Get
        Set(ByVal Value As Decimal)
            m_decCRInterestRate = Value
            IsDirty = True
        End Set
    End Property
    Public Property DRInterestRate() As Decimal
        Get
            Return m_decDRInterestRate
        End Get
        Set(ByVal Value As Decimal)
            m_decDRInterestRate = Value
            IsDirty = True
        End Set
    End Property
    Public Property AccruedInterest() As Decimal
        Get
            Return m_decAccruedInterest
        End Get
        Set(ByVal Value As Decimal)
            m_decAccruedInterest = Value
            IsDirty = True
        End Set
    End Property
    Public Property MinBalance() As Decimal
        Get
            Return m_decMinBalance
        End Get
        Set(ByVal Value As Decimal)
            m_decMinBalance = Value
            IsDirty = True
        End Set
    End Property
    Public Property ODLimit() As Decimal
        Get
            Return m_decODLimit
        End Get
        Set(ByVal Value As Decimal)
            m_decODLimit = Value
            IsDirty = True
        End Set
    End Property
    Public Property AvailBalance() As Decimal
        Get
            Return m_decAvailBalance
        End Get
        Set(ByVal Value As Decimal)
            m_decAvailBalance = Value
            IsDirty = True
        End Set
    End Property
    Public Property Balance() As Decimal
        Get
            Return m_decBalance
        End Get
        Set(ByVal Value As Decimal)
            m_decBalance = Value
            IsDirty = True
        End Set
    End Property
    Public Property SubProductCode() As String
        Get
            Return m_strSubProductCode
        End Get
        Set(ByVal Value As String)
            m_strSubProductCode = IIf(Value Is Nothing, "", Value).Trim
            IsDirty = True
        End Set
    End Property
    Public Property Description() As String
        Get
            Return m_strDescription
        End Get
        Set(ByVal Value As String)
            m_strDescription = IIf(Value Is Nothing, "", Value).Trim
            IsDirty = True
        End Set
    End Property
    Public Property BankType() As String
        Get
            Return m_strBankType
        End Get
        Set(ByVal Value As String)
            m_strBankType = IIf(Value Is Nothing, "", Value).Trim
            IsDirty = True
        End Set
    End Property
    Public Property Number() As String
        Get
            Return m_strNumber
        End Get
        Set(ByVal Value As String)
            m_strNumber = IIf(Value Is Nothing, "", Value).Trim
            IsDirty = True
        End Set
    End Property
    Public Property BranchCode() As String
        Get
            Return m_strBranchCode
        End Get
        Set(ByVal Value As String)
            m_strBranchCode = IIf(Value Is Nothing, "", Value).Trim
            IsDirty = True
        End Set
    End Property
    Public Property Branch() As String
        Get
            Return m_strBranch
        End Get
        Set(ByVal Value As String)
            m_strBranch = IIf(Value Is Nothing, "", Value).Trim
            IsDirty = True
        End Set
    End Property
    Public Property TLBankID() As Integer
        Get
            Return m_intTLBankID
        End Get
        Set(ByVal Value As Integer)
            m_intTLBankID = Value
            IsDirty = True
        End Set
    End Property
    ''' <summary>
    ''' Has no setter, so when it is passed to a ByRef parameter the callee receives a copy, and
    ''' whatever the callee writes back is dropped.
    ''' </summary>
    Public ReadOnly Property BankID() As String
        Get
            Return m_strBankId
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Wraps CreateBank and returns the new key as a string instead of a Boolean; the result is an
    ''' empty string when the insert fails or when it succeeds but returns no row.
    ''' </summary>
    Public Function CreateBank2(ByVal CLID As String, _
                               ByVal TLBankID As Integer, _
                               ByVal Branch As String, _
                               ByVal BranchCode As String, _
                               ByVal Number As String, _
                               ByVal BankType As String, _
                               ByVal Description As String, _
                               Optional ByVal SubProductCode As String = "", _
                                Optional ByVal Balance As Decimal = 0, _
                               Optional ByVal AvailBalance As Decimal = 0, _
                               Optional ByVal ODLimit As Decimal = 0, _
                               Optional ByVal MinBalance As Decimal = 0, _
                               Optional ByVal AccruedIntrest As Decimal = 0, _
                               Optional ByVal DRIntrestRate As Decimal = 0, _
                               Optional ByVal CRIntrestRate As Decimal = 0, _
                               Optional ByVal CardType_ID As Integer = 0, _
                               Optional ByVal MinPayDue As Decimal = 0, _
                               Optional ByVal ExtCRBalance As Decimal = 0, _
                               Optional ByVal AvailExtCR As Decimal = 0, _
                               Optional ByVal PayDueDate As DateTime = Nothing, _
                               Optional ByVal PaymentTypeID As String = "") As String
        Dim strBankId As String = ""
        Try
            ' Starts empty, so this path sends an empty @PKID, while Update sends the GUID made by
            ' the constructor.
            Dim strTempID As String = ""
            Dim strResults As String = CreateBank(CLID, strTempID, TLBankID, Branch, BranchCode, Number, BankType, Description, _
                                                  SubProductCode, Balance, AvailBalance, _
                                                  ODLimit, MinBalance, AccruedIntrest, _
                                                  DRIntrestRate, CRIntrestRate, CardType_ID, MinPayDue, _
                                                  ExtCRBalance, AvailExtCR, PayDueDate, PaymentTypeID)
            ' The key the insert returned, written back into strTempID.
            strBankId = strTempID
        Catch ex As Exception
            ' Errors from any step are rethrown as a plain Exception whose message is the full
            ' text of the original, stack trace included, so callers cannot catch by the original
            ' type.
            Throw New Exception(ex.ToString)
        End Try
        Return strBankId
    End Function
    ''' <summary>
    ''' Inserts one row through cs4_InsertBank and returns True when InsertData reports success;
    ''' BankID is ByRef so the caller's variable can receive the key the procedure returns.
    ''' </summary>
    Public Function CreateBank(ByVal CLID As String, _
                               ByRef BankID As String, _
                               ByVal TLBankID As Integer, _
                               ByVal Branch As String, _
                               ByVal BranchCode As String, _
                               ByVal Number As String, _
                               ByVal BankType As String, _
                               ByVal Description As String, _
                               Optional ByVal SubProductCode As String = "", _
                                Optional ByVal Balance As Decimal = 0, _
                               Optional ByVal AvailBalance As Decimal = 0, _
                               Optional ByVal ODLimit As Decimal = 0, _
                               Optional ByVal MinBalance As Decimal = 0, _
                               Optional ByVal AccruedIntrest As Decimal = 0, _
                               Optional ByVal DRIntrestRate As Decimal = 0, _
                               Optional ByVal CRIntrestRate As Decimal = 0, _
                               Optional ByVal CardType_ID As Integer = 0, _
                               Optional ByVal MinPayDue As Decimal = 0, _
                               Optional ByVal ExtCRBalance As Decimal = 0, _
                               Optional ByVal AvailExtCR As Decimal = 0, _
                               Optional ByVal PayDueDate As DateTime = Nothing, _
                               Optional ByVal PaymentTypeID As String = "") As Boolean
        ' Begins as Nothing; the key lookup below relies on InsertData filling it with the
        ' procedure's result set.
        Dim objDataSet As DataSet = Nothing
        Dim blnSuccess As Boolean = False
        Dim blnCommit As Boolean = False
        Try
            With SQLFunctions
                ' Allocates the shared IDBDataParameter array for this call; the 22 assignments
                ' below fill indexes 0 through 21, and adding a parameter means raising this count
                ' too.
                InitializeIDbDataParamters(22)
                ' The array is filled only for the SQL provider; any other provider reaches
                ' InsertData with slots that this method never set.
                Select Case ProviderType
                    Case Data.ProviderType.SQL
                        ' Sends the incoming BankID as the proposed key: the constructor's GUID
                        ' when called from Update, or an empty string when called from
                        ' CreateBank2.
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@PKID", SqlDbType.VarChar, 255, BankID)
                        IDBDataParameter(1) = SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, 255, CLID)
                        IDBDataParameter(2) = SQLFunctions.InitializeParameter("@Bank_ID", SqlDbType.Int, 4, TLBankID)
                        IDBDataParameter(3) = SQLFunctions.InitializeParameter("@Branch", SqlDbType.VarChar, 30, Branch)
                        IDBDataParameter(4) = SQLFunctions.InitializeParameter("@BranchCode", SqlDbType.VarChar, 20, BranchCode)
                        IDBDataParameter(5) = SQLFunctions.InitializeParameter("@No", SqlDbType.VarChar, 20, Number)
                        IDBDataParameter(6) = SQLFunctions.InitializeParameter("@Type", SqlDbType.VarChar, 30, BankType)
                        IDBDataParameter(7) = SQLFunctions.InitializeParameter("@Description", SqlDbType.Text, 16, Description)
                        IDBDataParameter(8) = SQLFunctions.InitializeParameter("@SubProductCode", SqlDbType.VarChar, 50, SubProductCode)
                        IDBDataParameter(9) = SQLFunctions.InitializeParameter("@Balance", SqlDbType.Money, 8, Balance)
                        IDBDataParameter(10) = SQLFunctions.InitializeParameter("@AvailBalance", SqlDbType.Money, 8, AvailBalance)
                        IDBDataParameter(11) = SQLFunctions.InitializeParameter("@ODLimit", SqlDbType.Money, 8, ODLimit)
                        IDBDataParameter(12) = SQLFunctions.InitializeParameter("@MinBalance", SqlDbType.Money, 8, MinBalance)
                        IDBDataParameter(13) = SQLFunctions.InitializeParameter("@AccruedIntrest", SqlDbType.Money, 8, AccruedIntrest)
                        IDBDataParameter(14) = SQLFunctions.InitializeParameter("@DRIntrestRate", SqlDbType.Money, 8, DRIntrestRate)
                        IDBDataParameter(15) = SQLFunctions.InitializeParameter("@CRIntrestRate", SqlDbType.Money, 8, CRIntrestRate)
                        IDBDataParameter(16) = SQLFunctions.InitializeParameter("@CardType_ID", SqlDbType.VarChar, 255, CardType_ID)
                        IDBDataParameter(17) = SQLFunctions.InitializeParameter("@MinPayDue", SqlDbType.Money, 8, MinPayDue)
                        IDBDataParameter(18) = SQLFunctions.InitializeParameter("@ExtCRBalance", SqlDbType.Money, 8, ExtCRBalance)
                        IDBDataParameter(19) = SQLFunctions.InitializeParameter("@AvailExtCR", SqlDbType.Money, 8, AvailExtCR)
                        IDBDataParameter(20) = SQLFunctions.InitializeParameter("@PayDueDate", SqlDbType.DateTime, 8, PayDueDate)
                        ' Each parameter name must match one declared by cs4_InsertBank; this one
                        ' is @PaymentType, while UpdateBank uses @PaymentTypeID for its own
                        ' procedure.
                        IDBDataParameter(21) = SQLFunctions.InitializeParameter("@PaymentType", SqlDbType.VarChar, 255, PaymentTypeID)
                End Select
                ' When UseTransactions is True the overload without Token is used, and otherwise
                ' Token is passed; UpdateBank, DeleteBank and GetBanks follow the same split.
                If UseTransactions Then
                    blnSuccess = InsertData(CommandType.StoredProcedure, "cs4_InsertBank", IDBDataParameter, objDataSet)
                Else
                    blnSuccess = InsertData(Token, CommandType.StoredProcedure, "cs4_InsertBank", IDBDataParameter, objDataSet)
                End If
                ' A failed insert leaves blnCommit False and BankID unchanged without throwing.
                If blnSuccess Then
                    ' An insert that succeeds without returning a row still yields True, but
                    ' BankID keeps whatever value was passed in.
                    If .HasData(objDataSet, 0) Then
                        ' Overwrites the caller's key with the PKBank_ID column of the first
                        ' returned row, converted to a string.
                        BankID = SQLFunctions.GetFieldValue(objDataSet, "PKBank_ID").ToString
                    End If
                    blnCommit = True
                End If
            End With
        Catch exp As Exception
            Throw New Exception(exp.ToString)
        End Try
        Return blnCommit
    End Function
    ''' <summary>
    ''' Overwrites the row whose key is BankID with all of the values given; optional arguments left
    ''' out are sent as zero or empty and overwrite existing values rather than being skipped.
    ''' </summary>
    Public Function UpdateBank(ByVal CLID As String, _
                               ByVal BankID As String, _
                               ByVal TLBankID As Integer, _
                               ByVal Branch As String, _
                               ByVal BranchCode As String, _
                               ByVal Number As String, _
                               ByVal BankType As String, _
                               ByVal Description As String, _
                               Optional ByVal SubProductCode As String = "", _
                               Optional ByVal Balance As Decimal = 0, _
                               Optional ByVal AvailBalance As Decimal = 0, _
                               Optional ByVal ODLimit As Decimal = 0, _
                               Optional ByVal MinBalance As Decimal = 0, _
                               Optional ByVal AccruedIntrest As Decimal = 0, _
                               Optional ByVal DRIntrestRate As Decimal = 0, _
                               Optional ByVal CRIntrestRate As Decimal = 0, _
                               Optional ByVal CardType_ID As Integer = 0, _
                               Optional ByVal MinPayDue As Decimal = 0, _
                               Optional ByVal ExtCRBalance As Decimal = 0, _
                               Optional ByVal AvailExtCR As Decimal = 0, _
                               Optional ByVal PayDueDate As DateTime = Nothing, _
                               Optional ByVal PaymentTypeID As String = "") As Boolean
        Dim blnCommit As Boolean = False
        Try
            With SQLFunctions
                ' Sized for the 22 parameters set below; the count must change with them.
                InitializeIDbDataParamters(22)
                Select Case ProviderType
                    Case Data.ProviderType.SQL
                        ' The row is chosen by @PKBank_ID, so BankID must be the key read back by
                        ' SetPropertyValues or returned by an insert.
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@PKBank_ID", SqlDbType.VarChar, 255, BankID)
                        IDBDataParameter(1) = SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, 255, CLID)
                        IDBDataParameter(2) = SQLFunctions.InitializeParameter("@Bank_ID", SqlDbType.Int, 4, TLBankID)
                        IDBDataParameter(3) = SQLFunctions.InitializeParameter("@Branch", SqlDbType.VarChar, 30, Branch)
                        IDBDataParameter(4) = SQLFunctions.InitializeParameter("@BranchCode", SqlDbType.VarChar, 20, BranchCode)
                        IDBDataParameter(5) = SQLFunctions.InitializeParameter("@No", SqlDbType.VarChar, 20, Number)
                        IDBDataParameter(6) = SQLFunctions.InitializeParameter("@Type", SqlDbType.VarChar, 30, BankType)
                        IDBDataParameter(7) = SQLFunctions.InitializeParameter("@Description", SqlDbType.Text, 16, Description)
                        IDBDataParameter(8) = SQLFunctions.InitializeParameter("@SubProductCode", SqlDbType.VarChar, 50, SubProductCode)
                        IDBDataParameter(9) = SQLFunctions.InitializeParameter("@Balance", SqlDbType.Money, 8, Balance)
                        IDBDataParameter(10) = SQLFunctions.InitializeParameter("@AvailBalance", SqlDbType.Money, 8, AvailBalance)
                        IDBDataParameter(11) = SQLFunctions.InitializeParameter("@ODLimit", SqlDbType.Money, 8, ODLimit)
                        IDBDataParameter(12) = SQLFunctions.InitializeParameter("@MinBalance", SqlDbType.Money, 8, MinBalance)
                        IDBDataParameter(13) = SQLFunctions.InitializeParameter("@AccruedIntrest", SqlDbType.Money, 8, AccruedIntrest)
                        IDBDataParameter(14) = SQLFunctions.InitializeParameter("@DRIntrestRate", SqlDbType.Money, 8, DRIntrestRate)
                        IDBDataParameter(15) = SQLFunctions.InitializeParameter("@CRIntrestRate", SqlDbType.Money, 8, CRIntrestRate)
                        IDBDataParameter(16) = SQLFunctions.InitializeParameter("@CardType_ID", SqlDbType.Int, 4, CardType_ID)
                        IDBDataParameter(17) = SQLFunctions.InitializeParameter("@MinPayDue", SqlDbType.Money, 8, MinPayDue)
                        IDBDataParameter(18) = SQLFunctions.InitializeParameter("@ExtCRBalance", SqlDbType.Money, 8, ExtCRBalance)
                        IDBDataParameter(19) = SQLFunctions.InitializeParameter("@AvailExtCR", SqlDbType.Money, 8, AvailExtCR)
                        IDBDataParameter(20) = SQLFunctions.InitializeParameter("@PayDueDate", SqlDbType.DateTime, 8, PayDueDate)
                        IDBDataParameter(21) = SQLFunctions.InitializeParameter("@PaymentTypeID", SqlDbType.VarChar, 255, PaymentTypeID)
                End Select
                If UseTransactions Then
                    ' UpdateData's result is passed straight back to the caller, so a False from
                    ' the procedure call becomes this method's result.
                    blnCommit = UpdateData(CommandType.StoredProcedure, "cs4_UpdateBank", IDBDataParameter)
                Else
                    blnCommit = UpdateData(Token, CommandType.StoredProcedure, "cs4_UpdateBank", IDBDataParameter)
                End If
            End With
        Catch exp As Exception
            Throw New Exception(exp.ToString)
        End Try
        Return blnCommit
    End Function
    ''' <summary>
    ''' Removes the row keyed by BankID through cs4_DeleteBank, which is run with UpdateData; it
    ''' leaves this object's fields, IsDirty and ClassMode as they are.
    ''' </summary>
    Public Function DeleteBank(ByVal BankID As String) As Boolean
        Dim blnSuccess As Boolean = False
        Try
            With SQLFunctions
                InitializeIDbDataParamters(1)
                Select Case ProviderType
                    Case Data.ProviderType.SQL
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@PKBank_ID", SqlDbType.VarChar, 255, BankID)
                End Select
                If UseTransactions Then
                    blnSuccess = UpdateData(CommandType.StoredProcedure, "cs4_DeleteBank", IDBDataParameter)
                Else
                    blnSuccess = UpdateData(Token, CommandType.StoredProcedure, "cs4_DeleteBank", IDBDataParameter)
                End If
            End With
        Catch exp As Exception
            Throw New Exception(exp.ToString)
        End Try
        Return blnSuccess
    End Function
    ''' <summary>
    ''' Returns the cs4_GetBanks result as a DataSet with its table named "Bank"; the default BankID
    ''' of "0" is sent unchanged, and what it selects is decided by the procedure.
    ''' </summary>
    Public Function GetBanks(Optional ByVal BankID As String = "0") As DataSet
        Dim dsBanks As DataSet = Nothing
        Try
            With SQLFunctions
                InitializeIDbDataParamters(2)
                Select Case ProviderType
                    Case Data.ProviderType.SQL
                        ' ParentKey, the value Update sends as @CLID, is passed as @ID next to the
                        ' requested BankID.
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@ID", SqlDbType.VarChar, 255, ParentKey)
                        IDBDataParameter(1) = SQLFunctions.InitializeParameter("@BankID", SqlDbType.VarChar, 255, BankID)
                End Select
                If UseTransactions Then
                    dsBanks = GetDataSet(CommandType.StoredProcedure, "cs4_GetBanks", IDBDataParameter, "Bank")
                Else
                    dsBanks = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetBanks", IDBDataParameter, "Bank")
                End If
            End With
        Catch exp As Exception
            Throw New Exception(exp.ToString)
        End Try
        Return dsBanks
    End Function
    ''' <summary>
    ''' Copies one result row into the object; it uses the property setters, which trim strings and
    ''' set IsDirty, and then clears IsDirty so that a freshly loaded record does not count as
    ''' changed.
    ''' </summary>
    Friend Function SetPropertyValues(ByVal objDataRow As DataRow) As Boolean
        Dim blnSuccess As Boolean = False
        Try
            With SQLFunctions
                ' Set on the field because BankID is read-only; this is the only place where a
                ' database key replaces the constructor's GUID.
                m_strBankId = SQLFunctions.GetFieldValue(objDataRow, "PKBank_ID").ToString
                TLBankID = SQLFunctions.GetFieldValue(objDataRow, "Bank_ID", True)
                Branch = SQLFunctions.GetFieldValue(objDataRow, "Branch")
                BranchCode = SQLFunctions.GetFieldValue(objDataRow, "BranchCode")
                ' The column is AccountNo, not Number; the insert and update procedures take the
                ' same value as @No.
                Number = SQLFunctions.GetFieldValue(objDataRow, "AccountNo")
                BankType = SQLFunctions.GetFieldValue(objDataRow, "Type", True)
                Description = SQLFunctions.GetFieldValue(objDataRow, "Description")
                SubProductCode = SQLFunctions.GetFieldValue(objDataRow, "SubProductCode")
                Balance = SQLFunctions.GetFieldValue(objDataRow, "Balance")
                AvailBalance = SQLFunctions.GetFieldValue(objDataRow, "AvailBalance")
                ODLimit = SQLFunctions.GetFieldValue(objDataRow, "ODLimit")
                MinBalance = SQLFunctions.GetFieldValue(objDataRow, "MinBalance")
                AccruedInterest = SQLFunctions.GetFieldValue(objDataRow, "AccruedIntrest")
                DRInterestRate = SQLFunctions.GetFieldValue(objDataRow, "DRIntrestRate")
                CRInterestRate = SQLFunctions.GetFieldValue(objDataRow, "CRIntrestRate")
                CardType = SQLFunctions.GetFieldValue(objDataRow, "CardType_ID", True)
                MinPayDue = SQLFunctions.GetFieldValue(objDataRow, "MinPayDue")
                ExtistingCreditBalance = SQLFunctions.GetFieldValue(objDataRow, "ExtCRBalance")
                AvailExtistingCredit = SQLFunctions.GetFieldValue(objDataRow, "AvailExtCR")
                ' A DBNull date is skipped rather than converted, so PayDueDate keeps its earlier
                ' value, the Date default for a new object.
                If Not objDataRow.Item("PayDueDate") Is DBNull.Value Then
                    PayDueDate = SQLFunctions.GetFieldValue(objDataRow, "PayDueDate")
                End If
                ' A missing PaymentType_ID becomes an empty string; a present value is converted
                ' to text, because the property is a string.
                PaymentType = IIf(SQLFunctions.GetFieldValue(objDataRow, "PaymentType_ID", True) Is Nothing, "", SQLFunctions.GetFieldValue(objDataRow, "PaymentType_ID", True).ToString)
                ' Must run after every setter above, because each of them sets IsDirty to True
                ' again.
                IsDirty = False
                ' Marks the object as stored, so the next Update goes to UpdateBank instead of
                ' inserting again.
                ClassMode = Data.ClassMode.Edit
                blnSuccess = True
            End With
        Catch exp As Exception
            Throw New Exception(exp.ToString)
        End Try
        Return blnSuccess
    End Function
    ''' <summary>
    ''' Loads the record with the given key into this object and returns True only when a row was
    ''' found and copied.
    ''' </summary>
    Public Function Refresh(ByVal BankID As String) As Boolean
        Dim dsBankData As DataSet = Nothing
        Dim blnSuccess As Boolean = False
        Try
            ' The key is stored before the query and stays even when no row comes back; in that
            ' case the other fields keep their earlier values and the method returns False.
            m_strBankId = BankID
            ' Me.BankID reads the property, which now returns the key just stored, because the
            ' parameter of the same name hides it.
            dsBankData = GetBanks(Me.BankID)
            If SQLFunctions.HasData(dsBankData, 0) Then
                ' Only the first row is used; any further rows in the result are ignored.
                blnSuccess = SetPropertyValues(dsBankData.Tables(0).Rows(0))
            End If
        Catch exp As Exception
            Throw New Exception(exp.ToString)
        Finally
            ' Drops the local reference once the row has been copied, whether or not an error
            ' occurred.
            dsBankData = Nothing
        End Try
        Return blnSuccess
    End Function
    ''' <summary>
    ''' Saves the object only when some setter has run since the last load or save; a clean object
    ''' returns False without calling the database.
    ''' </summary>
    Public Function Update() As Boolean
        Dim blnSuccess As Boolean = False
        Try
            If IsDirty Then
                ' Any ClassMode other than Edit or Insert matches no case, so nothing is saved and
                ' the result is False.
                Select Case ClassMode
                    Case Data.ClassMode.Edit
                        ' ParentKey is sent as the CLID, which ties the row to the same parent
                        ' value that GetBanks passes as @ID.
                        If UpdateBank(ParentKey, BankID, TLBankID, Branch, BranchCode, Number, BankType, Description, _
                                      SubProductCode, Balance, AvailBalance, _
                                ODLimit, MinBalance, AccruedInterest, _
                                DRInterestRate, CRInterestRate, CardType, MinPayDue, _
                                ExtistingCreditBalance, AvailExtistingCredit, PayDueDate, PaymentType) Then
                            ' IsDirty is cleared only after a successful update, so a failed save
                            ' can be retried with the same values.
                            IsDirty = False
                            blnSuccess = True
                        End If
                    Case Data.ClassMode.Insert
                        ' BankID is read-only, so the key CreateBank writes back is dropped and
                        ' the object keeps the constructor's GUID, which was also the value sent
                        ' as @PKID.
                        If CreateBank(ParentKey, BankID, TLBankID, Branch, BranchCode, Number, BankType, Description, _
                                      SubProductCode, Balance, AvailBalance, _
                                ODLimit, MinBalance, AccruedInterest, _
                                DRInterestRate, CRInterestRate, CardType, MinPayDue, _
                                ExtistingCreditBalance, AvailExtistingCredit, PayDueDate, PaymentType) Then
                            IsDirty = False
                            ' Switches to Edit after the first successful insert, so calling
                            ' Update again changes that row instead of inserting a second one.
                            ClassMode = Data.ClassMode.Edit
                            blnSuccess = True
                        End If
                End Select
            End If
        Catch exp As Exception
            Throw New Exception(exp.ToString)
        End Try
        Return blnSuccess
    End Function
    ''' <summary>
    ''' Passes the token, tracing flag and parent key to DataServices and gives the object a new
    ''' GUID as its key before anything is saved.
    ''' </summary>
    Public Sub New(ByVal Token As String, ByVal LogTrace As Boolean, ByVal ParentKey As String)
        MyBase.New(Token, LogTrace, ParentKey)
        m_strBankId = System.Guid.NewGuid.ToString()
    End Sub
    ''' <summary>
    ''' Builds the object on an existing DataTransaction with the given CLID and, like the other
    ''' constructor, starts it with a new GUID as its key.
    ''' </summary>
    Public Sub New(ByVal Transaction As DataTransaction, ByVal CLID As String)
        MyBase.New(Transaction, CLID)
        m_strBankId = System.Guid.NewGuid.ToString()
    End Sub

End Class
End Namespace
