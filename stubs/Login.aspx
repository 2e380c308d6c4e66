<%@ Page Language="vb" %>
<%-- Sign-in stand-in: the product's own sign-in is not here. It takes a user name that the users table
     holds, a hospital code and a lab code, sets the Session values that the page reads and returns. --%>
<script runat="server">
    Sub SignIn(ByVal sender As Object, ByVal e As EventArgs)
        Dim userName As String = txtUser.Text.Trim().ToUpper()
        Dim userCode As Object
        Using con As New Npgsql.NpgsqlConnection(ConfigurationManager.ConnectionStrings("LabDb").ConnectionString),
              cmd As New Npgsql.NpgsqlCommand("SELECT user_code FROM users WHERE user_name = @name", con)
            cmd.Parameters.AddWithValue("name", userName)
            con.Open()
            userCode = cmd.ExecuteScalar()
        End Using
        If userCode Is Nothing Then
            lblMessage.Text = "Unknown user"
            Return
        End If
        Session("UserName") = userName
        Session("UserCode") = userCode
        Session("HoCode") = txtHoCode.Text.Trim()
        Session("LbCode") = txtLbCode.Text.Trim()
        Response.Redirect(If(Request("ReturnUrl"), "samplereceiptrejectgroupwise.aspx?Module=LR"))
    End Sub
</script>
<!DOCTYPE html>
<html>
<body>
    <form id="form1" runat="server">
        User <asp:TextBox ID="txtUser" runat="server" />
        Hospital <asp:TextBox ID="txtHoCode" runat="server" Text="H01" />
        Lab <asp:TextBox ID="txtLbCode" runat="server" Text="L01" />
        <asp:Button ID="btnSignIn" runat="server" Text="Sign in" OnClick="SignIn" />
        <asp:Label ID="lblMessage" runat="server" />
    </form>
</body>
</html>
