' Barcode label print and plain-text (DOS mode) print.
Public Class PrintTests
    Private Const Bills As String = "'B0001','B0002'"

    Private Shared Function Labels() As String()
        ' Each label row is flattened into one pipe-joined string and sorted, so the comparisons
        ' do not depend on insert order.
        Return Query("SELECT smc_slno || '|' || sample_char || '|' || nocopy || '|' || doc_name || '|' || servno || '|' || age || '|' || ptype FROM barcodeprint ORDER BY 1").
            AsEnumerable().Select(Function(r) r(0).ToString()).ToArray()
    End Function

    <Fact>
    Public Sub PrintsTheChosenQuantityOfLabelsForEachSample()
        Reset()
        Dim b As Browser = Browser.SignIn("admin")
        ' Posting btnDummyClick with two boxes checked opens the barcode popup with one
        ' sample-number box per checked sample, and hdnbslno lists their bills quoted, with each
        ' quote HTML-encoded as &#39;.
        b.PostBack("btnDummyClick", New Dictionary(Of String, String) From {{b.CheckBoxOf("S1001"), "on"}, {b.CheckBoxOf("S1003"), "on"}})
        Assert.Contains("PopupBarCode(", b.Html)
        Assert.Equal({"S1001", "S1003"}, Regex.Matches(b.Html, "id='txtsampleNo_\d+' value='(\w+)'").Cast(Of Match).Select(Function(m) m.Groups(1).Value).OrderBy(Function(v) v))
        Assert.Contains("id=""hdnbslno"" type=""hidden"" value=""&#39;B0001&#39;,&#39;B0002&#39;""", b.Html)
        Assert.Equal("S", b.PageMethod("BarCodePrint", "{""SubData"":[{""BmcSl"":""" & Bills & """,""BmcSlno"":""B0001"",""SampleNo"":""S1001"",""PrintQty"":""3""}," &
                                                      "{""BmcSl"":""" & Bills & """,""BmcSlno"":""B0002"",""SampleNo"":""S1003"",""PrintQty"":""1""}]}"))
        ' Each sample's PrintQty arrives as nocopy: S1001 gets 3 and S1003 gets 1, each with its
        ' own bill's doctor and service number.
        Assert.Equal({"S1001|BIO(S)|3|Dr. Ravi Kumar|SV1001|45Y|OP", "S1003|BIO(F)|1|Dr. Sara Paul|SV2002|38Y|IP"}, Labels())
    End Sub

    <Fact>
    Public Sub PrintsGroupWiseTheGroupsQuantityWithEachBillsDoctor()
        ' With bacodeqtyfromprogroup set to Y, the page takes the group path, calling
        ' GroupBarcodePrint and then BarCodePrintGroup with only the bill list.
        Reset("UPDATE labparam SET bacodeqtyfromprogroup = 'Y';")
        Dim b As Browser = Browser.SignIn("admin")
        b.PostBack("btnDummyClick", New Dictionary(Of String, String) From {{b.CheckBoxOf("S1003"), "on"}, {b.CheckBoxOf("S1004"), "on"}})
        Assert.Contains("GroupBarcodePrint(", b.Html)
        Assert.Equal("S", b.PageMethod("BarCodePrintGroup", "{""SubData"":""'B0002','B0003'""}"))
        ' S1004's label shows an age in months and days and an empty service number.
        Assert.Equal({"S1003|BIO(F)|1|Dr. Sara Paul|SV2002|38Y|IP", "S1003|BIO(F)|1|Dr. Sara Paul|SV2002|38Y|IP", "S1004|HEM(E)|1|Dr. Ravi Kumar||3M 12D|OP"}, Labels())
        Reset("UPDATE procgroup SET pgn_defabarcodeqty = NULL WHERE pg_code = 'HEM';")
        ' When the group's default label quantity is NULL, the page method answers "" instead of
        ' "S".
        Assert.Equal("", Browser.SignIn("admin").PageMethod("BarCodePrintGroup", "{""SubData"":""'B0003'""}"))
    End Sub

    <Fact>
    Public Sub PrintsOneLabelForEachSampleTypeWhenSetSo()
        Reset()
        Dim config As String = IO.Path.Combine(Folder("src"), "Web.config")
        Dim original As String = IO.File.ReadAllText(config)
        Try
            ' Switching the app setting in Web.config and then pausing gives the site time to pick
            ' up the changed file before the sign-in; the Finally block restores the file even
            ' when an assertion fails.
            IO.File.WriteAllText(config, original.Replace("""LabResultBarcodeBasedonSample"" value=""0""", """LabResultBarcodeBasedonSample"" value=""1"""))
            Threading.Thread.Sleep(2000)
            Dim b As Browser = Browser.SignIn("admin")
            Assert.Equal("S", b.PageMethod("BarCodePrint", "{""SubData"":[{""BmcSl"":""'B0001'"",""BmcSlno"":""B0001"",""SampleNo"":""S1001"",""PrintQty"":""2""}]}"))
        Finally
            IO.File.WriteAllText(config, original)
        End Try
        ' With the setting at 1, S1001 gets one label per sample type, CBC and LFT, each with the
        ' requested 2 copies.
        Assert.Equal({"S1001|CBC|2|Dr. Ravi Kumar|SV1001|45Y|OP", "S1001|LFT|2|Dr. Ravi Kumar|SV1001|45Y|OP"}, Labels())
        ' This second pause lets the site settle again after Web.config is restored, before the
        ' next test runs.
        Threading.Thread.Sleep(2000)
    End Sub

    <Fact>
    Public Sub DosPrintPreviewsTheCheckedBills()
        Reset()
        Dim b As Browser = Browser.SignIn("admin")
        Assert.Contains("id=""btnDosprint""", b.Html)
        b.PostBack("btnDosClick", New Dictionary(Of String, String) From {{b.CheckBoxOf("S1001"), "on"}, {b.CheckBoxOf("S1002"), "on"}, {b.CheckBoxOf("S1004"), "on"}})
        ' S1001 and S1002 both belong to B0001, so the three checked samples yield only two bills,
        ' each listed once.
        Assert.Contains("id=""hdnbslno"" type=""hidden"" value=""&#39;B0001&#39;,&#39;B0003&#39;""", b.Html)
        Assert.Contains("PrintPreviewDosMode();", b.Html)
    End Sub
End Class
