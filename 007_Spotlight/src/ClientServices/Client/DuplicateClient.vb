Imports Spotlight.Data
Namespace ClientServices.Client
    ''' <summary>
    ''' Marked serializable so the runtime serializers can copy an instance together with the
    ''' working CLIDs, flags and relation list held in its fields.
    ''' </summary>
    <Serializable()>
    Public Class DuplicateClient
        Inherits Spotlight.Data.DataServices
        Private m_blnActivities As Boolean
        ''' <summary>
        ''' Source CLID that DuplicateClientData, DuplicateTax, DuplicateAsset and
        ''' DuplicateActivities copy from. DuplicateRelations points it at each related client in
        ''' turn and resets it once its loop ends.
        ''' </summary>
        Private m_strOldCLID As String
        Private m_strUserGroupID As String
        ''' <summary>
        ''' Record type passed to sp_CreateClient. DoDuplicateFNA sets it once and
        ''' DuplicateRelations reuses it, so related copies get the same record type as the primary
        ''' copy.
        ''' </summary>
        Private m_intRecordTypeID As Integer
        Private m_strUser As String
        Private m_blnFNA As Boolean
        ''' <summary>
        ''' Target CLID that the Duplicate methods copy into. It is swapped together with
        ''' m_strOldCLID while related clients are processed.
        ''' </summary>
        Private m_strNewCLID As String
        ''' <summary>
        ''' Fixed copy of the primary source CLID. It is unaffected by the swap in
        ''' DuplicateRelations and is used as the primary side of the archive link.
        ''' </summary>
        Private m_strOriginalCLID As String
        ''' <summary>
        ''' Fixed copy of the primary new CLID. DoDuplicateFNA returns it even after the working
        ''' pair has pointed at related clients.
        ''' </summary>
        Private m_strDuplicatedCLID As String
        ''' <summary>
        ''' One-based list of related CLIDs, each already passed through PrepareGUIDForSP so it can
        ''' be concatenated straight into SQL. It is filled by DoDuplicateFNA and read by
        ''' DuplicateRelations.
        ''' </summary>
        Private m_colRelation As Collection

        ''' <summary>
        ''' Copies a client and its related records, then returns the new CLID. The order is: create
        ''' the id, copy the client data, copy the related clients, then copy tax and asset data and
        ''' record the archive link. Tax and asset data run after DuplicateRelations, which restores
        ''' m_strOldCLID and m_strNewCLID at the end of its loop so these later calls see the
        ''' primary pair again. Activities are copied only inside DuplicateRelations, for the
        ''' related clients.
        ''' </summary>
        Public Function DoDuplicateFNA(ByVal CLID As String, ByVal RecordTypeID As Integer) As String
            Dim strReturn As String = ""
            Dim strMessage As String
            Dim strSQL As String
            Dim ds As DataSet
            Dim dr As DataRow

            Try

                m_strOldCLID = CLID
                ' Both fields start with the same value. m_strOldCLID may be repointed later,
                ' while m_strOriginalCLID stays put for the archive call.
                m_strOriginalCLID = m_strOldCLID
                m_intRecordTypeID = RecordTypeID

                ' An empty result means no new client was created. Every copy step below is then
                ' skipped and the empty string is returned.
                m_strNewCLID = GetNewClid(m_strOldCLID, m_intRecordTypeID)
                m_strDuplicatedCLID = m_strNewCLID
                ' Because of Trim, a whitespace-only id counts as empty here.
                If m_strNewCLID.Trim.Length > 0 Then
                    'do duplicate
                    DuplicateClientData()

                    ' Only relationships with Relationship_ID 1, 2 or 12 are gathered for copying,
                    ' the same three ids DefaultInfo treats specially. The CLID is embedded as a
                    ' literal built by PrepareGUIDForSP rather than passed as a parameter.
                    strSQL = "SELECT Related_CLID From T_ClientRelationship WHERE CLID = " & SQLFunctions.PrepareGUIDForSP(m_strOldCLID) & " AND Relationship_ID IN (1, 2, 12)"
                    ds = GetDataSet(Token, CommandType.Text, strSQL)

                    If Not ds Is Nothing Then
                        ' The collection is created only when a dataset came back, and
                        ' DuplicateRelations is called only in that branch, so in this flow it
                        ' always finds the collection set. A dataset with no tables leaves the
                        ' collection empty, and DuplicateRelations then does nothing.
                        m_colRelation = New Collection
                        If ds.Tables.Count > 0 Then
                            ' we have data
                            For Each dr In ds.Tables(0).Rows
                                ' Values are stored already prepared. DuplicateRelations embeds
                                ' them in SQL as they are and trims apostrophes from them before
                                ' using them as parameters.
                                m_colRelation.Add(SQLFunctions.PrepareGUIDForSP(CType(dr("Related_CLID"), String)))
                            Next
                        End If

                        DuplicateRelations()
                    End If

                    ' duplicate tax data
                    DuplicateTax()

                    ' duplicate asset data
                    DuplicateAsset()

                    ' A False result is ignored, so the new CLID is returned whether or not the
                    ' archive link was written.
                    If InsertArchive(m_strOriginalCLID, m_strNewCLID, "FSE Archive", "FSE data import", m_strUser) = False Then
                        ' just carry on
                    End If
                End If
                ' This is the primary copy's CLID, or the empty string when sp_CreateClient
                ' produced none.
                Return m_strDuplicatedCLID
            Catch ex As Exception
                ' Each method here rewraps failures in a plain Exception whose message is the full
                ' ToString of the original. Callers see the original text and stack trace, but not
                ' its exception type.
                Throw New Exception(ex.ToString)
            Finally
                ds = Nothing
                dr = Nothing
            End Try

        End Function

        ''' <summary>
        ''' Creates a new client record through sp_CreateClient from an existing CLID, the current
        ''' user group and a record type. It returns the NewCLID column of the result, or an empty
        ''' string when the insert fails or returns no rows. CLID is ByRef but is not changed here.
        ''' </summary>
        Public Function GetNewClid(ByRef CLID As String, ByVal RecordType_ID As Integer) As String
            Dim strNewClid As String = ""
            Dim strMessage As String
            Try

                With SQLFunctions
                    Dim ds As DataSet

                    ' Three slots for the three parameters below. They are filled only when
                    ' ProviderType is SQL.
                    InitializeIDbDataParamters(3)
                    Select Case ProviderType
                        Case ProviderType.SQL
                            ' pass in proc as params as string for sql
                            IDBDataParameter(0) = SQLFunctions.InitializeParameter("@OldClid", SqlDbType.UniqueIdentifier, 255, CLID)
                            IDBDataParameter(1) = SQLFunctions.InitializeParameter("@UserGroup_CLID", SqlDbType.UniqueIdentifier, 255, m_strUserGroupID)
                            IDBDataParameter(2) = SQLFunctions.InitializeParameter("@RecordType_ID", SqlDbType.Int, 4, RecordType_ID)
                    End Select

                    ' ds is handed to InsertData and then checked for the procedure's result row.
                    ' A False return leaves strNewClid empty.
                    If InsertData(Token, CommandType.StoredProcedure, "sp_CreateClient", IDBDataParameter, ds) = True Then
                        If .HasData(ds) = True Then
                            strNewClid = .GetFieldValue(ds, "NewCLID")
                        End If
                    End If
                End With
                Return strNewClid
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
            End Try

        End Function

        ''' <summary>
        ''' Copies the activity tree of m_strOldCLID to m_strNewCLID two levels deep. Each top-level
        ''' activity is copied first so its new id is known, and then its direct children are copied
        ''' under that new id. Deeper descendants are not queried here. It reads the working CLID
        ''' pair, so it copies whichever pair is current; DuplicateRelations calls it after pointing
        ''' the pair at a related client.
        ''' </summary>
        Public Sub DuplicateActivities()
            Dim strParentActivityID As String = ""
            Dim strMessage As String
            Dim strSQL As String
            Dim ds As DataSet
            Dim drParent As DataRow
            Dim dsParent As DataSet
            Dim drChild As DataRow

            Try
                With SQLFunctions
                    ' Top-level activities are those whose ParentActivity_ID is null.
                    strSQL = "Select * from T_Activity where ParentActivity_ID is null and Clid = " & _
                            SQLFunctions.PrepareGUIDForSP(m_strOldCLID)

                    ds = GetDataSet(Token, CommandType.Text, strSQL)
                    ' loop thru datasets
                    If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then
                        For Each drParent In ds.Tables(0).Rows

                            InitializeIDbDataParamters(4)
                            Select Case ProviderType
                                Case ProviderType.SQL
                                    ' pass in proc as params as string for sql
                                    IDBDataParameter(0) = SQLFunctions.InitializeParameter("@NewClid", SqlDbType.UniqueIdentifier, 255, m_strNewCLID)
                                    IDBDataParameter(1) = SQLFunctions.InitializeParameter("@OldClid", SqlDbType.UniqueIdentifier, 255, m_strOldCLID)
                                    IDBDataParameter(2) = SQLFunctions.InitializeParameter("@OldActivityID", SqlDbType.UniqueIdentifier, 255, drParent("Activity_ID"))
                                    ' A null new parent makes the copy top-level as well.
                                    IDBDataParameter(3) = SQLFunctions.InitializeParameter("@NewParentID", SqlDbType.UniqueIdentifier, 255, SqlTypes.SqlString.Null)
                            End Select

                            ' Called through GetDataSet rather than UpdateData because its result
                            ' set carries NewParentActivityID, which the children below need.
                            dsParent = GetDataSet(Token, CommandType.StoredProcedure, "sp_DuplicateActivity", IDBDataParameter)
                            If Not dsParent Is Nothing Then
                                strParentActivityID = .GetFieldValue(dsParent, "NewParentActivityID")
                            End If

                            'check children
                            strSQL = "Select * from T_Activity where ParentActivity_ID = " & _
                                                 SQLFunctions.PrepareGUIDForSP(CType(drParent("Activity_ID"), String)) & _
                                                 " And Clid = " & SQLFunctions.PrepareGUIDForSP(m_strOldCLID)

                            ' Children are matched by the old parent's Activity_ID and limited to
                            ' the same old client.
                            dsParent = GetDataSet(Token, CommandType.Text, strSQL)

                            If Not dsParent Is Nothing Then
                                If dsParent.Tables.Count > 0 Then
                                    For Each drChild In dsParent.Tables(0).Rows
                                        InitializeIDbDataParamters(4)
                                        Select Case ProviderType
                                            Case ProviderType.SQL
                                                '' pass in proc as params as string for sql
                                                IDBDataParameter(0) = SQLFunctions.InitializeParameter("@NewClid", SqlDbType.UniqueIdentifier, 255, m_strNewCLID)
                                                IDBDataParameter(1) = SQLFunctions.InitializeParameter("@OldClid", SqlDbType.UniqueIdentifier, 255, m_strOldCLID)
                                                IDBDataParameter(2) = SQLFunctions.InitializeParameter("@OldActivityID", SqlDbType.UniqueIdentifier, 255, drChild("Activity_ID"))
                                                ' Links each child copy to the parent copy made
                                                ' above. For example, if parent A was copied to A2,
                                                ' every child of A is inserted under A2.
                                                IDBDataParameter(3) = SQLFunctions.InitializeParameter("@NewParentID", SqlDbType.UniqueIdentifier, 255, strParentActivityID)
                                        End Select

                                        ' Nothing from the child copies is read back, so
                                        ' UpdateData is enough here.
                                        UpdateData(Token, CommandType.StoredProcedure, "sp_DuplicateActivity", IDBDataParameter)
                                    Next
                                End If
                            End If
                        Next
                    End If
                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                ds = Nothing
                drParent = Nothing
                dsParent = Nothing
                drChild = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Copies the client's own data from m_strOldCLID to m_strNewCLID in one stored procedure
        ''' call, passing the FNA flag as a bit. It runs before the related, tax and asset copies,
        ''' both in DoDuplicateFNA and in DuplicateRelations.
        ''' </summary>
        Private Sub DuplicateClientData()
            Dim strMessage As String

            Try

                With SQLFunctions

                    InitializeIDbDataParamters(3)
                    Select Case ProviderType
                        Case ProviderType.SQL
                            ' pass in proc as params as string for sql
                            IDBDataParameter(0) = SQLFunctions.InitializeParameter("@OldClid", SqlDbType.UniqueIdentifier, 255, m_strOldCLID)
                            IDBDataParameter(1) = SQLFunctions.InitializeParameter("@NewClid", SqlDbType.UniqueIdentifier, 255, m_strNewCLID)
                            IDBDataParameter(2) = SQLFunctions.InitializeParameter("@FNA", SqlDbType.Bit, 1, IIf(m_blnFNA, 1, 0))
                    End Select

                    UpdateData(Token, CommandType.StoredProcedure, "sp_DuplicateClientData", IDBDataParameter)

                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
            End Try
        End Sub
        ''' <summary>
        ''' Copies assets the same way DuplicateActivities copies activities. Top-level T_Asset rows
        ''' go first, each through sp_DuplicateAssetData, which returns NewParentAssetID. The direct
        ''' children of each parent are then copied under that new id. Only two levels are read.
        ''' </summary>
        Private Sub DuplicateAsset()
            Dim strParentAssetID As String = ""
            Dim strMessage As String
            Dim strSQL As String
            Dim ds As DataSet
            Dim drParent As DataRow
            Dim dsParent As DataSet
            Dim drChild As DataRow

            Try
                With SQLFunctions
                    strSQL = "Select * from T_Asset where ParentAsset_ID is null and Clid = " & _
                            SQLFunctions.PrepareGUIDForSP(m_strOldCLID)

                    ds = GetDataSet(Token, CommandType.Text, strSQL)
                    ' loop thru datasets
                    If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then
                        For Each drParent In ds.Tables(0).Rows

                            InitializeIDbDataParamters(4)
                            Select Case ProviderType
                                Case ProviderType.SQL
                                    ' pass in proc as params as string for sql
                                    IDBDataParameter(0) = SQLFunctions.InitializeParameter("@NewClid", SqlDbType.UniqueIdentifier, 255, m_strNewCLID)
                                    IDBDataParameter(1) = SQLFunctions.InitializeParameter("@OldClid", SqlDbType.UniqueIdentifier, 255, m_strOldCLID)
                                    IDBDataParameter(2) = SQLFunctions.InitializeParameter("@OldAssetID", SqlDbType.UniqueIdentifier, 255, drParent("Asset_ID"))
                                    ' A null new parent keeps each copied top-level asset at the
                                    ' top level.
                                    IDBDataParameter(3) = SQLFunctions.InitializeParameter("@NewParentID", SqlDbType.UniqueIdentifier, 255, SqlTypes.SqlString.Null)
                            End Select

                            ' The result set is read for NewParentAssetID, the id the child copies
                            ' below are inserted under.
                            dsParent = GetDataSet(Token, CommandType.StoredProcedure, "sp_DuplicateAssetData", IDBDataParameter)
                            If Not dsParent Is Nothing Then
                                strParentAssetID = .GetFieldValue(dsParent, "NewParentAssetID")
                            End If

                            'check children
                            strSQL = "Select * from T_Asset where ParentAsset_ID = " & _
                                                 SQLFunctions.PrepareGUIDForSP(CType(drParent("Asset_ID"), String)) & _
                                                 " And Clid = " & SQLFunctions.PrepareGUIDForSP(m_strOldCLID)

                            dsParent = GetDataSet(Token, CommandType.Text, strSQL)

                            If Not dsParent Is Nothing Then
                                If dsParent.Tables.Count > 0 Then
                                    For Each drChild In dsParent.Tables(0).Rows
                                        InitializeIDbDataParamters(4)
                                        Select Case ProviderType
                                            Case ProviderType.SQL
                                                '' pass in proc as params as string for sql
                                                IDBDataParameter(0) = SQLFunctions.InitializeParameter("@NewClid", SqlDbType.UniqueIdentifier, 255, m_strNewCLID)
                                                IDBDataParameter(1) = SQLFunctions.InitializeParameter("@OldClid", SqlDbType.UniqueIdentifier, 255, m_strOldCLID)
                                                IDBDataParameter(2) = SQLFunctions.InitializeParameter("@OldAssetID", SqlDbType.UniqueIdentifier, 255, drChild("Asset_ID"))
                                                ' Each child of the current parent is attached to
                                                ' that parent's new id.
                                                IDBDataParameter(3) = SQLFunctions.InitializeParameter("@NewParentID", SqlDbType.UniqueIdentifier, 255, strParentAssetID)
                                        End Select

                                        UpdateData(Token, CommandType.StoredProcedure, "sp_DuplicateAssetData", IDBDataParameter)
                                    Next
                                End If
                            End If
                        Next
                    End If
                End With

            Catch ex As Exception

                Throw New Exception(ex.ToString)
            Finally
                ds = Nothing
                drParent = Nothing
                dsParent = Nothing
                drChild = Nothing
            End Try

        End Sub

        ''' <summary>
        ''' Copies every tblProposal row of m_strOldCLID to m_strNewCLID through
        ''' sp_DuplicateTaxData, one call per ProposalID, passing the FNA bit each time.
        ''' </summary>
        Private Sub DuplicateTax()
            Dim strMessage As String
            Dim strSQL As String
            Dim ds As DataSet
            Dim dr As DataRow

            Try

                With SQLFunctions

                    ' In this table proposals are keyed by ClientID, not CLID.
                    strSQL = "Select * from tblProposal where ClientID = " & _
                            SQLFunctions.PrepareGUIDForSP(m_strOldCLID)

                    ds = GetDataSet(Token, CommandType.Text, strSQL)
                    ' loop thru datasets
                    If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then
                        For Each dr In ds.Tables(0).Rows
                            'do duplicate
                            InitializeIDbDataParamters(4)
                            Select Case ProviderType
                                Case ProviderType.SQL
                                    ' pass in proc as params as string for sql
                                    IDBDataParameter(0) = SQLFunctions.InitializeParameter("@NewClid", SqlDbType.UniqueIdentifier, 255, m_strNewCLID)
                                    IDBDataParameter(1) = SQLFunctions.InitializeParameter("@OldClid", SqlDbType.UniqueIdentifier, 255, m_strOldCLID)
                                    IDBDataParameter(2) = SQLFunctions.InitializeParameter("@OldProposalID", SqlDbType.UniqueIdentifier, 255, dr("ProposalID"))
                                    IDBDataParameter(3) = SQLFunctions.InitializeParameter("@FNA", SqlDbType.Bit, 1, IIf(m_blnFNA, 1, 0))
                            End Select


                            ' The first False return ends the method, so later proposals are not
                            ' copied. The method returns normally and the Finally block still
                            ' runs.
                            If UpdateData(Token, CommandType.StoredProcedure, "sp_DuplicateTaxData", IDBDataParameter) = False Then
                                Exit Sub
                            End If
                        Next

                    End If
                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                ds = Nothing
                dr = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Handles each related CLID in m_colRelation. For each one it creates a new client, links
        ''' it to the new primary client using the relationship type from the original link, and
        ''' copies its client, tax, asset and activity data. It does this by pointing m_strOldCLID
        ''' and m_strNewCLID at the related pair, calling the shared copy methods, and restoring the
        ''' primary pair once the loop ends.
        ''' </summary>
        Private Sub DuplicateRelations()

            Dim strOldClid As String
            Dim strNewClid As String
            Dim strSQL As String
            Dim ds As DataSet
            Dim dr As DataRow
            Dim intCount As Integer
            Dim intOrgCount As Integer
            Dim strRelatedCLID As String
            Dim strMessage As String

            Try
                'do record manager stuff for dependent as well

                strOldClid = m_strOldCLID
                ' Local copies of the primary pair. The loop overwrites the fields but keeps
                ' querying and linking with these.
                strNewClid = m_strNewCLID

                ' check for Partner
                If m_colRelation.Count > 0 Then
                    ' Collection indexes start at 1, so two related clients give passes 1 and 2.
                    For intOrgCount = 1 To m_colRelation.Count
                        With SQLFunctions
                            ' Uses strOldClid rather than the field because, after the first pass,
                            ' m_strOldCLID points at a related client.
                            strSQL = "Select * from T_ClientRelationship where Related_CLID = " & _
                                    SQLFunctions.PrepareGUIDForSP(CType(m_colRelation(intOrgCount), String)) & " And T_ClientRelationship.CLID = " & _
                                    SQLFunctions.PrepareGUIDForSP(strOldClid)

                            ds = GetDataSet(Token, CommandType.Text, strSQL)
                            If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then
                                If ds.Tables(0).Rows.Count > 0 Then
                                    ' Only the first matching relationship row is used.
                                    dr = ds.Tables(0).Rows(0)

                                    ' create new dependent ( partner) clid
                                    ' add relationship
                                    strRelatedCLID = GetNewClid(CType(m_colRelation(intOrgCount), String).Trim("'"c), m_intRecordTypeID)
                                    ' The contact type comes from the fourth column (index 3) of
                                    ' the original relationship row, or is 0 when that value is
                                    ' not numeric. The link runs from the new primary CLID to the
                                    ' new related CLID.
                                    Call CreateContactType(strNewClid, strRelatedCLID, IIf(IsNumeric(dr(3)), dr(3), 0))

                                    ' From here the copy methods work on the related client. For
                                    ' example, related client R copied to R2 makes
                                    ' DuplicateClientData, DuplicateTax, DuplicateAsset and
                                    ' DuplicateActivities copy R into R2.
                                    m_strOldCLID = CType(m_colRelation(intOrgCount), String).Trim("'"c)
                                    m_strNewCLID = strRelatedCLID

                                    ' When no id was created the copies are skipped, but the
                                    ' fields stay swapped until the restore after the loop.
                                    If m_strNewCLID <> "" Then
                                        'do duplicate
                                        DuplicateClientData()
                                        DuplicateTax()
                                        DuplicateAsset()

                                        DuplicateActivities()
                                    End If
                                End If
                            End If
                        End With
                    Next intOrgCount
                    ' Restores the primary pair so the later DuplicateTax and DuplicateAsset calls
                    ' in DoDuplicateFNA copy the primary client.
                    m_strOldCLID = strOldClid : m_strNewCLID = strNewClid
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                ds = Nothing
                dr = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Ensures the client has a relationship of the given type. Client.SetRelationship is
        ''' called with RelatedCLID only when GetDataSet returns Nothing. Any returned dataset
        ''' counts as the relationship already existing and gives True. The query does not filter on
        ''' the related client.
        ''' </summary>
        Public Function CreateContactType(ByRef CLID As String, ByRef RelatedCLID As String, ByRef ContactType As Short) As Boolean
            Dim clsClient As New Client(Token, LogTrace)
            Dim blnReturn As Boolean = False
            Dim strSQL As String
            Dim ds As DataSet
            Dim strMsg As String

            Try
                ' ContactType is placed into the SQL as a number through CStr.
                strSQL = "SELECT * FROM T_ClientRelationship WHERE ((CLID = " & _
                            SQLFunctions.PrepareGUIDForSP(CLID) & ") AND " & _
                            "       (Relationship_ID = " & CStr(ContactType) & "))"

                ds = GetDataSet(Token, CommandType.Text, strSQL)
                If ds Is Nothing Then
                    blnReturn = clsClient.SetRelationship(CLID, ContactType, RelatedCLID)
                Else
                    blnReturn = True
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                clsClient = Nothing
                ds = Nothing
            End Try

            Return blnReturn
        End Function

        ''' <summary>
        ''' Fills gaps in a dependent's details from the current client, for relationship 1, 2 or 12
        ''' only. A phone and an address are each copied only when the dependent has none. For
        ''' relationships 1 and 2 the marital status, wedding date and separated flag are also
        ''' brought over.
        ''' </summary>
        Public Sub DefaultInfo(ByRef Relationship As Short, ByRef CurrentClid As String, ByRef DepClid As String)
            Dim objPhone As New Phone(Token, LogTrace, CurrentClid)
            Dim objAddress As New Address(Token, LogTrace, CurrentClid)
            Dim sysObj As SQLFunctions
            Dim strSQL As String
            Dim ds As DataSet
            Dim ds1 As DataSet
            Dim blnchanges As Boolean

            Try
                sysObj = SQLFunctions

                If Relationship = 1 Or Relationship = 2 Or Relationship = 12 Then
                    ' get client data and add to partner
                    ds = New Phone(Token, LogTrace, DepClid).GetPhones(CStr(1))

                    If ds Is Nothing Then
                        ' get client data
                        ds1 = objPhone.GetPhones(CStr(1))
                        If Not ds1 Is Nothing Then
                            ' Copies one phone's type, code, number and extension to DepClid,
                            ' using the object bound to the current client.
                            objPhone.CreatePhone("", DepClid, sysObj.GetFieldValue(ds1, "PhoneType_ID"), sysObj.GetFieldValue(ds1, "PhoneCode"), sysObj.GetFieldValue(ds1, "strPhoneNo"), sysObj.GetFieldValue(ds1, "Ext"), "")
                        End If
                    End If

                    ' Addresses get the same check and copy, independently of the phone step.
                    ds = New Address(Token, LogTrace, DepClid).GetAddresses(CStr(1))

                    If ds Is Nothing Then
                        ' get client data
                        ds1 = objAddress.GetAddresses(CStr(1))
                        If Not ds1 Is Nothing Then
                            objAddress.CreateAddress(DepClid, "", sysObj.GetFieldValue(ds1, "AddType_ID"), sysObj.GetFieldValue(ds1, "strLine_1"), sysObj.GetFieldValue(ds1, "strLine_2"), sysObj.GetFieldValue(ds1, "strLine_3"), sysObj.GetFieldValue(ds1, "strSuburb"), sysObj.GetFieldValue(ds1, "strPostalCode"), False, sysObj.GetFieldValue(ds1, "OccupationDate"), "", "")
                        End If
                    End If

                    If Relationship = 1 Or Relationship = 2 Then
                        strSQL = "SELECT T_Contact.Marital_ID, T_Contact.WeddingDate, T_Contact.Separated FROM T_Contact WHERE ((T_Contact.CLID = " & _
                                            SQLFunctions.PrepareGUIDForSP(DepClid) & "))"

                        ' The dependent's marital fields are read first. The current client's
                        ' fields are read only if one of the three is Nothing.
                        ds = GetDataSet(Token, CommandType.Text, strSQL)
                        ' now get active client data
                        If sysObj.GetFieldValue(ds, "Marital_ID") Is Nothing Or sysObj.GetFieldValue(ds, "WeddingDate") Is Nothing Or _
                            sysObj.GetFieldValue(ds, "Separated") Is Nothing Then
                            strSQL = "SELECT T_Contact.Marital_ID, T_Contact.WeddingDate, T_Contact.Separated FROM T_Contact WHERE ((T_Contact.CLID = " & _
                                                SQLFunctions.PrepareGUIDForSP(CurrentClid) & "))"

                            ds1 = GetDataSet(Token, CommandType.Text, strSQL)

                            blnchanges = False

                            ' Marital_ID and WeddingDate are copied only into empty slots and
                            ' never over a value the dependent already has. For example, dependent
                            ' Nothing and current 3 gives 3, while dependent 2 and current 3 keeps
                            ' 2.
                            If sysObj.GetFieldValue(ds, "Marital_ID") Is Nothing And Not sysObj.GetFieldValue(ds1, "Marital_ID") Is Nothing Then
                                ' Edits go to row 0 of the dependent's table, which is the row
                                ' SaveDataSet writes back.
                                ds.Tables(0).Rows(0)("Marital_ID") = ds1.Tables(0).Rows(0)("Marital_ID")
                                blnchanges = True
                            End If

                            If sysObj.GetFieldValue(ds, "WeddingDate") Is Nothing And Not sysObj.GetFieldValue(ds1, "WeddingDate") Is Nothing Then
                                ds.Tables(0).Rows(0)("WeddingDate") = ds1.Tables(0).Rows(0)("WeddingDate")
                                blnchanges = True
                            End If

                            ' Separated is handled differently: it is copied whenever the two
                            ' values differ, so the dependent takes the current client's value.
                            If sysObj.GetFieldValue(ds, "Separated") <> sysObj.GetFieldValue(ds1, "Separated") Then
                                ds.Tables(0).Rows(0)("Separated") = ds1.Tables(0).Rows(0)("Separated")
                                blnchanges = True
                            End If

                            ' The select is rebuilt with the dependent's CLID and handed to
                            ' SaveDataSet with the edited dataset. The save happens only when a
                            ' field changed.
                            strSQL = "SELECT T_Contact.Marital_ID, T_Contact.WeddingDate, T_Contact.Separated FROM T_Contact WHERE ((T_Contact.CLID = " & _
                                                SQLFunctions.PrepareGUIDForSP(DepClid) & "))"

                            If blnchanges Then
                                ' Save the dataset
                                SaveDataSet(Token, strSQL, ds, "Table")
                            End If
                        End If
                    End If

                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally

                objPhone = Nothing
                objAddress = Nothing
                ds = Nothing
                ds1 = Nothing
            End Try
        End Sub

        Public Function InsertArchive(ByVal CLIDPrimary As String, ByVal CLIDArchive As String, ByVal ArchiveDescription As String, ByVal ArchiveComments As String, Optional ByVal UserID As String = "") As Boolean
            Dim fOldDBVersion As Boolean
            Dim blnSuccess As Boolean = False
            Dim ds As DataSet
            Dim strSQL As String
            Dim strMessage As String
            Dim sysObj As SQLFunctions

            Try
                sysObj = SQLFunctions

                ' Yields 0 when the User_ID column exists and 1 when it does not, so fOldDBVersion
                ' is True only for a table without the column.
                strSQL = "if exists (select * from syscolumns where name = 'User_ID' and id = (select id from sysobjects where name = 'T_ClientArchive')) select 0 as fOldDBVersion Else select 1 as fOldDBVersion"

                ds = GetDataSet(Token, CommandType.Text, strSQL)
                ' If no dataset comes back, fOldDBVersion stays False and six parameters are sent.
                If Not ds Is Nothing Then
                    fOldDBVersion = sysObj.GetFieldValue(ds, "fOldDBVersion")
                End If

                ' Five slots without User_ID and six with it. For example, a table that has
                ' User_ID returns 0, giving six slots, and index 5 is filled below.
                InitializeIDbDataParamters(IIf(fOldDBVersion, 5, 6))
                Select Case ProviderType
                    Case ProviderType.SQL
                        ' pass in proc as params as string for sql
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@CLID", SqlDbType.UniqueIdentifier, 255, CLIDPrimary)
                        IDBDataParameter(1) = SQLFunctions.InitializeParameter("@ArchiveCLID", SqlDbType.UniqueIdentifier, 255, CLIDArchive)
                        IDBDataParameter(2) = SQLFunctions.InitializeParameter("@ArchiveDesc", SqlDbType.VarChar, 50, ArchiveDescription)
                        IDBDataParameter(3) = SQLFunctions.InitializeParameter("@ArchiveComments", SqlDbType.VarChar, 255, ArchiveComments)
                        ' The archive date is the local time at the moment of the call.
                        IDBDataParameter(4) = SQLFunctions.InitializeParameter("@ArchiveDate", SqlDbType.DateTime, 8, Now)
                        If Not fOldDBVersion Then
                            IDBDataParameter(5) = SQLFunctions.InitializeParameter("@User_ID", SqlDbType.UniqueIdentifier, 255, UserID)
                        End If
                End Select
                blnSuccess = UpdateData(Token, CommandType.StoredProcedure, "cs4_InsertArchiveRelationship", IDBDataParameter)

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                ds = Nothing
            End Try
            Return blnSuccess
        End Function

        ''' <summary>
        ''' Sets RecordType_ID to 11 on the given client and returns whether UpdateData succeeded.
        ''' </summary>
        Public Function ChangeArchivedRecType(ByVal ArchiveCLID As String) As Boolean
            Dim blnSuccess As Boolean = False
            Dim strSQL As String
            Try
                strSQL = "update t_client Set RecordType_ID = 11 where clid = " & SQLFunctions.PrepareGUIDForSP(ArchiveCLID)
                blnSuccess = UpdateData(Token, CommandType.Text, strSQL)
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return (blnSuccess)
        End Function

        ''' <summary>
        ''' Token and LogTrace go to the DataServices base. Token is sent with every data call here,
        ''' and both values are handed to the Client, Phone and Address objects this class creates.
        ''' </summary>
        Public Sub New(ByVal Token As String, ByVal LogTrace As Boolean)
            MyBase.New(Token, LogTrace)
        End Sub

    End Class
End Namespace
