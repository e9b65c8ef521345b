Imports Spotlight.ClientServices.Utilities
Imports Lookup = Spotlight.LookupManager.Lookup

''' <summary>Third-party and external-system code mappings, the generic table editor, usage log events.</summary>
Public Class MappingTests

    ''' <summary>
    ''' Local item IDs in TL_Marital that the third-party entries map to. The test expects
    ''' GetSpotlightID to resolve Divorced to 3 and Married to 2.
    ''' </summary>
    Private Const Married As String = "b6000000-0000-4000-8000-000000000002"
    Private Const Divorced As String = "b6000000-0000-4000-8000-000000000003"

    ''' <summary>
    ''' Takes the first 8 of the 32 hex digits of a new GUID ("N" format has no hyphens), so codes,
    ''' keys and names differ on every run. That lets the Single() and Assert.Single checks match
    ''' only rows made by this run. MappingRules also uses it.
    ''' </summary>
    Friend Shared Function Unique() As String
        Return Guid.NewGuid.ToString("N").Substring(0, 8)
    End Function

    ''' <summary>
    ''' Takes one entry through its whole life: insert, read by code, resolve, re-point, delete.
    ''' After deletion GetList gives Nothing rather than an empty set, and GetSpotlightID gives -1.
    ''' </summary>
    <Fact> Public Sub ThirdPartyCodeMapping()
        Dim objLookup As New Lookup(Login(), False)
        Dim strCode As String = Unique()
        Assert.True(objLookup.Insert3rdPartyItem("OLife", "Marital Status", strCode, "Divorced", "TL_Marital", Divorced))
        ' The code is unique to this run, so the filtered list holds exactly one row; Single
        ' throws on zero rows or on more than one.
        Dim objRow As DataRow = objLookup.GetList(ThirdPartyLookupID:=strCode).Tables("List").Rows.Cast(Of DataRow).Single()
        Assert.Equal({"Marital Status", "TL_Marital"}, {objRow("ThirdPartyLookupTable"), objRow("LocalLookupTable")})
        Assert.Equal(3, objLookup.GetSpotlightID("OLife", "Marital Status", strCode))
        ' Other codes may map to the same local item "3", so the result is filtered down to this
        ' run's code before Assert.Single.
        Assert.Single(objLookup.Get3rdPartyItem("TL_Marital", "3").Tables(0).Select("ThirdPartyLookupID = '" & strCode & "'"))
        ' Lookup_ID is the row key; Update3rdPartyItem and Delete3rdPartyItem both take it, not
        ' the third-party code.
        Dim strID As String = objRow("Lookup_ID").ToString
        ' Points the same code at Married, so the resolved ID changes from 3 to 2.
        Assert.True(objLookup.Update3rdPartyItem(strID, "OLife", "Marital Status", strCode, "Married", "TL_Marital", Married))
        Assert.Equal(2, objLookup.GetSpotlightID("OLife", "Marital Status", strCode))
        Assert.True(objLookup.Delete3rdPartyItem(strID))
        Assert.Null(objLookup.GetList(ThirdPartyLookupID:=strCode))
        Assert.Equal(-1, objLookup.GetSpotlightID("OLife", "Marital Status", strCode))
    End Sub

    <Fact> Public Sub ExternalSystemMappings()
        ' GetLookupSystem turns a system name into its numeric ID. AddMappingEntry takes that ID
        ' as a Short, so it is narrowed with CShort.
        Dim objMappings As New Mappings(Login(), False)
        Dim intAstute As Integer = objMappings.GetLookupSystem("Astute")
        Dim strKey As String = Unique()
        ' Maps local key strKey in TL_Title to foreign key "DR" & strKey under the foreign group
        ' "TITLE".
        Assert.True(objMappings.AddMappingEntry(CShort(intAstute), "TL_Title", strKey, "TITLE", "DR" & strKey))
        ' GetForeignKey goes from local key to foreign key; GetSingleMapping on the next line goes
        ' back from foreign key to local key.
        Assert.Equal("DR" & strKey, objMappings.GetForeignKey(intAstute, "TL_Title", strKey))
        Assert.Equal(strKey, objMappings.GetSingleMapping(intAstute, "TITLE", "DR" & strKey).Tables("SingleMapping").Rows.Cast(Of DataRow).Single()("Lookup_Key"))
        ' Depends on seeded data, where foreign "MR" maps to local key "1".
        Assert.Equal("1", objMappings.GetSingleMapByKey(intAstute, "MR").Tables("SingleMapByKey").Rows.Cast(Of DataRow).Single()("Lookup_Key"))
        ' The group holds the seeded MR and MRS plus the new entry; a count of 3 means each of
        ' them appears once.
        Assert.Equal(3, objMappings.GetGroupMapping(intAstute, "TITLE").Tables("GroupMapping").Select("Foreign_LU_Key IN ('MR', 'MRS', 'DR" & strKey & "')").Length)
        Assert.Single(objMappings.GetMappings(intAstute).Tables("Mappings").Select("Lookup_Key = '" & strKey & "'"))
        ' Takes no system ID, only a category and a description; the seeded "MONTHLY" payment mode
        ' carries tc "4".
        Assert.Equal("4", objMappings.GetOlifeMappings("PaymentMode", "MONTHLY").Tables("OlifeMapping").Rows.Cast(Of DataRow).Single()("tc"))
    End Sub

    <Fact> Public Sub TableEditor()
        Dim objEdit As New ListEdit(Login(), False)
        Dim strName As String = "Sailing " & Unique()
        ' The caption comes from the field metadata for column F0 of the table. The empty third
        ' argument means no filter.
        Assert.Equal("Pastime", objEdit.GetEditField("TL_Avocations", "F0", "").Tables("EditField").Rows(0)("Caption"))
        ' SQLfld names the column and SQLval is placed into the insert as SQL text, so the name
        ' goes through PrepareStringForSP first.
        Assert.True(objEdit.CreateRecord("TL_Avocations", SQLfld:="F0", SQLval:=SQLFunctions.PrepareStringForSP(strName)))
        Dim objRows As DataRowCollection = objEdit.GetTable("TL_Avocations").Tables("Table").Rows
        Assert.Single(objRows.Cast(Of DataRow).Where(Function(r) r("F0").Equals(strName) AndAlso r("strDelete") Is DBNull.Value))
        ' The test expects the last row of the default listing to be flagged READONLY.
        Assert.Equal("READONLY", objRows(objRows.Count - 1)("strDelete"))
        ' With Update:=True, SQLfld is the assignment to apply to rows where ColumnName equals
        ' ColumnValue. Setting strDelete to 'DELETED' marks the row rather than removing it.
        Assert.True(objEdit.UpdateRecord("TL_Avocations", Update:=True, SQLfld:="strDelete = 'DELETED'", ColumnName:="F0", ColumnValue:=strName))
        ' With the third argument True, the test expects the listing to keep the marked row and to
        ' drop every READONLY row.
        Dim objDeleted As DataTable = objEdit.GetTable("TL_Avocations", "F0, strDelete", True).Tables("Table")
        Assert.Equal({strName}, objDeleted.Rows.Cast(Of DataRow).Select(Function(r) r("F0")).Where(Function(f) f.Equals(strName)))
        Assert.Empty(objDeleted.Select("strDelete = 'READONLY'"))
    End Sub

    <Fact> Public Sub UsageLogEvents()
        Dim objLog As New LogEvents(Login(), False)
        Dim strGroup As String = Guid.NewGuid.ToString
        ' Creates an event of type "1" for the group and app with a day count of 3, and returns
        ' the new event ID that Refresh, Update and DeleteLogEvent all take.
        Dim strID As String = objLog.CreateLogEvents2("1", strGroup, "Spotlight", #3/1/2024 9:00:00 AM#, 3)
        Assert.True(objLog.Refresh(strID))
        Assert.Equal({"1", strGroup, "Spotlight"}, {objLog.LogEventTypeID, objLog.UserGroupCLID, objLog.AppName})
        Assert.Equal(#3/1/2024 9:00:00 AM#, objLog.LogEventDate)
        ' Only the day count changes before Update, so the filtered row should show 4, formatted
        ' as "4.00".
        objLog.LogEventDayCount = 4
        Assert.True(objLog.Update())
        ' The date filter is midnight on 1 March, yet it still finds the 9:00 event, because the
        ' whole day is matched.
        Dim objEvent As DataRow = objLog.GetFilteredLogEvents(#3/1/2024#, "1", strGroup).Tables(0).Rows.Cast(Of DataRow).Single()
        Assert.Equal({"Login", "4.00"}, {objEvent("LogEventType"), objEvent("LogEventDayCount").ToString})
        Assert.True(objLog.DeleteLogEvent(strID))
        ' Once the event is deleted, Refresh returns False instead of throwing.
        Assert.False(objLog.Refresh(strID))
    End Sub

End Class

Public Class MappingRules

    ''' <summary>What matches nothing: -1, 0 and "" rather than an error.</summary>
    <Fact> Public Sub UnknownCodesGiveTheirNotFoundValues()
        Dim strToken As String = Login()
        Assert.Equal(-1, New Lookup(strToken, False).GetSpotlightID("OLife", "Gender Type", "99"))
        Dim objMappings As New Mappings(strToken, False)
        ' An unknown system name gives 0. In the next line, 1 is passed as a system ID with a key
        ' that has no mapping.
        Assert.Equal(0, objMappings.GetLookupSystem("Nowhere"))
        Assert.Equal("", objMappings.GetForeignKey(1, "TL_Title", "99"))
    End Sub

    ''' <summary>AddLookups records an Astute description not seen before, unmapped; NoMapp lists those.</summary>
    <Fact> Public Sub NewAstuteDescriptionsAreAddedUnmapped()
        Dim objMappings As New Mappings(Login(), False)
        Dim strDesc As String = "FLEXIBLE " & MappingTests.Unique()
        ' Without the add flag, an unknown description returns Nothing.
        Assert.Null(objMappings.GetOlifeMappings("PolicyProductType", strDesc))
        ' The third argument True adds the unseen description together with PlanName, and returns
        ' the new row with no tc yet.
        Dim objAdded As DataRow = objMappings.GetOlifeMappings("PolicyProductType", strDesc, True, PlanName:="Flexi Plan").Tables(0).Rows(0)
        Assert.Equal({strDesc, "Flexi Plan"}, {objAdded("AstuteDesc1"), objAdded("PlanName")})
        Assert.Equal(DBNull.Value, objAdded("tc"))
        ' NoMapp:=1 lists only descriptions that have no tc, so no row in the result may have one.
        Dim objUnmapped As DataTable = objMappings.GetOlifeMappings("PolicyProductType", NoMapp:=1).Tables(0)
        Assert.Single(objUnmapped.Select("AstuteDesc1 = '" & strDesc & "'"))
        Assert.Empty(objUnmapped.Select("tc IS NOT NULL"))
    End Sub

    ''' <summary>A given key goes in through the identity branch; numeric key values and filtered
    ''' field entries take their own SQL; OrderBy " " leaves out the ORDER BY.</summary>
    <Fact> Public Sub EditorIdentityKeysFiltersAndOrder()
        Dim objEdit As New ListEdit(Login(), False)
        ' New key is the current maximum Avocation_ID plus 10, so it is free. OrderBy " " leaves
        ' ORDER BY out of the aggregate query.
        Dim intKey As Integer = CInt(objEdit.GetTable("TL_Avocations", "MAX(Avocation_ID) AS Top", OrderBy:=" ").Tables(0).Rows(0)("Top")) + 10
        ' The positional False, True take the identity branch, so the explicit Avocation_ID in the
        ' column list is inserted as given.
        Assert.True(objEdit.CreateRecord("TL_Avocations", False, True, "Avocation_ID, F0", intKey & ", 'Gliding'"))
        ' ColumnValue is passed as a string, but the extra True makes it compared as a numeric
        ' key.
        Assert.True(objEdit.UpdateRecord("TL_Avocations", False, True, True, "F0 = 'Hang gliding'", ColumnName:="Avocation_ID", ColumnValue:=intKey.ToString))
        ' The fourth argument is raw SQL and includes the WHERE keyword itself.
        Assert.Equal("Hang gliding", objEdit.GetTable("TL_Avocations", "", False, "WHERE Avocation_ID = " & intKey).Tables(0).Rows(0)("F0"))
        Assert.Equal({"Pastime", "Title"}, {objEdit.GetTable("T_EditFields", "Caption", False, "WHERE FieldName = 'F0'", "Caption", True).Tables(0).Rows(0)(0),
            objEdit.GetEditField("TL_Title", "F0", "Title_ID < 100").Tables(0).Rows(0)("Caption")})
        ' A filter under which no edit-field entry is found returns Nothing rather than an empty
        ' table.
        Assert.Null(objEdit.GetEditField("TL_Title", "F0", "Title_ID > 5"))
    End Sub

    ''' <summary>Log events filter by the day, the type and the group; a missing filter takes all.</summary>
    <Fact> Public Sub LogEventFiltersTakeTheWholeDay()
        Dim objLog As New LogEvents(Login(), False)
        Dim strGroup As String = Guid.NewGuid.ToString
        ' The two events straddle midnight: 11:59 PM on 1 March and 12:00 AM on 2 March.
        objLog.CreateLogEvents2("1", strGroup, "Spotlight", #3/1/2024 11:59:00 PM#, 1)
        objLog.CreateLogEvents2("2", strGroup, "Spotlight", #3/2/2024#, 1)
        ' Noon on 1 March stands for the whole day, so only the 11:59 PM event matches. The empty
        ' type means any type.
        Assert.Single(objLog.GetFilteredLogEvents(#3/1/2024 12:00:00 PM#, "", strGroup).Tables(0).Rows)
        ' Without a date or a type, both events of the group come back.
        Assert.Equal(2, objLog.GetFilteredLogEvents(UserGroup_CLID:=strGroup).Tables(0).Rows.Count)
        ' No event of type "1" falls on 2 March, so the result is Nothing, not an empty set.
        Assert.Null(objLog.GetFilteredLogEvents(#3/2/2024#, "1", strGroup))
    End Sub

End Class
