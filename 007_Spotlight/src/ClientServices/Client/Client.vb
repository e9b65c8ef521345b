' Loads, edits, saves and deletes a client record, and handles the client's relationships,
' searches, paging, defaults and assumption setup, using stored procedures or built SQL text run
' through the DataServices base class. Every data method fills the shared IDBDataParameter array
' only when ProviderType is SQL. It then calls either the transaction-bound GetDataSet/UpdateData
' overloads or the Token-based ones, chosen by UseTransactions. Refresh calls GetClients and then
' SetPropertyValues, and clears IsDirty afterwards; Update sends the fields only while IsDirty is
' set. The Addresses, Banks and Phones collections load on first access, and UpdateCollections
' saves only those that have been loaded.
Option Explicit On

Imports System.Data.SqlClient

Namespace ClientServices.Client
<Serializable()> _
Partial Public Class Client
    Inherits Spotlight.Data.DataServices

#Region " DataMembers "

    Private m_strGroupID As String
    Private m_strReferenceNumber As String
    Private m_strClientCode As String
    Private m_strName As String
    Private m_lngClientType_ID As Long
    Private m_blnPrimaryRecord As Boolean
    Private m_blnCommRecipient As Boolean
    Private m_strClientCurrency As String
    Private m_strRem_CLID As String
    Private m_blnIsCompany As Boolean
    Private m_blnIsDeleted As Boolean
    Private m_blnIsUser As Boolean
    Private m_strUserGroupCLID As String
    Private m_blnWebEnabled As Boolean
    Private m_strClientTypeDesc As String
    Private m_lngLanguage_ID As Long
    ''' <summary>
    ''' Each of these stays Nothing until its property is first read. UpdateCollections tests these
    ''' fields directly, so a collection that was never opened is neither loaded nor saved.
    ''' </summary>
    Private m_colAddresses As Addresses
    Private m_colBanks As Banks
    Private m_colPhones As Phones

#End Region

#Region " Protected Properties "

    ''' <summary>
    ''' The constructors set this to a new GUID string, so an unsaved object already has an ID.
    ''' Refresh replaces it with the ID it was asked to load.
    ''' </summary>
    Protected m_strCLID As String
    ''' <summary>
    ''' Only SetPropertyValues sets this; the class has no public setter for it, yet Update still
    ''' sends it to cs4_UpdateClient.
    ''' </summary>
    Protected m_strDisplayName As String
    ''' <summary>
    ''' SetPropertyValues writes this field directly, so loading a record does not go through the
    ''' RecordTypeID setter and does not raise IsDirty from here.
    ''' </summary>
    Protected m_intRecordTypeID As Integer

#End Region

#Region " Public Properties "

    Public ReadOnly Property GroupID() As String
        Get
            ' If Refresh has never run, the backing field is Nothing, and callers get "" instead.
            GroupID = IIf(m_strGroupID Is Nothing, "", m_strGroupID)
        End Get
    End Property

    Public ReadOnly Property DisplayName() As String
        Get
            DisplayName = m_strDisplayName
        End Get
    End Property

    Public Property ReferenceNumber() As String
        Get
            ReferenceNumber = m_strReferenceNumber
        End Get
        Set(ByVal Value As String)
            ' The value is normalised to a trimmed, non-null string, so Nothing and "  " are both
            ' stored as "". Every public setter also marks the object dirty, which is what lets
            ' Update send anything.
            m_strReferenceNumber = IIf(Value Is Nothing, "", Value).Trim
            Me.IsDirty = True
        End Set
    End Property

    Public Property ClientCode() As String
        Get
            ClientCode = m_strClientCode
        End Get
        Set(ByVal Value As String)
            m_strClientCode = IIf(Value Is Nothing, "", Value).Trim
            Me.IsDirty = True
        End Set
    End Property

    Public ReadOnly Property CLID() As String
        Get
            CLID = m_strCLID
        End Get
    End Property

    Public Property Name() As String
        Get
            Name = m_strName
        End Get
        Set(ByVal Value As String)
            m_strName = IIf(Value Is Nothing, "", Value).Trim
            Me.IsDirty = True
        End Set
    End Property

    Public Property ClientType() As Long
        Get
            ClientType = m_lngClientType_ID
        End Get
        Set(ByVal Value As Long)
            m_lngClientType_ID = Value
            Me.IsDirty = True
        End Set
    End Property

    Public Property IsPrimaryRecord() As Boolean
        Get
            IsPrimaryRecord = m_blnPrimaryRecord
        End Get
        Set(ByVal Value As Boolean)
            m_blnPrimaryRecord = Value
            Me.IsDirty = True
        End Set
    End Property

    Public Property IsCommRecipient() As Boolean
        Get
            IsCommRecipient = m_blnCommRecipient
        End Get
        Set(ByVal Value As Boolean)
            m_blnCommRecipient = Value
            Me.IsDirty = True
        End Set
    End Property


    Public Property ClientCurrency() As String
        Get
            ClientCurrency = m_strClientCurrency
        End Get
        Set(ByVal Value As String)
            m_strClientCurrency = IIf(Value Is Nothing, "", Value).Trim
            Me.IsDirty = True
        End Set
    End Property

    Public Property RecordTypeID() As Integer
        Get
            RecordTypeID = m_intRecordTypeID
        End Get
        Set(ByVal Value As Integer)
            m_intRecordTypeID = Value
            Me.IsDirty = True
        End Set
    End Property

    Public Property Rem_CLID() As String
        Get
            Rem_CLID = m_strRem_CLID
        End Get
        Set(ByVal Value As String)
            m_strRem_CLID = IIf(Value Is Nothing, "", Value).Trim
            Me.IsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' The read-only flags and descriptions from here on change only when SetPropertyValues copies
    ''' them from a loaded row. Update never sends them back.
    ''' </summary>
    Public ReadOnly Property IsCompany() As Boolean
        Get
            IsCompany = m_blnIsCompany
        End Get
    End Property

    Public ReadOnly Property IsUser() As Boolean
        Get
            IsUser = m_blnIsUser
        End Get
    End Property

    Public ReadOnly Property UserGroupCLID() As String
        Get
            UserGroupCLID = m_strUserGroupCLID
        End Get
    End Property

    Public ReadOnly Property WebEnabled() As Boolean
        Get
            WebEnabled = m_blnWebEnabled
        End Get
    End Property

    Public ReadOnly Property ClientTypeDesc() As String
        Get
            ClientTypeDesc = m_strClientTypeDesc
        End Get
    End Property

    Public Property LanguageID() As Long
        Get
            LanguageID = m_lngLanguage_ID
        End Get
        Set(ByVal Value As Long)
            m_lngLanguage_ID = Value
            Me.IsDirty = True
        End Set
    End Property

    Public ReadOnly Property Addresses() As Addresses
        Get
            ' The collection is built once, on first read, with whatever CLID is current at that
            ' moment. Later changes to the CLID do not rebuild it.
            If m_colAddresses Is Nothing Then
                If Me.UseTransactions Then
                    ' The collection runs in the same transaction as this client, so its reads and
                    ' writes commit or roll back with the client's.
                    m_colAddresses = New Addresses(Me.DataTransaction, Me.CLID.ToString)
                Else
                    m_colAddresses = New Addresses(Me.Token, Me.LogTrace, Me.CLID.ToString)
                End If
                ' Refresh loads the rows right away, so the first read of this property queries
                ' the database.
                m_colAddresses.Refresh()
            End If
            Addresses = m_colAddresses
        End Get
    End Property
    Public ReadOnly Property Banks() As Banks
        Get
            ' Banks loads lazily in the same way as Addresses: it is created and refreshed once,
            ' keyed by the CLID current at first access.
            If m_colBanks Is Nothing Then
                If Me.UseTransactions Then
                    m_colBanks = New Banks(Me.DataTransaction, Me.CLID.ToString)
                Else
                    m_colBanks = New Banks(Me.Token, Me.LogTrace, Me.CLID.ToString)
                End If
                m_colBanks.Refresh()
            End If
            Banks = m_colBanks
        End Get
    End Property
    Public ReadOnly Property Phones() As Phones
        Get
            ' Phones follows the same pattern: it is created once in the current transaction mode
            ' and refreshed immediately.
            If m_colPhones Is Nothing Then
                If Me.UseTransactions Then
                    m_colPhones = New Phones(Me.DataTransaction, Me.CLID.ToString)
                Else
                    m_colPhones = New Phones(Me.Token, Me.LogTrace, Me.CLID.ToString)
                End If
                m_colPhones.Refresh()
            End If
            Phones = m_colPhones
        End Get
    End Property

