Imports System.Web.Services
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Configuration
Imports System.Text
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Partial Public Class LabResult_SampleReceiptReject
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared helper instance used for the session check, client script registration, logging and
    ''' date parsing.
    ''' </summary>
    Dim _genFun As New GenFunction

    ''' <summary>
    ''' Read on every request from GetSampleAcceptAutorization for the hospital code in session; it
    ''' is public so the page markup can read it.
    ''' </summary>
    Public AuthReq As String

    ''' <summary>
    ''' Holds the ID of the search-type radio button that is checked on a postback, so the client
    ''' SetLabel call can restore the matching label.
    ''' </summary>
    Dim ids As String = ""

    ''' <summary>
    ''' Copied from the lab parameter SCRequired on every load, so the value is available to markup
    ''' on postbacks as well.
    ''' </summary>
    Public AcceptanceRequired As String

    ''' <summary>
    ''' Set on every load and set again inside FillRepeater from the same lab parameter record.
    ''' </summary>
    Public WorkListRequired As String

    ''' <summary>
    ''' Reused for the lab parameters and for the cancel reason master that fills both reason
    ''' dropdowns.
    ''' </summary>
    Dim _LabBLL As New LabResultBLL

    ''' <summary>
    ''' Taken from BacodeQtyFromProgroup; btnDummyClick compares it with "N" to choose between the
    ''' per-sample quantity popup and the group barcode print.
    ''' </summary>
    Public BarCodePopup As String

    ''' <summary>
    ''' The lab parameters are read on every request so the public fields exist for postback
    ''' handlers. On the first request the order matters: LoadRights must run before FillRepeater
    ''' and the rights checks, because both cast ViewState("Rights") to a DataTable. FillProcedures
    ''' must also run before FillRepeater, because it seeds Session("PgCode"), which FillRepeater
    ''' places in its IN clause.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs before any Session value is read, because the following lines call ToString on
        ' session entries.
        _genFun.CheckSession()
        Dim bllobj As New SampleCollectionBLL
        AuthReq = bllobj.GetSampleAcceptAutorization(Session("HoCode").ToString())

        ' Lab settings are keyed by the hospital code and lab code held in session.
        Dim LabParam As LABParameterSettingDTO = New LabResultBLL().GetLabParameter(Session("HoCode"), Session("LbCode"))
        With LabParam
            AcceptanceRequired = .SCRequired
            WorkListRequired = .WorkListRequired
            BarCodePopup = .BacodeQtyFromProgroup
        End With
        If Not IsPostBack Then

            txtsearchval.Focus()
            ' Stores the user's menu rights in ViewState, where this method and FillRepeater look
            ' them up by CMENU_UNIQUEID.
            LoadRights()
            ' Both dates default to today in dd/MM/yyyy, the same format FillRepeater parses back.
            txtDateFrom.Value = New GenFunction().GetDateString(DateTime.Now().Date, "dd/MM/yyyy")
            txtToDate.Value = New GenFunction().GetDateString(DateTime.Now().Date, "dd/MM/yyyy")
            ' When no procedure-group selection has been posted, the picker is built and
            ' Session("PgCode") is seeded with the default selection.
            If Len(hdnNSCode.Value) = 0 Then
                FillProcedures()
            End If
            ' The empty PgCode keeps the session selection made just above. The IP/OP filter is
            ' taken from the radio buttons inside FillRepeater itself.
            FillRepeater("", "A", "")
            FillClinic()
            Dim objLabParamDTO As New LABParameterSettingDTO()
            objLabParamDTO = _LabBLL.GetLabParameter(Session("HoCode"), Session("LbCode"))
            ' Later requests read this hidden value ("Y" or not) in btnReject and
            ' RptSample_ItemDataBound to choose the master-list reason dropdown over free text.
            hdnCancelRemarksParam.Value = objLabParamDTO.ShowCancelReason
            ' The service-number search option is hidden only when the parameter is exactly "N";
            ' any other value shows it.
            If objLabParamDTO.EnableSrvceNosearch = "N" Then
                divserviceno.Visible = False
            Else
                divserviceno.Visible = True
            End If
            BarCodePopup = objLabParamDTO.BacodeQtyFromProgroup
            Try
                ' DataTable.Select filters the rights rows by menu ID, and one or more matches is
                ' enough to show the accept button. The reject button is handled the same way
                ' below.
                If CType(ViewState("Rights"), DataTable).Select("CMENU_UNIQUEID='ALLOW_SAMP_ACCEPT_SAMRECR'").Count > 0 Then

                    btSave.Visible = True
                Else
                    btSave.Visible = False
                End If
                If CType(ViewState("Rights"), DataTable).Select("CMENU_UNIQUEID='ALLOW_SAMP_REJECT_SAMRECR'").Count > 0 Then

                    btnReject.Visible = True
                Else
                    btnReject.Visible = False
                End If
            Catch ex As Exception
                ' If the rights table is missing or the lookup fails, the error is logged and a
                ' warning is shown, and the buttons keep the visibility set in markup.
                _genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
                _genFun.RunScript(Me, "ShowError('Warning','Unable to confirm rights');", False)
            End Try

        Else
            ' The checks run in a fixed order (sample, bill, patient number, service number), so
            ' the first checked radio decides the label.
            If Me.RdSample.Checked Then
                Me.ids = Me.RdSample.ID
            ElseIf Me.rdbill.Checked Then
                Me.ids = Me.rdbill.ID
            ElseIf Me.rdptno.Checked Then
                Me.ids = Me.rdptno.ID
            ElseIf Me.rdserviceno.Checked Then
                Me.ids = Me.rdserviceno.ID
            End If
            _genFun.RunScript(Me, "SetLabel('" & Me.ids & "');", False)
            ' Client pagination and the date pickers are set up again after every postback,
            ' because the repeater markup has been re-rendered.
            _genFun.RunScript(Me, "SetPagination();dateLoad();", False)
        End If
        ' Runs on first loads and postbacks alike, so the print button's visibility follows the
        ' current config value.
        dosprintvisible()
    End Sub
    ''' <summary>
    ''' The DosPrintInSample setting is converted to an Integer; 0 hides the print button and any
    ''' other number shows it.
    ''' </summary>
    Public Sub dosprintvisible()
        Dim Dosprint As Integer = 0
        Dosprint = ConfigurationManager.AppSettings.Item("DosPrintInSample")
        If Dosprint = 0 Then
            btnDosprint.Visible = False
        Else
            btnDosprint.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Fills the reject reason dropdown from the cancel reason master, using RS_CODE as the value
    ''' and RSC_DESC as the text. A "--Select--" item with value "0" is inserted at index 0 whether
    ''' or not any rows came back.
    ''' </summary>
    Private Sub FillCancelReason()
        Dim dtcheck As New DataTable
        dtcheck = _LabBLL.GetLabCancelReasonMaster()
        If Not IsNothing(dtcheck) And dtcheck.Rows.Count > 0 Then
            ddlRejectReason.DataSource = dtcheck
            ddlRejectReason.DataValueField = "RS_CODE"
            ddlRejectReason.DataTextField = "RSC_DESC"
            ddlRejectReason.DataBind()
            ddlRejectReason.Items.Insert(0, New ListItem("--Select--", "0"))
        Else
            ddlRejectReason.Items.Insert(0, New ListItem("--Select--", "0"))
        End If

    End Sub
    ''' <summary>
    ''' Builds the procedure-group picker as one HTML string and writes it into divNurseStationSel.
    ''' A group is marked active and checked when its PG_CODE occurs anywhere in the text of
    ''' hdnNSCode, and every group is checked when hdnNSCode is empty. The codes of the checked
    ''' groups are collected in strChk, and with the default CalFrm "N" they become the quoted list
    ''' stored in Session("PgCode").
    ''' </summary>
    Public Sub FillProcedures(Optional ByVal CalFrm As Char = "N"c)
        Dim strClass As String = ""
        Dim strChecked As String = ""
        Dim strDiv As String = ""
        Dim dt As New DataTable
        Dim i As Integer = 0
        Dim strChk As String = ""
        Dim LabResultBLL As New LabResultBLL()
        dt = LabResultBLL.GetProcedureGroups(Request("Module"), Session("UserCode"))
        ' Restores the earlier selection from session and collapses doubled single quotes. For
        ' example, a session value of "''" (built from an empty selection) becomes "'".
        If Not IsNothing(Session("PgCode")) Then
            hdnNSCode.Value = Session("PgCode").ToString().Replace("''", "'")
        End If
        ' With no procedure groups, the picker is emptied and hidden by script, and strChk stays
        ' empty.
        If dt.Rows.Count > 0 Then
            strDiv = "<ul><span style=""line-height: 15px;"" class='DocSelTitle'><input type='checkbox' id='ChkAll' runat='server' style='float: left;margin-right: 15px;'/>" &
                     "Change Procedure Groups</span> <img id='imgNurseClose' src='../Img/whiteclose.png' title='Close' class='BoxClose' style='background: rgb(100, 93, 93);" &
                     "width: 14px;height: 14px;margin-right: 6px;margin-top:1px;'>"
            strDiv = strDiv & "</ul>"
            strDiv = strDiv & "<ul style=""margin-top: -20px;padding:0px;overflow-x: hidden;"">"


            ' An empty filter with the sort "PGC_DESC" returns every row, ordered by description.
            For Each drw As DataRow In dt.Select("", "PGC_DESC")
                If Not hdnNSCode.Value = "" Then
                    If hdnNSCode.Value.Contains(drw("PG_CODE").ToString()) Then
                        strClass = " class='Active' "
                        strChecked = " checked='checked' "
                        strChk = strChk & drw("PG_CODE") & ","
                    Else
                        strClass = ""
                        strChecked = ""
                    End If
                Else
                    strClass = " class='Active' "
                    strChecked = " checked='checked' "

                    strChk = strChk & drw("PG_CODE") & ","
                End If
                ' Checkbox IDs are numbered from 1 in sorted order: chkProcedure1, chkProcedure2,
                ' and so on.
                i = i + 1
                ' The data-Nscode attribute carries the group code for client script; the
                ' description is trimmed and converted to proper case for display.
                strDiv = strDiv & "<li data-Nscode=" & drw("PG_CODE") & "><a href='#' " & strClass & "><input type='checkbox' " & strChecked & " id=chkProcedure" & i.ToString & " style='float: left;margin-right: 19px;top: 3px;'/>" & Trim(StrConv(Trim(drw("PGC_DESC")), VbStrConv.ProperCase)) & "</a>" & "</li>"

            Next
            strDiv = strDiv & "</ul>"

            strDiv = strDiv & "<input type='button' class='NewButton' id='btnNurseOk' value='Ok' runat='server' style='width: 25%;margin-left: 90px;margin-top: 5px;margin-bottom: 5px;'/>"
            strDiv = strDiv & "<input type='button' class='NewButton' id='btnNurseClose' value='Cancel' runat='server' style='width: 25%;margin-left: 4px' />"
            divNurseStationSel.InnerHtml = strDiv
        Else

            divNurseStationSel.InnerHtml = ""
            _genFun.RunScript(Me, "$('#divNurseStationSel').hide();", True)
        End If
        ' Callers that pass any value other than "N" get the markup only, and the session
        ' selection is left untouched.
        If CalFrm = "N" Then
            strChk = strChk.TrimEnd(","c)
            ' For example, strChk "A1,B2," is trimmed to "A1,B2" and stored as "'A1','B2'", ready
            ' for an SQL IN list.
            Session("PgCode") = "'" & strChk.Trim().Replace(",", "','").TrimEnd(","c) & "'"
        End If
    End Sub
    ''' <summary>
    ''' Validates the date range, refreshes the accept and reject button visibility from ViewState
    ''' rights, builds a WHERE-clause fragment in strOptions, and binds the grouped sample receipt
    ''' rows to RptSampleData. Every fragment starts with " and" or " AND", so the query method
    ''' appends it to its own conditions. Any exception is logged and reported as a generic load
    ''' error.
    ''' </summary>
    Private Sub FillRepeater(Optional ByVal SearchValue As String = "", Optional PatType As String = "", Optional PgCode As String = "")

        Try
            ' Assigning Nothing to a Date gives its default value; the dates keep that value
            ' unless both text boxes hold text and parse.
            Dim FromDate As Date = Nothing
            Dim Todate As Date = Nothing

            ' This method never changes the value, so the query is always asked for all rows
            ' rather than billed-only rows.
            Dim isOnlybilled As Boolean = False

            Dim labbll As New LabResultBLL
            ' Dates are parsed only when both boxes are non-empty. An unparsable date shows a
            ' warning, focuses that box and returns before any query runs, leaving the repeater as
            ' it was.
            If txtDateFrom.Value.Trim.Length > 0 And txtToDate.Value.Trim.Length > 0 Then
                If _genFun.ConvertToDate(txtDateFrom.Value.Trim(), FromDate, "dd/MM/yyyy") = False Then
                    _genFun.RunScript(Me, "ShowError('Warning','Please enter a valid from date');", True)
                    txtDateFrom.Focus()
                    Return
                End If
                If _genFun.ConvertToDate(txtToDate.Value.Trim(), Todate, "dd/MM/yyyy") = False Then
                    _genFun.RunScript(Me, "ShowError('Warning','Please enter a valid to date');", True)
                    txtToDate.Focus()
                    Return
                End If
            End If

            ' The rights are re-checked here so the button visibility is right after every search
            ' postback, not only on the first load.
            If CType(ViewState("Rights"), DataTable).Select("CMENU_UNIQUEID='ALLOW_SAMP_ACCEPT_SAMRECR'").Count > 0 Then

                btSave.Visible = True
            Else
                btSave.Visible = False
            End If
            If CType(ViewState("Rights"), DataTable).Select("CMENU_UNIQUEID='ALLOW_SAMP_REJECT_SAMRECR'").Count > 0 Then

                btnReject.Visible = True
            Else
                btnReject.Visible = False
            End If

            Dim LabParam As LABParameterSettingDTO = New LabResultBLL().GetLabParameter(Session("HoCode"), Session("LbCode"))
            With LabParam
                WorkListRequired = .WorkListRequired
            End With
            Dim strOptions As String = ""
            ' Only one search filter applies, chosen by the checked radio. Single quotes in the
            ' value are doubled so it stays inside the SQL literal.
            If SearchValue.Trim.Length > 0 Then
                If Me.RdSample.Checked Then
                    ' A sample-number search resets both dates so the exact sample is found
                    ' regardless of the date range.
                    FromDate = Nothing
                    Todate = Nothing
                    strOptions = strOptions + " and A.SMC_SLNO='" + SearchValue.Trim.Replace("'", "''") + "'"
                ElseIf rdbill.Checked Then
                    strOptions = strOptions + " and C.BM_NO='" + SearchValue.Trim.Replace("'", "''") + "'"
                ElseIf rdptno.Checked Then
                    ' The typed patient number is normalised by PatientNumberConvert before it is
                    ' compared with PT_NO.
                    Dim ptno As String = New PatientBLL().PatientNumberConvert(SearchValue)
                    strOptions = strOptions + " and C.PT_NO ='" + ptno.Trim.Replace("'", "''") + "'"
                ElseIf rdserviceno.Checked Then
                    ' A service-number search is a substring LIKE match against the patient's
                    ' PTC_SERVNO, found through a correlated subquery on PT_NO.
                    strOptions = strOptions + " and (SELECT PATIENT.PTC_SERVNO FROM PATIENT WHERE PATIENT.PT_NO    =A.pt_no ) like '%" + SearchValue.Trim.Replace("'", "''") + "%' "
                End If
            End If
            ' Pending IP or pending OP restricts BMC_IPOP to "I" or "O"; with neither radio
            ' checked, no patient-type filter is added.
            If RdPendingIp.Checked Then
                strOptions = strOptions + " and C.BMC_IPOP='I'"
            ElseIf RdpendingOp.Checked Then
                strOptions = strOptions + " and C.BMC_IPOP='O'"
            End If

            ' A non-empty PgCode replaces the session selection. The session value is then always
            ' placed in the IN list, for example "'A1','B2'" gives " AND A.PG_CODE IN
            ' ('A1','B2')".
            If PgCode.Trim.Length > 0 Then Session("PgCode") = PgCode
            strOptions = strOptions & " AND A.PG_CODE IN (" & Session("PgCode").TrimEnd(",") & ")"
            ' Index 0 is either the "--All--" entry or the first hospital, depending on the
            ' FillClinic branch; in both cases no clinic filter is added.
            If ddlClinic.SelectedIndex > 0 Then
                If strOptions.Trim.Length > 0 Then strOptions = strOptions + " AND A.TSC_FRMHCODE='" + ddlClinic.SelectedValue + "'" Else strOptions = strOptions + " A.TSC_FRMHCODE='" + ddlClinic.SelectedValue + "' "
            End If
            Dim dtResult As New DataTable
            dtResult = labbll.GetSammpleReceiptDataGrouping(Session("LbCode"), FromDate, Todate, isOnlybilled, strOptions)
            If Not IsNothing(dtResult) Then
                If dtResult.Rows.Count > 0 Then
                    RptSampleData.DataSource = dtResult
                    RptSampleData.DataBind()
                    ' When a search value was given, every enabled row checkbox is pre-ticked and
                    ' the header checkbox script is registered, so the matched rows are ready for
                    ' accept or reject.
                    If SearchValue.Trim.Length > 0 Then
                        For i As Integer = 0 To RptSampleData.Items.Count - 1
                            _genFun.RunScript(Me, "$('#chkAll').prop('checked', true);", True)
                            If Not CType(RptSampleData.Items(i).FindControl("ChkItems"), HtmlInputCheckBox).Disabled Then
                                CType(RptSampleData.Items(i).FindControl("ChkItems"), HtmlInputCheckBox).Checked = True
                            End If
                        Next
                    End If
                    btSave.Focus()
                Else
                    ' An empty result rebinds an empty table so old rows disappear, then warns the
                    ' user and clears the search box for the next entry.
                    RptSampleData.DataSource = New DataTable
                    RptSampleData.DataBind()
                    _genFun.RunScript(Me, "ShowError('Warning','No data found');", True)
                    txtsearchval.Value = String.Empty
                    txtsearchval.Focus()
                End If
            Else
                ' A Nothing result also clears the repeater, but no warning is shown.
                RptSampleData.DataSource = New DataTable
                RptSampleData.DataBind()
            End If

        Catch ex As Exception
            _genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
            _genFun.RunScript(Me, "ShowError('Error','Error on load data ');", True)
        End Try

    End Sub
    ''' <summary>
    ''' Page method that receives the selected rows as dictionaries with the keys UserName, BmcSlno,
    ''' Bmccnt and Pdcode. It works out the acting user, requires the menu right
    ''' SAMPLEACCEPTFROM_SAMPCOLL for that user, and expands each entry into one DTO per row from
    ''' GetDataForAcceptence. It returns "S" or "E" from AcceptSample, "" when the result is not
    ''' Boolean, or "You have no Right".
    ''' </summary>
    <WebMethod()> _
    Public Shared Function UpdateAccept(ByVal Data As List(Of Dictionary(Of String, String))) As String
        Dim ResultCode As String = ""
        Dim userCode As String = ""
        Dim userName As String = ""
        Dim FinalVal As String = ""
        Dim Saved As Object
        Dim SampleList As New List(Of SampleCollectionDto)
        Dim bllObj As New LabResultBLL
        Dim dtUser As New DataTable

        ' Element 0 is read without a check, so the data must contain at least one entry with a
        ' UserName key. Duplicate names collapse through Distinct.
        Dim GivenUserNames As List(Of String) = Data.Where(Function(dict) dict.ContainsKey("UserName")).Select(Function(dict) dict("UserName")).Distinct().ToList()

        dtUser = New UserProfileBLL().RetrieveAsDt()
        ' The posted name is used only when it is non-empty and equals the session user, compared
        ' case-insensitively. For example, "abc" posted while the session holds "ABC" keeps "abc".
        ' Any other posted name falls back to the session user.
        If GivenUserNames(0) <> "" AndAlso GivenUserNames(0).ToUpper = HttpContext.Current.Session("UserName").ToUpper Then

            If Not IsNothing(dtUser) Then

                ' The profile lookup uses the upper-cased name; with no match, userCode stays
                ' empty and the right check below runs for an empty code.
                Dim datRows As DataRow() = dtUser.Select("[UserName]='" & GivenUserNames(0).ToUpper & "'")
                If datRows.Count > 0 Then
                    userCode = datRows(0)("UserCode")
                End If
            End If

            ' Keeps the caller's original casing, while the fallback branch stores the session
            ' name in upper case.
            userName = GivenUserNames(0).ToString()

        Else

            If Not IsNothing(dtUser) Then

                Dim datRows As DataRow() = dtUser.Select("[UserName]='" & HttpContext.Current.Session("UserName").ToUpper & "'")
                If datRows.Count > 0 Then
                    userCode = datRows(0)("UserCode")
                End If
            End If

            userName = HttpContext.Current.Session("UserName").ToUpper
        End If
        Dim dtmenuitem As DataTable


        dtmenuitem = New MenuBLL().GetUserMenuData(HttpContext.Current.Session("HoCode"), userCode, userName, "LR", "S", "")

        ' When the menu lookup returns Nothing or no rows, both the right check and the loop are
        ' skipped, and AcceptSample is called with an empty list.
        If Not IsNothing(dtmenuitem) Then
            If dtmenuitem.Rows.Count > 0 Then
                Dim RCount As Integer = dtmenuitem.Select("[CMENU_UNIQUEID]='SAMPLEACCEPTFROM_SAMPCOLL'").Count

                If RCount = 0 Then
                    FinalVal = "You have no Right"
                    Return FinalVal
                End If

                Dim LabParam As LABParameterSettingDTO = New LabResultBLL().GetLabParameter(HttpContext.Current.Session("HoCode"), HttpContext.Current.Session("LbCode"))
                Dim WorkListRequired As String = ""
                With LabParam

                    WorkListRequired = .WorkListRequired
                End With


                For Each objUpdate As Dictionary(Of String, String) In Data
                    Dim dt As New DataTable

                    ' Each bill serial, count and procedure code returns its sample rows; one DTO
                    ' is made per row, so a bill with three sample rows adds three DTOs.
                    dt = bllObj.GetDataForAcceptence(objUpdate("BmcSlno").ToString(), objUpdate("Bmccnt").ToString(), objUpdate("Pdcode").ToString())
                    For Each drw In dt.Rows

                        Dim DtoValue As New SampleCollectionDto

                        DtoValue.BillSlno = objUpdate("BmcSlno").ToString()
                        DtoValue.BillCnt = objUpdate("Bmccnt").ToString
                        ' The last number, worklist number and work group are left empty on
                        ' acceptance.
                        DtoValue.LastNo = ""
                        DtoValue.WorkListNo = ""
                        DtoValue.MainPdCode = objUpdate("Pdcode").ToString()
                        DtoValue.SubPdCode = drw("tsc_pdcodesub")
                        DtoValue.SampleNo = drw("smc_slno")
                        DtoValue.WorkGroupCode = ""
                        DtoValue.UserCode = userCode
                        DtoValue.UserName = userName
                        DtoValue.MultiHospitalCode = HttpContext.Current.Session("HoCode").ToString()

                        SampleList.Add(DtoValue)

                    Next

                Next
            End If
        End If

        ' All DTOs from all entries go to AcceptSample in a single call.
        Saved = New SampleCollectionBLL().AcceptSample(SampleList)

        ' Any non-Boolean result leaves ResultCode empty, and the caller receives "".
        If TypeOf Saved Is Boolean Then
            If (Saved) Then
                ResultCode = "S"
            Else
                ResultCode = "E"
            End If

        End If

        FinalVal = ResultCode
        Return FinalVal
    End Function

    ''' <summary>
    ''' Works like UpdateAccept: the same user resolution, the same SAMPLEACCEPTFROM_SAMPCOLL right
    ''' and the same expansion per sample row. Each entry must also carry Reason, informedto and
    ''' actionrequired, which are copied onto every DTO before RejectSample is called.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function UpdateRject(ByVal Data As List(Of Dictionary(Of String, String))) As String
        Dim ResultCode As String = ""
        Dim userCode As String = ""
        Dim userName As String = ""
        Dim FinalVal As String = ""
        Dim Saved As Object
        Dim SampleList As New List(Of SampleCollectionDto)
        Dim bllObj As New LabResultBLL
        Dim dtUser As New DataTable

        Dim GivenUserNames As List(Of String) = Data.Where(Function(dict) dict.ContainsKey("UserName")).Select(Function(dict) dict("UserName")).Distinct().ToList()

        dtUser = New UserProfileBLL().RetrieveAsDt()
        If GivenUserNames(0) <> "" AndAlso GivenUserNames(0).ToUpper = HttpContext.Current.Session("UserName").ToUpper Then

            If Not IsNothing(dtUser) Then

                Dim datRows As DataRow() = dtUser.Select("[UserName]='" & GivenUserNames(0).ToUpper & "'")
                If datRows.Count > 0 Then
                    userCode = datRows(0)("UserCode")
                End If
            End If

            userName = GivenUserNames(0).ToString()

        Else

            If Not IsNothing(dtUser) Then

                Dim datRows As DataRow() = dtUser.Select("[UserName]='" & HttpContext.Current.Session("UserName").ToUpper & "'")
                If datRows.Count > 0 Then
                    userCode = datRows(0)("UserCode")
                End If
            End If

            userName = HttpContext.Current.Session("UserName").ToUpper
        End If
        Dim dtmenuitem As DataTable


        dtmenuitem = New MenuBLL().GetUserMenuData(HttpContext.Current.Session("HoCode"), userCode, userName, "LR", "S", "")

        If Not IsNothing(dtmenuitem) Then
            If dtmenuitem.Rows.Count > 0 Then
                Dim RCount As Integer = dtmenuitem.Select("[CMENU_UNIQUEID]='SAMPLEACCEPTFROM_SAMPCOLL'").Count

                If RCount = 0 Then
                    FinalVal = "You have no Right"
                    Return FinalVal
                End If

                For Each objUpdate As Dictionary(Of String, String) In Data
                    Dim dt As New DataTable

                    dt = bllObj.GetDataForAcceptence(objUpdate("BmcSlno").ToString(), objUpdate("Bmccnt").ToString(), objUpdate("Pdcode").ToString())
                    For Each drw In dt.Rows

                        Dim DtoValue As New SampleCollectionDto

                        DtoValue.BillSlno = objUpdate("BmcSlno").ToString()
                        DtoValue.BillCnt = objUpdate("Bmccnt").ToString
                        ' The same reason, informed-to and action values are repeated on each
                        ' sample row DTO of that entry.
                        DtoValue.RejctReason = objUpdate("Reason").ToString()
                        DtoValue.informedto = objUpdate("informedto").ToString()
                        DtoValue.actionrequired = objUpdate("actionrequired").ToString()
                        DtoValue.LastNo = ""
                        DtoValue.MainPdCode = objUpdate("Pdcode").ToString()
                        DtoValue.SubPdCode = drw("tsc_pdcodesub")
                        DtoValue.SampleNo = drw("smc_slno")
                        DtoValue.WorkGroupCode = ""
                        DtoValue.WorkListNo = ""
                        DtoValue.UserCode = userCode
                        DtoValue.UserName = userName
                        DtoValue.MultiHospitalCode = HttpContext.Current.Session("HoCode").ToString()

                        SampleList.Add(DtoValue)

                    Next

                Next
            End If
        End If

        ' The rejection is sent as one batch; the result is mapped to "S", "E" or "" as in
        ' UpdateAccept.
        Saved = New SampleCollectionBLL().RejectSample(SampleList)

        If TypeOf Saved Is Boolean Then
            If (Saved) Then
                ResultCode = "S"
            Else
                ResultCode = "E"
            End If

        End If

        FinalVal = ResultCode
        Return FinalVal
    End Function
    ''' <summary>
    ''' No acceptance happens on the server here; the click only registers the client
    ''' Authorization() script.
    ''' </summary>
    Protected Sub btSave_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btSave.ServerClick

        _genFun.RunScript(Me, "Authorization();", False)
    End Sub


    ''' <summary>
    ''' Normalises the search text by search type and writes it back to the box, then reloads the
    ''' grid with the posted procedure-group selection. Bill numbers are left-padded with zeros to
    ''' six characters, for example "123" becomes "000123", and patient numbers go through
    ''' PatientNumberConvert. Sample and service numbers are left as typed.
    ''' </summary>
    Protected Sub btnsearch_ServerClick(sender As Object, e As EventArgs) Handles btnsearch.ServerClick
        Dim pattype As String = ""
        Dim sm As String = txtsearchval.Value
        If sm.Trim.Length > 0 Then
            If RdSample.Checked Then
                sm = sm
            ElseIf rdbill.Checked Then
                sm = sm.PadLeft(6, "0")
            ElseIf rdptno.Checked Then

                If Len(sm.Trim) > 0 Then
                    Dim ptno As String = New PatientBLL().PatientNumberConvert(sm.Trim)
                    sm = ptno
                Else
                    sm = ""
                End If

            ElseIf rdserviceno.Checked Then
                sm = sm
            End If

            txtsearchval.Value = sm
        End If
        ' pattype is passed on, but FillRepeater applies the IP/OP filter from the radio buttons
        ' itself.
        If RdPendingIp.Checked Then
            pattype = "I"
        ElseIf RdpendingOp.Checked Then
            pattype = "O"
        Else
            pattype = "A"
        End If
        ' The trailing comma is trimmed; a non-empty hdnNSCode replaces Session("PgCode") inside
        ' FillRepeater.
        FillRepeater(sm, pattype, hdnNSCode.Value.Trim.TrimEnd(","))

    End Sub

    ''' <summary>
    ''' Loads the sample collection rows for the bill serial in hdnbmcslno and keeps those whose
    ''' PD_CODE equals hidPdCode. Binding RptSample raises ItemDataBound for each row; the popup
    ''' then opens and SetBack receives the sample serial.
    ''' </summary>
    Protected Sub btnfilter_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnfilter.ServerClick
        Dim dt As DataTable = New SampleCollectionBLL().GetSampleCollectionData(hdnbmcslno.Value, "", "")
        Dim drow As DataRow() = dt.Select("[PD_CODE]='" & hidPdCode.Value.Trim & "'")
        ' The repeater is bound straight to the DataRow array, so its data expressions are
        ' evaluated against each DataRow.
        RptSample.DataSource = drow
        RptSample.DataBind()
        _genFun.RunScript(Me, "Popup();", False)
        _genFun.RunScript(Me, "SetBack('" + hdnSmcslno.Value + "');", False)
    End Sub

    ''' <summary>
    ''' Page method that deletes sample numbers. The right check uses the session user directly,
    ''' without the posted-name resolution used by UpdateAccept. Each dictionary must contain
    ''' BillSlno, MainPdCode, SubPdCode, BillCnt, SampleNo, Remarks, PatientName, PatientID,
    ''' Sampledate and SampleName. The method returns "Success" or "Failure" from
    ''' DeleteSampleNumber.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function DeleteEntry(ByVal Data As List(Of Dictionary(Of String, String))) As String
        Dim FinResult As String

        Dim resData As Boolean
        Dim delList As New List(Of SampleCollectionDto)
        Dim genfun As New GenFunction
        Dim SampleCollection As SampleCollectionDto
        Dim Biz As New SampleCollectionBLL
        If New MenuBLL().GetUserMenuData(HttpContext.Current.Session("HoCode"), HttpContext.Current.Session("UserCode"), HttpContext.Current.Session("UserName"), "LR", "S", "").Select("[CMENU_UNIQUEID]='SAMPLEACCEPTFROM_SAMPCOLL'").Count = 0 Then
            Return "You have no Right"
        End If
        For Each pair As Dictionary(Of String, String) In Data
            SampleCollection = New SampleCollectionDto
            SampleCollection.BillSlno = pair("BillSlno").Trim().ToString()
            SampleCollection.MainPdCode = pair("MainPdCode").Trim().ToString()
            SampleCollection.SubPdCode = pair("SubPdCode").Trim().ToString()
            SampleCollection.UserCode = HttpContext.Current.Session("UserCode").ToString().Trim()
            SampleCollection.MultiHospitalCode = HttpContext.Current.Session("HoCode").ToString().Trim()
            SampleCollection.BillCnt = pair("BillCnt").Trim().ToString()
            SampleCollection.SampleNo = pair("SampleNo").Trim().ToString()
            SampleCollection.UserName = HttpContext.Current.Session("UserName").ToString()
            ' The user domain, the client IP (stored as MachineName) and the AppName line below
            ' add audit details to each deletion record.
            SampleCollection.UserDomainName = Environment.UserDomainName

            SampleCollection.MachineName = genfun.GetClientIPAddress()
            ' The "--Select--" placeholder means no reason was chosen and is stored as an empty
            ' string. Other remarks have their single quotes doubled.
            If pair("Remarks").Trim().ToString() = "--Select--" Then

                SampleCollection.Remarks = ""
            Else
                SampleCollection.Remarks = pair("Remarks").Trim().ToString().Replace("'", "''")
            End If
            SampleCollection.PatientName = pair("PatientName").Trim().ToString()
            SampleCollection.PatientID = pair("PatientID").Trim().ToString()

            ' The posted date is parsed with the 12-hour pattern "dd/MM/yyyy hh:mm:ss tt", and the
            ' success flag from ConvertToDate is not checked.
            genfun.ConvertToDate(pair("Sampledate").Trim().ToString(), SampleCollection.Sampledate, "dd/MM/yyyy hh:mm:ss tt")
            SampleCollection.SampleName = pair("SampleName").Trim().ToString()

            ' The application label combines fixed text, the assembly version number and the
            ' suffix " SARGW".
            SampleCollection.AppName = "Lab Result " + AssemblyInfo.GetVersionNumber() + " SARGW"

            delList.Add(SampleCollection)
        Next

        ' The whole list is deleted in one call.
        resData = Biz.DeleteSampleNumber(delList)

        If resData Then
            FinResult = "Success"
        Else
            FinResult = "Failure"
        End If

        Return FinResult
    End Function
    ''' <summary>
    ''' DBNull becomes "". Text longer than 20 characters after trimming is cut to its first 20
    ''' characters plus "..", so a 25-character value shows as 22 characters. The cut is taken from
    ''' the untrimmed string, so leading spaces count toward the 20.
    ''' </summary>
    Function TrimData(ByVal Val As Object) As String
        If IsDBNull(Val) Then
            Return ""
        ElseIf Val.ToString().Trim().Length > 20 Then
            Return Val.ToString().Substring(0, 20) & ".."
        Else
            Return Val
        End If
    End Function
    ''' <summary>
    ''' Only data rows (Item or AlternatingItem), not headers or footers, get a reason dropdown, and
    ''' only when the cancel reason setting is "Y". The master table is fetched again for every row.
    ''' </summary>
    Protected Sub RptSample_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles RptSample.ItemDataBound

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            If hdnCancelRemarksParam.Value = "Y" Then
                Dim ddlCancelreason As DropDownList = New DropDownList()
                ' The row's own ddlCancelreason from the template replaces the new DropDownList
                ' created on the line above.
                ddlCancelreason = e.Item.FindControl("ddlCancelreason")
                Dim dtcheck As New DataTable
                dtcheck = _LabBLL.GetLabCancelReasonMaster()
                If Not IsNothing(dtcheck) And dtcheck.Rows.Count > 0 Then
                    ddlCancelreason.DataSource = dtcheck
                    ddlCancelreason.DataValueField = "RS_CODE"
                    ddlCancelreason.DataTextField = "RSC_DESC"
                    ddlCancelreason.DataBind()
                    ddlCancelreason.Items.Insert(0, New ListItem("--Select--", "0"))
                Else
                    ddlCancelreason.Items.Insert(0, New ListItem("--Select--", "0"))
                End If
            End If
        End If


    End Sub
    ''' <summary>
    ''' Keeps the rights table in ViewState so it survives postbacks; Page_Load and FillRepeater
    ''' both read it from there.
    ''' </summary>
    Private Sub LoadRights()
        Dim MBLL As New MenuBLL
        Dim Dtrights As New DataTable
        Dtrights = MBLL.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "LR", "S", "")
        ViewState("Rights") = Dtrights
    End Sub

    ''' <summary>
    ''' Picks the reject reason input before the client authorization step: with the setting "Y",
    ''' the master-list dropdown is shown and filled; otherwise the free-text reason block is shown.
    ''' </summary>
    Protected Sub btnReject_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReject.ServerClick
        If hdnCancelRemarksParam.Value = "Y" Then
            divRejReason.Visible = False
            divRejReasonMaster.Visible = True
            FillCancelReason()
        Else
            divRejReason.Visible = True
            divRejReasonMaster.Visible = False
        End If
        _genFun.RunScript(Me, "AuthorizationReject();", False)
    End Sub

    ''' <summary>
    ''' Collects the checked rows of the grid and builds quoted lists of their bill serials and
    ''' procedure codes. It fetches the sample data in "BRPrint" mode, keeps the rows for the
    ''' checked procedure codes, and reduces them to distinct sample and bill pairs. With
    ''' BarCodePopup "N", it renders one quantity row per pair and opens the popup; otherwise it
    ''' starts the group print from the bill list.
    ''' </summary>
    Protected Sub btnDummyClick_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDummyClick.ServerClick
        Dim bmcslno As String = ""
        Dim Sampleslno As String = ""
        Dim strpdcodes As String = ""

        Dim str As String = ""
        Dim i As Integer
        For i = 0 To Me.RptSampleData.Items.Count - 1

            If CType(Me.RptSampleData.Items(i).FindControl("chkItems"), HtmlInputCheckBox).Checked = True Then
                ' For example, two checked rows with bills 10 and 11 produce "'10','11'" in
                ' hdnbslno once the trailing comma is trimmed.
                str = str + "'" + CType(Me.RptSampleData.Items(i).FindControl("hidbmc_slno"), HtmlInputHidden).Value + "',"
                bmcslno = bmcslno & CType(Me.RptSampleData.Items(i).FindControl("hidbmc_slno"), HtmlInputHidden).Value & ","
                strpdcodes = strpdcodes & "'" & CType(Me.RptSampleData.Items(i).FindControl("hidMainpdcode"), HtmlInputHidden).Value & "',"
            End If

        Next
        Dim PrintCount As Integer = 0

        bmcslno = bmcslno.TrimEnd(",")
        hdnbslno.Value = str.TrimEnd(",")
        strpdcodes = strpdcodes.TrimEnd(",")

        Dim getBilldetails As DataTable = New DataTable()
        Dim dtSampleData As DataTable = New SampleCollectionBLL().GetSampleCollectionData(hdnbslno.Value, "", "BRPrint")
        Dim getBilldetailsMain As DataTable
        If dtSampleData.Rows.Count > 0 Then
            getBilldetailsMain = dtSampleData.Select("[PD_CODE] IN(" + strpdcodes.Trim + ")").CopyToDataTable
            ' Distinct projections are used so each sample number appears once with its bill
            ' serial, even when several procedures share a sample.
            If getBilldetailsMain.DefaultView.ToTable(True, "SMC_SLNO").Rows.Count > 0 Then
                getBilldetails = getBilldetailsMain.DefaultView.ToTable(True, "SMC_SLNO", "BMC_SLNO")
            End If
        End If
        Dim indexCne As Integer = 0
        If Me.BarCodePopup = "N" Then
            If getBilldetails.Rows.Count > 0 Then
                For indexCne = 0 To getBilldetails.Rows.Count - 1
                    ' Row IDs are suffixed from 0 (txtsampleNo_0, txtprintqty_0, hidbillno_0), and
                    ' each print quantity defaults to 1 for the user to change.
                    Sampleslno = Sampleslno & "<tr><td><input type='text' id='txtsampleNo_" & PrintCount & "' value='" & getBilldetails.Rows(indexCne)("SMC_SLNO") & "' style='border: none;width: 80%;' /> </td><td><input type='text' id='txtprintqty_" & PrintCount & "'style='width: 25%;' value='1' /></td>" &
                                "<td><input type='hidden' id='hidbillno_" & PrintCount & "'style='width: 25%;' value='" & getBilldetails.Rows(indexCne)("BMC_SLNO") & "' /></td></tr>"
                    PrintCount = PrintCount + 1
                Next
                tbdybarcode.InnerHtml = Sampleslno
            Else
                ' With no pairs, the table body is set to an empty string, which clears rows left
                ' from an earlier popup.
                tbdybarcode.InnerHtml = Sampleslno
            End If
            _genFun.RunScript(Me, "PopupBarCode($('#hdnbslno').val());", True)
        Else
            _genFun.RunScript(Me, "GroupBarcodePrint($('#hdnbslno').val());", True)
        End If
    End Sub
    ''' <summary>
    ''' Page method that saves barcode label data from the quantity popup. Each entry holds BmcSl,
    ''' BmcSlno, SampleNo and PrintQty. The setting LabResultBarcodeBasedonSample picks the mode: 0
    ''' makes one label per entry, labelled with the procedure-group alias. Any other value makes
    ''' one label per distinct SM_CODE of the bill for each entry, labelled with the joined
    ''' MAINALIAS values. The method returns the trimmed string from SaveBarCodeData.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function BarCodePrint(ByVal SubData As List(Of Dictionary(Of String, String))) As String
        Dim genfun As New GenFunction
        Dim subSampledatas As List(Of SampleCollectionPrintDto)
        Dim FinResult As String = ""
        Dim Labpmtrs As Object
        Dim LabCode As String = ""
        Dim BarCodePopup As String = ""
        ' Without a lab code in session, the lab outlet of the hospital is looked up instead.
        If IsNothing(HttpContext.Current.Session("LbCode")) Then
            LabCode = New LabResultBLL().GetLabOutLet(HttpContext.Current.Session("HoCode").ToString.Trim).Trim
        Else
            LabCode = HttpContext.Current.Session("LbCode").ToString()
        End If
        Labpmtrs = New LabResultBLL().GetLabParameter(HttpContext.Current.Session("HoCode"), _
                                       LabCode)
        With Labpmtrs
            BarCodePopup = .GroupwiseView
        End With
        Dim barcodeBasedOnSample As Integer = 0
        barcodeBasedOnSample = ConfigurationManager.AppSettings("LabResultBarcodeBasedonSample")
        If IsNothing(barcodeBasedOnSample) Then
            barcodeBasedOnSample = 0
        End If
        subSampledatas = New List(Of SampleCollectionPrintDto)
        If barcodeBasedOnSample = 0 Then
            ' Only the first distinct BmcSl is used to fetch details, so every entry is expected
            ' to belong to that bill.
            Dim billSlnos As List(Of String) = (From dict In SubData
                                                  Where dict.ContainsKey("BmcSl")
                                                  Select dict("BmcSl")).Distinct().ToList()
            Dim getdtls1 As DataTable
            getdtls1 = New DataTable
            getdtls1 = New SampleCollectionBLL().GetBillDetailsByBillNos("", billSlnos(0), HttpContext.Current.Session("HoCode").ToString().Trim(), "", "N")
            If getdtls1.Rows.Count > 0 Then
                Dim dvBill As DataView = New DataView(getdtls1)
                For Each pair As Dictionary(Of String, String) In SubData
                    Dim billData1 As New SampleCollectionPrintDto
                    ' The distinct projection is filtered to the entry's bill serial, and only its
                    ' first row feeds the label fields.
                    Dim TestData As DataTable = dvBill.ToTable(True, "PT_NO", "PTC_NAME", "BMD_DATE", "PTN_YEARAGE", "PTN_MONTHAGE", "PTN_DAYAGE", "PTC_SEX", "BMC_SLNO", "BM_NO", "BMC_CACR", "Prefix", "BMC_IPOP", "PGC_ALIAS", "SMC_DATE", "PDC_BARCODECHAR").Select("[BMC_SLNO]='" & pair("BmcSlno").ToString().Trim() & "'").CopyToDataTable
                    Dim gendr As String = ""
                    Dim agev As String = ""
                    Dim pmnty As String = ""
                    Dim pCase As String = ""
                    Dim serviceno As String = ""
                    Dim docnames As String = ""
                    ' The doctor name and service number come from the first row for the bill; a
                    ' DBNull service number becomes "".
                    Dim dochtable As DataTable = New LabResultBLL().GetDocNameForBill(TestData.Rows(0)("BMC_SLNO"))
                    If Not IsNothing(dochtable) AndAlso dochtable.Rows.Count > 0 Then
                        docnames = dochtable.Rows(0)("DOC_NAME")
                        serviceno = If(Not IsDBNull(dochtable.Rows(0)("PTC_SERVNO")), dochtable.Rows(0)("PTC_SERVNO"), "")
                    End If

                    ' "M" maps to Male and "F" to Female; any other non-null code maps to Others,
                    ' and a null code leaves the gender empty.
                    If Not IsDBNull(TestData.Rows(0)("PTC_SEX")) Then
                        Select Case TestData.Rows(0)("PTC_SEX")

                            Case "M"
                                gendr = "Male"
                            Case "F"
                                gendr = "Female"

                            Case Else
                                gendr = "Others"

                        End Select
                    End If
                    If Not IsDBNull(TestData.Rows(0)("BMC_CACR")) Then
                        Select Case TestData.Rows(0)("BMC_CACR")

                            Case "C"
                                pmnty = "Cash"
                            Case "R"
                                pmnty = "Credit"
                            Case "M"
                                pmnty = "Complimentary"

                            Case "I"
                                pmnty = "IP"


                            Case "O"
                                pmnty = "OP Credit"

                        End Select
                    End If


                    ' A positive year age gives only years, for example "45Y". Otherwise months
                    ' and days are joined with a space, for example 0 years, 3 months and 12 days
                    ' gives "3M 12D". All zero gives "".
                    If TestData.Rows(0)("PTN_YEARAGE") > 0 Then
                        If agev <> "" Then agev += " / "
                        agev = agev & TestData.Rows(0)("PTN_YEARAGE") & "Y"

                    Else
                        If TestData.Rows(0)("PTN_MONTHAGE") > 0 Then
                            If agev <> "" Then agev += " "
                            agev = agev & TestData.Rows(0)("PTN_MONTHAGE") & "M"
                        End If
                        If TestData.Rows(0)("PTN_DAYAGE") > 0 Then
                            If agev <> "" Then agev += " "
                            agev = agev & TestData.Rows(0)("PTN_DAYAGE") & "D"
                        End If
                    End If

                    ' Any value other than "I", including other codes, is labelled OP.
                    If TestData.Rows(0)("BMC_IPOP") = "I" Then
                        pCase = "IP"
                    Else
                        pCase = "OP"
                    End If
                    Dim barcodechar As String = ""
                    ' A non-null barcode character is added in brackets after the alias, for
                    ' example alias "HEM" and character "X" give "HEM(X)".
                    If Not IsDBNull(TestData.Rows(0)("PDC_BARCODECHAR")) Then
                        barcodechar = "(" & TestData.Rows(0)("PDC_BARCODECHAR") & ")"
                    Else
                        barcodechar = ""
                    End If

                    billData1.Age = agev
                    billData1.BillType = pmnty
                    billData1.Gender = gendr
                    billData1.NoCopy = pair("PrintQty").ToString().Trim()
                    billData1.Ptno = If(IsDBNull(TestData.Rows(0)("PT_NO").ToString()) = True, "", TestData.Rows(0)("PT_NO").ToString())
                    ' The name is the prefix, a dot and the patient name, for example "Mr" and "A
                    ' B" give "Mr.A B".
                    billData1.Ptname = TestData.Rows(0)("Prefix").ToString() + "." + TestData.Rows(0)("PTC_NAME").ToString()
                    billData1.SampleNo = pair("SampleNo").ToString().Trim()
                    billData1.Bilno = TestData.Rows(0)("BM_NO").ToString()
                    billData1.UserCode = HttpContext.Current.Session("UserCode").ToString().Trim()
                    billData1.PType = pCase
                    billData1.SampleChar = TestData.Rows(0)("PGC_ALIAS").ToString() + barcodechar

                    ' In this mode the sample date, service number and doctor are set only when
                    ' SMC_DATE is not null. The date passes through GetDateString and
                    ' ConvertToDate with the "dd/MM/yyyy hh:mm tt" pattern.
                    If Not IsDBNull(TestData.Rows(0)("SMC_DATE")) Then
                        genfun.ConvertToDate(genfun.GetDateString(TestData.Rows(0)("SMC_DATE").ToString(), "dd/MM/yyyy hh:mm tt"), billData1.SampleDate, "dd/MM/yyyy hh:mm tt")
                        billData1.ServiceNo = serviceno
                        billData1.DocName = docnames
                    End If
                    subSampledatas.Add(billData1)
                Next

            End If

            ' An empty or blank save result is returned as "".
            Dim resData As String = New SampleCollectionBLL().SaveBarCodeData(subSampledatas)
            If resData.Trim.Length > 0 Then
                FinResult = resData.Trim()
            Else
                FinResult = ""
            End If
        Else
            Dim billSlnos As List(Of String) = (From dict In SubData
                                                  Where dict.ContainsKey("BmcSl")
                                                  Select dict("BmcSl")).Distinct().ToList()

            Dim dtBilldetails As DataTable
            dtBilldetails = New DataTable
            dtBilldetails = New SampleCollectionBLL().GetBillDetailsByBillNos("", billSlnos(0), HttpContext.Current.Session("HoCode").ToString().Trim(), "", "N")
            If dtBilldetails.Rows.Count > 0 Then
                Dim dvRow As DataView
                dvRow = New DataView(dtBilldetails)

                For Each pair As Dictionary(Of String, String) In SubData
                    Dim TestData As DataTable = dvRow.ToTable(True, "PT_NO", "PTC_NAME", "BMD_DATE", "PTN_YEARAGE", "PTN_MONTHAGE", "PTN_DAYAGE", "PTC_SEX", "BMC_SLNO", "BM_NO", "BMC_CACR", "Prefix", "BMC_IPOP", "PGC_ALIAS", "SMC_DATE", "PDC_BARCODECHAR").Select("[BMC_SLNO]='" & pair("BmcSlno").ToString().Trim() & "'").CopyToDataTable
                    ' The sample codes are taken across the whole bill, not just the entry's rows,
                    ' so every entry yields one label per distinct SM_CODE.
                    Dim AllSample As DataTable = dvRow.ToTable(True, "SM_CODE")
                    Dim gendr As String = ""
                    Dim agev As String = ""
                    Dim pmnty As String = ""
                    Dim pCase As String = ""
                    Dim serviceno As String = ""
                    Dim docnames As String = ""
                    Dim dochtable As DataTable = New LabResultBLL().GetDocNameForBill(TestData.Rows(0)("BMC_SLNO"))

                    If Not IsNothing(dochtable) AndAlso dochtable.Rows.Count > 0 Then
                        docnames = dochtable.Rows(0)("DOC_NAME")
                        serviceno = If(Not IsDBNull(dochtable.Rows(0)("PTC_SERVNO")), dochtable.Rows(0)("PTC_SERVNO"), "")
                    End If
                    If Not IsDBNull(TestData.Rows(0)("PTC_SEX")) Then
                        Select Case TestData.Rows(0)("PTC_SEX")

                            Case "M"
                                gendr = "Male"
                            Case "F"
                                gendr = "Female"

                            Case Else
                                gendr = "Others"

                        End Select
                    End If
                    If Not IsDBNull(TestData.Rows(0)("BMC_CACR")) Then
                        Select Case TestData.Rows(0)("BMC_CACR")

                            Case "C"
                                pmnty = "Cash"
                            Case "R"
                                pmnty = "Credit"
                            Case "M"
                                pmnty = "Complimentary"

                            Case "I"
                                pmnty = "IP"


                            Case "O"
                                pmnty = "OP Credit"

                        End Select
                    End If


                    If TestData.Rows(0)("PTN_YEARAGE") > 0 Then
                        If agev <> "" Then agev += " / "
                        agev = agev & TestData.Rows(0)("PTN_YEARAGE") & "Y"

                    Else
                        If TestData.Rows(0)("PTN_MONTHAGE") > 0 Then
                            If agev <> "" Then agev += " "
                            agev = agev & TestData.Rows(0)("PTN_MONTHAGE") & "M"
                        End If
                        If TestData.Rows(0)("PTN_DAYAGE") > 0 Then
                            If agev <> "" Then agev += " "
                            agev = agev & TestData.Rows(0)("PTN_DAYAGE") & "D"
                        End If
                    End If

                    If TestData.Rows(0)("BMC_IPOP") = "I" Then
                        pCase = "IP"
                    Else
                        pCase = "OP"
                    End If
                    Dim barcodechar As String = ""
                    If Not IsDBNull(TestData.Rows(0)("PDC_BARCODECHAR")) Then
                        barcodechar = "(" & TestData.Rows(0)("PDC_BARCODECHAR") & ")"
                    Else
                        barcodechar = ""
                    End If
                    ' For each sample code, the MAINALIAS values of all matching bill rows are
                    ' joined with commas, for example "A" and "B" give "A,B". Every label carries
                    ' the entry's sample number and print quantity.
                    For Each rows As DataRow In AllSample.Rows
                        Dim samplechar As String = ""
                        For Each row1 As DataRow In dtBilldetails.Select("[SM_CODE]='" & rows("SM_CODE") & "'")
                            samplechar = samplechar & row1("MAINALIAS") & ","
                        Next
                        samplechar = samplechar.TrimEnd(",")
                        Dim billData1 As New SampleCollectionPrintDto
                        billData1.Age = agev
                        billData1.BillType = pmnty
                        billData1.Gender = gendr
                        billData1.NoCopy = pair("PrintQty").ToString().Trim()
                        billData1.Ptno = If(IsDBNull(TestData.Rows(0)("PT_NO").ToString()) = True, "", TestData.Rows(0)("PT_NO").ToString())
                        billData1.Ptname = TestData.Rows(0)("Prefix").ToString() + "." + TestData.Rows(0)("PTC_NAME").ToString()
                        billData1.SampleNo = pair("SampleNo").ToString().Trim()
                        billData1.Bilno = TestData.Rows(0)("BM_NO").ToString()
                        billData1.UserCode = HttpContext.Current.Session("UserCode").ToString().Trim()
                        billData1.PType = pCase
                        billData1.SampleChar = samplechar
                        ' Unlike the per-entry mode, the date conversion here runs without a null
                        ' check on SMC_DATE.
                        genfun.ConvertToDate(genfun.GetDateString(TestData.Rows(0)("SMC_DATE").ToString(), "dd/MM/yyyy hh:mm tt"), billData1.SampleDate, "dd/MM/yyyy hh:mm tt")
                        billData1.ServiceNo = serviceno
                        billData1.DocName = docnames
                        subSampledatas.Add(billData1)
                    Next
                Next
            End If

            Dim saveResult As String = New SampleCollectionBLL().SaveBarCodeData(subSampledatas)
            If saveResult.Trim.Length > 0 Then
                FinResult = saveResult.Trim()
            Else
                FinResult = ""
            End If
        End If
        Return FinResult
    End Function
    ''' <summary>
    ''' Page method for group barcode printing. SubData is the quoted bill serial list (the hdnbslno
    ''' value) and is passed unchanged to GetBillDetailsByBillNos. Each distinct detail row with a
    ''' sample number makes PGN_DEFABARCODEQTY labels of one copy each, for example a quantity of 3
    ''' gives three identical DTOs. With no detail rows nothing is saved and "" is returned;
    ''' exceptions are logged and also return "".
    ''' </summary>
    <WebMethod()> _
    Public Shared Function BarCodePrintGroup(ByVal SubData As String) As String

        Dim genfun As New GenFunction
        Dim subSampledatas As List(Of SampleCollectionPrintDto)

        Dim FinResult As String = ""
        Dim Labpmtrs As Object
        Dim LabCode As String = ""
        Dim BarCodePopup As String = ""
        If IsNothing(HttpContext.Current.Session("LbCode")) Then
            LabCode = New LabResultBLL().GetLabOutLet(HttpContext.Current.Session("HoCode").ToString.Trim).Trim
        Else
            LabCode = HttpContext.Current.Session("LbCode").ToString()
        End If
        Labpmtrs = New LabResultBLL().GetLabParameter(HttpContext.Current.Session("HoCode"), _
                                       LabCode)
        With Labpmtrs
            BarCodePopup = .GroupwiseView
        End With
        Try

            Dim dtBilldetails As DataTable
            dtBilldetails = New DataTable
            dtBilldetails = New SampleCollectionBLL().GetBillDetailsByBillNos("", SubData, HttpContext.Current.Session("HoCode").ToString.Trim, "", "N")
            If dtBilldetails.Rows.Count > 0 Then
                Dim dvBill As DataView = New DataView(dtBilldetails)

                ' Including SMC_SLNO and PGN_DEFABARCODEQTY in the distinct projection gives one
                ' row per sample per procedure group, each with its default label count.
                Dim TestData As DataTable = dvBill.ToTable(True, "PT_NO", "PTC_NAME", "BMD_DATE", "PTN_YEARAGE", "PTN_MONTHAGE", "PTN_DAYAGE", "PTC_SEX", "BMC_SLNO", "BM_NO", "BMC_CACR", "Prefix", "BMC_IPOP", "PGC_ALIAS", "PGN_DEFABARCODEQTY", "SMC_SLNO", "PDC_BARCODECHAR", "SMC_DATE")

                subSampledatas = New List(Of SampleCollectionPrintDto)
                For j As Integer = 0 To TestData.Rows.Count - 1
                    ' A quantity of 0 makes the inner loop run no times, so that row produces no
                    ' labels.
                    For k As Integer = 0 To TestData.Rows(j)("PGN_DEFABARCODEQTY") - 1
                        ' Rows without a sample number are skipped inside the loop, so they
                        ' produce no labels at any quantity.
                        If Not IsDBNull(TestData.Rows(j)("SMC_SLNO")) Then
                            Dim gendr As String = ""
                            Dim agev As String = ""
                            Dim pmnty As String = ""
                            Dim pCase As String = ""
                            Dim serviceno As String = ""
                            Dim docnames As String = ""
                            Dim dochtable As DataTable = New LabResultBLL().GetDocNameForBill(TestData.Rows(j)("BMC_SLNO"))
                            If Not IsNothing(dochtable) AndAlso dochtable.Rows.Count > 0 Then
                                docnames = dochtable.Rows(0)("DOC_NAME")
                                serviceno = If(Not IsDBNull(dochtable.Rows(0)("PTC_SERVNO")), dochtable.Rows(0)("PTC_SERVNO"), "")
                            End If
                            If Not IsDBNull(TestData.Rows(j)("PTC_SEX")) Then
                                Select Case TestData.Rows(j)("PTC_SEX")

                                    Case "M"
                                        gendr = "Male"
                                    Case "F"
                                        gendr = "Female"

                                    Case Else
                                        gendr = "Others"

                                End Select
                            End If
                            If Not IsDBNull(TestData.Rows(j)("BMC_CACR")) Then
                                Select Case TestData.Rows(j)("BMC_CACR")

                                    Case "C"
                                        pmnty = "Cash"
                                    Case "R"
                                        pmnty = "Credit"
                                    Case "M"
                                        pmnty = "Complimentary"

                                    Case "I"
                                        pmnty = "IP"


                                    Case "O"
                                        pmnty = "OP Credit"

                                End Select
                            End If


                            If TestData.Rows(j)("PTN_YEARAGE") > 0 Then
                                If agev <> "" Then agev += " / "
                                agev = agev & TestData.Rows(j)("PTN_YEARAGE") & "Y"

                            Else
                                If TestData.Rows(j)("PTN_MONTHAGE") > 0 Then
                                    If agev <> "" Then agev += " "
                                    agev = agev & TestData.Rows(j)("PTN_MONTHAGE") & "M"
                                End If
                                If TestData.Rows(j)("PTN_DAYAGE") > 0 Then
                                    If agev <> "" Then agev += " "
                                    agev = agev & TestData.Rows(j)("PTN_DAYAGE") & "D"
                                End If
                            End If

                            If TestData.Rows(j)("BMC_IPOP") = "I" Then
                                pCase = "IP"
                            Else
                                pCase = "OP"
                            End If
                            Dim billData1 As New SampleCollectionPrintDto
                            Dim barcodechar As String = ""
                            If Not IsDBNull(TestData.Rows(j)("PDC_BARCODECHAR")) Then
                                barcodechar = "(" & TestData.Rows(j)("PDC_BARCODECHAR") & ")"
                            Else
                                barcodechar = ""
                            End If

                            billData1.Age = agev
                            billData1.BillType = pmnty
                            billData1.Gender = gendr
                            ' The copy count is fixed at 1, because repeated copies come from the
                            ' loop adding separate DTOs.
                            billData1.NoCopy = 1
                            billData1.Ptno = If(IsDBNull(TestData.Rows(j)("PT_NO").ToString()) = True, "", TestData.Rows(j)("PT_NO").ToString())
                            billData1.Ptname = TestData.Rows(j)("Prefix").ToString() + "." + TestData.Rows(j)("PTC_NAME").ToString()
                            billData1.SampleNo = TestData.Rows(j)("SMC_SLNO").ToString().Trim()
                            billData1.Bilno = TestData.Rows(j)("BM_NO").ToString()
                            billData1.UserCode = HttpContext.Current.Session("UserCode").ToString().Trim()
                            billData1.PType = pCase
                            billData1.SampleChar = TestData.Rows(j)("PGC_ALIAS").ToString() + barcodechar
                            genfun.ConvertToDate(genfun.GetDateString(TestData.Rows(j)("SMC_DATE").ToString(), "dd/MM/yyyy hh:mm tt"), billData1.SampleDate, "dd/MM/yyyy hh:mm tt")
                            billData1.ServiceNo = serviceno
                            billData1.DocName = docnames
                            subSampledatas.Add(billData1)

                        End If
                    Next

                Next
                ' All labels from all rows are saved in one call.
                Dim saveResult As String = New SampleCollectionBLL().SaveBarCodeData(subSampledatas)
                If saveResult.Trim.Length > 0 Then
                    FinResult = saveResult.Trim()
                Else
                    FinResult = ""
                End If
            End If
            Return FinResult
        Catch ex As Exception
            genfun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
            Return ""

        End Try

    End Function
    ''' <summary>
    ''' Collects the bill serials of the checked rows, removes duplicates and stores them as a
    ''' quoted list for the DOS-mode print preview. For example, checked rows with bills 10, 10 and
    ''' 11 give "'10','11'".
    ''' </summary>
    Protected Sub btnDosClick_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDosClick.ServerClick
        Dim str As String = ""
        Dim i As Integer

        Dim TempList As New List(Of String)
        Dim BillSlnoList As New List(Of String)

        Dim BillSlno As String = ""
        For i = 0 To Me.RptSampleData.Items.Count - 1

            If CType(Me.RptSampleData.Items(i).FindControl("chkItems"), HtmlInputCheckBox).Checked = True Then
                TempList.Add(CType(Me.RptSampleData.Items(i).FindControl("hidbmc_slno"), HtmlInputHidden).Value)
            End If
        Next
        BillSlnoList = TempList.Distinct().ToList()
        For Each BillSlno In BillSlnoList
            str = str + "'" + BillSlno + "',"

        Next

        str = str.TrimEnd(",")
        hdnbslno.Value = str.TrimEnd(",")
        _genFun.RunScript(Me, "PrintPreviewDosMode();", True)
    End Sub

    ''' <summary>
    ''' Reads the first hospital record. For a non-central hospital, the dropdown lists all
    ''' hospitals, is disabled and has no "--All--" entry; index 0 is then selected, so FillRepeater
    ''' adds no clinic filter. For a central hospital, the dropdown lists only active multi-hospital
    ''' entries, is enabled and gets "--All--" at index 0.
    ''' </summary>
    Private Sub FillClinic()
        Dim HospBll As New HospitalBLL
        Dim HospDetl As New HospitalDto
        HospDetl = HospBll.Retrieve(New Criteria()).ElementAtOrDefault(0)

        If HospDetl.CentralHospital = False Then
            ddlClinic.Enabled = False
            Dim dtHosp As DataTable = HospBll.RetrieveAsDt()
            ddlClinic.DataSource = dtHosp
            ddlClinic.DataValueField = "HospitalCode"
            ddlClinic.DataTextField = "HospitalName"
            ddlClinic.DataBind()
        Else
            Dim MultihospBLLdata As New MultiHospitalBLL
            Dim strcuhosp As DataTable
            ' Only rows with Active set to "Y" are bound, with MH_CODE as the value used by the
            ' TSC_FRMHCODE filter.
            strcuhosp = MultihospBLLdata.RetrieveAsDt().Select("Active='Y'").CopyToDataTable()

            If Not IsNothing(strcuhosp) Then
                ddlClinic.Enabled = True
                ddlClinic.DataSource = strcuhosp
                ddlClinic.DataValueField = "MH_CODE"
                ddlClinic.DataTextField = "MULTIHOSPITALNAME"
                ddlClinic.DataBind()
                ddlClinic.Items.Insert(0, "--All--")
            End If
        End If

    End Sub
End Class
