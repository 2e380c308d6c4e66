<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Drives the running site (start.sh) the way a browser does: the sign-in stand-in, the page, its
' postbacks and its page methods, with one session's cookies. Lab.Reset lays the data set anew.
Public Class Browser
    Public Shared ReadOnly Root As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/")
    Public Const PagePath As String = "samplereceiptrejectgroupwise.aspx?Module=LR"
    Private ReadOnly Client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri(Root)}
    Public Html As String
    Public Address As Uri

    Public Shared Function SignIn(ByVal user As String) As Browser
        Dim b As New Browser
        b.Open(PagePath)
        b.Post(b.Address.PathAndQuery, New Dictionary(Of String, String) From {{"txtUser", user}, {"btnSignIn", "Sign in"}})
        Return b
    End Function

    Public Sub Open(ByVal path As String)
        Keep(Client.GetAsync(path).Result)
    End Sub

    ' Posts the form as the page last showed it (hidden state, text boxes, checked radios, selected
    ' options), with fields put over it: a postback of the control named by target.
    Public Sub PostBack(ByVal target As String, Optional ByVal fields As Dictionary(Of String, String) = Nothing)
        Dim form As New Dictionary(Of String, String) From {{"__EVENTTARGET", target}}
        For Each f In If(fields, New Dictionary(Of String, String))
            form(f.Key) = f.Value
        Next
        Post(PagePath, form)
    End Sub

    Private Sub Post(ByVal path As String, ByVal fields As Dictionary(Of String, String))
        Dim form As New Dictionary(Of String, String)
        For Each tag As Match In Regex.Matches(Html, "<input [^>]*>")
            Dim name As String = Attr(tag.Value, "name"), type As String = Attr(tag.Value, "type")
            If name <> "" AndAlso type <> "button" AndAlso type <> "submit" AndAlso ((type <> "radio" AndAlso type <> "checkbox") OrElse tag.Value.Contains("checked")) Then
                form(name) = If(type = "checkbox", "on", Attr(tag.Value, "value"))
            End If
        Next
        For Each sel As Match In Regex.Matches(Html, "<select name=""([^""]+)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim opt As Match = Regex.Match(sel.Groups(2).Value, "<option selected=""selected"" value=""([^""]*)""")
            If Not opt.Success Then opt = Regex.Match(sel.Groups(2).Value, "<option value=""([^""]*)""")
            form(sel.Groups(1).Value) = opt.Groups(1).Value
        Next
        For Each f In fields
            form(f.Key) = f.Value
        Next
        Keep(Client.PostAsync(path, New FormUrlEncodedContent(form)).Result)
    End Sub

    Private Sub Keep(ByVal response As HttpResponseMessage)
        Address = response.RequestMessage.RequestUri
        Html = response.Content.ReadAsStringAsync().Result
    End Sub

    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(tag, " " & name & "=""([^""]*)""").Groups(1).Value)
    End Function

    ' Calls a page method with a JSON body, as the page's PageMethods proxy does; returns its answer.
    Public Function PageMethod(ByVal name As String, ByVal json As String) As String
        Dim reply = Client.PostAsync("samplereceiptrejectgroupwise.aspx/" & name, New StringContent(json, Text.Encoding.UTF8, "application/json")).Result
        Dim body As String = reply.Content.ReadAsStringAsync().Result
        Return CType(New Web.Script.Serialization.JavaScriptSerializer().DeserializeObject(body), Dictionary(Of String, Object))("d").ToString()
    End Function

    ' The sample numbers that the pending list shows.
    Public Function Listed() As String()
        Return Regex.Matches(Html, "class=""lnkBill"">([^<]*)<").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    ' The name of the check box in the list's row of that sample number.
    Public Function CheckBoxOf(ByVal sampleNo As String) As String
        Return Regex.Match(Html, "data-smc='" & sampleNo & "'.*?name=""([^""]+ChkItems)""", RegexOptions.Singleline).Groups(1).Value
    End Function
End Class

Public Module Lab
    Private Function Connect() As NpgsqlConnection
        Dim con As New NpgsqlConnection(If(Environment.GetEnvironmentVariable("LAB_DB"), "Host=127.0.0.1;Database=lab;Username=lab;Password=lab"))
        con.Open()
        Return con
    End Function

    Public Function Query(ByVal sql As String) As DataTable
        Using con As NpgsqlConnection = Connect(), da As New NpgsqlDataAdapter(sql, con)
            Dim dt As New DataTable
            da.Fill(dt)
            Return dt
        End Using
    End Function

    Public Function Folder(ByVal name As String) As String
        Dim dir As String = AppContext.BaseDirectory
        Do Until IO.Directory.Exists(IO.Path.Combine(dir, name))
            dir = IO.Path.GetDirectoryName(dir.TrimEnd(IO.Path.DirectorySeparatorChar))
        Loop
        Return IO.Path.Combine(dir, name)
    End Function

    ' Lays the schema and the data set anew, as start.sh does.
    Public Sub Reset(Optional ByVal change As String = "")
        Dim sql As String = "DROP SCHEMA public CASCADE; CREATE SCHEMA public;" & IO.File.ReadAllText(IO.Path.Combine(Folder("db"), "schema.sql")) &
            IO.File.ReadAllText(IO.Path.Combine(Folder("db"), "data.sql")) & change
        Using con As NpgsqlConnection = Connect(), cmd As New NpgsqlCommand(sql, con)
            cmd.ExecuteNonQuery()
        End Using
    End Sub
End Module
