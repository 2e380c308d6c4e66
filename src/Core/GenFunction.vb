Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Holds stateless page helpers, so callers create an instance for each use, as Db.ExecuteAll
    ''' does when it logs a failure.
    ''' </summary>
    Public Class GenFunction

        ' Sends a request without a signed-in user to the sign-in page.
        Public Sub CheckSession()
            Dim ctx As HttpContext = HttpContext.Current
            ' A user counts as signed in only when both UserCode and HoCode are in the session, so
            ' a missing HoCode alone also sends the request to sign in; passing True ends the
            ' response, so nothing after the call runs for this request.
            If ctx.Session("UserCode") Is Nothing OrElse ctx.Session("HoCode") Is Nothing Then
                ctx.Response.Redirect("Login.aspx?ReturnUrl=" & HttpUtility.UrlEncode(ctx.Request.RawUrl), True)
            End If
        End Sub

        ' Runs the script in the browser once the page, or an UpdatePanel's partial postback, has loaded.
        Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal addScriptTags As Boolean)
            ' A new Guid key on each call keeps two scripts registered in one request from
            ' replacing each other, and the final True makes ScriptManager wrap the script in
            ' script tags itself.
            ScriptManager.RegisterStartupScript(page, page.GetType(), Guid.NewGuid().ToString(), script, True)
        End Sub

        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal source As String, ByVal userCode As String)
            ' The empty Catch swallows any failure to write, so logging never raises an error into
            ' the method that is reporting one.
            Try
                Dim path As String = IO.Path.Combine(If(HttpRuntime.AppDomainAppPath, IO.Path.GetTempPath()), "App_Data")
                IO.Directory.CreateDirectory(path)
                ' Each entry holds the sortable "s" timestamp, message, source and user on one
                ' line, followed by the exception's full text on the next line when one is given.
                IO.File.AppendAllText(IO.Path.Combine(path, "ErrorLog.txt"), Now.ToString("s") & " " & message & " " & source & " " & userCode & vbLf & If(ex Is Nothing, "", ex.ToString() & vbLf))
            Catch
            End Try
        End Sub

        Public Function GetDateString(ByVal value As Object, ByVal format As String) As String
            ' CDate throws when the value cannot be converted, and the invariant culture keeps the
            ' output the same whatever the server's culture.
            Return CDate(value).ToString(format, Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Function ConvertToDate(ByVal value As String, ByRef result As Date, ByVal format As String) As Boolean
            ' The text must match the format exactly, or the method returns False and result holds
            ' Date's default.
            Return Date.TryParseExact(value, format, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, result)
        End Function

        Public Function GetClientIPAddress() As String
            Return HttpContext.Current.Request.UserHostAddress
        End Function

    End Class

    Public Class AssemblyInfo
        Public Shared Function GetVersionNumber() As String
            Return GetType(AssemblyInfo).Assembly.GetName().Version.ToString()
        End Function
    End Class

End Namespace
