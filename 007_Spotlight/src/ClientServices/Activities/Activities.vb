' Holds one activity record and the data calls around it. The settable properties keep a working
' copy and flag it dirty, Refresh loads a row through GetActivity and SetPropertyValues, and
' Update writes the copy back through UpdateActivity only while it is flagged dirty.
' CreateActivity and UpdateActivity send the full field set to stored procedures and fill in the
' user and mileage rates from the user's group row when a zero rate is passed. The other Get
' methods return DataSets from stored procedures, or from SQL text built in place for date ranges,
' and activity links have their own create, read and update calls.
Namespace ClientServices.Activities

    <Serializable()> Public Class Activities
        Inherits Spotlight.Data.DataServices


        'Declare member variables for the class
        Private m_strActivity_ID As String
        Private m_strUser_Clid As String
        Private m_strCLID As String
        Private m_strSupplier_CLID As String
        Private m_strParentActivity_ID As String
        Private m_intActivityType_ID As Integer
        Private m_strDescription As String
        ''' <summary>
        ''' Dates and times are held as separate DateTime fields, one for each date column and one
        ''' for each time column. This matches the separate DueDate/DueTime and
        ''' ReminderDate/ReminderTime values read in SetPropertyValues and sent by both
        ''' CreateActivity and UpdateActivity.
        ''' </summary>
        Private m_dtmStartDate As DateTime
        Private m_dtmDueDate As DateTime
        Private m_dtmDueTime As DateTime
        Private m_dtmReminderDate As DateTime
        Private m_dtmReminderTime As DateTime
        Private m_dtmCompletedDate As DateTime
        Private m_dtmLastUpdateDate As DateTime
        Private m_intPriority As Integer
        Private m_blnPrivateActivity As Boolean
        Private m_blnDeleted As Boolean
        Private m_intForwardStatus_ID As Integer
        Private m_blnRead As Boolean
        Private m_dblTotalHours As Double
        Private m_dblBillingHours As Double
        Private m_dblMilleage As Double
        Private m_strBillingInformation As String
        Private m_intTodo_ID As Integer
        ''' <summary>
        ''' A rate of zero is not written through as zero. When Update passes it on, UpdateActivity
        ''' treats zero as "look it up" and replaces it with the rate stored for the user's group
        ''' row.
        ''' </summary>
        Private m_decUserRate As Decimal
        Private m_decMileageRate As Decimal
        Private m_blnRemindMe As Boolean
        Private m_strCheckpoint_ID As String
        Private m_strClientWorkflow_ID As String

        ''' <summary>
        ''' Each settable property below sets the inherited IsDirty flag on every assignment, even
        ''' when the new value equals the old one. That flag is what Update tests before writing, so
        ''' any assignment makes the next Update call go to the database.
        ''' </summary>
        Public Property CheckPointID() As String
            Get
                Return m_strCheckpoint_ID
            End Get
            Set(ByVal Value As String)
                m_strCheckpoint_ID = Value
                IsDirty = True
            End Set
        End Property

        Public Property ClientWorkflowID() As String
            Get
                Return m_strClientWorkflow_ID
            End Get
            Set(ByVal Value As String)
                m_strClientWorkflow_ID = Value
                IsDirty = True
            End Set
        End Property

        Public Property RemindMe() As Boolean
            Get
                Return m_blnRemindMe
            End Get
            Set(ByVal Value As Boolean)
                m_blnRemindMe = Value
                IsDirty = True
            End Set
        End Property

        Public Property MileageRate() As Decimal
            Get
                Return m_decMileageRate
            End Get
            Set(ByVal Value As Decimal)
                m_decMileageRate = Value
                IsDirty = True
            End Set
        End Property

        Public Property UserRate() As Decimal
            Get
                Return m_decUserRate
            End Get
            Set(ByVal Value As Decimal)
                m_decUserRate = Value
                IsDirty = True
            End Set
        End Property

        Public Property TodoID() As Integer
            Get
                Return m_intTodo_ID
            End Get
            Set(ByVal Value As Integer)
                m_intTodo_ID = Value
                IsDirty = True
            End Set
        End Property

        Public Property BillingInformation() As String
            Get
                ' The getter trims on read as well as on write. A value that reaches the field
                ' some other way is still returned without surrounding blanks.
                Return m_strBillingInformation.Trim
            End Get
            Set(ByVal Value As String)
                ' IIf evaluates both of its branches and returns Object, so Trim is bound late on
                ' whichever value it picks. A Nothing input becomes an empty string, and an input
                ' of "  abc " is stored as "abc".
                m_strBillingInformation = IIf(Value Is Nothing, "", Value).Trim
                IsDirty = True
            End Set
        End Property

        Public Property Milleage() As Double
            Get
                Return m_dblMilleage
            End Get
            Set(ByVal Value As Double)
                m_dblMilleage = Value
                IsDirty = True
            End Set
        End Property

        Public Property BillingHours() As Double
            Get
                Return m_dblBillingHours
            End Get
            Set(ByVal Value As Double)
                m_dblBillingHours = Value
                IsDirty = True
            End Set
        End Property

        Public Property TotalHours() As Double
            Get
                Return m_dblTotalHours
            End Get
            Set(ByVal Value As Double)
                m_dblTotalHours = Value
                IsDirty = True
            End Set
        End Property

        Public Property IsRead() As Boolean
            Get
                Return m_blnRead
            End Get
            Set(ByVal Value As Boolean)
                m_blnRead = Value
                IsDirty = True
            End Set
        End Property

        Public Property ForwardStatusID() As Integer
            Get
                Return m_intForwardStatus_ID
            End Get
            Set(ByVal Value As Integer)
                m_intForwardStatus_ID = Value
                IsDirty = True
            End Set
        End Property

        Public Property IsDeleted() As Boolean
            Get
                Return m_blnDeleted
            End Get
            Set(ByVal Value As Boolean)
                m_blnDeleted = Value
                IsDirty = True
            End Set
        End Property

        Public Property IsPrivateActivity() As Boolean
            Get
                Return m_blnPrivateActivity
            End Get
            Set(ByVal Value As Boolean)
                m_blnPrivateActivity = Value
                IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Priority is sent to the procedures as a TinyInt, a type that holds 0 to 255. Keep values
        ''' in that range.
        ''' </summary>
        Public Property Priority() As Integer
            Get
                Return m_intPriority
            End Get
            Set(ByVal Value As Integer)
                m_intPriority = Value
                IsDirty = True
            End Set
        End Property

        Public ReadOnly Property LastUpdateDate() As DateTime
            Get
                Return m_dtmLastUpdateDate
            End Get
        End Property

        Public Property CompletedDate() As DateTime
            Get
                Return m_dtmCompletedDate
            End Get
            Set(ByVal Value As DateTime)
                m_dtmCompletedDate = Value
                IsDirty = True
            End Set
        End Property


        Public Property ReminderTime() As DateTime
            Get
                Return m_dtmReminderTime
            End Get
            Set(ByVal Value As DateTime)
                m_dtmReminderTime = Value
                IsDirty = True
            End Set
        End Property

        Public Property ReminderDate() As DateTime
            Get
                Return m_dtmReminderDate
            End Get
            Set(ByVal Value As DateTime)
                m_dtmReminderDate = Value
                IsDirty = True
            End Set
        End Property

        Public Property DueTime() As DateTime
            Get
                Return m_dtmDueTime
            End Get
            Set(ByVal Value As DateTime)
                m_dtmDueTime = Value
                IsDirty = True
            End Set
        End Property

        Public Property DueDate() As DateTime
            Get
                Return m_dtmDueDate
            End Get
            Set(ByVal Value As DateTime)
                m_dtmDueDate = Value
                IsDirty = True
            End Set
        End Property

        Public Property StartDate() As DateTime
            Get
                Return m_dtmStartDate
            End Get
            Set(ByVal Value As DateTime)
                m_dtmStartDate = Value
                IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' The getter returns the field as it is. The setter stores Nothing as an empty string and
        ''' trims other values, the same as BillingInformation.
        ''' </summary>
        Public Property Description() As String
            Get
                Return m_strDescription
            End Get
            Set(ByVal Value As String)
                m_strDescription = IIf(Value Is Nothing, "", Value).Trim
                IsDirty = True
            End Set
        End Property

        Public Property ActivityTypeID() As Integer
            Get
                Return m_intActivityType_ID
            End Get
            Set(ByVal Value As Integer)
                m_intActivityType_ID = Value
                IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Nothing becomes an empty string here, so an activity with no parent is saved with ""
        ''' rather than Nothing. SupplierCLID follows the same rule.
        ''' </summary>
        Public Property ParentActivityID() As String
            Get
                Return m_strParentActivity_ID
            End Get
            Set(ByVal Value As String)
                m_strParentActivity_ID = IIf(Value Is Nothing, "", Value).Trim
                IsDirty = True
            End Set
        End Property

        Public Property SupplierCLID() As String
            Get
                Return m_strSupplier_CLID
            End Get
            Set(ByVal Value As String)
                m_strSupplier_CLID = IIf(Value Is Nothing, "", Value).Trim
                IsDirty = True
            End Set
        End Property

        Public ReadOnly Property CLID() As String
            Get
                Return m_strCLID
            End Get
        End Property

        Public ReadOnly Property UserCLID() As String
            Get
                Return m_strUser_Clid
            End Get
        End Property

        Public ReadOnly Property ActivityID() As String
            Get
                Return m_strActivity_ID
            End Get
        End Property

        ''' <summary>
        ''' This returns the user rate to store with an activity. A nonzero rate from the caller is
        ''' used as given; zero triggers a lookup of the userrate column in T_UsersGroups for the
        ''' given CLID. Neither ByRef argument is changed.
        ''' </summary>
        Private Function GetUserRate(ByRef UserRate As Decimal, ByRef User_Clid As String) As Decimal
            Dim dcmUserRate As Decimal = 0
            Try

                'Since merge fields are doubles, so if this is an import for a client,
                'we need to retieve the rate setup for the user
                If UserRate <> 0 Then
                    dcmUserRate = UserRate
                Else
                    With SQLFunctions
                        ' The CLID is put into the SQL text through PrepareGUIDForSP rather than
                        ' sent as a parameter. That is why GetDataSet is called with
                        ' CommandType.Text and Nothing for the parameter array.
                        Dim strSQL As String = "SELECT userrate From T_UsersGroups WHERE usergroup_clid = " & Data.SQLFunctions.PrepareGUIDForSP(User_Clid)
                        Dim objDataSet As DataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "")
                        ' The field is read only when HasData reports data for table index 0.
                        ' Otherwise the rate stays 0.
                        If Data.SQLFunctions.HasData(objDataSet, 0) Then
                            ' IIf evaluates both branches, so GetFieldValue runs twice. When the
                            ' field comes back as Nothing, the rate is 0; otherwise the value is
                            ' converted to Decimal on assignment.
                            dcmUserRate = IIf(Data.SQLFunctions.GetFieldValue(objDataSet, "UserRate") Is Nothing, 0, Data.SQLFunctions.GetFieldValue(objDataSet, "UserRate"))
                        Else
                            dcmUserRate = 0
                        End If
                    End With
                End If

            Catch eUnhandled As Exception
                ' The original exception is replaced by a plain Exception whose message is the
                ' full ToString text of the original, including its stack trace. The original type
                ' is not kept. Every method in this class that has a Try block rethrows the same
                ' way, so callers can only tell errors apart by their message text.
                Throw New System.Exception(eUnhandled.ToString)
            Finally
            End Try
            Return dcmUserRate
        End Function


        ''' <summary>
        ''' This mirrors GetUserRate for the MileageRate column. A nonzero rate from the caller is
        ''' returned as given, and zero triggers a read of the user's group row.
        ''' </summary>
        Private Function GetMileageRate(ByRef MileageRate As Decimal, ByRef User_Clid As String) As Decimal

            Dim dcmMileageRate As Decimal = 0
            Try

                'Since merge fields are doubles, so if this is an import for a client,
                'we need to retieve the rate setup for the user
                If MileageRate <> 0 Then
                    dcmMileageRate = MileageRate
                Else
                    With SQLFunctions
                        Dim strSQL As String = "SELECT MileageRate From T_UsersGroups WHERE usergroup_clid = " & Data.SQLFunctions.PrepareGUIDForSP(User_Clid)
                        Dim objDataSet As DataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "MileageRate")
                        ' The field is read whenever a DataSet object comes back, without the row
                        ' check that GetUserRate makes through HasData. A Nothing result from the
                        ' lookup still yields 0.
                        If Not objDataSet Is Nothing Then
                            dcmMileageRate = IIf(Data.SQLFunctions.GetFieldValue(objDataSet, "MileageRate") Is Nothing, 0, Data.SQLFunctions.GetFieldValue(objDataSet, "MileageRate"))
                        Else
                            dcmMileageRate = 0
                        End If
                    End With
                End If

            Catch eUnhandled As Exception
                Throw New System.Exception(eUnhandled.ToString)
            Finally
            End Try
            Return dcmMileageRate
        End Function

        ''' <summary>
        ''' This inserts a new activity through cs4_InsertActivity. Every column travels as its own
        ''' parameter, and omitted optional values go as their defaults: an empty string, 0, False,
        ''' -1 for the type, and DateTime.MinValue for dates. It returns True when InsertData
        ''' reports success and writes the new ID back into the ByRef Activity_ID.
        ''' </summary>
        Public Function CreateActivity(ByRef Activity_ID As String, _
                                       ByVal User_Clid As String, _
                                       Optional ByVal Clid As String = "", _
                                       Optional ByVal Supplier_CLID As String = "", _
                                       Optional ByVal ParentActivity_ID As String = "", _
                                       Optional ByVal ActivityType_ID As Integer = -1, _
                                       Optional ByVal Description As String = "", _
                                       Optional ByVal StartDate As DateTime = Nothing, _
                                       Optional ByVal DueDate As DateTime = Nothing, _
                                       Optional ByVal DueTime As DateTime = Nothing, _
                                       Optional ByVal ReminderDate As DateTime = Nothing, _
                                       Optional ByVal ReminderTime As DateTime = Nothing, _
                                       Optional ByVal CompletedDate As DateTime = Nothing, _
                                       Optional ByVal LastUpdateDate As DateTime = Nothing, _
                                       Optional ByVal Priority As Integer = 0, _
                                       Optional ByVal PrivateActivity As Boolean = False, _
                                       Optional ByVal Deleted As Boolean = False, _
                                       Optional ByVal ForwardStatus_ID As Integer = 0, _
                                       Optional ByVal fRead As Boolean = False, _
                                       Optional ByVal TotalHours As Double = 0, _
                                       Optional ByVal BillingHours As Double = 0, _
                                       Optional ByVal Milleage As Double = 0, _
                                       Optional ByVal BillingInformation As String = "", _
                                       Optional ByVal Todo_ID As Integer = 0, _
                                       Optional ByVal UserRate As Decimal = 0, _
                                       Optional ByVal MileageRate As Decimal = 0, _
                                       Optional ByVal RemindMe As Boolean = False, _
                                       Optional ByVal CheckPoint_ID As String = "", _
                                        Optional ByVal ClientWorkflow_ID As String = "") As Boolean

            Dim blnReturnCode As Boolean = False
            Try
                'Get the current usersrate and mileage rate
                Dim strUserRate As String = GetUserRate(UserRate, User_Clid).ToString
                Dim strMileageRate As String = GetMileageRate(MileageRate, User_Clid).ToString

                With SQLFunctions
                    ' The array size must equal the number of parameters filled below, indices 0
                    ' to 27. Adding a column means raising this count and appending a new index in
                    ' the same order the procedure expects.
                    InitializeIDbDataParamters(28)
                    ' Parameters are filled only for the SQL provider. For any other ProviderType
                    ' the array is left as InitializeIDbDataParamters set it up, and InsertData
                    ' still runs with it.
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = Data.SQLFunctions.InitializeParameter("@User_CLID", SqlDbType.NVarChar, 255, User_Clid)
                            IDBDataParameter(1) = Data.SQLFunctions.InitializeParameter("@CLID", SqlDbType.NVarChar, 255, Clid)
                            IDBDataParameter(2) = Data.SQLFunctions.InitializeParameter("@Supplier_CLID", SqlDbType.NVarChar, 255, Supplier_CLID)
                            IDBDataParameter(3) = Data.SQLFunctions.InitializeParameter("@ParentActivity_ID", SqlDbType.NVarChar, 255, ParentActivity_ID)
                            ' ActivityType_ID defaults to -1 when omitted, so an activity created
                            ' without a type is sent with -1, not 0.
                            IDBDataParameter(4) = Data.SQLFunctions.InitializeParameter("@ActivityType_ID", SqlDbType.Int, 4, ActivityType_ID)
                            IDBDataParameter(5) = Data.SQLFunctions.InitializeParameter("@Description", SqlDbType.NText, 16, Description)
                            ' Omitted date arguments default to Nothing, which for DateTime is
                            ' DateTime.MinValue. That value is sent to the procedure as it is, not
                            ' as a database null.
                            IDBDataParameter(6) = Data.SQLFunctions.InitializeParameter("@StartDate", SqlDbType.DateTime, 8, StartDate)
                            IDBDataParameter(7) = Data.SQLFunctions.InitializeParameter("@DueDate", SqlDbType.DateTime, 8, DueDate)
                            IDBDataParameter(8) = Data.SQLFunctions.InitializeParameter("@DueTime", SqlDbType.DateTime, 8, DueTime)
                            IDBDataParameter(9) = Data.SQLFunctions.InitializeParameter("@ReminderDate", SqlDbType.DateTime, 8, ReminderDate)
                            IDBDataParameter(10) = Data.SQLFunctions.InitializeParameter("@ReminderTime", SqlDbType.DateTime, 8, ReminderTime)
                            IDBDataParameter(11) = Data.SQLFunctions.InitializeParameter("@CompletedDate", SqlDbType.DateTime, 8, CompletedDate)
                            IDBDataParameter(12) = Data.SQLFunctions.InitializeParameter("@LastUpdateDate", SqlDbType.DateTime, 8, LastUpdateDate)
                            ' The TinyInt parameter holds 0 to 255, so Priority must stay in that
                            ' range.
                            IDBDataParameter(13) = Data.SQLFunctions.InitializeParameter("@Priority", SqlDbType.TinyInt, 1, Priority)
                            IDBDataParameter(14) = Data.SQLFunctions.InitializeParameter("@Private", SqlDbType.Bit, 1, PrivateActivity)
                            IDBDataParameter(15) = Data.SQLFunctions.InitializeParameter("@Deleted", SqlDbType.Bit, 1, Deleted)
                            IDBDataParameter(16) = Data.SQLFunctions.InitializeParameter("@ForwardStatus_ID", SqlDbType.Int, 4, ForwardStatus_ID)
                            IDBDataParameter(17) = Data.SQLFunctions.InitializeParameter("@fRead", SqlDbType.Bit, 1, fRead)
                            IDBDataParameter(18) = Data.SQLFunctions.InitializeParameter("@TotalHours", SqlDbType.Float, 8, TotalHours)
                            IDBDataParameter(19) = Data.SQLFunctions.InitializeParameter("@BillingHours", SqlDbType.Float, 8, BillingHours)
                            IDBDataParameter(20) = Data.SQLFunctions.InitializeParameter("@Milleage", SqlDbType.Float, 8, Milleage)

                            IDBDataParameter(21) = Data.SQLFunctions.InitializeParameter("@BillingInformation", SqlDbType.NVarChar, 255, BillingInformation)
                            IDBDataParameter(22) = Data.SQLFunctions.InitializeParameter("@Todo_ID", SqlDbType.Int, 4, Todo_ID)
                            ' Both rates are passed as the strings built at the start of the
                            ' method. The Decimal type on the parameter decides how the procedure
                            ' receives them.
                            IDBDataParameter(23) = Data.SQLFunctions.InitializeParameter("@UserRate", SqlDbType.Decimal, 8, strUserRate)
                            IDBDataParameter(24) = Data.SQLFunctions.InitializeParameter("@MileageRate", SqlDbType.Decimal, 8, strMileageRate)
                            IDBDataParameter(25) = Data.SQLFunctions.InitializeParameter("@RemindMe", SqlDbType.Bit, 1, RemindMe)
                            IDBDataParameter(26) = Data.SQLFunctions.InitializeParameter("@CheckPoint_ID", SqlDbType.NVarChar, 255, CheckPoint_ID)
                            IDBDataParameter(27) = Data.SQLFunctions.InitializeParameter("@ClientWorkflow_ID", SqlDbType.NVarChar, 255, ClientWorkflow_ID)


                    End Select

                    Dim objDataSet As DataSet = Nothing
                    ' objDataSet starts as Nothing and is read after InsertData returns. The ID of
                    ' the new row is expected to come back through it when the insert succeeds.
                    If InsertData(Token, CommandType.StoredProcedure, "cs4_InsertActivity", IDBDataParameter, objDataSet) Then
                        If SQLFunctions.HasData(objDataSet, 0) Then
                            ' Activity_ID is ByRef, so the caller's variable receives the new ID.
                            ' If no row comes back, the caller's variable keeps whatever it held
                            ' before the call.
                            Activity_ID = SQLFunctions.GetFieldValue(objDataSet, "ActivityID")
                        End If
                        ' Success follows only the InsertData result. True is returned even when
                        ' no ID row came back.
                        blnReturnCode = True
                    End If
                End With

            Catch eUnhandled As Exception
                Throw New System.Exception(eUnhandled.ToString)
            Finally
            End Try
            Return blnReturnCode
        End Function

        ''' <summary>
        ''' This gives callers the new ID as the return value instead of through a ByRef argument.
        ''' It forwards every argument to CreateActivity in the same order; Read fills
        ''' CreateActivity's fRead slot.
        ''' </summary>
        Public Function CreateActivity2(ByVal User_Clid As String, _
                                        Optional ByVal Clid As String = "", _
                                        Optional ByVal Supplier_CLID As String = "", _
                                        Optional ByVal ParentActivity_ID As String = "", _
                                        Optional ByVal ActivityType_ID As Integer = -1, _
                                        Optional ByVal Description As String = "", _
                                        Optional ByVal StartDate As DateTime = Nothing, _
                                        Optional ByVal DueDate As DateTime = Nothing, _
                                        Optional ByVal DueTime As DateTime = Nothing, _
                                        Optional ByVal ReminderDate As DateTime = Nothing, _
                                        Optional ByVal ReminderTime As DateTime = Nothing, _
                                        Optional ByVal CompletedDate As DateTime = Nothing, _
                                        Optional ByVal LastUpdateDate As DateTime = Nothing, _
                                        Optional ByVal Priority As Integer = 0, _
                                        Optional ByVal PrivateActivity As Boolean = False, _
                                        Optional ByVal Deleted As Boolean = False, _
                                        Optional ByVal ForwardStatus_ID As Integer = 0, _
                                        Optional ByVal Read As Boolean = False, _
                                        Optional ByVal TotalHours As Double = 0, _
                                        Optional ByVal BillingHours As Double = 0, _
                                        Optional ByVal Milleage As Double = 0, _
                                        Optional ByVal BillingInformation As String = "", _
                                        Optional ByVal Todo_ID As Integer = 0, _
                                        Optional ByVal UserRate As Decimal = 0, _
                                        Optional ByVal MileageRate As Decimal = 0, _
                                        Optional ByVal RemindMe As Boolean = False, _
                                        Optional ByVal CheckPoint_ID As String = "", _
                                        Optional ByVal ClientWorkflow_ID As String = "") As String

            Dim strReturnCode As String = ""
            ' This is left unassigned here, so it holds Nothing unless CreateActivity writes an ID
            ' into it.
            Dim strActivity_ID As String

            Try

                Dim x As String = CreateActivity(strActivity_ID, User_Clid, Clid, Supplier_CLID, ParentActivity_ID, ActivityType_ID, Description, StartDate, DueDate, DueTime, ReminderDate, ReminderTime, CompletedDate, LastUpdateDate, Priority, PrivateActivity, Deleted, ForwardStatus_ID, Read, TotalHours, BillingHours, Milleage, BillingInformation, Todo_ID, UserRate, MileageRate, RemindMe, CheckPoint_ID, ClientWorkflow_ID)

                ' The ID is returned whatever CreateActivity reported. If the insert produced no
                ' ID row, the method returns Nothing rather than an empty string.
                strReturnCode = strActivity_ID
            Catch eUnhandled As Exception
                Throw New System.Exception(eUnhandled.ToString)
            Finally

            End Try
            Return strReturnCode
        End Function

        ''' <summary>
        ''' This writes all columns of an existing activity through cs4_UpdateActivity. Every field
        ''' except the two workflow IDs is required, so callers must pass current values for fields
        ''' they mean to keep. The result is the string form of the UpdateData result.
        ''' </summary>
        Public Function UpdateActivity(ByVal Activity_ID As String, _
                                           ByVal User_Clid As String, _
                                           ByVal CLID As String, _
                                           ByVal Supplier_CLID As String, _
                                           ByVal ParentActivity_ID As String, _
                                           ByVal ActivityType_ID As Integer, _
                                           ByVal Description As String, _
                                           ByVal StartDate As DateTime, _
                                           ByVal DueDate As DateTime, _
                                           ByVal DueTime As DateTime, _
                                           ByVal ReminderDate As DateTime, _
                                           ByVal ReminderTime As DateTime, _
                                           ByVal CompletedDate As DateTime, _
                                           ByVal LastUpdateDate As DateTime, _
                                           ByVal Priority As Integer, _
                                           ByVal PrivateActivity As Boolean, _
                                           ByVal Deleted As Boolean, _
                                           ByVal ForwardStatus_ID As Integer, _
                                           ByVal Read As Boolean, _
                                           ByVal TotalHours As Double, _
                                           ByVal BillingHours As Double, _
                                           ByVal Milleage As Double, _
                                           ByVal BillingInformation As String, _
                                           ByVal Todo_ID As Integer, _
                                           ByVal UserRate As Decimal, _
                                           ByVal MileageRate As Decimal, _
                                           ByVal RemindMe As Boolean, _
                                           Optional ByVal CheckPoint_ID As String = "", _
                                           Optional ByVal ClientWorkflow_ID As String = "") As String

            Dim strReturnCode As String = ""
            Try
                ' As in CreateActivity, a zero user or mileage rate is replaced by the group's
                ' stored rate before the update. A record saved with a zero rate therefore picks
                ' up the group rate the next time it is written.
                Dim strUserRate As String = GetUserRate(UserRate, User_Clid).ToString
                Dim strMileageRate As String = GetMileageRate(MileageRate, User_Clid).ToString

                With SQLFunctions
                    ' There are 29 slots here, one more than the insert, because @Activity_ID
                    ' takes index 0. Every later parameter is shifted one place from its index in
                    ' CreateActivity.
                    InitializeIDbDataParamters(29)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = Data.SQLFunctions.InitializeParameter("@Activity_ID", SqlDbType.NVarChar, 255, Activity_ID)
                            IDBDataParameter(1) = Data.SQLFunctions.InitializeParameter("@User_CLID", SqlDbType.NVarChar, 255, User_Clid)
                            IDBDataParameter(2) = Data.SQLFunctions.InitializeParameter("@CLID", SqlDbType.NVarChar, 255, CLID)
                            IDBDataParameter(3) = Data.SQLFunctions.InitializeParameter("@Supplier_CLID", SqlDbType.NVarChar, 255, Supplier_CLID)
                            IDBDataParameter(4) = Data.SQLFunctions.InitializeParameter("@ParentActivity_ID", SqlDbType.NVarChar, 255, ParentActivity_ID)
                            IDBDataParameter(5) = Data.SQLFunctions.InitializeParameter("@ActivityType_ID", SqlDbType.Int, 4, ActivityType_ID)
                            IDBDataParameter(6) = Data.SQLFunctions.InitializeParameter("@Description", SqlDbType.NText, 16, Description)
                            IDBDataParameter(7) = Data.SQLFunctions.InitializeParameter("@StartDate", SqlDbType.DateTime, 8, StartDate)
                            IDBDataParameter(8) = Data.SQLFunctions.InitializeParameter("@DueDate", SqlDbType.DateTime, 8, DueDate)
                            IDBDataParameter(9) = Data.SQLFunctions.InitializeParameter("@DueTime", SqlDbType.DateTime, 8, DueTime)
                            IDBDataParameter(10) = Data.SQLFunctions.InitializeParameter("@ReminderDate", SqlDbType.DateTime, 8, ReminderDate)
                            IDBDataParameter(11) = Data.SQLFunctions.InitializeParameter("@ReminderTime", SqlDbType.DateTime, 8, ReminderTime)
                            IDBDataParameter(12) = Data.SQLFunctions.InitializeParameter("@CompletedDate", SqlDbType.DateTime, 8, CompletedDate)
                            IDBDataParameter(13) = Data.SQLFunctions.InitializeParameter("@LastUpdateDate", SqlDbType.DateTime, 8, LastUpdateDate)
                            IDBDataParameter(14) = Data.SQLFunctions.InitializeParameter("@Priority", SqlDbType.TinyInt, 1, Priority)
                            IDBDataParameter(15) = Data.SQLFunctions.InitializeParameter("@Private", SqlDbType.Bit, 1, PrivateActivity)
                            IDBDataParameter(16) = Data.SQLFunctions.InitializeParameter("@Deleted", SqlDbType.Bit, 1, Deleted)
                            IDBDataParameter(17) = Data.SQLFunctions.InitializeParameter("@ForwardStatus_ID", SqlDbType.Int, 4, ForwardStatus_ID)
                            IDBDataParameter(18) = Data.SQLFunctions.InitializeParameter("@fRead", SqlDbType.Bit, 1, Read)
                            IDBDataParameter(19) = Data.SQLFunctions.InitializeParameter("@TotalHours", SqlDbType.Float, 8, TotalHours)
                            IDBDataParameter(20) = Data.SQLFunctions.InitializeParameter("@BillingHours", SqlDbType.Float, 8, BillingHours)
                            IDBDataParameter(21) = Data.SQLFunctions.InitializeParameter("@Milleage", SqlDbType.Float, 8, Milleage)
                            IDBDataParameter(22) = Data.SQLFunctions.InitializeParameter("@BillingInformation", SqlDbType.NVarChar, 255, BillingInformation)
                            IDBDataParameter(23) = Data.SQLFunctions.InitializeParameter("@Todo_ID", SqlDbType.Int, 4, Todo_ID)
                            IDBDataParameter(24) = Data.SQLFunctions.InitializeParameter("@UserRate", SqlDbType.Decimal, 8, strUserRate)
                            IDBDataParameter(25) = Data.SQLFunctions.InitializeParameter("@MileageRate", SqlDbType.Decimal, 8, strMileageRate)
                            IDBDataParameter(26) = Data.SQLFunctions.InitializeParameter("@RemindMe", SqlDbType.Bit, 1, RemindMe)
                            IDBDataParameter(27) = Data.SQLFunctions.InitializeParameter("@CheckPoint_ID", SqlDbType.NVarChar, 255, CheckPoint_ID)
                            IDBDataParameter(28) = Data.SQLFunctions.InitializeParameter("@ClientWorkflow_ID", SqlDbType.NVarChar, 255, ClientWorkflow_ID)
                    End Select
                    ' UpdateData's result is converted to a string. Update then tests that string
                    ' in an If, where Visual Basic converts the text "True" or "False" back to a
                    ' Boolean.
                    strReturnCode = UpdateData(Token, CommandType.StoredProcedure, "cs4_UpdateActivity", IDBDataParameter).ToString
                End With

            Catch eUnhandled As Exception
                Throw New System.Exception(eUnhandled.ToString)
            Finally

            End Try
            Return strReturnCode
        End Function

        ''' <summary>
        ''' This fetches one activity by ID through cs4_GetActivity. Refresh calls it and reads the
        ''' row from the returned DataSet.
        ''' </summary>
        Public Function GetActivity(ByVal Activity_ID As String) As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                With SQLFunctions
                    InitializeIDbDataParamters(1)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = Data.SQLFunctions.InitializeParameter("@ID", SqlDbType.NVarChar, 255, Activity_ID)
                    End Select
                    ' The DataSet is returned as GetDataSet gives it, with no row check. Callers
                    ' such as Refresh test it with HasData before reading fields.
                    objDataSet = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetActivity", IDBDataParameter, "Activity")
                End With
            Catch eUnhandled As Exception
                Throw New System.Exception(eUnhandled.ToString)
            Finally
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' This returns the activities for one type through cs4_GetActivityByType.
        ''' </summary>
        Public Function GetActivityByType(ByVal ActivityType_ID As Integer) As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                With SQLFunctions
                    InitializeIDbDataParamters(1)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            ' The integer type ID is passed in an NVarChar parameter, so it
                            ' travels as its text form; for example, 3 is sent as "3".
                            IDBDataParameter(0) = Data.SQLFunctions.InitializeParameter("@ID", SqlDbType.NVarChar, 255, ActivityType_ID)
                    End Select
                    objDataSet = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetActivityByType", IDBDataParameter, "Activity")
                End With
            Catch eUnhandled As Exception
                Throw New System.Exception(eUnhandled.ToString)
            Finally
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' This returns the rows from cs4_GetTodaysActivities for a user. The optional CLID and
        ''' supplier CLID are sent as empty strings when omitted, and the procedure decides what an
        ''' empty value means.
        ''' </summary>
        Public Function GetTodaysActivities(ByVal User_Clid As String, Optional ByVal CLID As String = "", Optional ByVal Supplier_CLID As String = "") As DataSet

            Dim objDataSet As DataSet = Nothing
            Try
                With SQLFunctions
                    InitializeIDbDataParamters(3)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = Data.SQLFunctions.InitializeParameter("@User_Clid", SqlDbType.NVarChar, 255, User_Clid)
                            IDBDataParameter(1) = Data.SQLFunctions.InitializeParameter("@CLID", SqlDbType.NVarChar, 255, CLID)
                            IDBDataParameter(2) = Data.SQLFunctions.InitializeParameter("@Supplier_CLID", SqlDbType.NVarChar, 255, Supplier_CLID)
                    End Select
                    objDataSet = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetTodaysActivities", IDBDataParameter, "TodaysActivities")
                End With
            Catch eUnhandled As Exception
                Throw New System.Exception(eUnhandled.ToString)
            Finally
            End Try
            Return objDataSet

        End Function

        ''' <summary>
        ''' This has the same shape as GetTodaysActivities but calls cs4_GetOverdueActivities. The
        ''' same three parameters are sent, with empty strings for omitted filters.
        ''' </summary>
        Public Function GetOverdueActivities(ByVal User_Clid As String, Optional ByVal CLID As String = "", Optional ByVal Supplier_CLID As String = "") As DataSet

            Dim objDataSet As DataSet = Nothing
            Try
                With SQLFunctions
                    InitializeIDbDataParamters(3)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = Data.SQLFunctions.InitializeParameter("@User_Clid", SqlDbType.NVarChar, 255, User_Clid)
                            IDBDataParameter(1) = Data.SQLFunctions.InitializeParameter("@CLID", SqlDbType.NVarChar, 255, CLID)
                            IDBDataParameter(2) = Data.SQLFunctions.InitializeParameter("@Supplier_CLID", SqlDbType.NVarChar, 255, Supplier_CLID)
                    End Select
                    objDataSet = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetOverdueActivities", IDBDataParameter, "OverdueActivities")
                End With
            Catch eUnhandled As Exception
                Throw New System.Exception(eUnhandled.ToString)
            Finally
            End Try
            Return objDataSet

        End Function


        ''' <summary>
        ''' This has the same shape again and calls cs4_GetTodaysAndOverdueActivities.
        ''' </summary>
        Public Function GetTodaysAndOverdueActivities(ByVal User_Clid As String, Optional ByVal CLID As String = "", Optional ByVal Supplier_CLID As String = "") As DataSet

            Dim objDataSet As DataSet = Nothing
            Try
                With SQLFunctions
                    InitializeIDbDataParamters(3)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = Data.SQLFunctions.InitializeParameter("@User_Clid", SqlDbType.NVarChar, 255, User_Clid)
                            IDBDataParameter(1) = Data.SQLFunctions.InitializeParameter("@CLID", SqlDbType.NVarChar, 255, CLID)
                            IDBDataParameter(2) = Data.SQLFunctions.InitializeParameter("@Supplier_CLID", SqlDbType.NVarChar, 255, Supplier_CLID)
                    End Select
                    objDataSet = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetTodaysAndOverdueActivities", IDBDataParameter, "TodaysAndOverdueActivities")
                End With
            Catch eUnhandled As Exception
                Throw New System.Exception(eUnhandled.ToString)
            Finally
            End Try
            Return objDataSet

        End Function

        ''' <summary>
        ''' This has the same shape and calls cs4_GetAllOutstandingActivities. Omitted CLID and
        ''' supplier filters go as empty strings.
        ''' </summary>
        Public Function GetAllOutstandingActivities(ByVal User_Clid As String, Optional ByVal CLID As String = "", Optional ByVal Supplier_CLID As String = "") As DataSet

            Dim objDataSet As DataSet = Nothing
            Try
                With SQLFunctions
                    InitializeIDbDataParamters(3)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = Data.SQLFunctions.InitializeParameter("@User_Clid", SqlDbType.NVarChar, 255, User_Clid)
                            IDBDataParameter(1) = Data.SQLFunctions.InitializeParameter("@CLID", SqlDbType.NVarChar, 255, CLID)
                            IDBDataParameter(2) = Data.SQLFunctions.InitializeParameter("@Supplier_CLID", SqlDbType.NVarChar, 255, Supplier_CLID)
                    End Select
                    objDataSet = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetAllOutstandingActivities", IDBDataParameter, "OutstandingActivities")
                End With
            Catch eUnhandled As Exception
                Throw New System.Exception(eUnhandled.ToString)
            Finally
            End Try
            Return objDataSet

        End Function

        ''' <summary>
        ''' This builds SQL text against T_Activity instead of calling a procedure. It filters by
        ''' user, by optional contact and supplier, and optionally to incomplete rows only. It keeps
        ''' rows whose chosen date column lies between StartDate and EndDate, both ends inclusive,
        ''' and always leaves out rows with Deleted set.
        ''' </summary>
        Public Function GetSelectedDatesActivities(ByVal StartDate As DateTime, ByVal EndDate As DateTime, ByVal User_Clid As String, Optional ByVal Clid As String = "", Optional ByVal Supplier_CLID As String = "", Optional ByVal UseReminderDate As Boolean = False, Optional ByVal OnlyOutstanding As Boolean = False) As DataSet

            Dim objDataSet As DataSet = Nothing
            Try
                ' The range is tested against ReminderDate when UseReminderDate is True, and
                ' against DueDate otherwise.
                Dim strFieldDate As String = If(UseReminderDate, "ReminderDate", "DueDate")
                ' When OnlyOutstanding is True, rows with a CompletedDate are dropped. An activity
                ' counts as outstanding only while CompletedDate is null.
                Dim strOutstanding As String = If(OnlyOutstanding, "AND (CompletedDate is null)", "")
                ' A Clid that is empty or only blanks adds no condition. Any other value adds an
                ' AND clause on Clid. Clid must not be Nothing, because Trim is called on it.
                Dim strClid As String = If(Clid.Trim.Length = 0, "", "AND Clid = " & Data.SQLFunctions.PrepareGUIDForSP(Clid))
                ' Supplier_CLID follows the same rule as Clid: blanks mean no condition, and it
                ' must not be Nothing.
                Dim strSupplier_Clid As String = If(Supplier_CLID.Trim.Length = 0, "", "AND Supplier_CLID = " & Data.SQLFunctions.PrepareGUIDForSP(Supplier_CLID))
                ' Dates are formatted as yyyy-MM-dd HH:mm:ss on a 24-hour clock and quoted, so
                ' 3:05 pm becomes 15:05:00. An EndDate at midnight therefore leaves out that day's
                ' later rows. Empty optional clauses only add blank spaces to the text.
                Dim strSQL As String = "SELECT * FROM T_Activity WHERE User_Clid = " & Data.SQLFunctions.PrepareGUIDForSP(User_Clid) & " " & strClid & " " & strSupplier_Clid & " " & strOutstanding & " AND ( '" & Format(StartDate, "yyyy-MM-dd HH:mm:ss") & "' <= " & strFieldDate & ") AND ( '" & Format(EndDate, "yyyy-MM-dd HH:mm:ss") & "' >= " & strFieldDate & ") AND (Deleted = 0)"

                ' The filter values are already embedded in the SQL text, so no parameter array is
                ' passed.
                objDataSet = GetDataSet(Token, System.Data.CommandType.Text, strSQL, Nothing, "SelectedDatesActivities")
            Catch eUnhandled As Exception
                Throw New System.Exception(eUnhandled.ToString)
            Finally
            End Try
            Return objDataSet

        End Function

        ''' <summary>
        ''' This returns pending activities for one contact through
        ''' cs4_GetContactsPendingActivities. Here Clid is required and only the supplier CLID is
        ''' optional.
        ''' </summary>
        Public Function GetContactsPendingActivities(ByVal User_Clid As String, ByVal Clid As String, Optional ByVal Supplier_CLID As String = "") As DataSet

            Dim objDataSet As DataSet = Nothing
            Try
                With SQLFunctions
                    InitializeIDbDataParamters(3)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = Data.SQLFunctions.InitializeParameter("@User_Clid", SqlDbType.NVarChar, 255, User_Clid)
                            IDBDataParameter(1) = Data.SQLFunctions.InitializeParameter("@Clid", SqlDbType.NVarChar, 255, Clid)
                            IDBDataParameter(2) = Data.SQLFunctions.InitializeParameter("@Supplier_CLID", SqlDbType.NVarChar, 255, Supplier_CLID)
                    End Select
                    objDataSet = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetContactsPendingActivities", IDBDataParameter, "ContactsPendingActivities")
                End With
            Catch eUnhandled As Exception
                Throw New System.Exception(eUnhandled.ToString)
            Finally
            End Try
            Return objDataSet
        End Function


        ''' <summary>
        ''' This is the history counterpart of GetContactsPendingActivities. It calls
        ''' cs4_GetContactsHistoryOfActivities with the same three values.
        ''' </summary>
        Public Function GetContactsHistoryOfActivities(ByVal User_Clid As String, ByVal Clid As String, Optional ByVal Supplier_CLID As String = "") As DataSet

            Dim objDataSet As DataSet = Nothing
            Try
                With SQLFunctions
                    InitializeIDbDataParamters(3)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = Data.SQLFunctions.InitializeParameter("@User_Clid", SqlDbType.NVarChar, 255, User_Clid)
                            IDBDataParameter(1) = Data.SQLFunctions.InitializeParameter("@CLID", SqlDbType.NVarChar, 255, Clid)
                            IDBDataParameter(2) = Data.SQLFunctions.InitializeParameter("@Supplier_CLID", SqlDbType.NVarChar, 255, Supplier_CLID)
                    End Select
                    objDataSet = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetContactsHistoryOfActivities", IDBDataParameter, "ContactsHistoryOfActivities")
                End With
            Catch eUnhandled As Exception
                Throw New System.Exception(eUnhandled.ToString)
            Finally
            End Try
            Return objDataSet
        End Function


        ''' <summary>
        ''' This inserts a row through cs4_InsertActivityLink. The row ties an activity to a record
        ''' named by a table name and an ID field. It returns True when InsertData succeeds and
        ''' writes the new link ID into the ByRef ActivityLink_ID when a row comes back.
        ''' </summary>
        Public Function CreateActivityLink(ByRef ActivityLink_ID As String, ByVal Activity_ID As String, ByVal LinkTable As String, ByVal LinkIDField As String) As Boolean
            Dim blnReturnCode As Boolean = False
            Try
                With SQLFunctions
                    InitializeIDbDataParamters(3)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = Data.SQLFunctions.InitializeParameter("@Activity_ID", SqlDbType.NVarChar, 255, Activity_ID)
                            IDBDataParameter(1) = Data.SQLFunctions.InitializeParameter("@LinkTable", SqlDbType.NVarChar, 50, LinkTable)
                            ' LinkTable is sized to 50 characters and LinkIDField to 1000. Keep
                            ' values within those limits.
                            IDBDataParameter(2) = Data.SQLFunctions.InitializeParameter("@LinkIDField", SqlDbType.NVarChar, 1000, LinkIDField)
                    End Select
                    Dim objDataSet As DataSet = Nothing
                    If InsertData(Token, CommandType.StoredProcedure, "cs4_InsertActivityLink", IDBDataParameter, objDataSet) Then
                        If SQLFunctions.HasData(objDataSet, 0) Then
                            ' The new ID is read from the ActivityLink_ID field. If no row
                            ' returns, the caller's variable is left unchanged while the method
                            ' still reports success.
                            ActivityLink_ID = SQLFunctions.GetFieldValue(objDataSet, "ActivityLink_ID")
                        End If
                        blnReturnCode = True
                    End If
                End With
            Catch eUnhandled As Exception
                Throw New System.Exception(eUnhandled.ToString)
            Finally
            End Try
            Return blnReturnCode
        End Function

        ''' <summary>
        ''' This returns the new link ID as a value. The local variable starts as Nothing, so
        ''' Nothing is returned when the insert yields no ID row.
        ''' </summary>
        Public Function CreateActivityLink2(ByVal Activity_ID As String, ByVal LinkTable As String, ByVal LinkIDField As String) As String
            Dim strReturnCode As String = ""
            Dim strActivityLink_ID As String

            Try
                Dim x As String = CreateActivityLink(strActivityLink_ID, Activity_ID, LinkTable, LinkIDField)
                strReturnCode = strActivityLink_ID
            Catch eUnhandled As Exception
                Throw New System.Exception(eUnhandled.ToString)
            Finally

            End Try
            Return strReturnCode
        End Function

        ''' <summary>
        ''' This fetches one link row by its ID through cs4_GetActivityLink.
        ''' </summary>
        Public Function GetActivityLink(ByVal ActivityLink_ID As String) As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                With SQLFunctions
                    InitializeIDbDataParamters(1)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = Data.SQLFunctions.InitializeParameter("@ID", SqlDbType.NVarChar, 255, ActivityLink_ID)
                    End Select
                    objDataSet = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetActivityLink", IDBDataParameter, "ActivityLink")
                End With
            Catch eUnhandled As Exception
                Throw New System.Exception(eUnhandled.ToString)
            Finally
            End Try
            Return objDataSet
        End Function

        ''' <summary>
        ''' This rewrites all three fields of an existing link through cs4_UpdateActivityLink. It
        ''' returns UpdateData's result directly as a Boolean, unlike UpdateActivity, which returns
        ''' a string.
        ''' </summary>
        Public Function UpdateActivityLink(ByVal ActivityLink_ID As String, ByVal Activity_ID As String, ByVal LinkTable As String, ByVal LinkIDField As String) As Boolean
            Dim blnReturnCode As Boolean = False
            Try
                With SQLFunctions
                    InitializeIDbDataParamters(4)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = Data.SQLFunctions.InitializeParameter("@ActivityLink_ID", SqlDbType.NVarChar, 255, ActivityLink_ID)
                            IDBDataParameter(1) = Data.SQLFunctions.InitializeParameter("@Activity_ID", SqlDbType.NVarChar, 255, Activity_ID)
                            IDBDataParameter(2) = Data.SQLFunctions.InitializeParameter("@LinkTable", SqlDbType.NVarChar, 50, LinkTable)
                            IDBDataParameter(3) = Data.SQLFunctions.InitializeParameter("@LinkIDField", SqlDbType.NVarChar, 1000, LinkIDField)
                    End Select
                    blnReturnCode = UpdateData(Token, CommandType.StoredProcedure, "cs4_UpdateActivityLink", IDBDataParameter)
                End With
            Catch eUnhandled As Exception
                Throw New System.Exception(eUnhandled.ToString)
            Finally
            End Try
            Return blnReturnCode
        End Function

        ''' <summary>
        ''' This copies the loaded row into the object. Most values go through the property setters,
        ''' so the string normalization applies and IsDirty ends up True. Refresh must clear the
        ''' flag afterwards. The method returns True only when every assignment completes; any
        ''' failure is rethrown.
        ''' </summary>
        Private Function SetPropertyValues(ByVal objDataSet As DataSet) As Boolean
            Dim blnReturnCode As Boolean = False
            Try
                With SQLFunctions

                    ' The user CLID, CLID and last-update date have no setters. They are written
                    ' straight to their fields, which does not touch IsDirty.
                    m_strUser_Clid = SQLFunctions.GetFieldValue(objDataSet, "User_Clid")
                    m_strCLID = SQLFunctions.GetFieldValue(objDataSet, "CLID")
                    ' ToString is called on the fetched value before the setter trims it.
                    ' Description, CheckPointID and ClientWorkflowID are read the same way.
                    SupplierCLID = SQLFunctions.GetFieldValue(objDataSet, "Supplier_CLID").ToString
                    ParentActivityID = SQLFunctions.GetFieldValue(objDataSet, "ParentActivity_ID")
                    ActivityTypeID = SQLFunctions.GetFieldValue(objDataSet, "ActivityType_ID", True)
                    Description = SQLFunctions.GetFieldValue(objDataSet, "Description").ToString
                    StartDate = SQLFunctions.GetFieldValue(objDataSet, "StartDate")
                    DueDate = SQLFunctions.GetFieldValue(objDataSet, "DueDate")
                    DueTime = SQLFunctions.GetFieldValue(objDataSet, "DueTime")
                    ReminderDate = SQLFunctions.GetFieldValue(objDataSet, "ReminderDate")
                    ReminderTime = SQLFunctions.GetFieldValue(objDataSet, "ReminderTime")
                    CompletedDate = SQLFunctions.GetFieldValue(objDataSet, "CompletedDate")
                    ' The read-only LastUpdateDate is loaded into its field here. This is the
                    ' value Update sends back.
                    m_dtmLastUpdateDate = SQLFunctions.GetFieldValue(objDataSet, "LastUpdateDate")
                    Priority = SQLFunctions.GetFieldValue(objDataSet, "Priority")
                    IsPrivateActivity = SQLFunctions.GetFieldValue(objDataSet, "Private")
                    IsDeleted = SQLFunctions.GetFieldValue(objDataSet, "Deleted")
                    ForwardStatusID = SQLFunctions.GetFieldValue(objDataSet, "ForwardStatus_ID")
                    IsRead = SQLFunctions.GetFieldValue(objDataSet, "fRead")
                    TotalHours = SQLFunctions.GetFieldValue(objDataSet, "TotalHours")
                    BillingHours = SQLFunctions.GetFieldValue(objDataSet, "BillingHours")
                    Milleage = SQLFunctions.GetFieldValue(objDataSet, "Milleage")
                    ' The value is trimmed with the Visual Basic Trim function. The
                    ' BillingInformation setter then trims it a second time.
                    BillingInformation = Trim(SQLFunctions.GetFieldValue(objDataSet, "BillingInformation")).ToString
                    TodoID = SQLFunctions.GetFieldValue(objDataSet, "Todo_ID")
                    ' The stored rates are loaded as they are. A stored zero is replaced by the
                    ' group rate only when Update passes it through UpdateActivity.
                    UserRate = SQLFunctions.GetFieldValue(objDataSet, "UserRate")
                    MileageRate = SQLFunctions.GetFieldValue(objDataSet, "MileageRate")
                    RemindMe = SQLFunctions.GetFieldValue(objDataSet, "RemindMe")
                    CheckPointID = SQLFunctions.GetFieldValue(objDataSet, "CheckPoint_ID").ToString
                    ClientWorkflowID = SQLFunctions.GetFieldValue(objDataSet, "ClientWorkflow_ID").ToString

                    blnReturnCode = True
                End With
            Catch eUnhandled As Exception
                Throw New System.Exception(eUnhandled.ToString)
            Finally

            End Try
            Return blnReturnCode
        End Function

        '----------------------------------------------------------------------------------
        '                       G E T   D A T A   M E T H O D S
        '----------------------------------------------------------------------------------
        Public Overloads Function Refresh(ByVal Activity_ID As String) As Boolean
            ' This reloads the object from the database by ID. It returns True only when a row was
            ' found and every property was set. On success the object is left clean, so a
            ' following Update does nothing until a property is assigned.
            Dim objDataSet As DataSet = Nothing
            Dim blnReturnCode As Boolean
            Try
                blnReturnCode = False
                ' The ID is stored before the lookup and is not reset on failure. After a Refresh
                ' that finds nothing, ActivityID still holds the requested ID while the other
                ' fields keep their earlier values.
                m_strActivity_ID = Activity_ID
                objDataSet = GetActivity(Activity_ID)

                ' If no row comes back, SetPropertyValues is skipped and the method returns False
                ' without raising an error.
                If SQLFunctions.HasData(objDataSet, 0) Then
                    If SetPropertyValues(objDataSet) Then
                        ' The flag must be cleared here because the setters called in
                        ' SetPropertyValues set it. Without this step, every freshly loaded object
                        ' would look changed.
                        IsDirty = False
                        blnReturnCode = True
                    End If
                End If
            Catch eUnhandled As Exception
                Throw New System.Exception(eUnhandled.ToString)
            Finally

            End Try
            Return blnReturnCode
        End Function

        '----------------------------------------------------------------------------------
        '                       S E T   D A T A   M E T H O D S
        '----------------------------------------------------------------------------------
        Public Overloads Function Update() As Boolean
            ' This writes the object back only when a property has been assigned since the last
            ' load or save. For a clean object it returns False without a database call, so False
            ' does not always mean a failure.
            Dim blnReturnCode As Boolean = False
            Try
                If IsDirty Then

                    ' Every current property value is sent, including the read-only IDs and
                    ' LastUpdateDate. Zero rates are replaced by the group rates inside
                    ' UpdateActivity. The object's own rate properties keep their zero values,
                    ' because UpdateActivity does not write the resolved rates back.
                    If UpdateActivity(ActivityID, _
                                      UserCLID, _
                                      CLID, _
                                      SupplierCLID, _
                                      ParentActivityID, _
                                      ActivityTypeID, _
                                      Description, _
                                      StartDate, _
                                      DueDate, _
                                      DueTime, _
                                      ReminderDate, _
                                      ReminderTime, _
                                      CompletedDate, _
                                      LastUpdateDate, _
                                      Priority, _
                                      IsPrivateActivity, _
                                      IsDeleted, _
                                      ForwardStatusID, _
                                      IsRead, _
                                      TotalHours, _
                                      BillingHours, _
                                      Milleage, _
                                      BillingInformation, _
                                      TodoID, _
                                      UserRate, _
                                      MileageRate, _
                                      RemindMe, _
                                      CheckPointID, _
                                      ClientWorkflowID) Then
                        ' The dirty flag is cleared only when the update reports success. After a
                        ' failed write, the object still counts as changed and a later Update will
                        ' try again.
                        IsDirty = False
                        blnReturnCode = True
                    End If
                End If

            Catch eUnhandled As Exception
                Throw New System.Exception(eUnhandled.ToString)
            Finally

            End Try
            Return blnReturnCode
        End Function

        ''' <summary>
        ''' The token and trace flag go to the DataServices base constructor. Token is the value
        ''' passed to every GetDataSet, InsertData and UpdateData call in this class.
        ''' </summary>
        Public Sub New(ByVal Token As String, ByVal LogTrace As Boolean)
            MyBase.New(Token, LogTrace)
        End Sub

    End Class

End Namespace
