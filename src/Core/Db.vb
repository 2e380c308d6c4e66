Namespace Cylaza.Mediware.CAS.Core

    ' Reads and writes the lab database (connection "LabDb" of Web.config) through Npgsql.
    ' Parameters are given as name, value pairs; Nothing goes in as NULL.
    Friend Module Db

        Private Function Open() As NpgsqlConnection
            Dim con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("LabDb").ConnectionString)
            con.Open()
            Return con
        End Function

        Private Sub AddParams(ByVal cmd As NpgsqlCommand, ByVal args() As Object)
            For i As Integer = 0 To args.Length - 2 Step 2
                cmd.Parameters.AddWithValue(CStr(args(i)), If(args(i + 1), DBNull.Value))
            Next
        End Sub

        Public Function GetTable(ByVal sql As String, ByVal ParamArray args() As Object) As DataTable
            Using con As NpgsqlConnection = Open(), cmd As New NpgsqlCommand(sql, con)
                AddParams(cmd, args)
                Dim dt As New DataTable
                Using da As New NpgsqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
                Return dt
            End Using
        End Function

        Public Function GetValue(ByVal sql As String, ByVal ParamArray args() As Object) As String
            Dim dt As DataTable = GetTable(sql, args)
            If dt.Rows.Count = 0 OrElse IsDBNull(dt.Rows(0)(0)) Then Return ""
            Return dt.Rows(0)(0).ToString()
        End Function

        ' Runs sql once for each set of parameters, all in one transaction; False when any run fails.
        Public Function ExecuteAll(ByVal sql As String, ByVal argSets As IEnumerable(Of Object())) As Boolean
            Try
                Using con As NpgsqlConnection = Open(), tran As NpgsqlTransaction = con.BeginTransaction()
                    For Each args As Object() In argSets
                        Using cmd As New NpgsqlCommand(sql, con, tran)
                            AddParams(cmd, args)
                            cmd.ExecuteNonQuery()
                        End Using
                    Next
                    tran.Commit()
                End Using
                Return True
            Catch ex As Exception
                Call New GenFunction().AddToLogFile("Db.ExecuteAll: " & ex.Message, ex, "", "")
                Return False
            End Try
        End Function

        ' Bill serial numbers as the page hands them on: one, or a list such as 'B1','B2'.
        Public Function SplitList(ByVal values As String) As String()
            Return values.Split(","c).Select(Function(v) v.Trim().Trim("'"c)).Where(Function(v) v.Length > 0).ToArray()
        End Function

    End Module

End Namespace
