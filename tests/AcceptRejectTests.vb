' Accepting and rejecting samples.
Public Class AcceptRejectTests
    ''' <summary>
    ''' One page-method item for bill B0001, count 1 and main procedure LFT; callers replace {0}
    ''' with the user name that the request claims.
    ''' </summary>
    Private Const Lft As String = "{""BmcSlno"":""B0001"",""Bmccnt"":""1"",""Pdcode"":""LFT"",""UserName"":""{0}""}"

    <Fact>
    Public Sub AcceptsTheCheckedSamplesAsReceivedByTheUser()
        Reset()
        Dim b As Browser = Browser.SignIn("admin")
        ' Checking S1001 and posting btSave only emits the Authorization() script; the save itself
        ' arrives through the UpdateAccept page method.
        b.PostBack("btSave", New Dictionary(Of String, String) From {{b.CheckBoxOf("S1001"), "on"}})
        Assert.Contains("Authorization();", b.Html)
        ' UserName is empty here, yet U01, the signed-in admin, is recorded as the receiving user.
        Assert.Equal("S", b.PageMethod("UpdateAccept", "{""Data"":[" & Lft.Replace("{0}", "") & "]}"))
        ' S1001 has two sample rows, and both must turn to A and carry U01.
        Assert.Equal({"A|U01", "A|U01"}, Query("SELECT smc_status || '|' || smc_recuser FROM samplecoll WHERE smc_slno = 'S1001'").AsEnumerable().Select(Function(r) r(0)))
        b.PostBack("btnsearch")
        ' After a new search, S1001 has left the pending list and the other three keep their
        ' order.
        Assert.Equal({"S1002", "S1003", "S1004"}, b.Listed())
    End Sub

    <Fact>
    Public Sub UserWithoutTheRightIsRefusedEvenNamingAnAuthorizedUser()
        Reset()
        Dim clerk As Browser = Browser.SignIn("clerk")
        Assert.Equal("You have no Right", clerk.PageMethod("UpdateAccept", "{""Data"":[" & Lft.Replace("{0}", "") & "]}"))
        ' Naming admin in the request body does not grant the right, since the refusal rests on
        ' who is signed in.
        Assert.Equal("You have no Right", clerk.PageMethod("UpdateAccept", "{""Data"":[" & Lft.Replace("{0}", "admin") & "]}"))
        Assert.Equal("You have no Right", clerk.PageMethod("UpdateRject", "{""Data"":[" & Lft.Replace("{0}", "admin").Replace("}", ",""Reason"":""x"",""informedto"":"""",""actionrequired"":""""}") & "]}"))
        ' All five pending rows remain, so none of the refused calls changed any data.
        Assert.Equal(5, Query("SELECT * FROM samplecoll WHERE smc_status = 'P'").Rows.Count)
    End Sub

    <Fact>
    Public Sub RejectsWithReasonInformedToAndActionRequired()
        Reset()
        Dim b As Browser = Browser.SignIn("admin")
        b.PostBack("btnReject")
        ' With the default lab parameters, rejection offers the reasons from cancelreason in a
        ' drop-down list instead of a free-text box.
        Assert.Contains("<option value=""R1"">Haemolysed sample</option>", b.Html)
        Assert.DoesNotContain("id=""txtRjectReason""", b.Html)
        Assert.Contains("AuthorizationReject();", b.Html)
        Assert.Equal("S", b.PageMethod("UpdateRject", "{""Data"":[{""BmcSlno"":""B0002"",""Bmccnt"":""1"",""Pdcode"":""GLU"",""UserName"":""""," &
                                                     """Reason"":""Haemolysed sample"",""informedto"":""Ward 3"",""actionrequired"":""Recollect""}]}"))
        Dim row As DataRow = Query("SELECT * FROM samplecoll WHERE smc_slno = 'S1003'").Rows(0)
        Assert.Equal({"R", "U01", "Haemolysed sample", "Ward 3", "Recollect"}, {row("smc_status"), row("smc_recuser"), row("smc_rejreason"), row("smc_informedto"), row("smc_actionreq")})

        ' Reset's extra SQL runs after the data set is loaded, so turning showcancelreason off
        ' gives the free-text box instead.
        Reset("UPDATE labparam SET showcancelreason = 'N';")
        b = Browser.SignIn("admin")
        b.PostBack("btnReject")
        Assert.Contains("id=""txtRjectReason""", b.Html)
        Assert.DoesNotContain("id=""ddlRejectReason""", b.Html)
    End Sub
End Class
