' Address holds one client address in memory and saves it through the stored procedures
' cs4_InsertAddress, cs4_UpdateAddress, cs4_DeleteAddress and cs4_GetAddresses, using the data
' helpers it inherits from DataServices. Each constructor seeds AddressID with a new GUID. After
' that, Refresh loads an existing row through GetAddresses and SetPropertyValues, or the caller
' sets properties, and every setter raises IsDirty. Update then picks UpdateAddress or
' CreateAddress by ClassMode and passes ParentKey as the client key. Every data method fills the
' shared IDBDataParameter array only for the SQL provider. It then calls the transactional or
' Token-based overload depending on UseTransactions, and rewraps any failure as a plain Exception
' carrying the original's full text.
#Region "imports"

Imports System.Data.SqlClient

Imports Spotlight.Diagnostics
Imports Spotlight.Data

#End Region

#Region "Spotlight.ClientServices.Client.Address"

Namespace ClientServices.Client

''' <summary>
''' The Serializable attribute lets instances be serialized with their field values, including the
''' dirty state and ID kept by the base class.
''' </summary>
<Serializable()> Public Class Address
    Inherits Spotlight.Data.DataServices


#Region "Address"

#Region "Private Vars"

    ''' <summary>
    ''' Record key. Both constructors seed it with a GUID string; Refresh and SetPropertyValues
    ''' overwrite it. No property setter changes it, because AddressID is read-only.
    ''' </summary>
    Private m_strAddressID As String
    Private m_strState As String
    Private m_strLine_1 As String
    Private m_strLine_2 As String
    Private m_strLine_3 As String
    Private m_strSuburb As String
    Private m_strCountryID As String
    Private m_blnMailMerge As Boolean
    Private m_strPostalCode As String
    ''' <summary>
    ''' Holds Date's default value until a date is set or loaded; SetPropertyValues puts it back to
    ''' that default when the column is NULL.
    ''' </summary>
    Private m_dtmOccupationDate As Date
    Private m_intAddressType_ID As Integer

#End Region

#Region "Properties"

    Public Property State() As String
        Get
            State = m_strState
        End Get
        Set(ByVal Value As String)
            ' Trims the value before storing it; like every setter here, it raises IsDirty even
            ' when the new value equals the old one.
            m_strState = Value.Trim
            IsDirty = True
        End Set
    End Property
    Public Property CountryID() As String
        Get
            CountryID = m_strCountryID
        End Get
        Set(ByVal Value As String)
            ' IIf returns Object, so Trim is bound at run time on either the empty string or the
            ' value; for example, "  AU " is stored as "AU".
            m_strCountryID = IIf(Value Is Nothing, "", Value).Trim
            IsDirty = True
        End Set
    End Property
    Public Property OccupationDate() As Date
        Get
            OccupationDate = m_dtmOccupationDate
        End Get
        Set(ByVal Value As Date)
            m_dtmOccupationDate = Value
            IsDirty = True
        End Set
    End Property
    Public Property MailMerge() As Boolean
        Get
            MailMerge = m_blnMailMerge
        End Get
        Set(ByVal Value As Boolean)
            m_blnMailMerge = Value
            IsDirty = True
        End Set
    End Property
    Public Property PostalCode() As String
        Get
            PostalCode = m_strPostalCode
        End Get
        Set(ByVal Value As String)
            ' Nothing becomes an empty string, so the field never holds Nothing after a set; "
            ' 2000 " is stored as "2000".
            m_strPostalCode = IIf(Value Is Nothing, "", Value).Trim
            IsDirty = True
        End Set
    End Property
    Public Property Suburb() As String
        Get
            Suburb = m_strSuburb
        End Get
        Set(ByVal Value As String)
            m_strSuburb = IIf(Value Is Nothing, "", Value).Trim
            IsDirty = True
        End Set
    End Property
    Public Property Line3() As String
        Get
            Line3 = m_strLine_3
        End Get
        Set(ByVal Value As String)
            m_strLine_3 = IIf(Value Is Nothing, "", Value).Trim
            IsDirty = True
        End Set
    End Property
    Public Property Line2() As String
        Get
            Line2 = m_strLine_2
        End Get
        Set(ByVal Value As String)
            m_strLine_2 = IIf(Value Is Nothing, "", Value).Trim
            IsDirty = True
        End Set
    End Property
    Public Property Line1() As String
        Get
            Line1 = m_strLine_1
        End Get
        Set(ByVal Value As String)
            m_strLine_1 = IIf(Value Is Nothing, "", Value).Trim
            IsDirty = True
        End Set
    End Property
    Public Property AddressTypeID() As Integer
        Get
            AddressTypeID = m_intAddressType_ID
        End Get
        Set(ByVal Value As Integer)
            m_intAddressType_ID = Value
            IsDirty = True
        End Set
    End Property
    ''' <summary>
    ''' Read-only, so external code cannot retarget the object; only the constructors, Refresh and
    ''' SetPropertyValues change the backing field.
    ''' </summary>
    Public ReadOnly Property AddressID() As String
        Get
            AddressID = m_strAddressID
        End Get
    End Property

