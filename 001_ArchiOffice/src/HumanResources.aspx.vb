' Draws a column chart of monthly hours for one fixed chart definition. It reads the definition's
' labelled SQL texts, inserts filter conditions into each text, and runs them. The definition rows
' are loaded on the first request and kept in Session, so postbacks reuse them. A month query
' supplies the X categories. Three series are pre-filled with zero points for every month. The
' Charge, No Charge and Internal readers then overwrite the matching points by month name.
' Everything runs only for the ENTERPRISE product flavor.
Imports System.Web.UI
Imports System.Web.UI.DataVisualization.Charting
Imports ArchiOffice.AOCulture
Public Class HumanResources
    Inherits System.Web.UI.Page
    Private sqlNative As SQLNative
    ''' <summary>
    ''' Holds the chart definition rows: one row per series label, with that label's SQL text in the
    ''' third column.
    ''' </summary>
    Dim f_dt As DataTable = Nothing
    Dim f_sql As String = ""
    ''' <summary>
    ''' The chart is rebuilt on every request, postbacks included, because nothing is drawn anywhere
    ''' else.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        fp_BuildHoursChart()

    End Sub

    Private Function fp_BuildHoursChart()
        sqlNative = New SQLNative()
        Dim myfilters As ChartFilters = New ChartFilters()
        ' The saved filters for this chart id supply the date range, users, departments, charge
        ' status and the active-project and current-month flags used below.
        Dim filters As chartRTFilters = myfilters.LoadFilterData("8F517A2F-664D-493F-8126-39B14DEEB9BE")
        Dim sdr As SqlClient.SqlDataReader
        Try
            ' ToUpper makes the flavor check case-insensitive; any other flavor leaves the chart
            ' with no series.
            If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper() = "ENTERPRISE" Then
                ' Definitions are queried only on the first request and cached under a Session
                ' key, so later postbacks in the same session reuse them without a database trip.
                If Me.Page.IsPostBack = False Then
                    f_sql = "SELECT chart.chart_id,chart.chart_name,chart_series.series_sql_query,chart_series.series_label from chart INNER JOIN chart_series ON chart.chart_id=chart_series.chart_id " &
                        "WHERE chart.chart_id='8F517A2F-664D-493F-8126-39B14DEEB9BE' ORDER By chart_name ASC;"
                    f_dt = gf_GetDataTable2(Session("cnGlobal"), f_sql)
                    Session("dt_HRs") = f_dt
                End If

                If Session("dt_HRs") IsNot Nothing Then
                    ' With no definition rows there is nothing to query, so the chart is left
                    ' empty.
                    If DirectCast(Session("dt_HRs"), DataTable).Rows.Count = 0 Then
                        Exit Function
                    End If
                    f_dt = DirectCast(Session("dt_HRs"), DataTable)
                    Dim series1 As System.Web.UI.DataVisualization.Charting.Series = New System.Web.UI.DataVisualization.Charting.Series
                    Dim series2 As System.Web.UI.DataVisualization.Charting.Series = New System.Web.UI.DataVisualization.Charting.Series
                    Dim series3 As System.Web.UI.DataVisualization.Charting.Series = New System.Web.UI.DataVisualization.Charting.Series
                    series1.LegendText = "Charge"
                    series1.ChartType = DataVisualization.Charting.SeriesChartType.Column
                    series1.Color = System.Drawing.ColorTranslator.FromHtml("#2F9143")
                    series1.BackSecondaryColor = System.Drawing.ColorTranslator.FromHtml("#96C440")
                    series1.BackGradientStyle = DataVisualization.Charting.GradientStyle.TopBottom
                    series2.LegendText = "No Charge"

                    series2.Color = System.Drawing.Color.Red
                    series2.ChartType = DataVisualization.Charting.SeriesChartType.Column

                    series3.LegendText = "Internal"
                    series3.ChartType = DataVisualization.Charting.SeriesChartType.Column
                    series3.Color = System.Drawing.ColorTranslator.FromHtml("#3D89C8")
                    series3.BackSecondaryColor = System.Drawing.ColorTranslator.FromHtml("#28AAE6")
                    series3.BackGradientStyle = DataVisualization.Charting.GradientStyle.TopBottom

                    ' ItemArray(2) is series_sql_query by the order of the SELECT above. If a
                    ' label has no row, Select returns an empty array and (0) throws, which ends
                    ' the build in the Catch.
                    Dim strQuery = f_dt.Select("series_label='UnionQuery'")(0).ItemArray(2).ToString()
                    Dim strSeries1 = f_dt.Select("series_label='Charge'")(0).ItemArray(2).ToString()
                    Dim strSeries2 = f_dt.Select("series_label='No Charge'")(0).ItemArray(2).ToString()
                    Dim strSeries3 = f_dt.Select("series_label='Internal'")(0).ItemArray(2).ToString()

                    Dim strFilterParam = "WHERE"
                    ' Filters apply when the post came from btnSaveFilters or when saved filters
                    ' exist; otherwise the default one-year window below is used.
                    If ((Request(postEventSourceID) IsNot Nothing AndAlso Request(postEventSourceID).Equals("btnSaveFilters")) OrElse filters.hasFilters = True) Then
                        If filters.fromDate IsNot Nothing AndAlso filters.toDate IsNot Nothing AndAlso filters.fromDate.ToString() <> "" AndAlso filters.toDate.ToString() <> "" Then
                            ' Replace rewrites every uppercase "WHERE" in each stored text. Each
                            ' filter is inserted right after WHERE, so later filters come first.
                            ' Date then users gives "WHERE TE.User_ID IN(...) AND TE.Slip_Date
                            ' BETWEEN ... AND <original condition>".
                            strFilterParam = "WHERE TE.Slip_Date BETWEEN '" & CStr(gf_ConvertToSystemDate(filters.fromDate)) & "' AND '" & CStr(gf_ConvertToSystemDate(filters.toDate)) & "' AND "
                            strSeries1 = strSeries1.Replace("WHERE", strFilterParam)
                            strSeries2 = strSeries2.Replace("WHERE", strFilterParam)
                            strQuery = strQuery.Replace("WHERE", strFilterParam)
                            strSeries3 = strSeries3.Replace("WHERE", strFilterParam)

                        End If
                        If filters.listUsers IsNot Nothing Then
                            Dim str = ""
                            ' Builds a quoted, comma-separated list with single quotes doubled:
                            ' users a and o'b give 'a','o''b'. An empty list leaves "IN( )".
                            For Each user As String In filters.listUsers
                                If str = "" Then
                                    str = str & "'" & Replace(user, "'", "''") & "'"
                                Else
                                    str = str & ",'" & Replace(user, "'", "''") & "'"
                                End If
                            Next
                            strFilterParam = "WHERE TE.User_ID  IN(" & str & " ) AND "
                            strQuery = strQuery.Replace("WHERE", strFilterParam)
                            strSeries1 = strSeries1.Replace("WHERE", strFilterParam)
                            strSeries2 = strSeries2.Replace("WHERE", strFilterParam)
                            strSeries3 = strSeries3.Replace("WHERE", strFilterParam)
                        End If
                        If filters.listDepartment IsNot Nothing Then
                            Dim str = ""
                            For Each Department In filters.listDepartment
                                If str = "" Then
                                    str = str & "'" & Replace(Department, "'", "''") & "'"
                                Else
                                    str = str & ",'" & Replace(Department, "'", "''") & "'"
                                End If
                            Next
                            strFilterParam = "WHERE  P.department  IN(" & str & " ) AND "
                            strQuery = strQuery.Replace("WHERE", strFilterParam)
                            strSeries1 = strSeries1.Replace("WHERE", strFilterParam)
                            strSeries2 = strSeries2.Replace("WHERE", strFilterParam)
                            strSeries3 = strSeries3.Replace("WHERE", strFilterParam)
                        End If
                        ' Clears the series already on the chart so the three new ones are not
                        ' appended after them.
                        series1.Points.Clear()
                        series2.Points.Clear()
                        series3.Points.Clear()
                        chart_Hrs.Series.Clear()
                    Else
                        'no filters, need to load current year by default.
                        strFilterParam = "WHERE TE.Slip_Date BETWEEN '" & CStr(gf_ConvertToSystemDate(DateAdd(Microsoft.VisualBasic.DateInterval.Year, -1, Microsoft.VisualBasic.Today))) & "' AND '" & CStr(gf_ConvertToSystemDate(Microsoft.VisualBasic.Today)) & "' AND "
                        strQuery = strQuery.Replace("WHERE", strFilterParam)
                        strSeries1 = strSeries1.Replace("WHERE", strFilterParam)
                        strSeries2 = strSeries2.Replace("WHERE", strFilterParam)
                        strSeries3 = strSeries3.Replace("WHERE", strFilterParam)

                    End If

                    If filters.activeProjects Then
                        ' This swaps WHERE for a join on the session user's project memberships
                        ' followed by WHERE P.Status = 'Active'. The join therefore sits before
                        ' every condition added earlier, and each one still ends with AND.
                        strFilterParam = " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Replace(CStr(Session("gs_user_id")), "'", "''") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND "
                        strQuery = strQuery.Replace("WHERE", strFilterParam)
                        strSeries1 = strSeries1.Replace("WHERE", strFilterParam)
                        strSeries2 = strSeries2.Replace("WHERE", strFilterParam)
                        strSeries3 = strSeries3.Replace("WHERE", strFilterParam)
                    End If

                    If filters.excludeCurrMonth Then
                        ' Both sides use unpadded month-year text, so month 3 compares as "3-"
                        ' followed by the four-digit year on both the SQL and the .NET side.
                        strFilterParam = "WHERE CONVERT(varchar(100), MONTH(te.slip_date))+'-'+  Convert(varchar(100),YEAR(te.slip_date))  <> '" & System.DateTime.Now.Month & "-" & System.DateTime.Now.Year() & "' AND "
                        strQuery = strQuery.Replace("WHERE", strFilterParam)
                        strSeries1 = strSeries1.Replace("WHERE", strFilterParam)
                        strSeries2 = strSeries2.Replace("WHERE", strFilterParam)
                        strSeries3 = strSeries3.Replace("WHERE", strFilterParam)
                    End If

                    ' The month query defines the X categories and their order for all three
                    ' series.
                    Dim dt_Months As DataTable = gf_GetDataTable2(Session("cnGlobal"), strQuery)

                    ' Every series gets a zero point per month in the same order, so a row index
                    ' in dt_Months equals a point index; months with no hours stay at zero.
                    For i = 0 To dt_Months.Rows.Count - 1
                        series1.Points.AddXY(dt_Months.Rows(i)("MyMonthName"), 0)
                        series2.Points.AddXY(dt_Months.Rows(i)("MyMonthName"), 0)
                        series3.Points.AddXY(dt_Months.Rows(i)("MyMonthName"), 0)
                    Next

                    ' Charge hours are fetched only when the charge status is Charge or All;
                    ' otherwise its points stay zero.
                    If filters.chargeStatus = chartRTFilters.ChargeCats.Charge OrElse filters.chargeStatus = chartRTFilters.ChargeCats.All Then
                        sdr = sqlNative.ExecuteSqlReader(strSeries1)
                        While sdr.Read()
                            ' Finds the dt_Months row with the same month name to get the point
                            ' index. A month returned here but absent from dt_Months throws and
                            ' ends the build.
                            Dim indx As Integer = dt_Months.Rows.IndexOf(dt_Months.Select("MyMonthName='" & sdr("MyMonthName") & "'")(0))
                            series1.Points(indx).SetValueY(sdr("Hours"))
                            series1.Points(indx).ToolTip = CStr(sdr("Hours"))
                        End While
                        sdr.Close()
                    End If

                    If (filters.chargeStatus = chartRTFilters.ChargeCats.NoCharge OrElse filters.chargeStatus = chartRTFilters.ChargeCats.All) Then
                        sdr = sqlNative.ExecuteSqlReader(strSeries2)
                        While sdr.Read()
                            Dim indx As Integer = dt_Months.Rows.IndexOf(dt_Months.Select("MyMonthName='" & sdr("MyMonthName") & "'")(0))
                            series2.Points(indx).SetValueY(sdr("Hours"))
                            series2.Points(indx).ToolTip = CStr(sdr("Hours"))
                        End While
                        sdr.Close()
                    End If


                    ' The Internal series is queried whatever the charge status is, and it takes
                    ' its values from the FEES column.
                    sdr = sqlNative.ExecuteSqlReader(strSeries3)
                    While sdr.Read()
                        Dim indx As Integer = dt_Months.Rows.IndexOf(dt_Months.Select("MyMonthName='" & sdr("MyMonthName") & "'")(0))
                        series3.Points(indx).SetValueY(sdr("FEES"))
                        series3.Points(indx).ToolTip = CStr(sdr("FEES"))
                    End While
                    sdr.Close()
                    ' The series are added only after all three readers finish, so a failure
                    ' earlier leaves the chart without them.
                    chart_Hrs.Series.Add(series1)
                    chart_Hrs.Series.Add(series2)
                    chart_Hrs.Series.Add(series3)
                    chart_Hrs.ChartAreas("chartArea").AxisX.Title = "Month/Year"
                    chart_Hrs.ChartAreas("chartArea").AxisY.Title = "Hours"
                    chart_Hrs.ChartAreas("chartArea").AxisX.MajorGrid.Enabled = False
                End If
            End If
        Catch ex As Exception
            ' sdr is only set once a reader is opened; closing it here frees the connection's
            ' reader after a failure partway through a loop.
            If Not sdr Is Nothing Then
                sdr.Close()
            End If
        End Try
    End Function
End Class
