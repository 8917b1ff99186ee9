Namespace Cylaza.Sysatro.CAS.Core

    ' Runs SQL on the database named "EMR" in web.config; values go in as parameters @p0, @p1, ...
    Friend Module DataAccess

        Friend Function Connect() As NpgsqlConnection
            Dim con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("EMR").ConnectionString)
            con.Open()
            Return con
        End Function

        Friend Function Command(ByVal con As NpgsqlConnection, ByVal sql As String, ByVal values() As Object) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, con)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("p" & i, values(i))
            Next
            Return cmd
        End Function

        Friend Function GetTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable()
            Using con As NpgsqlConnection = Connect(), adapter As New NpgsqlDataAdapter(Command(con, sql, values))
                adapter.Fill(dt)
            End Using
            Return dt
        End Function

    End Module

    Public Class DoctorBLL

        ' Departments whose active flag is status ("Y" for the active ones); an empty code means all.
        Public Function EMR_GetDepartment(ByVal code As String, ByVal status As String) As DataTable
            Return GetTable("SELECT dp_code AS ""DP_CODE"", dpc_desc AS ""DPC_DESC"" FROM department " &
                            "WHERE (@p0 = '' OR dp_code = @p0) AND dp_active = @p1 ORDER BY dpc_desc", code, status)
        End Function

    End Class

    Public Class SettingsBLL

        Public Function GetSummaryOrderType() As DataTable
            Return GetTable("SELECT DISTINCT sdc_type AS ""SDC_TYPE"" FROM summary_item ORDER BY 1")
        End Function

        ' Every item of the summary type with the department's saved settings, or defaults where it
        ' has none (serial number 0). The page passes criteria empty; nothing is built on it.
        Public Function GetTreatmentSummaryOrder(ByVal type As String, ByVal criteria As String, ByVal dpCode As String) As DataTable
            Return GetTable("SELECT COALESCE(s.sdn_slno, 0) AS ""SDN_SLNO"", i.transaction_name AS ""TransactionName"", " &
                            "i.menu_name AS ""MenuName"", i.edn_type AS ""EDN_TYPE"", COALESCE(s.disp_status, 'Y') AS ""DispStatus"", " &
                            "COALESCE(s.print_status, 'Y') AS ""PrintStatus"", COALESCE(s.sort_order, i.item_order) AS ""SortOrder"", " &
                            "i.cmenu_uniqueid AS ""CMENU_UNIQUEID"", COALESCE(s.weightage, 0) AS ""SDN_WEIGHTAGE"" " &
                            "FROM summary_item i LEFT JOIN summary_order s ON s.cmenu_uniqueid = i.cmenu_uniqueid " &
                            "AND s.sdn_type = i.sdc_type AND s.dp_code = @p1 WHERE i.sdc_type = @p0", type, dpCode)
        End Function

        ' Stores all rows in one transaction: a row with serial number 0 is inserted, or updates the
        ' department's saved item of the type; any other is updated by its serial number.
        Public Function SaveSummaryOrder(ByVal rows As List(Of Domain.SummaryOrderDisplaydto)) As Boolean
            Try
                Using con As NpgsqlConnection = Connect(), tran As NpgsqlTransaction = con.BeginTransaction()
                    For Each row As Domain.SummaryOrderDisplaydto In rows
                        Command(con, If(row.slno = 0,
                            "INSERT INTO summary_order (sdn_type, dp_code, cmenu_uniqueid, disp_status, print_status, sort_order, weightage) " &
                            "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6) ON CONFLICT (sdn_type, dp_code, cmenu_uniqueid) " &
                            "DO UPDATE SET disp_status = @p3, print_status = @p4, sort_order = @p5, weightage = @p6",
                            "UPDATE summary_order SET disp_status = @p3, print_status = @p4, sort_order = @p5, weightage = @p6 WHERE sdn_slno = @p7"),
                            {row.TranStype, row.DpCode, row.UniqueID, row.DisplayStatus, row.PrintStatus, CInt(row.SortOrder), row.Weightage, row.slno}).ExecuteNonQuery()
                    Next
                    tran.Commit()
                End Using
                Return True
            Catch ex As Exception
                Call New GenFunction().AddToLogFile("Method : SaveSummaryOrder , Exception: " + ex.Message, ex, "", "")
                Return False
            End Try
        End Function

    End Class

    Public Class GenFunction

        ' Sends a visitor whom the session doesn't know to the sign-in page named in web.config.
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            If context.Session("UserName") Is Nothing Then
                context.Response.Redirect(ConfigurationManager.AppSettings("LoginPage") & "?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl), True)
            End If
        End Sub

        ' Appends the message, the two details and the exception to App_Data/Error.log under the site.
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal detail1 As String, ByVal detail2 As String)
            Dim folder As String = IO.Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data")
            IO.Directory.CreateDirectory(folder)
            IO.File.AppendAllText(IO.Path.Combine(folder, "Error.log"), DateTime.Now.ToString("s") & " " & message & " " & detail1 & " " & detail2 & Environment.NewLine & ex.ToString() & Environment.NewLine)
        End Sub

    End Class

End Namespace