#End Region

#Region " Protected Methods "

    'check group common ref names for duplicates
    Protected Function ValidateGroupIDForInsert(ByVal UserGroupCLID As String) As Boolean
        ' The result is True when cs4_ValidateUsergroupCLID returns at least one row in its first
        ' table for the given user-group ID, and False when it returns none.
        Dim blnValidated As Boolean = False
        Dim odsinsert As DataSet
        Try
            With Me.SQLFunctions
                Me.InitializeIDbDataParamters(1)
                With Me.ProviderType
                    If .Equals(Spotlight.data.ProviderType.SQL) Then
                        Me.IDBDataParameter(0) = SQLFunctions.InitializeParameter("@Usergroup_CLID", SqlDbType.VarChar, 255, UserGroupCLID)
                    End If
                End With
                If Me.UseTransactions Then
                    odsinsert = Me.GetDataSet(CommandType.StoredProcedure, "cs4_ValidateUsergroupCLID", Me.IDBDataParameter, "")
                Else
                    odsinsert = Me.GetDataSet(Me.Token, CommandType.StoredProcedure, "cs4_ValidateUsergroupCLID", Me.IDBDataParameter, "")
                End If
                ' HasData looks at table 0 only. Any rows there mean validated; an empty result
                ' leaves the default of False.
                blnValidated = SQLFunctions.HasData(odsinsert, 0)
            End With
        Catch ex As Exception
            ' Like every catch block in this class, this one rethrows a plain Exception whose
            ' message is the original exception's full text. Callers above cannot catch the
            ' specific exception type, such as SqlException.
            Throw New Exception(ex.ToString)
        Finally
            odsinsert = Nothing
        End Try
        Return (blnValidated)
    End Function

    '-----------------------
    'Gets the second Relationship Value
    '------------------------

    Private Function GetSecondRelationship(ByVal RelationshipType As Integer) As Integer
        Try
            ' Relationship types come in pairs of an odd number and the next even number. An even
            ' type maps down and an odd type maps up: 4 gives 3, 3 gives 4 and 1 gives 2. A 0
            ' gives -1.
            If (RelationshipType Mod 2) = 0 Then
                Return RelationshipType - 1
            Else
                Return RelationshipType + 1
            End If
        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
    End Function

#End Region

