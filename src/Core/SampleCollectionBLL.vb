Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Each write method hands Db.ExecuteAll one parameter set for each dto, so a list is applied
    ''' in one transaction, all or nothing, and any failure comes back as False after being logged.
    ''' </summary>
    Public Class SampleCollectionBLL

        Public Function GetSampleAcceptAutorization(ByVal HoCode As String) As String
            ' Returns "" when the hospital has no row or the column is NULL.
            Return Db.GetValue("SELECT hsc_sampacceptauth FROM hospital WHERE ho_code = @ho", "ho", HoCode)
        End Function

        ' Records the samples as received by the user: they leave the pending list.
        Public Function AcceptSample(ByVal list As List(Of SampleCollectionDto)) As Boolean
            ' The five key values from Keys pick out one sample row per dto; an empty list commits
            ' nothing and still returns True.
            Return Db.ExecuteAll("UPDATE samplecoll SET smc_status = 'A', smc_recuser = @user, smc_recdate = now()" &
                                 " WHERE bmc_slno = @b AND bmc_cnt = @c AND pd_code = @pd AND tsc_pdcodesub = @sub AND smc_slno = @s",
                                 list.Select(Function(d) Keys(d).Concat({"user", d.UserCode}).ToArray()))
        End Function

        ' Records the samples as rejected, with reason, informed to, action required and user.
        Public Function RejectSample(ByVal list As List(Of SampleCollectionDto)) As Boolean
            ' Each dto's reason, informed-to and action-required values are stored alongside the
            ' rejected status, and any of them left as Nothing is written as NULL.
            Return Db.ExecuteAll("UPDATE samplecoll SET smc_status = 'R', smc_recuser = @user, smc_recdate = now(), smc_rejreason = @reason," &
                                 " smc_informedto = @informed, smc_actionreq = @action" &
                                 " WHERE bmc_slno = @b AND bmc_cnt = @c AND pd_code = @pd AND tsc_pdcodesub = @sub AND smc_slno = @s",
                                 list.Select(Function(d) Keys(d).Concat({"user", d.UserCode, "reason", d.RejctReason, "informed", d.informedto, "action", d.actionrequired}).ToArray()))
        End Function

        ' Takes the sample number off the bill's samples and keeps a record of the deletion.
        Public Function DeleteSampleNumber(ByVal list As List(Of SampleCollectionDto)) As Boolean
            ' The DELETE and the log INSERT run as one command text per dto within the same
            ' transaction, so no deletion can commit without its log row; the log copies the dto's
            ' values rather than re-reading the row, and the log row is written even when no
            ' sample row matched.
            Return Db.ExecuteAll("DELETE FROM samplecoll WHERE bmc_slno = @b AND bmc_cnt = @c AND pd_code = @pd AND tsc_pdcodesub = @sub AND smc_slno = @s;" &
                                 " INSERT INTO sampledellog (bmc_slno, bmc_cnt, pd_code, tsc_pdcodesub, smc_slno, smc_date, sample_name, pt_no, ptc_name," &
                                 " user_code, ho_code, user_name, os_domain, machine, remarks, app_name, deleted_on)" &
                                 " VALUES (@b, @c, @pd, @sub, @s, @sdate, @sname, @ptno, @ptname, @user, @ho, @username, @domain, @machine, @remarks, @app, now())",
                                 list.Select(Function(d) Keys(d).Concat({"sdate", d.Sampledate, "sname", d.SampleName, "ptno", d.PatientID, "ptname", d.PatientName,
                                     "user", d.UserCode, "ho", d.MultiHospitalCode, "username", d.UserName, "domain", d.UserDomainName, "machine", d.MachineName,
                                     "remarks", d.Remarks, "app", d.AppName}).ToArray()))
        End Function

        Private Shared Function Keys(ByVal d As SampleCollectionDto) As Object()
            ' Select is lazy, so Keys runs while ExecuteAll loops inside its Try; a non-numeric
            ' BillCnt therefore makes CInt throw there, which rolls back the whole list and
            ' returns False.
            Return {"b", d.BillSlno, "c", CInt(d.BillCnt), "pd", d.MainPdCode, "sub", d.SubPdCode, "s", d.SampleNo}
        End Function

        ' The sample rows of the bills (one, or a list such as 'B1','B2'), with what the samples popup shows.
        Public Function GetSampleCollectionData(ByVal BmcSlnos As String, ByVal SmcSlno As String, ByVal Mode As String) As DataTable
            ' SplitList turns "'B1','B2'" into the array {B1, B2}, and a single bill into a
            ' one-item array, for = ANY(@b); rows of every status come back, with the sample type
            ' taken from the main procedure and the description from the sub procedure.
            Return Db.GetTable("SELECT A.bmc_slno, A.bmc_cnt, A.pd_code, A.tsc_pdcodesub, S.pdc_desc AS sub_desc, A.smc_slno, A.smc_date, A.smc_status," &
                               " T.smc_desc AS sample_name, A.pt_no, P.ptc_name" &
                               " FROM samplecoll A JOIN procedures D ON D.pd_code = A.pd_code JOIN procedures S ON S.pd_code = A.tsc_pdcodesub" &
                               " JOIN sampletype T ON T.sm_code = D.sm_code JOIN patient P ON P.pt_no = A.pt_no" &
                               " WHERE A.bmc_slno = ANY(@b) ORDER BY A.smc_slno, A.tsc_pdcodesub", "b", Db.SplitList(BmcSlnos))
        End Function

        ' What the labels of the bills' samples print: patient, bill, procedure group and sample.
        Public Function GetBillDetailsByBillNos(ByVal PtNo As String, ByVal BmcSlnos As String, ByVal HoCode As String, ByVal SmcSlno As String, ByVal Status As String) As DataTable
            ' No sub-procedure column is selected, so DISTINCT collapses the rows that several sub
            ' procedures of one sample would otherwise repeat, leaving one label row per sample.
            Return Db.GetTable("SELECT DISTINCT C.pt_no, P.ptc_name, C.bmd_date, P.ptn_yearage, P.ptn_monthage, P.ptn_dayage, P.ptc_sex, C.bmc_slno, C.bm_no," &
                               " C.bmc_cacr, P.ptc_prefix AS prefix, C.bmc_ipop, G.pgc_alias, G.pgn_defabarcodeqty, A.smc_slno, D.pdc_barcodechar, A.smc_date," &
                               " D.sm_code, D.pdc_alias AS mainalias" &
                               " FROM samplecoll A JOIN billmast C ON C.bmc_slno = A.bmc_slno JOIN patient P ON P.pt_no = C.pt_no" &
                               " JOIN procedures D ON D.pd_code = A.pd_code JOIN procgroup G ON G.pg_code = A.pg_code" &
                               " WHERE A.bmc_slno = ANY(@b) ORDER BY C.bm_no, A.smc_slno", "b", Db.SplitList(BmcSlnos))
        End Function

        ' Puts the labels into the print queue that the label printer reads: "S" when queued, "E" when not.
        Public Function SaveBarCodeData(ByVal list As List(Of SampleCollectionPrintDto)) As String
            ' Each dto becomes exactly one queue row, and NoCopy carries the number of copies
            ' instead of the row being repeated.
            Dim ok As Boolean = Db.ExecuteAll("INSERT INTO barcodeprint (pt_no, ptc_name, age, gender, bill_type, ptype, smc_slno, bm_no, sample_char," &
                                 " smc_date, doc_name, servno, nocopy, user_code, queued_on)" &
                                 " VALUES (@ptno, @ptname, @age, @gender, @billtype, @ptype, @s, @billno, @char, @sdate, @doc, @servno, @copies, @user, now())",
                                 list.Select(Function(d) New Object() {"ptno", d.Ptno, "ptname", d.Ptname, "age", d.Age, "gender", d.Gender, "billtype", d.BillType,
                                     "ptype", d.PType, "s", d.SampleNo, "billno", d.Bilno, "char", d.SampleChar, "sdate", d.SampleDate, "doc", d.DocName,
                                     "servno", d.ServiceNo, "copies", d.NoCopy, "user", d.UserCode}))
            Return If(ok, "S", "E")
        End Function

    End Class

End Namespace
