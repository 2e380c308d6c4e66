' Searching the pending list, changing procedure groups, viewing a bill's samples and deleting a sample number.
Public Class SearchTests
    ''' <summary>
    ''' Posts the search form with the given search kind, value, pending filter and clinic, then
    ''' returns the sample numbers the page lists; the defaults cover all pending types and every
    ''' clinic.
    ''' </summary>
    Private Shared Function Search(ByVal b As Browser, ByVal kind As String, ByVal value As String, Optional ByVal pending As String = "RdpendingAll", Optional ByVal clinic As String = "--All--") As String()
        b.PostBack("btnsearch", New Dictionary(Of String, String) From {{"SearchBy", kind}, {"txtsearchval", value}, {"Pending", pending}, {"ddlClinic", clinic}})
        Return b.Listed()
    End Function

    <Fact>
    Public Sub SearchesByEachKindPendingTypeAndClinic()
        Reset()
        Dim b As Browser = Browser.SignIn("admin")
        ' Each search kind matches a different field: sample number, bill number, patient number
        ' or service number. Here each one narrows the list to a single sample.
        Assert.Equal({"S1003"}, Search(b, "RdSample", "S1003"))
        Assert.Equal({"S1003"}, Search(b, "rdbill", "102"))
        Assert.Contains("SetLabel('rdbill')", b.Html)
        Assert.Equal({"S1004"}, Search(b, "rdptno", "pt3"))
        Assert.Equal({"S1003"}, Search(b, "rdserviceno", "2002"))
        ' With an empty value, the pending filter alone splits the list. Assert.Equal on arrays
        ' also checks the listed order.
        Assert.Equal({"S1003"}, Search(b, "RdSample", "", "RdPendingIp"))
        Assert.Equal({"S1002", "S1001", "S1004"}, Search(b, "RdSample", "", "RdpendingOp"))
        Assert.Equal({"S1004"}, Search(b, "RdSample", "", "RdpendingAll", "MH02"))
        ' A value that matches nothing gives an empty list plus a warning in the page.
        Assert.Empty(Search(b, "RdSample", "S9999"))
        Assert.Contains("ShowError('Warning','No data found')", b.Html)
    End Sub

    <Fact>
    Public Sub InvalidDateWarnsAndDoesNotSearch()
        Reset()
        Dim b As Browser = Browser.SignIn("admin")
        ' The from date is day-first and names a day its month does not have, so it fails
        ' validation.
        b.PostBack("btnsearch", New Dictionary(Of String, String) From {{"txtsearchval", "S1003"}, {"txtDateFrom", "31/02/2026"}})
        Assert.Contains("ShowError('Warning','Please enter a valid from date')", b.Html)
        ' All four samples are still listed, so the typed sample number was not applied.
        Assert.Equal(4, b.Listed().Length)
    End Sub

    <Fact>
    Public Sub ChosenProcedureGroupsReachTheList()
        Reset()
        Dim b As Browser = Browser.SignIn("admin")
        b.PostBack("btnsearch", New Dictionary(Of String, String) From {{"hdnNSCode", "'HEM'"}})
        Assert.Equal({"S1002", "S1004"}, b.Listed())
        ' This postback leaves out the group field but gets the same list, so the chosen groups
        ' are kept between postbacks.
        b.PostBack("btnsearch")
        Assert.Equal({"S1002", "S1004"}, b.Listed())
    End Sub

    <Fact>
    Public Sub ShowsTheBillsSamplesOfTheProcedureWithCancelReasons()
        Reset()
        Dim b As Browser = Browser.SignIn("admin")
        b.PostBack("btnfilter", New Dictionary(Of String, String) From {{"hdnbmcslno", "B0001"}, {"hidPdCode", "LFT"}, {"hdnSmcslno", "S1001"}, {"hidPatName", "John Mathew"}, {"hidPatno", "PT000001"}})
        ' Only the sub-procedures of LFT for sample S1001 appear, in this order.
        Assert.Equal({"SGOT", "SGPT"}, Regex.Matches(b.Html, "data-sub='(\w+)'").Cast(Of Match).Select(Function(m) m.Groups(1).Value))
        ' Each sub-procedure row carries its own cancel-reason list, so the reason option appears
        ' twice.
        Assert.Equal(2, Regex.Matches(b.Html, "<option value=""R2"">Insufficient quantity</option>").Count)
        Assert.Contains("Popup();", b.Html)
        Assert.Contains("SetBack('S1001');", b.Html)
    End Sub

    <Fact>
    Public Sub DeletesASampleNumberAndRecordsIt()
        Reset()
        Dim b As Browser = Browser.SignIn("admin")
        ' The {0} placeholder is filled with String.Replace, because String.Format would try to
        ' parse the JSON braces and reject them.
        Dim entry As String = "{""BillSlno"":""B0001"",""BillCnt"":""1"",""MainPdCode"":""LFT"",""SubPdCode"":""{0}"",""SampleNo"":""S1001"",""Sampledate"":""15/12/2026 09:30:00 AM""," &
            """SampleName"":""Serum"",""Remarks"":""Haemolysed sample"",""PatientName"":""John Mathew"",""PatientID"":""PT000001""}"
        ' A clerk is refused, and the unchanged row count below shows nothing was deleted.
        Assert.Equal("You have no Right", Browser.SignIn("clerk").PageMethod("DeleteEntry", "{""Data"":[" & entry.Replace("{0}", "SGOT") & "]}"))
        Assert.Equal(2, Query("SELECT * FROM samplecoll WHERE smc_slno = 'S1001'").Rows.Count)
        Assert.Equal("Success", b.PageMethod("DeleteEntry", "{""Data"":[" & entry.Replace("{0}", "SGOT") & "," & entry.Replace("{0}", "SGPT") & "]}"))
        Assert.Equal(0, Query("SELECT * FROM samplecoll WHERE smc_slno = 'S1001'").Rows.Count)
        Dim log As DataRow = Query("SELECT * FROM sampledellog WHERE tsc_pdcodesub = 'SGPT'").Rows(0)
        ' The day-first sample date must be stored as the same moment, compared here in a fixed
        ' format.
        Assert.Equal({"U01", "Haemolysed sample", "PT000001", "Serum", "2026-12-15 09:30"}, {log("user_code"), log("remarks"), log("pt_no"), log("sample_name"), CDate(log("smc_date")).ToString("yyyy-MM-dd HH:mm")})
        Assert.StartsWith("Lab Result ", log("app_name").ToString())
        b.PostBack("btnsearch")
        ' The deleted sample drops out of the pending list.
        Assert.DoesNotContain("S1001", b.Listed())
    End Sub
End Class