#Region "Public Methods"

    '******************************************
    'delete Client
    '******************************************


    Public Function DeleteClient(ByVal ID As String) As Boolean
        Dim Deleted As Boolean = False
        Try

            With SQLFunctions
                InitializeIDbDataParamters(1)
                With ProviderType
                    If .Equals(Spotlight.data.ProviderType.SQL) Then
                        ' The client to delete comes from the ID argument, not from this object's
                        ' CLID, so one instance can delete any client.
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, 255, ID)
                    End If
                End With

            End With
            If Me.UseTransactions Then
                ' UpdateData's Boolean result is passed straight back, so False means the
                ' procedure reported no success. A database error throws instead.
                Deleted = UpdateData(CommandType.StoredProcedure, "cs4_DeleteClient", Me.IDBDataParameter)
            Else
                Deleted = UpdateData(Me.Token, CommandType.StoredProcedure, "cs4_DeleteClient", Me.IDBDataParameter)
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally

        End Try
        DeleteClient = Deleted
    End Function

    '******************************************
    'set Client relationships
    'paradigm: Use SetRelationship to insert a new Relationship.
    'Insert T_ClientRelationships (CLID_1,CLID_2,Relationship_ID_1,Relationship_ID_2)
    '******************************************
    Public Function SetRelationship(ByVal ID1 As String, ByVal RelationshipType1 As Integer, ByVal ID2 As String) As Boolean
        Dim blnSetRelationship As Boolean = False
        Try
            ' The reverse relationship type is worked out here, so the procedure receives both
            ' directions. For example, type 5 from ID1 to ID2 also sends 6 as the inverse.
            Dim RelationshipType2 As Integer = GetSecondRelationship(RelationshipType1)
            With SQLFunctions
                InitializeIDbDataParamters(4)
                With ProviderType
                    If .Equals(Spotlight.data.ProviderType.SQL) Then
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@Related_CLID_1", SqlDbType.VarChar, 255, ID1)
                        IDBDataParameter(1) = SQLFunctions.InitializeParameter("@CLID_2", SqlDbType.VarChar, 255, ID2)
                        ' Parameter order must match what cs4_InsertClientRelationship expects:
                        ' the two IDs first, then the given type and its paired inverse.
                        IDBDataParameter(2) = SQLFunctions.InitializeParameter("@Relationship_ID_3", SqlDbType.Int, 4, RelationshipType1)
                        IDBDataParameter(3) = SQLFunctions.InitializeParameter("@Relationship_ID_4", SqlDbType.Int, 4, RelationshipType2)
                    End If
                End With

            End With
            If Me.UseTransactions Then
                blnSetRelationship = UpdateData(CommandType.StoredProcedure, "cs4_InsertClientRelationship", Me.IDBDataParameter)
            Else
                blnSetRelationship = UpdateData(Me.Token, CommandType.StoredProcedure, "cs4_InsertClientRelationship", Me.IDBDataParameter)
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return blnSetRelationship

    End Function

    '******************************************
    'Get Relationships for Clients
    '******************************************
    Public Function GetRelationships(ByVal CLID As String, Optional ByVal RelativesOf As Boolean = False, Optional ByVal ShowDeleted As Boolean = False) As DataSet
        Try
            With SQLFunctions
                InitializeIDbDataParamters(3)
                With ProviderType
                    If .Equals(ProviderType.SQL) Then
                        ' RelativesOf and ShowDeleted are sent as SQL bits; both default to False
                        ' when the caller leaves them out. The result table is named
                        ' "Relationships".
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, 255, CLID)
                        IDBDataParameter(1) = SQLFunctions.InitializeParameter("@RelativesOf", SqlDbType.Bit, 1, RelativesOf)
                        IDBDataParameter(2) = SQLFunctions.InitializeParameter("@ShowDeleted", SqlDbType.Bit, 1, ShowDeleted)
                    End If
                End With
            End With
            If Me.UseTransactions Then
                GetRelationships = Me.GetDataSet(CommandType.StoredProcedure, "cs4_GetRelationships", Me.IDBDataParameter, "Relationships")
            Else
                GetRelationships = Me.GetDataSet(Me.Token, CommandType.StoredProcedure, "cs4_GetRelationships", Me.IDBDataParameter, "Relationships")
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    '******************************************
    'delete Client relationships
    'paradigm: Use DeleteRelationships to delete a Relationship.
    'Delete Relationship (CLID_1,CLID_2,Relationship_ID_1,Relationship_ID_2)
    '******************************************

    Public Function DeleteRelationships(ByVal ID1 As String, ByVal RelationshipType1 As Integer, ByVal ID2 As String) As Boolean
        Dim DeleteRelationship As Boolean = False

        Try

            ' Deletion uses the same pairing as SetRelationship, so the type passed here should be
            ' the one used when the relationship was set. The paired value is derived again here.
            Dim RelationshipType2 As Integer = GetSecondRelationship(RelationshipType1)
            With SQLFunctions
                InitializeIDbDataParamters(4)
                With ProviderType
                    If .Equals(Spotlight.data.ProviderType.SQL) Then
                        ' These parameter names differ from the insert procedure's names. Each
                        ' must match cs4_DeleteClientRelationships exactly.
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@Related_CLID", SqlDbType.VarChar, 255, ID1)
                        IDBDataParameter(1) = SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, 255, ID2)
                        IDBDataParameter(2) = SQLFunctions.InitializeParameter("@Relationship1", SqlDbType.Int, 4, RelationshipType1)
                        IDBDataParameter(3) = SQLFunctions.InitializeParameter("@Relationship2", SqlDbType.Int, 4, RelationshipType2)
                    End If
                End With

            End With
            If Me.UseTransactions Then
                DeleteRelationship = UpdateData(CommandType.StoredProcedure, "cs4_DeleteClientRelationships", Me.IDBDataParameter)
            Else
                DeleteRelationship = UpdateData(Me.Token, CommandType.StoredProcedure, "cs4_DeleteClientRelationships", Me.IDBDataParameter)

            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return DeleteRelationship
    End Function


    '******************************************
    'Get Clients with Own_CLID
    '******************************************
    Public Function GetClients(Optional ByVal GroupID As String = "", Optional ByVal CLID As String = "", Optional ByVal DisplayName As String = "", Optional ByVal ReferenceNumber As String = "", Optional ByVal ClientCode As String = "") As DataSet
        Dim strSQL As String
        Dim ods As DataSet
        Dim fOldDBVersion As Boolean
        Try
            ' With no group given, the group is looked up for the current SQL login. If that login
            ' has no T_UsersGroups row, GroupID stays blank and is used as-is in the filter below.
            If (GroupID.Trim.Length = 0) Then
                ' SUser_SName() is evaluated by SQL Server, so the result depends on the login of
                ' the connection, not on anything in this object.
                strSQL = "Select Parent_CLID from T_UsersGroups Where LoginName = SUser_SName()"
                If Me.UseTransactions Then
                    ods = Me.GetDataSet(CommandType.Text, strSQL, Nothing, "")
                Else
                    ods = Me.GetDataSet(Me.Token, CommandType.Text, strSQL, Nothing, "")
                End If
                If SQLFunctions.HasData(ods, 0) Then
                    ' Only the first row's Parent_CLID is used, even if the login matches several
                    ' rows.
                    GroupID = SQLFunctions.GetFieldValue(ods, "Parent_CLID").ToString
                End If
            End If

            ods = Nothing

            ' This returns 0 when T_Client has a Rem_clid column and 1 when it does not. The flag
            ' therefore picks the query that leaves Rem_CLID out of the select list.
            strSQL = "if exists (select * from syscolumns where name = 'Rem_clid' and id = (select id from sysobjects where name = 't_client')) select 0 as fOldDBVersion Else select 1 as fOldDBVersion"
            If Me.UseTransactions Then
                ods = Me.GetDataSet(CommandType.Text, strSQL, Nothing, "")
            Else
                ods = Me.GetDataSet(Me.Token, CommandType.Text, strSQL, Nothing, "")
            End If
            If Not ods Is Nothing Then
                ' The single 0/1 value converts to the Boolean flag. If no DataSet comes back, the
                ' flag stays False and the query that includes Rem_CLID is used.
                fOldDBVersion = SQLFunctions.GetFieldValue(ods, "fOldDBVersion")
            End If

            ' The two SELECTs differ only in the Rem_CLID column. Both skip rows with fdelete = 1,
            ' skip record types 7, 15 and 16, and limit results to the resolved group.
            If fOldDBVersion Then
                'Had to hard code Company Type as 7 because not everyone will be on new db version
                strSQL = "SELECT T_Client.Name," &
                       "T_Client.DisplayName," &
                       "T_Client.RefNum AS ReferenceNumber," &
                       "T_Client.RecordType_ID AS RecordType," &
                       "T_Client.ClientType_ID AS ClientType," &
                       "TL_ClientType.F0 AS ClientTypeDesc," &
                       "T_Client.fCompany," &
                       "T_Client.fDelete," &
                       "T_Client.fPrimaryRecord," &
                       "T_Client.ClientCode," &
                       "T_Client.fCommRecipient," &
                       "T_Client.UserGroup_CLID," &
                       "T_Client.ClientCurrency," &
                       "T_Client.WebEnabled," &
                       "T_Client.CLID, " &
                       "T_UsersGroups.IsUser " &
                       "FROM T_Client " &
                       "LEFT OUTER JOIN TL_ClientType ON T_Client.ClientType_ID = TL_ClientType.ClientType_ID " &
                       "LEFT OUTER JOIN T_UsersGroups ON T_Client.CLID = T_UsersGroups.UserGroup_CLID " &
                       "WHERE T_Client.fdelete <> 1 " &
                       "AND NOT T_Client.RecordType_ID IN (7,15,16)And " &
                       "T_Client.UserGroup_CLID = " & SQLFunctions.PrepareGUIDForSP(GroupID)
            Else
                ' This branch includes T_Client.Rem_CLID, which SetPropertyValues reads into
                ' Rem_CLID. With the other branch, that field has no column to read from.
                strSQL = "SELECT T_Client.Name," &
                     "T_Client.DisplayName," &
                     "T_Client.RefNum AS ReferenceNumber," &
                     "T_Client.RecordType_ID AS RecordType," &
                     "T_Client.ClientType_ID AS ClientType," &
                     "TL_ClientType.F0 AS ClientTypeDesc," &
                     "T_Client.fCompany," &
                     "T_Client.fDelete," &
                     "T_Client.fPrimaryRecord," &
                     "T_Client.ClientCode," &
                     "T_Client.fCommRecipient," &
                     "T_Client.UserGroup_CLID," &
                     "T_Client.ClientCurrency," &
                     "T_Client.WebEnabled," &
                     "T_Client.CLID, " &
                     "T_Client.Rem_CLID, " &
                     "T_UsersGroups.IsUser " &
                     "FROM T_Client " &
                     "LEFT OUTER JOIN TL_ClientType ON T_Client.ClientType_ID = TL_ClientType.ClientType_ID " &
                     "LEFT OUTER JOIN T_UsersGroups ON T_Client.CLID = T_UsersGroups.UserGroup_CLID " &
                     "WHERE T_Client.fdelete <> 1 " &
                     "AND NOT T_Client.RecordType_ID IN (7,15,16) And " &
                     "T_Client.UserGroup_CLID = " & SQLFunctions.PrepareGUIDForSP(GroupID)
            End If


            ' An explicit CLID overrides all the other filters, so DisplayName, ReferenceNumber
            ' and ClientCode are ignored whenever a CLID is supplied.
            If CLID.Trim.Length > 0 Then
                strSQL = strSQL & " And CLID = " & SQLFunctions.PrepareGUIDForSP(CLID)
            Else
                If DisplayName.Trim.Length > 0 Then
                    ' The display name matches as a substring because it is wrapped in %. Single
                    ' quotes are doubled so a value such as O'Neil stays inside the SQL literal.
                    strSQL = strSQL & " And T_CLient.DisplayName Like '%" & DisplayName.Trim.Replace("'", "''") & "%'"
                End If
                If ReferenceNumber.Trim.Length > 0 Then
                    ' RefNum and ClientCode get no wildcards added, so a plain value must match
                    ' exactly. A caller can still pass % or _, which LIKE treats as patterns.
                    strSQL = strSQL & " And T_Client.RefNum Like '" & ReferenceNumber.Trim.Replace("'", "''") & "'"
                End If
                If ClientCode.Trim.Length > 0 Then
                    strSQL = strSQL & " And T_Client.ClientCode Like '" & ClientCode.Trim.Replace("'", "''") & "'"
                End If
            End If

            ' Rows come back sorted by Name. Refresh takes the first row, so with a CLID filter
            ' this is normally the single matching client.
            strSQL = strSQL & " Order By T_Client.Name"

            If Me.UseTransactions Then
                GetClients = Me.GetDataSet(CommandType.Text, strSQL, Nothing, "Clients")
            Else
                GetClients = Me.GetDataSet(Me.Token, CommandType.Text, strSQL, Nothing, "Clients")
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function



    'Get Assumption data from Global Assumptions
    'sLoop through each Assumption Type and insert into each plan.
    '******************************************

    Public Function InsertClientAssumptionsfromGlobal(ByVal CLID As String) As Boolean
        Dim blnReturnValue As Boolean = False
        Dim blnResult As Boolean = False
        Try
            With SQLFunctions
                Me.InitializeIDbDataParamters(1)
                With ProviderType
                    If .Equals(Spotlight.data.ProviderType.SQL) Then
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, 255, CLID)
                    End If
                End With
                If Me.UseTransactions Then
                    ' The plan loop below runs only after this first procedure reports success. If
                    ' it fails, the method returns False without touching any plan.
                    blnResult = UpdateData(CommandType.StoredProcedure, "SP_CheckClientAssumptions", IDBDataParameter)
                Else
                    blnResult = UpdateData(Me.Token, CommandType.StoredProcedure, "SP_CheckClientAssumptions", IDBDataParameter)
                End If


                'Insert Assumptions for each Plan / AssumptionType
                If blnResult = True Then
                    ' Plan types 0 to 6 are processed in order, giving seven procedure calls when
                    ' all succeed.
                    For i As Integer = 0 To 6
                        Me.InitializeIDbDataParamters(2)
                        With ProviderType
                            If .Equals(Spotlight.data.ProviderType.SQL) Then
                                IDBDataParameter(0) = SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, 255, CLID)
                                ' The parameter array is rebuilt on each pass because
                                ' InitializeIDbDataParamters resizes the shared array. The loop
                                ' index goes in as a string under a TinyInt parameter.
                                IDBDataParameter(1) = SQLFunctions.InitializeParameter("@PlanType", SqlDbType.TinyInt, 4, CStr(i))
                            End If
                        End With
                        If Me.UseTransactions Then
                            blnResult = UpdateData(CommandType.StoredProcedure, "SP_CheckClientAssumptionsPlan", IDBDataParameter)
                        Else
                            blnResult = UpdateData(Me.Token, CommandType.StoredProcedure, "SP_CheckClientAssumptionsPlan", IDBDataParameter)
                        End If

                        ' The loop stops at the first failing plan type, so later plan types are
                        ' skipped. The result is False.
                        If blnResult = False Then
                            Exit For
                        End If
                    Next
                End If
            End With

            ' The method returns the last result: True only if the first check and every plan call
            ' that ran succeeded.
            blnReturnValue = blnResult
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return blnReturnValue
    End Function

    '******************************************
    'Get Related Clients for Navigation
    '******************************************
    Public Function HierarchyClients(ByVal CLID As String) As DataSet
        Try
            With SQLFunctions
                InitializeIDbDataParamters(1)
                With ProviderType
                    If .Equals(ProviderType.SQL) Then
                        ' The CLID is sent as @prmUserGroup_CLID with a length of 50, shorter than
                        ' the 255 used elsewhere in this class. The result table is named
                        ' "ClientHierachy".
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@prmUserGroup_CLID", SqlDbType.VarChar, 50, CLID)
                    End If
                End With
            End With
            If Me.UseTransactions Then
                HierarchyClients = Me.GetDataSet(CommandType.StoredProcedure, "cs4_ClientFilter", Me.IDBDataParameter, "ClientHierachy")
            Else
                HierarchyClients = Me.GetDataSet(Me.Token, CommandType.StoredProcedure, "cs4_ClientFilter", Me.IDBDataParameter, "ClientHierachy")
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Private Function GetPagedSpecifiedClients(ByVal ArrRecordTypes As Object, Optional ByVal Include As Boolean = True, Optional ByVal GroupID As String = "", Optional ByVal CLID As String = "",
        Optional ByVal DisplayName As String = "", Optional ByVal ReferenceNumber As String = "", Optional ByVal ClientCode As String = "", Optional ByVal RowCount As Integer = 0,
        Optional ByVal Operation As String = "", Optional ByVal Name As String = "", Optional ByVal ClientTypes As String = "10") As DataSet
        Dim ods As DataSet = Nothing

        'returns the data set
        Try
            ' The record types arrive in the "~a~b~" form from BuildRecordTypeArray, or as "" when
            ' the argument is not an array.
            Dim strRecordTypes As String = BuildRecordTypeArray(ArrRecordTypes)

            'convert array into string
            'RECORDTYPES : Array of element integers
            'Include : true if inclusive of RecordTypes list; false if inclusive of all except those specified in list
            With SQLFunctions
                InitializeIDbDataParamters(11)
                With ProviderType
                    If .Equals(Spotlight.data.ProviderType.SQL) Then
                        ' Eleven parameters go to cs4_GetSpecifiedClients here, four more than
                        ' GetSpecifiedClients sends to the same procedure. They add paging and
                        ' name filters, and the result table is named "PagedSpecifiedClients".
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@RecordTypes", SqlDbType.VarChar, 255, strRecordTypes)
                        IDBDataParameter(1) = SQLFunctions.InitializeParameter("@Include", SqlDbType.Bit, 1, Include)
                        IDBDataParameter(2) = SQLFunctions.InitializeParameter("@GroupID", SqlDbType.VarChar, 255, GroupID)
                        IDBDataParameter(3) = SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, 255, CLID)
                        IDBDataParameter(4) = SQLFunctions.InitializeParameter("@DisplayName", SqlDbType.VarChar, 255, DisplayName)
                        IDBDataParameter(5) = SQLFunctions.InitializeParameter("@RefNumber", SqlDbType.VarChar, 50, ReferenceNumber)
                        IDBDataParameter(6) = SQLFunctions.InitializeParameter("@ClientCode", SqlDbType.VarChar, 50, ClientCode)
                        ' RowCount is an Integer but goes in as a VarChar parameter, so the
                        ' procedure receives its text form.
                        IDBDataParameter(7) = SQLFunctions.InitializeParameter("@RowCount", SqlDbType.VarChar, 255, RowCount)
                        IDBDataParameter(8) = SQLFunctions.InitializeParameter("@Operation", SqlDbType.VarChar, 255, Operation)
                        IDBDataParameter(9) = SQLFunctions.InitializeParameter("@Name", SqlDbType.VarChar, 255, Name)
                        ' ClientTypes defaults to "10" when the caller does not pass it.
                        IDBDataParameter(10) = SQLFunctions.InitializeParameter("@ClientTypes", SqlDbType.VarChar, 255, ClientTypes)
                    End If
                End With
            End With

            If Me.UseTransactions Then
                ods = Me.GetDataSet(CommandType.StoredProcedure, "cs4_GetSpecifiedClients", Me.IDBDataParameter, "PagedSpecifiedClients")
            Else
                ods = Me.GetDataSet(Me.Token, CommandType.StoredProcedure, "cs4_GetSpecifiedClients", Me.IDBDataParameter, "PagedSpecifiedClients")
            End If
            GetPagedSpecifiedClients = ods
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally

        End Try

    End Function

    Private Function GetPageCount(ByVal RecordTypes As Object, ByVal PageSize As Integer, Optional ByVal Include As Boolean = True, Optional ByVal GroupID As String = "", Optional ByVal CLID As String = "",
        Optional ByVal DisplayName As String = "", Optional ByVal ReferenceNumber As String = "", Optional ByVal ClientCode As String = ""
    ) As Integer
        Dim ods As DataSet = Nothing
        Dim intPageCount As Integer = 0

        'returns the page count based on arrayed record types
        Try
            ' The record-type string and the filters are the same as the paged query uses, so the
            ' page count matches the rows that query would return.
            Dim strRecordTypes As String = BuildRecordTypeArray(RecordTypes)

            'convert array into string
            'RECORDTYPES : Array of element integers
            'Include : true if inclusive of RecordTypes list; false if inclusive of all except those specified in list
            With SQLFunctions
                InitializeIDbDataParamters(8)
                With ProviderType
                    If .Equals(Spotlight.data.ProviderType.SQL) Then
                        ' PageSize is sent first. Its position and name must match
                        ' cs4_GetPageCount's parameters.
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@PageSize", SqlDbType.Int, 4, PageSize)
                        IDBDataParameter(1) = SQLFunctions.InitializeParameter("@RecordTypes", SqlDbType.VarChar, 255, strRecordTypes)
                        IDBDataParameter(2) = SQLFunctions.InitializeParameter("@Include", SqlDbType.Bit, 1, Include)
                        IDBDataParameter(3) = SQLFunctions.InitializeParameter("@GroupID", SqlDbType.VarChar, 255, GroupID)
                        IDBDataParameter(4) = SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, 255, CLID)
                        IDBDataParameter(5) = SQLFunctions.InitializeParameter("@DisplayName", SqlDbType.VarChar, 255, DisplayName)
                        IDBDataParameter(6) = SQLFunctions.InitializeParameter("@RefNumber", SqlDbType.VarChar, 50, ReferenceNumber)
                        IDBDataParameter(7) = SQLFunctions.InitializeParameter("@ClientCode", SqlDbType.VarChar, 50, ClientCode)
                    End If
                End With
            End With

            If Me.UseTransactions Then
                ods = Me.GetDataSet(CommandType.StoredProcedure, "cs4_GetPageCount", Me.IDBDataParameter, "")
            Else
                ods = Me.GetDataSet(Me.Token, CommandType.StoredProcedure, "cs4_GetPageCount", Me.IDBDataParameter, "")
            End If
            'return a value from the ads
            If SQLFunctions.HasData(ods, 0) Then
                ' PageCount is read from the first row. With no rows returned, the method gives 0.
                intPageCount = SQLFunctions.GetFieldValue(ods, "PageCount")
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            'dipose of data set
            ods = Nothing
        End Try

        GetPageCount = intPageCount
    End Function

    '******************************************
    'Get Clients with RecordType_ID in specified range or not in it, returning specified client fields (all if not specified)
    '******************************************
    Public Function GetSpecifiedClients(ByVal RecordTypes As Object, Optional ByVal Include As Boolean = True, Optional ByVal GroupID As String = "", Optional ByVal CLID As String = "",
        Optional ByVal DisplayName As String = "", Optional ByVal ReferenceNumber As String = "", Optional ByVal ClientCode As String = "", Optional ByVal RowCount As Integer = 0,
        Optional ByVal Name As String = "") As DataSet
        Dim dsRet As DataSet = Nothing

        'returns the data set
        Try
            ' Include decides whether the "~"-delimited list is matched or excluded. For example,
            ' {3,4} with Include False asks for every record type except 3 and 4.
            Dim strRecordTypes As String = BuildRecordTypeArray(RecordTypes)

            'convert array into string
            'RECORDTYPES : Array of element integers
            'Include : true if inclusive of RecordTypes list; false if inclusive of all except those specified in list
            With SQLFunctions
                InitializeIDbDataParamters(7)
                With ProviderType
                    If .Equals(Spotlight.data.ProviderType.SQL) Then
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@RecordTypes", SqlDbType.VarChar, 255, strRecordTypes)
                        IDBDataParameter(1) = SQLFunctions.InitializeParameter("@Include", SqlDbType.Bit, 1, Include)
                        IDBDataParameter(2) = SQLFunctions.InitializeParameter("@GroupID", SqlDbType.VarChar, 255, GroupID)
                        IDBDataParameter(3) = SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, 255, CLID)
                        IDBDataParameter(4) = SQLFunctions.InitializeParameter("@DisplayName", SqlDbType.VarChar, 255, DisplayName)
                        IDBDataParameter(5) = SQLFunctions.InitializeParameter("@RefNumber", SqlDbType.VarChar, 50, ReferenceNumber)
                        IDBDataParameter(6) = SQLFunctions.InitializeParameter("@ClientCode", SqlDbType.VarChar, 50, ClientCode)
                    End If
                End With
            End With

            If Me.UseTransactions Then
                ' This is the same procedure as the paged variant, but with seven parameters. The
                ' result table is named "SpecifiedClients".
                dsRet = Me.GetDataSet(CommandType.StoredProcedure, "cs4_GetSpecifiedClients", Me.IDBDataParameter, "SpecifiedClients")
            Else
                dsRet = Me.GetDataSet(Me.Token, CommandType.StoredProcedure, "cs4_GetSpecifiedClients", Me.IDBDataParameter, "SpecifiedClients")
            End If

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally

        End Try

        GetSpecifiedClients = dsRet
    End Function

    '******************************************
    'Check if Relationship Exists
    '******************************************

    Public Function CheckIfRelationshipExists(ByVal CLID As String, ByVal Related_CLID As String, ByVal Relationship_ID As Long) As Boolean
        Dim ods As DataSet = Nothing
        Dim blnExists As Boolean = False
        Try
            With SQLFunctions
                InitializeIDbDataParamters(3)
                With ProviderType
                    If .Equals(Spotlight.data.ProviderType.SQL) Then
                        ' Only the given relationship ID is sent. Unlike SetRelationship, no
                        ' paired inverse type is worked out here.
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@CLID1", SqlDbType.VarChar, 255, CLID)
                        IDBDataParameter(1) = SQLFunctions.InitializeParameter("@CLID2", SqlDbType.VarChar, 255, Related_CLID)
                        IDBDataParameter(2) = SQLFunctions.InitializeParameter("@RelationshipIDA", SqlDbType.Int, 4, Relationship_ID)
                    End If
                End With

            End With

            If Me.UseTransactions Then
                ods = Me.GetDataSet(CommandType.StoredProcedure, "cs4_CheckIfRelationshipExists", Me.IDBDataParameter, "")
            Else
                ods = Me.GetDataSet(Me.Token, CommandType.StoredProcedure, "cs4_CheckIfRelationshipExists", Me.IDBDataParameter, "")
            End If

            If SQLFunctions.HasData(ods, 0) Then
                ' The Exists column is converted through its string form. A value such as True or
                ' 1 sets the result, and a missing row leaves it False.
                If CBool(SQLFunctions.GetFieldValue(ods, "Exists").ToString) Then
                    blnExists = True
                End If
            End If
            CheckIfRelationshipExists = blnExists
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            ods = Nothing
        End Try
    End Function

    'casts record types as a string and encloses with filters
    'seperates types using tilde

    Private Function BuildRecordTypeArray(ByVal ArrRecordTypes As Object) As String
        ' An argument that is not an array gives an empty string and no error.
        Dim strRecordTypes As String = ""

        Try

            'return if not an array
            If Not IsArray(ArrRecordTypes) Then Exit Try

            'use tilde as a seperator between values
            'tilde is extremely unlikely to be used in a
            'name or reference number
            Dim strSeperator As String = "~"
            ' The separator opens the string and also follows every element. {1,5,9} becomes
            ' "~1~5~9~", so each value can be matched as "~n~" without edge cases; an empty array
            ' gives just "~".
            Dim strArrayVal As String = strSeperator

            ' Elements are read by late binding from the Object argument, so any array whose
            ' elements concatenate to text will work.
            For idx As Integer = 0 To UBound(ArrRecordTypes)
                strArrayVal &= ArrRecordTypes(idx) & strSeperator
            Next
            strRecordTypes = strArrayVal
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        BuildRecordTypeArray = strRecordTypes
    End Function


    'Creates the appropriate client defaults
    Public Function CreateClientDefaults(ByVal CLID As String, ByVal RiskPreferenceID As Integer) As Boolean
        Dim ReturnValue As Boolean = False

        Try
            With SQLFunctions
                InitializeIDbDataParamters(2)
                With ProviderType
                    If .Equals(Spotlight.data.ProviderType.SQL) Then
                        ' The risk preference is passed through unchanged as an Int parameter,
                        ' together with the client ID, to cs4_InsertClientDefaults.
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, 255, CLID)
                        IDBDataParameter(1) = SQLFunctions.InitializeParameter("@RiskPreferenceID", SqlDbType.Int, 4, RiskPreferenceID)
                    End If
                End With

            End With
            If Me.UseTransactions Then
                ReturnValue = UpdateData(CommandType.StoredProcedure, "cs4_InsertClientDefaults", Me.IDBDataParameter)
            Else
                ReturnValue = UpdateData(Me.Token, CommandType.StoredProcedure, "cs4_InsertClientDefaults", Me.IDBDataParameter)
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        CreateClientDefaults = ReturnValue
    End Function


    'populate the client's properties by mapping values from the dataset
    Public Overridable Function SetPropertyValues(ByVal objDataSet As DataSet) As Boolean
        Dim blnReturnValue As Boolean = False
        Try
            With SQLFunctions
                ' Some values are written straight to fields and others go through the public
                ' setters. The setters trim the value, turn Nothing into "" and set IsDirty, which
                ' is why Refresh clears IsDirty after this call.
                Me.m_intRecordTypeID = SQLFunctions.GetFieldValue(objDataSet, "RecordType", True)
                ' Each lookup uses a column alias from GetClients, such as ReferenceNumber or
                ' RecordType. A DataSet passed in from elsewhere needs the same column names.
                Me.ReferenceNumber = SQLFunctions.GetFieldValue(objDataSet, "ReferenceNumber")
                Me.ClientCode = SQLFunctions.GetFieldValue(objDataSet, "ClientCode")
                Me.Name = SQLFunctions.GetFieldValue(objDataSet, "Name")
                Me.m_lngClientType_ID = SQLFunctions.GetFieldValue(objDataSet, "ClientType", True)
                Me.m_blnPrimaryRecord = SQLFunctions.GetFieldValue(objDataSet, "fPrimaryRecord")
                Me.IsCommRecipient = SQLFunctions.GetFieldValue(objDataSet, "fCommRecipient")
                Me.ClientCurrency = SQLFunctions.GetFieldValue(objDataSet, "ClientCurrency")
                Me.Rem_CLID = SQLFunctions.GetFieldValue(objDataSet, "Rem_CLID")
                ' DisplayName has no setter, so its field is assigned directly. Without this line
                ' it stays Nothing.
                m_strDisplayName = SQLFunctions.GetFieldValue(objDataSet, "DisplayName")
                Me.m_blnIsCompany = SQLFunctions.GetFieldValue(objDataSet, "fCompany")
                Me.m_blnIsUser = SQLFunctions.GetFieldValue(objDataSet, "IsUser")
                Me.m_strUserGroupCLID = SQLFunctions.GetFieldValue(objDataSet, "UserGroup_CLID").ToString
                Me.m_blnWebEnabled = SQLFunctions.GetFieldValue(objDataSet, "WebEnabled")
                Me.m_strClientTypeDesc = SQLFunctions.GetFieldValue(objDataSet, "ClientTypeDesc")
                ' True is set only after every column has been copied. Any failed conversion
                ' throws, so a partly filled object never returns True.
                blnReturnValue = True
            End With
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return blnReturnValue
    End Function


    Public Overridable Function Refresh(ByVal GroupCLID As String, ByVal CLID As String) As Boolean
        Dim blnReturnValue As Boolean = False
        Dim ods As DataSet = Nothing

        Try
            ' The ID and group are stored before the query runs, so they stay changed even when no
            ' row is found and the method returns False.
            m_strCLID = CLID
            m_strGroupID = GroupCLID
            ' The CLID filter limits the query to this client within the given group, so
            ' GetClients' other filters play no part here.
            ods = GetClients(GroupCLID, CLID)
            If SQLFunctions.HasData(ods, 0) Then
                If SetPropertyValues(ods) Then
                    ' IsDirty is cleared only after a successful load, which undoes the dirty
                    ' marks left by the setters inside SetPropertyValues.
                    IsDirty = False
                    blnReturnValue = True
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            ods = Nothing
        End Try
        Return blnReturnValue
    End Function

    Public Overridable Function Update() As Boolean
        Dim blnReturnValue As Boolean = False
        Dim blnResult As Boolean = False

        Try
            ' A clean object sends nothing, and the method returns False, the same value as a
            ' failed save.
            If IsDirty Then
                With SQLFunctions

                    ' The arguments are positional, so their order must match cs4_UpdateClient's
                    ' parameter list: CLID, Name, DisplayName, ReferenceNumber, ClientType,
                    ' primary flag, ClientCode, comm flag, currency, Rem_CLID, RecordTypeID.
                    Dim strSQL As String = "Exec cs4_UpdateClient " _
                                                & SQLFunctions.PrepareGUIDForSP(Me.CLID) & ","
                    strSQL &= SQLFunctions.PrepareStringForSP(Me.Name) & ","
                    strSQL &= SQLFunctions.PrepareStringForSP(Me.DisplayName) & ","
                    strSQL &= SQLFunctions.PrepareStringForSP(Me.ReferenceNumber) & ","
                    strSQL &= SQLFunctions.PrepareNumForSP(Me.ClientType, True) & ","
                    strSQL &= SQLFunctions.PrepareBoolForSP(Me.IsPrimaryRecord) & ","
                    strSQL &= SQLFunctions.PrepareStringForSP(Me.ClientCode) & ","
                    strSQL &= SQLFunctions.PrepareBoolForSP(Me.IsCommRecipient) & ","
                    strSQL &= SQLFunctions.PrepareStringForSP(Me.ClientCurrency) & ","
                    strSQL &= SQLFunctions.PrepareStringForSP(Me.Rem_CLID) & ","
                    strSQL &= SQLFunctions.PrepareNumForSP(Me.RecordTypeID, True)

                    If Me.UseTransactions Then
                        blnResult = UpdateData(CommandType.Text, strSQL, Nothing)
                    Else
                        blnResult = UpdateData(Me.Token, CommandType.Text, strSQL, Nothing)
                    End If
                    ' A failed save leaves the object dirty, so calling Update again retries. A
                    ' successful save clears the flag.
                    IsDirty = Not blnResult
                    blnReturnValue = blnResult

                End With
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return blnReturnValue
    End Function

    Protected Function UpdateCollections() As Boolean
        Dim blnReturnValue As Boolean = False
        Dim blnResult As Boolean = False
        Try
            'call the collection update methods to update addresses, banks and phones
            If m_colAddresses IsNot Nothing Then
                ' The field is tested rather than the property, because reading the property would
                ' create and load a collection that was never used.
                blnResult = Me.Addresses.Update
            Else
                ' A collection that was never loaded counts as saved, so with none loaded the
                ' method returns True.
                blnResult = True
            End If
            If blnResult Then
                If m_colBanks IsNot Nothing Then
                    blnResult = Me.Banks.Update
                Else
                    blnResult = True
                End If
                If blnResult Then
                    If m_colPhones IsNot Nothing Then
                        blnResult = Me.Phones.Update
                    Else
                        blnResult = True
                    End If
                Else
                    ' The order is Addresses, Banks, Phones. The first failure stops the run and
                    ' returns False, and later collections are not saved.
                    Exit Try
                End If
            Else
                Exit Try
            End If
            blnReturnValue = blnResult
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return blnReturnValue
    End Function

    Public Sub New(ByVal Token As String, ByVal LogTrace As Boolean)
        MyBase.New(Token, LogTrace)
        ' A new client gets a fresh GUID string as its CLID straight away. Refresh replaces it
        ' when an existing client is loaded.
        m_strCLID = System.Guid.NewGuid.ToString
    End Sub

    Public Sub New(ByVal Transaction As Spotlight.data.DataTransaction)
        MyBase.New(Transaction)
        ' The transaction-based constructor also starts with a new GUID, so both modes give an
        ' unsaved client an ID before Update is called.
        m_strCLID = System.Guid.NewGuid.ToString
    End Sub
#End Region

End Class
End Namespace
