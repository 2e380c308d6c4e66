Namespace Cylaza.Mediware.CAS.Core

    Public Class PatientBLL
        ' Turns a patient number as typed (12, pt12, PT000012) into the stored form PT000012.
        Public Function PatientNumberConvert(ByVal typed As String) As String
            ' Worked example: "pt12" becomes "PT12", loses its prefix to give "12", and comes back
            ' as "PT000012"; "PT000012" loses its prefix and is already six digits long, so it
            ' comes back unchanged.
            Dim ptno As String = typed.Trim().ToUpper()
            If ptno.StartsWith("PT") Then ptno = ptno.Substring(2)
            ' PadLeft only adds zeros and never cuts, so a number longer than six digits is kept
            ' whole, and empty input gives "PT000000".
            Return "PT" & ptno.PadLeft(6, "0"c)
        End Function
    End Class

    Public Class UserProfileBLL
        Public Function RetrieveAsDt() As DataTable
            Return Db.GetTable("SELECT user_code AS UserCode, user_name AS UserName FROM users ORDER BY user_name")
        End Function
    End Class

    Public Class MenuBLL
        ' The menu rights (CMENU_UNIQUEID) of the user in the hospital and module.
        Public Function GetUserMenuData(ByVal HoCode As String, ByVal UserCode As String, ByVal UserName As String, ByVal ModuleCode As String, ByVal MenuType As String, ByVal MenuId As String) As DataTable
            ' Each row returned is one menu right the user has in that hospital and module, and an
            ' empty table means the user has none there.
            Return Db.GetTable("SELECT cmenu_uniqueid FROM userrights WHERE ho_code = @ho AND user_code = @user AND module = @module",
                               "ho", HoCode, "user", UserCode, "module", ModuleCode)
        End Function
    End Class

    Public Class HospitalBLL
        Public Function Retrieve(ByVal criteria As Criteria) As List(Of HospitalDto)
            ' CentralHospital is True only for exactly "Y", so any other value, including NULL,
            ' gives False; rows keep the hospital code order that RetrieveAsDt also uses.
            Return Db.GetTable("SELECT hsc_central FROM hospital ORDER BY ho_code").AsEnumerable().
                Select(Function(r) New HospitalDto With {.CentralHospital = r("hsc_central").ToString() = "Y"}).ToList()
        End Function

        Public Function RetrieveAsDt() As DataTable
            Return Db.GetTable("SELECT ho_code AS HospitalCode, hsc_name AS HospitalName FROM hospital ORDER BY ho_code")
        End Function
    End Class

    Public Class MultiHospitalBLL
        Public Function RetrieveAsDt() As DataTable
            Return Db.GetTable("SELECT mh_code, multihospitalname, active FROM multihospital ORDER BY mh_code")
        End Function
    End Class

End Namespace
