Namespace Cylaza.Mediware.CAS.Core

    Public Class LabResultBLL

        ''' <summary>
        ''' Only the first matching row is read; when the hospital and lab have no row, every
        ''' property of the returned dto stays Nothing, so callers must treat Nothing as not set.
        ''' </summary>
        Public Function GetLabParameter(ByVal HoCode As String, ByVal LbCode As String) As LABParameterSettingDTO
            Dim dto As New LABParameterSettingDTO
            Dim dt As DataTable = Db.GetTable("SELECT * FROM labparam WHERE ho_code = @ho AND lb_code = @lb", "ho", HoCode, "lb", LbCode)
            If dt.Rows.Count > 0 Then
                Dim r As DataRow = dt.Rows(0)
                ' Flags are copied as text, such as Y or N, and a NULL column becomes "" through
                ' ToString.
                dto.SCRequired = r("screquired").ToString()
                dto.WorkListRequired = r("worklistrequired").ToString()
                dto.BacodeQtyFromProgroup = r("bacodeqtyfromprogroup").ToString()
                dto.ShowCancelReason = r("showcancelreason").ToString()
                dto.EnableSrvceNosearch = r("enablesrvcenosearch").ToString()
                dto.GroupwiseView = r("groupwiseview").ToString()
            End If
            Return dto
        End Function

        Public Function GetLabOutLet(ByVal HoCode As String) As String
            ' Returns the lab code that sorts first among the hospital's rows, or "" through
            ' Db.GetValue when the hospital has none.
            Return Db.GetValue("SELECT lb_code FROM labparam WHERE ho_code = @ho ORDER BY lb_code LIMIT 1", "ho", HoCode)
        End Function

        Public Function GetLabCancelReasonMaster() As DataTable
            Return Db.GetTable("SELECT rs_code, rsc_desc FROM cancelreason ORDER BY rsc_desc")
        End Function

        Public Function GetProcedureGroups(ByVal ModuleCode As String, ByVal UserCode As String) As DataTable
            Return Db.GetTable("SELECT pg_code, pgc_desc FROM procgroup WHERE pgc_module = @module", "module", ModuleCode)
        End Function

        ' The pending list: one row for each bill line and main procedure whose samples await receipt.
        ' strOptions is the page's own filter on A (sample rows), C (bill) and PATIENT, appended as given.
        Public Function GetSammpleReceiptDataGrouping(ByVal LbCode As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal isOnlybilled As Boolean, ByVal strOptions As String) As DataTable
            ' Grouping by bill line and main procedure folds the several sample rows of one
            ' procedure into one list row, with string_agg joining its distinct sample numbers
            ' with commas and MIN giving its earliest sample date.
            Dim sql As String = "SELECT A.bmc_slno, A.bmc_cnt, A.pd_code, C.bm_no, C.pt_no, P.ptc_name, P.ptc_servno, C.bmc_ipop," &
                " D.pdc_desc, G.pgc_desc, string_agg(DISTINCT A.smc_slno, ', ') AS smc_slno, MIN(A.smc_date) AS smc_date" &
                " FROM samplecoll A JOIN billmast C ON C.bmc_slno = A.bmc_slno JOIN patient P ON P.pt_no = C.pt_no" &
                " JOIN procedures D ON D.pd_code = A.pd_code JOIN procgroup G ON G.pg_code = A.pg_code" &
                " WHERE A.smc_status = 'P' AND A.lb_code = @lb"
            ' The date range applies only when both dates are set; leaving either as Nothing lists
            ' pending samples of every date for the lab.
            If FromDate <> Nothing AndAlso ToDate <> Nothing Then sql &= " AND CAST(A.smc_date AS date) BETWEEN @from AND @to"
            ' strOptions is placed between the WHERE conditions and GROUP BY, so it has to
            ' continue the WHERE clause, for example AND C.bmc_ipop = 'IP', or be empty.
            sql &= " " & strOptions & " GROUP BY A.bmc_slno, A.bmc_cnt, A.pd_code, C.bm_no, C.pt_no, P.ptc_name, P.ptc_servno, C.bmc_ipop, D.pdc_desc, G.pgc_desc" &
                " ORDER BY C.bm_no, D.pdc_desc"
            ' Both date parameters are always passed, and .Date drops the time part, so BETWEEN on
            ' the cast sample date takes in the whole of ToDate's day.
            Return Db.GetTable(sql, "lb", LbCode, "from", FromDate.Date, "to", ToDate.Date)
        End Function

        ' The sample rows of one bill line and main procedure.
        Public Function GetDataForAcceptence(ByVal BmcSlno As String, ByVal Bmccnt As String, ByVal Pdcode As String) As DataTable
            ' CInt turns the text count into a number before the query runs, so a non-numeric
            ' count throws; only rows still pending ('P') come back.
            Return Db.GetTable("SELECT tsc_pdcodesub, smc_slno FROM samplecoll WHERE bmc_slno = @b AND bmc_cnt = @c AND pd_code = @pd AND smc_status = 'P'",
                               "b", BmcSlno, "c", CInt(Bmccnt), "pd", Pdcode)
        End Function

        Public Function GetDocNameForBill(ByVal BmcSlno As String) As DataTable
            ' An unknown bill gives an empty table rather than an error.
            Return Db.GetTable("SELECT C.bmc_docname AS doc_name, P.ptc_servno FROM billmast C JOIN patient P ON P.pt_no = C.pt_no WHERE C.bmc_slno = @b", "b", BmcSlno)
        End Function

    End Class

End Namespace
