<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="samplereceiptrejectgroupwise.aspx.vb" Inherits="LabResult_SampleReceiptReject" %>
<!DOCTYPE html>
<html>
<head>
    <title>Sample Receipt / Reject</title>
    <script src="/javascript/jquery/jquery.min.js"></script>
    <style>
        body { font-family: sans-serif; font-size: 13px; }
        table.grid { border-collapse: collapse; width: 100%; }
        table.grid td, table.grid th { border: 1px solid #ccc; padding: 3px; text-align: left; }
        .popup { display: none; position: fixed; top: 60px; left: 15%; width: 70%; background: #fff; border: 1px solid #666; padding: 10px; z-index: 10; }
        #divNurseStationSel li { list-style: none; }
        #divMessage { display: none; padding: 5px; margin: 5px 0; background: #ffd; border: 1px solid #cc9; }
        #divMessage.Error { background: #fdd; } #divMessage.Success { background: #dfd; }
        tr.chosen { background: #ffc; }
    </style>
    <script>
        function ShowError(type, msg) { $('#divMessage').attr('class', type).text(type + ': ' + msg).show(); }
        function SetLabel(id) { $('#lblSearch').text(id ? 'Search by ' + $('label[for=' + id + ']').text() : ''); }
        function SetPagination() {
            var rows = $('#tblSamples tbody tr'), size = 20, pages = Math.ceil(rows.length / size);
            $('#divPages').empty();
            for (var p = 0; pages > 1 && p < pages; p++)
                $('<a href="#">').text(p + 1).css('margin-right', '6px').data('page', p).appendTo('#divPages');
            ShowPage(0);
        }
        function ShowPage(p) { $('#tblSamples tbody tr').each(function (i) { $(this).toggle(Math.floor(i / 20) == p); }); }
        function dateLoad() { $('#txtDateFrom, #txtToDate').attr('placeholder', 'dd/MM/yyyy'); }
        function Checked() {
            return $('#tblSamples tbody tr').filter(function () { return $(this).find('.chkitem').prop('checked'); })
                .map(function () { return { BmcSlno: $(this).attr('data-bmc'), Bmccnt: $(this).attr('data-cnt'), Pdcode: $(this).attr('data-pd') }; }).get();
        }
        function AuthUser() { return AuthReq == 'Y' ? prompt('Your user name, to authorize') : ''; }
        function Done(r, ok) {
            if (r == 'S') { ShowError('Success', ok); $('#btnsearch').click(); }
            else if (r == 'E') ShowError('Error', 'Unable to save');
            else ShowError('Warning', r);
        }
        function Authorization() {
            var user = AuthUser(), data = Checked();
            if (user == null) return;
            if (data.length == 0) { ShowError('Warning', 'Select the samples'); return; }
            $.each(data, function (i, d) { d.UserName = user; });
            PageMethods.UpdateAccept(data, function (r) { Done(r, 'Samples received'); });
        }
        function AuthorizationReject() { $('#divReject').show(); }
        function SendReject() {
            var user = AuthUser(), data = Checked();
            var reason = $('#hdnCancelRemarksParam').val() == 'Y' ? $('#ddlRejectReason option:selected').text() : $('#txtRjectReason').val();
            if (user == null) return;
            if (data.length == 0) { ShowError('Warning', 'Select the samples'); return; }
            $.each(data, function (i, d) { d.UserName = user; d.Reason = reason; d.informedto = $('#txtinformedto').val(); d.actionrequired = $('#txtactionrequired').val(); });
            $('#divReject').hide();
            PageMethods.UpdateRject(data, function (r) { Done(r, 'Samples rejected'); });
        }
        function Popup() { $('#divSamples').show(); }
        function SetBack(smc) { $('#divSamples tr[data-smc="' + smc + '"]').addClass('chosen'); }
        function DeleteSample(btn) {
            var chosen = $(btn).closest('tr'), remarks = chosen.find('select option:selected').text();
            var data = $('#divSamples tr[data-smc="' + chosen.attr('data-smc') + '"]').map(function () {
                var tr = $(this);
                return { BillSlno: tr.attr('data-bmc'), BillCnt: tr.attr('data-cnt'), MainPdCode: tr.attr('data-pd'), SubPdCode: tr.attr('data-sub'),
                    SampleNo: tr.attr('data-smc'), Sampledate: tr.attr('data-date'), SampleName: tr.attr('data-sname'), Remarks: remarks,
                    PatientName: $('#hidPatName').val(), PatientID: $('#hidPatno').val() };
            }).get();
            PageMethods.DeleteEntry(data, function (r) {
                ShowError(r == 'Success' ? 'Success' : 'Error', r);
                if (r == 'Success') { $('#divSamples').hide(); $('#btnsearch').click(); }
            });
        }
        function PopupBarCode(bills) { $('#divBarcode').show(); }
        function PrintBarCode() {
            var data = $('#tbdybarcode tr').map(function (i) {
                return { BmcSl: $('#hdnbslno').val(), BmcSlno: $('#hidbillno_' + i).val(), SampleNo: $('#txtsampleNo_' + i).val(), PrintQty: $('#txtprintqty_' + i).val() };
            }).get();
            PageMethods.BarCodePrint(data, Printed);
        }
        function GroupBarcodePrint(bills) { PageMethods.BarCodePrintGroup(bills, Printed); }
        function Printed(r) { $('#divBarcode').hide(); r == 'S' ? ShowError('Success', 'Labels sent to the printer') : ShowError('Error', 'Unable to print the labels'); }
        function PrintPreviewDosMode() {
            var bills = $('#hdnbslno').val(), lines = ['SAMPLES FOR RECEIPT  ' + new Date().toLocaleString(), ''];
            $('#tblSamples tbody tr').each(function () {
                if (bills.indexOf("'" + $(this).attr('data-bmc') + "'") >= 0)
                    lines.push($(this).find('td').slice(1).map(function () { return $.trim($(this).text()); }).get().join(' | '));
            });
            $('#preDos').text(lines.join('\n'));
            $('#divDos').show();
        }
        function PrintDos() { var w = window.open(''); $(w.document.body).append($('<pre>').text($('#preDos').text())); w.print(); }
        $(document).on('click', '#divPages a', function () { ShowPage($(this).data('page')); return false; });
        $(document).on('change', '#chkAll', function () { $('#tblSamples .chkitem:enabled').prop('checked', this.checked); });
        $(document).on('click', '.lnkBill', function () {
            var tr = $(this).closest('tr');
            $('#hdnbmcslno').val(tr.attr('data-bmc')); $('#hidPdCode').val(tr.attr('data-pd')); $('#hdnSmcslno').val(tr.attr('data-smc').split(',')[0]);
            $('#hidPatName').val(tr.attr('data-name')); $('#hidPatno').val(tr.attr('data-ptno'));
            $('#btnfilter').click();
            return false;
        });
        $(document).on('click', '#lnkGroups', function () { $('#divNurseStationSel').show(); return false; });
        $(document).on('click', '#btnNurseClose', function () { $('#divNurseStationSel').hide(); });
        $(document).on('change', '#ChkAll', function () { $('#divNurseStationSel li input').prop('checked', this.checked); });
        $(document).on('click', '#btnNurseOk', function () {
            $('#hdnNSCode').val($('#divNurseStationSel li').filter(function () { return $(this).find('input').prop('checked'); })
                .map(function () { return "'" + $(this).attr('data-nscode') + "'"; }).get().join(','));
            $('#divNurseStationSel').hide();
            $('#btnsearch').click();
        });
        $(document).on('click', '.BoxClose', function () { $(this).closest('.popup').hide(); });
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" EnablePageMethods="true" />
        <h3>Sample Receipt / Reject</h3>
        <asp:UpdateProgress ID="divLoadMessage" runat="server"><ProgressTemplate>Loading...</ProgressTemplate></asp:UpdateProgress>
        <div id="divMessage"></div>
        <a href="#" id="lnkGroups">Change procedure groups</a>
        <input type="hidden" id="hdnNSCode" runat="server" />
        <div id="divNurseStationSel" runat="server" class="popup"></div>
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                <script>var AuthReq = '<%= AuthReq %>';</script>
                <input type="hidden" id="hdnbmcslno" runat="server" />
                <input type="hidden" id="hidPdCode" runat="server" />
                <input type="hidden" id="hdnSmcslno" runat="server" />
                <input type="hidden" id="hidPatName" runat="server" />
                <input type="hidden" id="hidPatno" runat="server" />
                <input type="hidden" id="hdnCancelRemarksParam" runat="server" />
                <input type="hidden" id="hdnbslno" runat="server" />
                <input type="button" id="btnfilter" runat="server" style="display: none" />
                <input type="button" id="btnDummyClick" runat="server" style="display: none" />
                <input type="button" id="btnDosClick" runat="server" style="display: none" />
                <p>
                    <input type="radio" id="RdSample" name="SearchBy" runat="server" checked="true" /><label for="RdSample">Sample No</label>
                    <input type="radio" id="rdbill" name="SearchBy" runat="server" /><label for="rdbill">Bill No</label>
                    <input type="radio" id="rdptno" name="SearchBy" runat="server" /><label for="rdptno">Patient No</label>
                    <span id="divserviceno" runat="server"><input type="radio" id="rdserviceno" name="SearchBy" runat="server" /><label for="rdserviceno">Service No</label></span>
                    <input type="text" id="txtsearchval" runat="server" />
                    <input type="button" id="btnsearch" runat="server" value="Search" />
                    <span id="lblSearch"></span>
                </p>
                <p>
                    <input type="radio" id="RdpendingAll" name="Pending" runat="server" checked="true" /><label for="RdpendingAll">Pending all</label>
                    <input type="radio" id="RdpendingOp" name="Pending" runat="server" /><label for="RdpendingOp">Pending OP</label>
                    <input type="radio" id="RdPendingIp" name="Pending" runat="server" /><label for="RdPendingIp">Pending IP</label>
                    From <input type="text" id="txtDateFrom" runat="server" size="10" />
                    To <input type="text" id="txtToDate" runat="server" size="10" />
                    Clinic <asp:DropDownList ID="ddlClinic" runat="server" />
                    <input type="button" id="BtnSearchS" runat="server" value="Show" onclick="$('#btnsearch').click();" />
                </p>
                <table id="tblSamples" class="grid">
                    <thead><tr><th><input type="checkbox" id="chkAll" /></th><th>Sample No</th><th>Bill No</th><th>Patient No</th><th>Patient</th><th>IP/OP</th><th>Procedure</th><th>Group</th><th>Service No</th><th>Sample Date</th></tr></thead>
                    <tbody>
                        <asp:Repeater ID="RptSampleData" runat="server">
                            <ItemTemplate>
                                <tr data-bmc='<%# Eval("BMC_SLNO") %>' data-cnt='<%# Eval("BMC_CNT") %>' data-pd='<%# Eval("PD_CODE") %>' data-smc='<%# Eval("SMC_SLNO") %>' data-name='<%# Eval("PTC_NAME") %>' data-ptno='<%# Eval("PT_NO") %>'>
                                    <td><input type="checkbox" id="ChkItems" runat="server" class="chkitem" />
                                        <input type="hidden" id="hidbmc_slno" runat="server" value='<%# Eval("BMC_SLNO") %>' />
                                        <input type="hidden" id="hidMainpdcode" runat="server" value='<%# Eval("PD_CODE") %>' /></td>
                                    <td><a href="#" class="lnkBill"><%# Eval("SMC_SLNO") %></a></td>
                                    <td><%# Eval("BM_NO") %></td>
                                    <td><%# Eval("PT_NO") %></td>
                                    <td><%# TrimData(Eval("PTC_NAME")) %></td>
                                    <td><%# Eval("BMC_IPOP") %></td>
                                    <td><%# TrimData(Eval("PDC_DESC")) %></td>
                                    <td><%# Eval("PGC_DESC") %></td>
                                    <td><%# Eval("PTC_SERVNO") %></td>
                                    <td><%# Eval("SMC_DATE", "{0:dd/MM/yyyy hh:mm tt}") %></td>
                                </tr>
                            </ItemTemplate>
                        </asp:Repeater>
                    </tbody>
                </table>
                <div id="divPages"></div>
                <div id="divNotes" runat="server">Tick the samples to accept, reject or print; choose a sample number to see the bill's samples.</div>
                <button type="button" id="btSave" runat="server">Accept</button>
                <button type="button" id="btnReject" runat="server">Reject</button>
                <button type="button" id="btnbarCode" runat="server" onclick="$('#btnDummyClick').click();">Barcode</button>
                <input type="button" id="btnDosprint" runat="server" value="DOS Print" onclick="$('#btnDosClick').click();" />

                <div id="divReject" class="popup">
                    <div id="divRejReason" runat="server">Reason <input type="text" id="txtRjectReason" runat="server" /></div>
                    <div id="divRejReasonMaster" runat="server" visible="false">Reason <asp:DropDownList ID="ddlRejectReason" runat="server" /></div>
                    Informed to <input type="text" id="txtinformedto" runat="server" />
                    Action required <input type="text" id="txtactionrequired" runat="server" />
                    <input type="button" value="Reject" onclick="SendReject();" />
                    <input type="button" value="Cancel" class="BoxClose" />
                </div>
                <div id="divSamples" class="popup">
                    <b><%= hidPatno.Value %> <%= hidPatName.Value %></b>
                    <table class="grid">
                        <tr><th>Sample No</th><th>Test</th><th>Sample</th><th>Sample Date</th><th>Reason</th><th></th></tr>
                        <asp:Repeater ID="RptSample" runat="server">
                            <ItemTemplate>
                                <tr data-bmc='<%# Eval("[BMC_SLNO]") %>' data-cnt='<%# Eval("[BMC_CNT]") %>' data-pd='<%# Eval("[PD_CODE]") %>' data-sub='<%# Eval("[TSC_PDCODESUB]") %>'
                                    data-smc='<%# Eval("[SMC_SLNO]") %>' data-sname='<%# Eval("[SAMPLE_NAME]") %>' data-date='<%# Eval("[SMC_DATE]", "{0:dd/MM/yyyy hh:mm:ss tt}") %>'>
                                    <td><%# Eval("[SMC_SLNO]") %></td>
                                    <td><%# Eval("[SUB_DESC]") %></td>
                                    <td><%# Eval("[SAMPLE_NAME]") %></td>
                                    <td><%# Eval("[SMC_DATE]", "{0:dd/MM/yyyy hh:mm tt}") %></td>
                                    <td><asp:DropDownList ID="ddlCancelreason" runat="server" /></td>
                                    <td><input type="button" value="Delete" onclick="DeleteSample(this);" /></td>
                                </tr>
                            </ItemTemplate>
                        </asp:Repeater>
                    </table>
                    <input type="button" value="Close" class="BoxClose" />
                </div>
                <div id="divBarcode" class="popup">
                    <table class="grid">
                        <thead><tr><th>Sample No</th><th>Print quantity</th><th></th></tr></thead>
                        <tbody id="tbdybarcode" runat="server"></tbody>
                    </table>
                    <input type="button" value="Print" onclick="PrintBarCode();" />
                    <input type="button" value="Close" class="BoxClose" />
                </div>
                <div id="divDos" class="popup">
                    <pre id="preDos"></pre>
                    <input type="button" value="Print" onclick="PrintDos();" />
                    <input type="button" value="Close" class="BoxClose" />
                </div>
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
