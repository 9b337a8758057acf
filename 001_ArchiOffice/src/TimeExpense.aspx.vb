' Builds a monthly column chart of time and expense amounts, drawn only for the Enterprise product
' flavor, on every request. The chart's definition rows each pair a series label with that series'
' SQL text. They are read once per session and cached in Session("dt_TE"), and postbacks reuse
' that copy. Filter settings loaded for the same chart id are spliced into every query by
' rewriting its WHERE keyword. A union query then supplies the month labels for the X axis, and
' five series are filled from separate queries by matching month names. Exceptions are caught only
' to close the open reader.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.DataVisualization.Charting
Imports ArchiOffice.AOCulture
Public Class TimeExpense
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents chart_time_expense As Global.System.Web.UI.DataVisualization.Charting.Chart

    ''' <summary>
    ''' Recreated on each chart build and used only for the per-series readers; the definition and
    ''' union queries go through gf_GetDataTable2 on the session connection instead.
    ''' </summary>
    Dim sqlNative As SQLNative

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs on postbacks too, so filters submitted by a postback redraw the chart on the same
        ' request.
        fp_BuildTimeExpenseChart()
    End Sub
    ''' <summary>
    ''' Chart definition rows, taken from the database on the first load and from the session copy
    ''' afterwards.
    ''' </summary>
    Dim f_dt As DataTable = Nothing
    Dim f_sql As String = ""
    Private Function fp_BuildTimeExpenseChart()
        Dim dataReader As SqlDataReader = Nothing
        sqlNative = New SQLNative()
        ' Filters are loaded with the same chart id that the definition query uses, before the
        ' product check, so they are read even when nothing is drawn.
        Dim rtFilters As chartRTFilters = New ChartFilters().LoadFilterData("281CD783-2A42-4F31-ADAB-7F29CC6C61CA")
        Try
            ' Any other product flavor skips everything below, leaving the chart control without
            ' series.
            If (TimeLockRegLic.gs_ProdFlavorFullName.ToUpper = "ENTERPRISE") Then
                If Not Page.IsPostBack Then
                    ' Column order matters: ItemArray(2) below reads series_sql_query, the third
                    ' selected column.
                    f_sql = "SELECT chart.chart_id,chart.chart_name,chart_series.series_sql_query,chart_series.series_label from chart INNER JOIN chart_series ON chart.chart_id=chart_series.chart_id WHERE chart.chart_id='281CD783-2A42-4F31-ADAB-7F29CC6C61CA' ORDER By chart_name ASC;"
                    f_dt = gf_GetDataTable2(CType(Session("cnGlobal"), SqlClient.SqlConnection), f_sql)
                    ' Because of this session cache, definition changes in the database are not
                    ' seen until a new session starts, and a session without this entry draws
                    ' nothing on postback.
                    Session("dt_TE") = f_dt
                End If
                If Session("dt_TE") IsNot Nothing Then
                    ' With no definition rows the function leaves before any series is created or
                    ' added.
                    If DirectCast(Session("dt_TE"), DataTable).Rows.Count = 0 Then
                        Exit Function
                    End If

                    f_dt = DirectCast(Session("dt_TE"), DataTable)
                    ' Fresh series objects are built and styled on every request; only the chart
                    ' control itself persists between postbacks.
                    Dim series_Charge As New Series
                    Dim series_NoCharge As New Series
                    Dim series_reimb As New Series
                    Dim series_Nonreimb As New Series
                    Dim series_Internal As New Series
                    series_Charge.LegendText = "Charge"
                    series_Charge.ChartType = SeriesChartType.Column
                    series_Charge.Color = ColorTranslator.FromHtml("#2F9143")
                    series_Charge.BackSecondaryColor = ColorTranslator.FromHtml("#96C440")
                    series_Charge.BackGradientStyle = GradientStyle.TopBottom

                    series_NoCharge.LegendText = "No Charge"
                    series_NoCharge.Color = System.Drawing.Color.Red
                    series_NoCharge.ChartType = SeriesChartType.Column

                    series_Internal.LegendText = "Internal"
                    series_Internal.ChartType = SeriesChartType.Column
                    series_Internal.Color = ColorTranslator.FromHtml("#3D89C8")
                    series_Internal.BackSecondaryColor = ColorTranslator.FromHtml("#28AAE6")
                    series_Internal.BackGradientStyle = GradientStyle.TopBottom

                    series_reimb.LegendText = "Reimb"
                    series_reimb.ChartType = SeriesChartType.Column
                    series_reimb.Color = ColorTranslator.FromHtml("#00d300")

                    series_Nonreimb.LegendText = "Non-Reimb"
                    series_Nonreimb.Color = ColorTranslator.FromHtml("#E46E17")
                    series_Nonreimb.ChartType = SeriesChartType.Column
                    ' Each label must match a row exactly; (0) takes the first match and throws
                    ' when the label is absent, which the Catch absorbs before any series is
                    ' added.
                    Dim unionQuery As String = f_dt.Select("series_label='UnionQuery'")(0).ItemArray(2).ToString()
                    Dim charge_Query As String = f_dt.Select("series_label='Charge'")(0).ItemArray(2).ToString()
                    Dim noncharge_Query As String = f_dt.Select("series_label='No Charge'")(0).ItemArray(2).ToString()
                    Dim reimb_Query As String = f_dt.Select("series_label='Reimb. - Expenses'")(0).ItemArray(2).ToString()
                    Dim nonreimb_Query As String = f_dt.Select("series_label='Non-Reimb. - Expenses'")(0).ItemArray(2).ToString()
                    Dim internal_Query As String = f_dt.Select("series_label='Internal'")(0).ItemArray(2).ToString()
                    ' Each filter below swaps the WHERE keyword for its own condition ending in
                    ' AND, so conditions stack in front of the query's original predicate.
                    Dim cond As String = "WHERE"

                    ' Explicit filters apply when the filter save button caused the postback or
                    ' when saved filters exist; otherwise the Else branch limits slips to the last
                    ' year.
                    If (Request(postEventSourceID) IsNot Nothing AndAlso Request(postEventSourceID).Equals("btnSaveFilters")) OrElse (rtFilters.hasFilters) Then
                        'Calendar
                        If rtFilters.fromDate IsNot Nothing AndAlso rtFilters.toDate IsNot Nothing AndAlso Not rtFilters.fromDate.ToString() = "" AndAlso Not rtFilters.toDate.ToString() = "" Then
                            ' For a query ending in WHERE TE.Billable = 1, this yields WHERE
                            ' TE.Slip_Date BETWEEN 'from' AND 'to' AND TE.Billable = 1; quotes
                            ' inside the dates are doubled.
                            cond = "WHERE TE.Slip_Date BETWEEN '" & Replace(CStr(gf_ConvertToSystemDate(rtFilters.fromDate)), "'", "''") & "' AND '" & Replace(CStr(gf_ConvertToSystemDate(rtFilters.toDate)), "'", "''") & "' AND "
                            ' String.Replace is case-sensitive and replaces every occurrence, so
                            ' each upper-case WHERE, such as one in each half of a union, gets the
                            ' same condition, while a lower-case where is left untouched.
                            charge_Query = charge_Query.Replace("WHERE", cond)
                            noncharge_Query = noncharge_Query.Replace("WHERE", cond)
                            unionQuery = unionQuery.Replace("WHERE", cond)
                            reimb_Query = reimb_Query.Replace("WHERE", cond)
                            nonreimb_Query = nonreimb_Query.Replace("WHERE", cond)
                            internal_Query = internal_Query.Replace("WHERE", cond)
                        End If

                        'User
                        If rtFilters.listUsers IsNot Nothing Then
                            Dim userIDs As String = ""
                            ' For users a and o'b the loop builds 'a','o''b': each ID is quoted,
                            ' inner quotes are doubled, and a comma precedes all but the first.
                            For Each st As String In rtFilters.listUsers
                                If userIDs = "" Then
                                    userIDs = userIDs & "'" & Replace(st, "'", "''") & "'"
                                Else
                                    userIDs = userIDs & ",'" & Replace(st, "'", "''") & "'"
                                End If
                            Next
                            ' After the date filter this produces WHERE TE.User_ID IN('a','o''b' )
                            ' AND TE.Slip_Date BETWEEN ... AND followed by the original predicate,
                            ' because the newer condition is inserted ahead of the earlier one.
                            cond = "WHERE TE.User_ID  IN(" & userIDs & " ) AND "
                            unionQuery = unionQuery.Replace("WHERE", cond)
                            charge_Query = charge_Query.Replace("WHERE", cond)
                            noncharge_Query = noncharge_Query.Replace("WHERE", cond)
                            reimb_Query = reimb_Query.Replace("WHERE", cond)
                            nonreimb_Query = nonreimb_Query.Replace("WHERE", cond)
                            internal_Query = internal_Query.Replace("WHERE", cond)
                        End If

                        'Department
                        If rtFilters.listDepartment IsNot Nothing Then
                            Dim departments As String = ""
                            For Each st As String In rtFilters.listDepartment
                                If departments = "" Then
                                    departments = departments & "'" & Replace(st, "'", "''") & "'"
                                Else
                                    departments = departments & ",'" & Replace(st, "'", "''") & "'"
                                End If
                            Next
                            ' The stored queries must expose the project table as alias P for this
                            ' condition, as they must expose TE for the date and user filters.
                            cond = "WHERE  P.department  IN(" & departments & " ) AND "
                            unionQuery = unionQuery.Replace("WHERE", cond)
                            charge_Query = charge_Query.Replace("WHERE", cond)
                            noncharge_Query = noncharge_Query.Replace("WHERE", cond)
                            reimb_Query = reimb_Query.Replace("WHERE", cond)
                            nonreimb_Query = nonreimb_Query.Replace("WHERE", cond)
                            internal_Query = internal_Query.Replace("WHERE", cond)
                        End If

                        series_Charge.Points.Clear()
                        series_NoCharge.Points.Clear()
                        series_NoCharge.Points.Clear()
                        series_reimb.Points.Clear()
                        series_Nonreimb.Points.Clear()
                        series_Internal.Points.Clear()
                        ' Removes any series already on the chart control before the new ones are
                        ' added; the Else branch does not do this.
                        chart_time_expense.Series.Clear()
                    Else
                        ' The default window runs from one year before today through today,
                        ' written as yyyyMMdd with the invariant culture so the literal does not
                        ' depend on the server's culture settings.
                        cond = "WHERE TE.Slip_Date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today()).ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "' AND '" & Today.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "' AND "
                        unionQuery = unionQuery.Replace("WHERE", cond)
                        charge_Query = charge_Query.Replace("WHERE", cond)
                        noncharge_Query = noncharge_Query.Replace("WHERE", cond)
                        reimb_Query = reimb_Query.Replace("WHERE", cond)
                        nonreimb_Query = nonreimb_Query.Replace("WHERE", cond)
                        internal_Query = internal_Query.Replace("WHERE", cond)
                    End If
                    If rtFilters.activeProjects Then
                        ' Applied in either branch, this inserts a join before WHERE that limits
                        ' rows to active projects of which the session user is a member; the join
                        ' relies on alias P.
                        cond = " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND "
                        unionQuery = unionQuery.Replace("WHERE", cond)
                        charge_Query = charge_Query.Replace("WHERE", cond)
                        noncharge_Query = noncharge_Query.Replace("WHERE", cond)
                        reimb_Query = reimb_Query.Replace("WHERE", cond)
                        nonreimb_Query = nonreimb_Query.Replace("WHERE", cond)
                        internal_Query = internal_Query.Replace("WHERE", cond)
                    End If
                    If rtFilters.excludeCurrMonth Then
                        ' The current month is written as month-year with no leading zero, for
                        ' example 7-Y for July, which matches the SQL side, where CONVERT of
                        ' MONTH() also has no leading zero.
                        cond = "WHERE CONVERT(varchar(100), MONTH(te.slip_date))+'-'+  Convert(varchar(100),YEAR(te.slip_date))  <> '" & Date.Now.Month & "-" & Date.Now.Year & "' AND "
                        unionQuery = unionQuery.Replace("WHERE", cond)
                        charge_Query = charge_Query.Replace("WHERE", cond)
                        noncharge_Query = noncharge_Query.Replace("WHERE", cond)
                        reimb_Query = reimb_Query.Replace("WHERE", cond)
                        nonreimb_Query = nonreimb_Query.Replace("WHERE", cond)
                        internal_Query = internal_Query.Replace("WHERE", cond)
                    End If

                    ' The union result fixes both the X-axis labels and their order, and its row
                    ' positions serve as the point indexes for every series.
                    Dim dt_quary As DataTable = gf_GetDataTable2(CType(Session("cnGlobal"), SqlClient.SqlConnection), unionQuery)

                    ' Every series gets a zero point for each month, so a point's index equals its
                    ' month's row index and months without data still show as zero.
                    For i As Integer = 0 To dt_quary.Rows.Count - 1
                        series_Charge.Points.AddXY(dt_quary.Rows(i)("MyMonthName"), 0)
                        series_NoCharge.Points.AddXY(dt_quary.Rows(i)("MyMonthName"), 0)
                        series_reimb.Points.AddXY(dt_quary.Rows(i)("MyMonthName"), 0)
                        series_Nonreimb.Points.AddXY(dt_quary.Rows(i)("MyMonthName"), 0)
                        series_Internal.Points.AddXY(dt_quary.Rows(i)("MyMonthName"), 0)
                    Next

                    ' ''Tooltips
                    Dim rowIndex As Integer
                    If rtFilters.chargeStatus = chartRTFilters.ChargeCats.Charge OrElse rtFilters.chargeStatus = chartRTFilters.ChargeCats.All Then
                        dataReader = sqlNative.ExecuteSqlReader(charge_Query)
                        While dataReader.Read
                            ' Finds the union row with the same MyMonthName; a month the union
                            ' query did not return makes Select empty and (0) throws, ending the
                            ' build in the Catch.
                            rowIndex = dt_quary.Rows.IndexOf(dt_quary.Select("MyMonthName='" & dataReader("MyMonthName") & "'")(0))
                            ' SetValueY overwrites the zero placeholder, so if a query returns the
                            ' same month twice, the later row's amount and tooltip win.
                            series_Charge.Points(rowIndex).SetValueY(dataReader("FEES"))
                            series_Charge.Points(rowIndex).ToolTip = gf_ApplyCurrencyFormat(dataReader("FEES"), 2)
                        End While
                        dataReader.Close()
                    End If

                    If rtFilters.chargeStatus = chartRTFilters.ChargeCats.NoCharge OrElse rtFilters.chargeStatus = chartRTFilters.ChargeCats.All Then
                        dataReader = sqlNative.ExecuteSqlReader(noncharge_Query)
                        While dataReader.Read
                            rowIndex = dt_quary.Rows.IndexOf(dt_quary.Select("MyMonthName='" & dataReader("MyMonthName") & "'")(0))
                            series_NoCharge.Points(rowIndex).SetValueY(dataReader("FEES"))
                            series_NoCharge.Points(rowIndex).ToolTip = gf_ApplyCurrencyFormat(dataReader("FEES"), 2)
                        End While
                        dataReader.Close()
                    End If

                    ' Internal amounts are queried on every build, whatever the charge and
                    ' reimbursement filters say.
                    dataReader = sqlNative.ExecuteSqlReader(internal_Query)
                    While dataReader.Read
                        rowIndex = dt_quary.Rows.IndexOf(dt_quary.Select("MyMonthName='" & dataReader("MyMonthName") & "'")(0))
                        series_Internal.Points(rowIndex).SetValueY(dataReader("FEES"))
                        series_Internal.Points(rowIndex).ToolTip = gf_ApplyCurrencyFormat(dataReader("FEES"), 2)
                    End While
                    dataReader.Close()

                    ' Series skipped by a status filter keep their zero points and are still added
                    ' to the chart below.
                    If rtFilters.reimbStatus = chartRTFilters.ReimbCats.Reimbursable OrElse rtFilters.reimbStatus = chartRTFilters.ReimbCats.All Then
                        dataReader = sqlNative.ExecuteSqlReader(reimb_Query)
                        While dataReader.Read
                            rowIndex = dt_quary.Rows.IndexOf(dt_quary.Select("MyMonthName='" & dataReader("MyMonthName") & "'")(0))
                            series_reimb.Points(rowIndex).SetValueY(dataReader("FEES"))
                            series_reimb.Points(rowIndex).ToolTip = gf_ApplyCurrencyFormat(dataReader("FEES"), 2)
                        End While
                        dataReader.Close()
                    End If

                    If rtFilters.reimbStatus = chartRTFilters.ReimbCats.NonReimbursable OrElse rtFilters.reimbStatus = chartRTFilters.ReimbCats.All Then
                        dataReader = sqlNative.ExecuteSqlReader(nonreimb_Query)
                        While dataReader.Read
                            rowIndex = dt_quary.Rows.IndexOf(dt_quary.Select("MyMonthName='" & dataReader("MyMonthName") & "'")(0))
                            series_Nonreimb.Points(rowIndex).SetValueY(dataReader("FEES"))
                            series_Nonreimb.Points(rowIndex).ToolTip = gf_ApplyCurrencyFormat(dataReader("FEES"), 2)
                        End While
                        dataReader.Close()
                    End If

                    ' The order of these calls sets the order of the series in the chart and its
                    ' legend.
                    chart_time_expense.Series.Add(series_Charge)
                    chart_time_expense.Series.Add(series_NoCharge)
                    chart_time_expense.Series.Add(series_Internal)
                    chart_time_expense.Series.Add(series_reimb)
                    chart_time_expense.Series.Add(series_Nonreimb)

                    chart_time_expense.ChartAreas("chartArea").AxisX.Title = "Month/Year"
                    ' The Y-axis title takes the currency symbol from gf_getCurrencySymbol; the
                    ' chart area must be named chartArea in the page markup.
                    chart_time_expense.ChartAreas("chartArea").AxisY.Title = (gf_getCurrencySymbol() & " Amount")
                    chart_time_expense.ChartAreas("chartArea").AxisX.MajorGrid.Enabled = False
                End If
            End If
        Catch ex As Exception
            ' The reader is closed here because an exception can leave it open between
            ' ExecuteSqlReader and its Close; the exception is not rethrown, so the page still
            ' renders.
            If dataReader IsNot Nothing Then
                dataReader.Close()
            End If
        End Try
    End Function

End Class