#End Region

#Region "Functions"

    Public Function CreateAddress2(ByVal CLID As String, _
                                  Optional ByVal AddressType_ID As Integer = -1, _
                                  Optional ByVal Line_1 As String = "", _
                                  Optional ByVal Line_2 As String = "", _
                                  Optional ByVal Line_3 As String = "", _
                                  Optional ByVal Suburb As String = "", _
                                  Optional ByVal PostalCode As String = "", _
                                  Optional ByVal MailMerge As Boolean = False, _
                                  Optional ByVal OccupationDate As Date = Nothing, _
                                  Optional ByVal CountryID As String = "", _
                                  Optional ByVal State As String = "") As String

        Dim strReturn As String = ""
        Dim strAddress_ID As String

        Try
            LoggerFunctions.TraceLog(Me, "Spotlight.ClientServices.Address.CreateAddress2")

            ' strAddress_ID goes ByRef, so CreateAddress can replace it with the key the procedure
            ' returns.
            Dim blnSuccess As Boolean = CreateAddress(CLID, strAddress_ID, AddressType_ID, Line_1, Line_2, Line_3, Suburb, PostalCode, MailMerge, OccupationDate, CountryID, State)

            Dim sTEST2 As String = blnSuccess.ToString()

            strReturn = strAddress_ID

        Catch excError As Exception

            ' Rewrapping keeps the original type and stack only as text in the message, so callers
            ' can catch just Exception.
            Throw New Exception(excError.ToString())

        End Try

        Return strReturn

    End Function

    Public Function CreateAddress(ByVal CLID As String, ByRef Address_ID As String, _
                                  Optional ByVal AddressType_ID As Integer = -1, _
                                  Optional ByVal Line_1 As String = "", _
                                  Optional ByVal Line_2 As String = "", _
                                  Optional ByVal Line_3 As String = "", _
                                  Optional ByVal Suburb As String = "", _
                                  Optional ByVal PostalCode As String = "", _
                                  Optional ByVal MailMerge As Boolean = False, _
                                  Optional ByVal OccupationDate As Date = Nothing, _
                                  Optional ByVal CountryID As String = "", _
                                  Optional ByVal State As String = "") As Boolean

        Dim objDataSet As DataSet = Nothing
        Dim blnTransactionSuccess As Boolean = False
        Dim blnSuccess As Boolean = False

        Try
            LoggerFunctions.TraceLog(Me, "Spotlight.ClientServices.Address.CreateAddress")

            With SQLFunctions

                'Initialise parameters
                InitializeIDbDataParamters(12)

                'load parameters with values
                Select Case ProviderType
                    Case ProviderType.SQL
                        ' Key parameters are VarChar 255, so a 36-character GUID string from the
                        ' constructor fits; address lines are limited to 30 and suburb and postal
                        ' code to 25.
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@PKID", _
                            System.Data.SqlDbType.VarChar, 255, Address_ID)

                        IDBDataParameter(1) = SQLFunctions.InitializeParameter("@CLID", _
                            System.Data.SqlDbType.VarChar, 255, CLID)

                        IDBDataParameter(2) = SQLFunctions.InitializeParameter("@AddType_ID", _
                            System.Data.SqlDbType.Int, 4, AddressType_ID)

                        IDBDataParameter(3) = SQLFunctions.InitializeParameter("@szLine_1", _
                            System.Data.SqlDbType.VarChar, 30, Line_1)

                        IDBDataParameter(4) = SQLFunctions.InitializeParameter("@szLine_2", _
                            System.Data.SqlDbType.VarChar, 30, Line_2)

                        IDBDataParameter(5) = SQLFunctions.InitializeParameter("@szLine_3", _
                            System.Data.SqlDbType.VarChar, 30, Line_3)

                        IDBDataParameter(6) = SQLFunctions.InitializeParameter("@szSuburb", _
                            System.Data.SqlDbType.VarChar, 25, Suburb)

                        IDBDataParameter(7) = SQLFunctions.InitializeParameter("@szPostalCode", _
                            System.Data.SqlDbType.VarChar, 25, PostalCode)

                        IDBDataParameter(8) = SQLFunctions.InitializeParameter("@fMailMerge", _
                            System.Data.SqlDbType.Int, 4, MailMerge)

                        ' An omitted OccupationDate arrives as Date's default value and is passed
                        ' on unchanged.
                        IDBDataParameter(9) = SQLFunctions.InitializeParameter("@OccupationDate", _
                            System.Data.SqlDbType.DateTime, 8, OccupationDate)

                        IDBDataParameter(10) = SQLFunctions.InitializeParameter("@CountryID", _
                                            System.Data.SqlDbType.VarChar, 255, CountryID)

                        IDBDataParameter(11) = SQLFunctions.InitializeParameter("@State", _
                                            System.Data.SqlDbType.VarChar, 255, State)

                End Select

                'Insert data returning transaction success flag
                If UseTransactions = True Then
                    ' With UseTransactions the overload without Token is used; otherwise Token is
                    ' passed explicitly. The same choice is repeated in every data method here.
                    blnTransactionSuccess = InsertData(CommandType.StoredProcedure, _
                    "cs4_InsertAddress", IDBDataParameter, objDataSet)
                Else
                    blnTransactionSuccess = InsertData(Token, CommandType.StoredProcedure, "cs4_InsertAddress", _
                    IDBDataParameter, objDataSet)
                End If

                'Get the record ID
                If blnTransactionSuccess = True Then

                    ' The ID is read only when HasData reports data in table 0, which guards
                    ' GetFieldValue against an empty result.
                    If SQLFunctions.HasData(objDataSet, 0) = True Then
                        Address_ID = SQLFunctions.GetFieldValue(objDataSet, "Address_ID").ToString
                    End If

                    'Return true
                    blnSuccess = True

                End If

            End With

        Catch excError As Exception

            Throw New Exception(excError.ToString)

        End Try

        Return blnSuccess

    End Function
    ''' <summary>
    ''' Writes every field of an existing row keyed by Address_ID; CountryID and State are optional,
    ''' so leaving them out sends empty strings for those columns.
    ''' </summary>
    Public Function UpdateAddress(ByVal CLID As String, ByVal Address_ID As String, ByVal AddressType_ID As Integer, ByVal Line_1 As String, _
                                  ByVal Line_2 As String, ByVal Line_3 As String, ByVal Suburb As String, ByVal PostalCode As String, _
                                  ByVal MailMerge As Boolean, ByVal OccupationDate As Date, Optional ByVal CountryID As String = "", _
                                  Optional ByVal State As String = "") As Boolean

        Dim blnSuccess As Boolean = False

        Try
            LoggerFunctions.TraceLog(Me, "Spotlight.ClientServices.Address.UpdateAddress")

            With SQLFunctions

                'Initialise parameters
                InitializeIDbDataParamters(12)

                'load parameters with values
                Select Case ProviderType
                    Case ProviderType.SQL
                        ' The key is named @Address_ID here but @PKID in CreateAddress; each name
                        ' must match its own procedure.
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@Address_ID", _
                            System.Data.SqlDbType.VarChar, 255, Address_ID)

                        IDBDataParameter(1) = SQLFunctions.InitializeParameter("@CLID", _
                            System.Data.SqlDbType.VarChar, 255, CLID)

                        IDBDataParameter(2) = SQLFunctions.InitializeParameter("@AddType_ID", _
                            System.Data.SqlDbType.Int, 4, AddressType_ID)

                        IDBDataParameter(3) = SQLFunctions.InitializeParameter("@szLine_1", _
                            System.Data.SqlDbType.VarChar, 30, Line_1)

                        IDBDataParameter(4) = SQLFunctions.InitializeParameter("@szLine_2", _
                            System.Data.SqlDbType.VarChar, 30, Line_2)

                        IDBDataParameter(5) = SQLFunctions.InitializeParameter("@szLine_3", _
                            System.Data.SqlDbType.VarChar, 30, Line_3)

                        IDBDataParameter(6) = SQLFunctions.InitializeParameter("@szSuburb", _
                            System.Data.SqlDbType.VarChar, 25, Suburb)

                        IDBDataParameter(7) = SQLFunctions.InitializeParameter("@szPostalCode", _
                            System.Data.SqlDbType.VarChar, 25, PostalCode)

                        ' MailMerge goes as a Bit of size 1 in this method.
                        IDBDataParameter(8) = SQLFunctions.InitializeParameter("@fMailMerge", _
                            System.Data.SqlDbType.Bit, 1, MailMerge)

                        IDBDataParameter(9) = SQLFunctions.InitializeParameter("@OccupationDate", _
                            System.Data.SqlDbType.DateTime, 8, OccupationDate)

                        IDBDataParameter(10) = SQLFunctions.InitializeParameter("@CountryID", _
                                            System.Data.SqlDbType.VarChar, 255, CountryID)

                        IDBDataParameter(11) = SQLFunctions.InitializeParameter("@State", _
                                                        System.Data.SqlDbType.VarChar, 255, State)

                End Select

                'Update data returning success flag
                If UseTransactions = True Then
                    ' The result is UpdateData's flag as returned; nothing here checks how many
                    ' rows were affected.
                    blnSuccess = UpdateData(CommandType.StoredProcedure, "cs4_UpdateAddress", IDBDataParameter)
                Else
                    blnSuccess = UpdateData(Token, CommandType.StoredProcedure, "cs4_UpdateAddress", IDBDataParameter)
                End If

            End With

        Catch excError As Exception

            Throw New Exception(excError.ToString)

        End Try

        Return blnSuccess

    End Function
    Public Function DeleteAddress(Optional ByVal Address_ID As String = "") As Boolean
        Dim blnSuccess As Boolean = False

        Try
            LoggerFunctions.TraceLog(Me, "Spotlight.ClientServices.Address.DeleteAddress")

            With SQLFunctions

                'Initialise parameters
                InitializeIDbDataParamters(1)

                'sql server database
                Select Case ProviderType
                    Case ProviderType.SQL
                        ' One parameter, matching the count of 1 initialised above.
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@Address_ID", _
                            System.Data.SqlDbType.VarChar, 255, Address_ID)
                End Select

                'Deletes data returning success flag
                If UseTransactions = True Then
                    ' The delete goes through UpdateData because it is a non-query stored
                    ' procedure call, just like the update.
                    blnSuccess = UpdateData(CommandType.StoredProcedure, "cs4_DeleteAddress", IDBDataParameter)
                Else
                    blnSuccess = UpdateData(Token, CommandType.StoredProcedure, "cs4_DeleteAddress", _
                    IDBDataParameter)
                End If


            End With

        Catch excError As Exception

            Throw New Exception(excError.ToString)

        End Try

        Return blnSuccess

    End Function
    Public Function GetAddresses(Optional ByVal AddressID As String = "0") As DataSet

        Dim objDataSet As DataSet = Nothing

        Try

            LoggerFunctions.TraceLog(Me, "Spotlight.ClientServices.Address.GetAddresses")

            With SQLFunctions

                'Initialise parameters
                InitializeIDbDataParamters(2)

                'initialise data base information
                Select Case ProviderType
                    Case ProviderType.SQL
                        ' ParentKey comes from the base class, so the lookup is scoped to the
                        ' owner the object was constructed for.
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@ID", _
                                        System.Data.SqlDbType.VarChar, 255, ParentKey)

                        IDBDataParameter(1) = SQLFunctions.InitializeParameter("@AddressID", _
                                        System.Data.SqlDbType.VarChar, 255, AddressID)
                End Select

                'Get the data into a dataset
                If UseTransactions = True Then
                    objDataSet = GetDataSet(CommandType.StoredProcedure, "cs4_GetAddresses", IDBDataParameter, "Address")
                Else
                    objDataSet = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetAddresses", _
                    IDBDataParameter, "Address")
                End If

            End With

        Catch ex As Exception

            Throw New Exception(ex.ToString)

        End Try

        Return objDataSet

    End Function
    ''' <summary>
    ''' Copies one DataRow into the object. Apart from the key, it goes through the property
    ''' setters, so strings are trimmed and Nothing becomes empty. At the end it clears IsDirty and
    ''' sets ClassMode to Edit, so the next Update calls UpdateAddress rather than CreateAddress.
    ''' </summary>
    Friend Function SetPropertyValues(ByVal objDataRow As DataRow) As Boolean

        Dim blnSuccess As Boolean = False

        Try
            LoggerFunctions.TraceLog(Me, "Spotlight.ClientServices.Address.SetProperyValues")

            With SQLFunctions
                ' Set on the field directly because the AddressID property has no setter.
                m_strAddressID = SQLFunctions.GetFieldValue(objDataRow, "Address_ID").ToString
                AddressTypeID = SQLFunctions.GetFieldValue(objDataRow, "AddType_ID", True)
                Line1 = SQLFunctions.GetFieldValue(objDataRow, "szLine_1")
                Line2 = SQLFunctions.GetFieldValue(objDataRow, "szLine_2")
                Line3 = SQLFunctions.GetFieldValue(objDataRow, "szLine_3")
                Suburb = SQLFunctions.GetFieldValue(objDataRow, "szSuburb")
                PostalCode = SQLFunctions.GetFieldValue(objDataRow, "szPostalCode")
                ' The field value is converted implicitly to Boolean by the MailMerge setter.
                MailMerge = SQLFunctions.GetFieldValue(objDataRow, "fMailMerge")
                ' A NULL date resets OccupationDate to Date's default, so no earlier value is kept
                ' after Refresh.
                If Not (objDataRow.Item("OccupationDate") Is System.DBNull.Value) Then
                    ' The column is tested on the row itself before GetFieldValue is called, so
                    ' CType only ever sees a non-null value.
                    OccupationDate = CType(SQLFunctions.GetFieldValue(objDataRow, "OccupationDate"), Date)
                Else
                    OccupationDate = Nothing
                End If
                ' Read from column Country_ID, while the procedures take the parameter @CountryID.
                CountryID = SQLFunctions.GetFieldValue(objDataRow, "Country_ID", True).ToString
                State = SQLFunctions.GetFieldValue(objDataRow, "State").ToString

                'reset dirty flags
                IsDirty = False
                ' Marks the object as backed by an existing row; Update relies on this to choose
                ' the update path.
                ClassMode = Data.ClassMode.Edit
                blnSuccess = True

            End With

        Catch excError As Exception

            Throw New Exception(excError.ToString)

        End Try

        Return blnSuccess

    End Function
    ''' <summary>
    ''' Loads one address by key. m_strAddressID is replaced before the query because GetAddresses
    ''' is called with Me.AddressID. If no row comes back, the method returns False and the object
    ''' keeps the new key but all its previous field values.
    ''' </summary>
    Public Function Refresh(ByVal AddressID As String) As Boolean

        Dim objDataSet As DataSet = Nothing
        Dim blnSuccess As Boolean = False

        Try

            LoggerFunctions.TraceLog(Me, "Spotlight.ClientServices.Address.Refresh")

            'Copy parameters to internal variables
            m_strAddressID = AddressID

            'Get an address dataset
            objDataSet = GetAddresses(Me.AddressID)

            'Check we got soemthing back
            If SQLFunctions.HasData(objDataSet, 0) = True Then

                'Get the values from the dataset into the
                'properties
                blnSuccess = SetPropertyValues(objDataSet.Tables(0).Rows(0))

            End If

        Catch excError As Exception

            Throw New Exception(excError.ToString)

        Finally

            'Tidy Up
            objDataSet = Nothing   'Destroy object

        End Try

        'Return success flag
        Return blnSuccess

    End Function
    ''' <summary>
    ''' Saves pending changes and returns True only when a database call succeeds. With IsDirty
    ''' False it makes no call and returns False. For example, right after a successful Refresh,
    ''' Update returns False without touching the database. A ClassMode other than Edit or Insert
    ''' also returns False.
    ''' </summary>
    Public Function Update() As Boolean
        Dim blnSuccess As Boolean = False

        Try

            LoggerFunctions.TraceLog(Me, "Spotlight.ClientServices.Address.Update")

            If IsDirty = True Then
                Select Case ClassMode
                    ' Edit mode sends all current property values, with ParentKey as the client
                    ' key and AddressID as the row key.
                    Case Data.ClassMode.Edit
                        'Update the record
                        If UpdateAddress(ParentKey, _
                                        AddressID, _
                                        AddressTypeID, _
                                        Line1, _
                                        Line2, _
                                        Line3, _
                                        Suburb, _
                                        PostalCode, _
                                        MailMerge, _
                                        OccupationDate, _
                                        CountryID, _
                                        State) = True Then

                            'success
                            blnSuccess = True
                            ' IsDirty is cleared only on success, so a failed save can be retried
                            ' with the same values.
                            IsDirty = False

                        End If
                    ' AddressID is a read-only property passed to a ByRef parameter, so any key
                    ' the procedure returns is not written back; the object keeps the GUID it sent
                    ' as @PKID.
                    Case Data.ClassMode.Insert
                        'Create the record
                        If CreateAddress(ParentKey, _
                                         AddressID, _
                                         AddressTypeID, _
                                         Line1, _
                                         Line2, _
                                         Line3, _
                                         Suburb, _
                                         PostalCode, _
                                         MailMerge, _
                                         OccupationDate, _
                                         CountryID, _
                                         State) = True Then
                            'success
                            blnSuccess = True
                            IsDirty = False
                            ' Switching to Edit makes a second Update after further edits change
                            ' the same row instead of inserting another.
                            ClassMode = Data.ClassMode.Edit
                        End If
                End Select
            End If

        Catch excError As Exception

            Throw New Exception(excError.ToString)

        End Try

        Return blnSuccess

    End Function

#End Region

#Region "New()"

    Public Sub New(ByVal Token As String, ByVal LogTrace As Boolean, ByVal CLID As String)
        MyBase.New(Token, LogTrace, CLID)
        'Initialise GUID
        m_strAddressID = System.Guid.NewGuid().ToString
    End Sub
    ''' <summary>
    ''' Same key seeding as the Token constructor, for objects built on a shared DataTransaction.
    ''' </summary>
    Public Sub New(ByVal Transaction As DataTransaction, ByVal CLID As String)
        MyBase.New(Transaction, CLID)
        'Initialise GUID
        m_strAddressID = System.Guid.NewGuid().ToString
    End Sub

#End Region

#End Region

End Class

End Namespace

#End Region
