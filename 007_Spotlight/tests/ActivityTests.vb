Imports Spotlight.ClientServices.Activities
Imports Spotlight.ClientServices.Client

''' <summary>Diary activities of the login's user, their links, and lead details.</summary>
Public Class ActivityTests

    <Fact> Public Sub LeadDetails()
        Dim strToken As String = Login()
        Dim strCLID As String = ClientTests.NewIndividual(strToken, "Ann", Nothing)
        Dim objActivities As New Activities(strToken, False)
        ' The lead detail is keyed by this activity ID: every Lead call below (create, refresh,
        ' completion check, delete) takes strActivity rather than an ID of its own.
        Dim strActivity As String = objActivities.CreateActivity2(UserCLID, strCLID, Description:="Maturity lead")
        Dim objLead As New Lead(strToken, False)
        Assert.True(objLead.CreateLeadDetail(strActivity, "1", "2", 7, "1", 4711, ClmAmt:=1500.5, DthDt:=#1/2/2024#, BenAmt1:=100000, BenTypCD1:="DTH",
            DceasNM:="J Smith", PolNr:="P123456", CampaignNM:="Spring", CVI:="CVI-9", ApplicableDate:=#3/4/2024#, BenAmt5:=5000, BenTypCD5:="DIS"))
        ' A second CreateLeadDetail for the same activity must throw, so each activity holds at
        ' most one lead detail.
        Assert.ThrowsAny(Of Exception)(Function() objLead.CreateLeadDetail(strActivity, "1", "2", 7, "1"))
        Assert.True(objLead.Refresh(strActivity))
        Assert.Equal({"1", "2", "P123456", "Spring", "J Smith", "DTH", "DIS", "CVI-9"}, {objLead.BusUntCD, objLead.LeadTypCD, objLead.PolNr, objLead.CampaignNM, objLead.DceasNM, objLead.BenTypCD1, objLead.BenTypCD5, objLead.CVI})
        ' The L suffix makes the expected array Long, matching LeadNR 4711 and SrcCD 7 as they
        ' were passed to CreateLeadDetail.
        Assert.Equal({4711L, 7L}, {objLead.LeadNR, objLead.SrcCD})
        Assert.Equal({1500.5, 100000, 5000}, {objLead.ClmAmt, objLead.BenAmt1, objLead.BenAmt5})
        ' ApplicableDate is an indexed property read with a Nothing argument, and CDate converts
        ' it so it can be compared with the 4 March 2024 date it was created with.
        Assert.Equal({#1/2/2024#, #3/4/2024#}, {objLead.DthDt, CDate(objLead.ApplicableDate(Nothing))})
        objLead.CampaignNM = "Autumn" : objLead.BenTypCD5 = "RET" : objLead.ApplicableDate(Nothing) = #5/6/2024#
        Assert.True(objLead.Update())
        Dim objLoaded As New Lead(strToken, False)
        Assert.True(objLoaded.Refresh(strActivity))
        Assert.Equal({"Autumn", "RET", "P123456"}, {objLoaded.CampaignNM, objLoaded.BenTypCD5, objLoaded.PolNr})
        Assert.Equal(#5/6/2024#, CDate(objLoaded.ApplicableDate(Nothing)))
        ' Completed once its activity is.
        Assert.Null(objLead.GetLeadCompleted(strActivity))
        ' Refresh loads the lead's activity into objActivities, so the CompletedDate set next is
        ' written to that activity by Update.
        Assert.True(objActivities.Refresh(strActivity))
        objActivities.CompletedDate = #3/10/2024#
        Assert.True(objActivities.Update())
        ' GetLeadCompleted returned Nothing while the activity was open; once the activity is
        ' completed it returns a LeadCompleted table whose first row carries the activity's
        ' CompletedDate.
        Assert.Equal(#3/10/2024#, objLead.GetLeadCompleted(strActivity).Tables("LeadCompleted").Rows(0)("CompletedDate"))
        Assert.True(objLead.DeleteLeadDetail(strActivity))
        ' After the delete, Refresh reports False rather than throwing.
        Assert.False(objLoaded.Refresh(strActivity))
    End Sub

    <Fact> Public Sub ActivitiesListsAndLinks()
        Dim strToken As String = Login()
        Dim strCLID As String = ClientTests.NewIndividual(strToken, "Ann", Nothing)
        Dim objActivities As New Activities(strToken, False)
        ' The three activities fall in separate windows: this one at 15:00 today, the next three
        ' days overdue, the third seven days ahead and a child of this one.
        Dim strToday As String = objActivities.CreateActivity2(UserCLID, strCLID, ActivityType_ID:=1, Description:="Call about the review", DueDate:=Date.Today.AddHours(15), Priority:=2, BillingInformation:="Review fee", UserRate:=45)
        Dim strOverdue As String = objActivities.CreateActivity2(UserCLID, strCLID, ActivityType_ID:=2, Description:="Send the quote", DueDate:=Date.Today.AddDays(-3))
        Dim strLater As String = objActivities.CreateActivity2(UserCLID, strCLID, ParentActivity_ID:=strToday, ActivityType_ID:=2, Description:="Meet", DueDate:=Date.Today.AddDays(7))
        Assert.True(objActivities.Refresh(strToday))
        ' An activity with no parent reads back its ParentActivityID as an empty string.
        Assert.Equal({UserCLID, strCLID, "Call about the review", "Review fee", ""}, {objActivities.UserCLID, objActivities.CLID, objActivities.Description, objActivities.BillingInformation, objActivities.ParentActivityID})
        Assert.Equal({1, 2}, {objActivities.ActivityTypeID, objActivities.Priority})
        Assert.Equal(45D, objActivities.UserRate)
        Assert.Equal(Date.Today.AddHours(15), objActivities.DueDate)
        ' Listed turns a list DataSet into its Activity_ID values and gives an empty array when a
        ' method returns Nothing, so an empty list can be checked with Assert.Empty.
        Dim Listed = Function(objList As DataSet) If(objList Is Nothing, New String() {}, objList.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Activity_ID"))).ToArray())
        Assert.Equal({strToday}, Listed(objActivities.GetTodaysActivities(UserCLID, strCLID)))
        Assert.Equal({strOverdue}, Listed(objActivities.GetOverdueActivities(UserCLID, strCLID)))
        ' The expected arrays fix the order: the overdue activity before today's, and the later
        ' one last.
        Assert.Equal({strOverdue, strToday}, Listed(objActivities.GetTodaysAndOverdueActivities(UserCLID, strCLID)))
        Assert.Equal({strOverdue, strToday, strLater}, Listed(objActivities.GetAllOutstandingActivities(UserCLID, strCLID)))
        Assert.Equal({strOverdue, strToday, strLater}, Listed(objActivities.GetContactsPendingActivities(UserCLID, strCLID)))
        Assert.Contains(strLater, Listed(objActivities.GetActivityByType(2)))
        Assert.DoesNotContain(strToday, Listed(objActivities.GetActivityByType(2)))
        ' The window from tomorrow to eight days ahead catches only the activity due in seven
        ' days.
        Assert.Equal({strLater}, Listed(objActivities.GetSelectedDatesActivities(Date.Today.AddDays(1), Date.Today.AddDays(8), UserCLID, strCLID)))
        ' Completing one moves it from the pending list to the history.
        objActivities.CompletedDate = Date.Now : objActivities.Description = "Called about the review"
        Assert.True(objActivities.Update())
        Assert.Empty(Listed(objActivities.GetTodaysActivities(UserCLID, strCLID)))
        Assert.Equal({strToday}, Listed(objActivities.GetContactsHistoryOfActivities(UserCLID, strCLID)))
        Assert.True(objActivities.Refresh(strToday))
        Assert.Equal("Called about the review", objActivities.Description)
        ' This form takes every field in order and reports success as the string "True", not a
        ' Boolean.
        Assert.Equal("True", objActivities.UpdateActivity(strOverdue, UserCLID, strCLID, "", "", 2, "Quote sent", Nothing, Date.Today.AddDays(-3), Nothing, Nothing, Nothing, Nothing, Nothing, 0, False, True, 0, False, 0, 0, 0, "", 0, 0, 0, False))
        Assert.DoesNotContain(strOverdue, Listed(objActivities.GetAllOutstandingActivities(UserCLID)))
        ' Links from an activity to other rows.
        Dim strLink As String = objActivities.CreateActivityLink2(strLater, "T_Client", strCLID)
        Assert.True(objActivities.UpdateActivityLink(strLink, strLater, "T_Address", "A1"))
        Dim objLink As DataRow = objActivities.GetActivityLink(strLink).Tables("ActivityLink").Rows(0)
        Assert.Equal({strLater, "T_Address", "A1"}, {objLink("Activity_ID"), objLink("LinkTable"), objLink("LinkIDField")})
        ' GetActivityLink also accepts the activity's ID and then returns that activity's links in
        ' its first table.
        Assert.Equal(strLink, objActivities.GetActivityLink(strLater).Tables(0).Rows(0)("ActivityLink_ID"))
    End Sub

End Class
