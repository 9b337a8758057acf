Imports System.Drawing
Imports System.Web
Imports System.Web.UI

''' <summary>
''' Builds a stacked-column accounts receivable chart with four age buckets. Each bucket's SQL query
''' comes from a chart_series row. Saved filters can narrow the queries by splicing text into them.
''' The X axis title shows the sum of invoice_remaining over finalized invoices, under the same
''' filters.
''' </summary>
Public Class AccountsReceivable
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Recreated on every call of the chart builder and used only to run the four bucket queries.
    ''' </summary>
    Private sqlNative As SQLNative

    ''' <summary>
    ''' Filled only on the first, non-postback load, then copied into ViewState("dt_AR"). The
    ''' Finally block resets it, so postbacks read the chart definition from ViewState instead.
    ''' </summary>
    Private f_dt As DataTable = Nothing
    Private f_sql As String = ""
    ''' <summary>
    ''' The chart is rebuilt on every request, postbacks included, because the series objects are
    ''' created anew inside the builder each time.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        fp_BuildAccountsRecievableChart()

    End Sub

    ''' <summary>
    ''' Every path returns Nothing, so callers get no value back; the work is done as side effects
    ''' on AR_Chart. The steps run in a fixed order: load the definition, copy the four stored
    ''' queries into ViewState, splice in the filter clauses, run each query into its own series,
    ''' then compute the total for the axis title.
    ''' </summary>
    Private Function fp_BuildAccountsRecievableChart()
        ' The readers are declared outside Try so that Finally can close whichever ones were
        ' opened if a later query throws partway through.
        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim dr0 As SqlClient.SqlDataReader = Nothing
        Dim dr1 As SqlClient.SqlDataReader = Nothing
        Dim dr2 As SqlClient.SqlDataReader = Nothing

        sqlNative = New SQLNative
        Dim chartFilters As New ChartFilters
        Dim filters As chartRTFilters
        ' Filters are loaded on every request for the same chart id used in the definition query
        ' below. Together with the save-filters postback check, they decide whether any clauses
        ' are spliced in.
        filters = chartFilters.LoadFilterData("3B3B98B5-875A-40C0-8699-CFB5E29BA0A7")
        Try
            If Not Page.IsPostBack Then

                ' Each returned row holds a complete SQL query in column index 2
                ' (series_sql_query) and a series_label that identifies its bucket.
                f_sql = "SELECT chart.chart_id,chart.chart_name,chart_series.series_sql_query,chart_series.series_label from chart " & _
                 "INNER JOIN chart_series ON chart.chart_id=chart_series.chart_id " & _
                 "WHERE chart.chart_id='3B3B98B5-875A-40C0-8699-CFB5E29BA0A7' ORDER By chart_name ASC;"

                f_dt = mdlData.gf_GetDataTable2(CType(Session("cnGlobal"), SqlClient.SqlConnection), f_sql)
                ViewState("dt_AR") = f_dt
            End If

            ' With no stored definition, the method stops before any series, points or title are
            ' set.
            If ViewState("dt_AR") Is Nothing Then
                Return Nothing
            End If

            If CType(ViewState("dt_AR"), DataTable).Rows.Count = 0 Then
                Return Nothing
            End If


            ' There is one series per age bucket. Each series gets a nonzero value only at its own
            ' x-position, so every stacked column shows a single color.
            Dim _morethan_thirty As New DataVisualization.Charting.Series
            Dim _morethan_sixty As New DataVisualization.Charting.Series
            Dim _morethan_ninety As New DataVisualization.Charting.Series
            Dim _morethan_TotaltoLastNinety As New DataVisualization.Charting.Series

            ' Collects the same filter conditions as the bucket queries, but for the total query
            ' on invoice I. It starts as a bare "WHERE", so an unchanged value at the end means no
            ' filter was applied.
            Dim where As String = "WHERE"

            'SERIES COLORS
            _morethan_thirty.LegendText = "0-30"
            _morethan_thirty.Color = ColorTranslator.FromHtml("#2F9143")
            _morethan_thirty.ChartType = UI.DataVisualization.Charting.SeriesChartType.StackedColumn
            _morethan_thirty.BackSecondaryColor = ColorTranslator.FromHtml("#96C440")
            _morethan_thirty.BackGradientStyle = UI.DataVisualization.Charting.GradientStyle.TopBottom

            _morethan_sixty.LegendText = "31-60"
            _morethan_sixty.Color = ColorTranslator.FromHtml("#3D89C8")
            _morethan_sixty.ChartType = UI.DataVisualization.Charting.SeriesChartType.StackedColumn
            _morethan_sixty.BackSecondaryColor = ColorTranslator.FromHtml("#28AAE6")
            _morethan_sixty.BackGradientStyle = UI.DataVisualization.Charting.GradientStyle.TopBottom

            _morethan_ninety.LegendText = "61-90"
            _morethan_ninety.Color = ColorTranslator.FromHtml("#E46E17")
            _morethan_ninety.ChartType = UI.DataVisualization.Charting.SeriesChartType.StackedColumn
            _morethan_ninety.BackSecondaryColor = System.Drawing.Color.SandyBrown
            _morethan_ninety.BackGradientStyle = UI.DataVisualization.Charting.GradientStyle.TopBottom

            _morethan_TotaltoLastNinety.LegendText = ">90"
            _morethan_TotaltoLastNinety.Color = ColorTranslator.FromHtml("#EF3124")
            _morethan_TotaltoLastNinety.ChartType = UI.DataVisualization.Charting.SeriesChartType.StackedColumn
            _morethan_TotaltoLastNinety.BorderWidth = 5

            ' Picks the query text by label, where ItemArray(2) is series_sql_query; the first
            ' bucket's label is 'Current' even though its legend reads 0-30. If a label is
            ' missing, Select returns an empty array, (0) throws, and the Catch leaves the chart
            ' without series. These keys are re-read from dt_AR on every request, so spliced
            ' clauses never pile up across postbacks.
            ViewState("Current") = CType(ViewState("dt_AR"), DataTable).Select("series_label='Current'")(0).ItemArray(2).ToString
            ViewState("31-60") = CType(ViewState("dt_AR"), DataTable).Select("series_label='31-60'")(0).ItemArray(2).ToString
            ViewState("61-90") = CType(ViewState("dt_AR"), DataTable).Select("series_label='61-90'")(0).ItemArray(2).ToString
            ViewState(">90") = CType(ViewState("dt_AR"), DataTable).Select("series_label='>90'")(0).ItemArray(2).ToString

            ' Filtering runs when the postback came from btnSaveFilters or when saved filters
            ' exist.
            If (Request(postEventSourceID) IsNot Nothing AndAlso Request(postEventSourceID).Equals("btnSaveFilters")) OrElse (filters.hasFilters = True) Then
                ' Each filter uses the case-sensitive String.Replace on "WHERE", so it hits every
                ' uppercase WHERE in a stored query and skips lowercase ones. Because every
                ' insertion starts with WHERE and ends with "AND ", later filters go in front of
                ' earlier ones. For example, "... WHERE x" becomes "... WHERE I.invoice_date
                ' BETWEEN 'a' AND 'b' AND x".
                If filters.fromDate IsNot Nothing AndAlso filters.toDate IsNot Nothing AndAlso filters.fromDate.ToString <> "" AndAlso filters.toDate.ToString <> "" Then

                    ViewState("Current") = ViewState("Current").ToString.Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(filters.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(filters.toDate) & "' AND ")
                    ViewState("31-60") = ViewState("31-60").ToString.Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(filters.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(filters.toDate) & "' AND ")
                    ViewState("61-90") = ViewState("61-90").ToString.Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(filters.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(filters.toDate) & "' AND ")
                    ViewState(">90") = ViewState(">90").ToString.Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(filters.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(filters.toDate) & "' AND ")
                    where = where.Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(filters.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(filters.toDate) & "' AND ")

                End If

                If filters.excludeCurrMonth = True Then


                    ' Drops invoices whose unpadded month-year string matches today's on the web
                    ' server clock. For month 3 of year Y, the comparison is against '3-Y';
                    ' MONTH() is unpadded on the SQL side too, so both sides match in form.
                    ViewState("Current") = ViewState("Current").ToString.Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(I.invoice_date))+'-'+  Convert(varchar(100),YEAR(I.invoice_date))  <> '" & DateTime.Now.Month & "-" & DateTime.Now.Year & "' AND ")
                    ViewState("31-60") = ViewState("31-60").ToString.Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(I.invoice_date))+'-'+  Convert(varchar(100),YEAR(I.invoice_date))  <> '" & DateTime.Now.Month & "-" & DateTime.Now.Year & "' AND ")
                    ViewState("61-90") = ViewState("61-90").ToString.Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(I.invoice_date))+'-'+  Convert(varchar(100),YEAR(I.invoice_date))  <> '" & DateTime.Now.Month & "-" & DateTime.Now.Year & "' AND ")
                    ViewState(">90") = ViewState(">90").ToString.Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(I.invoice_date))+'-'+  Convert(varchar(100),YEAR(I.invoice_date))  <> '" & DateTime.Now.Month & "-" & DateTime.Now.Year & "' AND ")
                    where = where.Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(I.invoice_date))+'-'+  Convert(varchar(100),YEAR(I.invoice_date))  <> '" & DateTime.Now.Month & "-" & DateTime.Now.Year & "' AND ")
                End If
                ' Builds a quoted, comma-separated list and doubles any embedded single quotes.
                ' For example, {"A", "O'B"} becomes 'A','O''B'.
                If filters.listPrincipal IsNot Nothing Then
                    Dim memberList As String = ""
                    For Each principal As String In filters.listPrincipal
                        If memberList = "" Then
                            memberList = memberList & "'" & Replace(principal, "'", "''") & "'"
                        Else
                            memberList = memberList & ",'" & Replace(principal, "'", "''") & "'"
                        End If
                    Next
                    ViewState("Current") = ViewState("Current").ToString.Replace("WHERE", "WHERE  p.principle_id  IN(" & memberList & " ) AND ")
                    ViewState("31-60") = ViewState("31-60").ToString.Replace("WHERE", "WHERE  p.principle_id  IN(" & memberList & " ) AND ")
                    ViewState("61-90") = ViewState("61-90").ToString.Replace("WHERE", "WHERE  p.principle_id  IN(" & memberList & " ) AND ")
                    ViewState(">90") = ViewState(">90").ToString.Replace("WHERE", "WHERE  p.principle_id  IN(" & memberList & " ) AND ")
                    where = where.Replace("WHERE", "left join project p on p.project_id=i.project_id WHERE  p.principle_id  IN(" & memberList & " ) AND ")
                End If

                If filters.listDepartment IsNot Nothing Then
                    Dim memberList As String = ""
                    For Each department As String In filters.listDepartment
                        If memberList = "" Then
                            memberList = memberList & "'" & Replace(department, "'", "''") & "'"
                        Else
                            memberList = memberList & ",'" & Replace(department, "'", "''") & "'"
                        End If
                    Next
                    ViewState("Current") = ViewState("Current").ToString.Replace("WHERE", "WHERE  P.department  IN(" & memberList & " ) AND ")
                    ViewState("31-60") = ViewState("31-60").ToString.Replace("WHERE", "WHERE  P.department  IN(" & memberList & " ) AND ")
                    ViewState("61-90") = ViewState("61-90").ToString.Replace("WHERE", "WHERE  P.department  IN(" & memberList & " ) AND ")
                    ViewState(">90") = ViewState(">90").ToString.Replace("WHERE", "WHERE  P.department  IN(" & memberList & " ) AND ")
                    ' The join is added here only if the principal block has not already added it.
                    ' Each later guard checks just the filters whose blocks run earlier, so
                    ' reordering the blocks means updating these guards.
                    If filters.listPrincipal IsNot Nothing Then
                        where = where.Replace("WHERE", "WHERE  P.department  IN(" & memberList & " ) AND ")
                    Else
                        where = where.Replace("WHERE", " left join project p on p.project_id=i.project_id WHERE  P.department  IN(" & memberList & " ) AND ")
                    End If

                End If

                If filters.activeProjects = True Then

                    ' Puts an inner join before WHERE that keeps only projects where the session
                    ' user is a member, then adds the Active status condition. Later filters then
                    ' match the WHERE inside this inserted text, so their conditions still land
                    ' after the join.
                    ViewState("Current") = ViewState("Current").ToString.Replace("WHERE", "  INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                    ViewState("31-60") = ViewState("31-60").ToString.Replace("WHERE", "  INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                    ViewState("61-90") = ViewState("61-90").ToString.Replace("WHERE", "  INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                    ViewState(">90") = ViewState(">90").ToString.Replace("WHERE", "  INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                    ' An earlier principal or department filter has already joined project p, so
                    ' only the member join and status condition are needed here.
                    If filters.listPrincipal IsNot Nothing OrElse filters.listDepartment IsNot Nothing Then
                        where = where.Replace("WHERE", "  INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                    Else
                        where = where.Replace("WHERE", " left join project p on p.project_id=i.project_id  INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                    End If
                End If

                ' The leader list is built with the same quoting as the principal and department
                ' lists.
                If filters.listLeader IsNot Nothing Then
                    Dim memberList As String = ""
                    For Each leader As String In filters.listLeader
                        If memberList = "" Then
                            memberList = memberList & "'" & Replace(leader, "'", "''") & "'"
                        Else
                            memberList = memberList & ",'" & Replace(leader, "'", "''") & "'"
                        End If
                    Next
                    ViewState("Current") = ViewState("Current").ToString.Replace("WHERE", "WHERE  P.project_leader_id  IN(" & memberList & " ) AND ")
                    ViewState("31-60") = ViewState("31-60").ToString.Replace("WHERE", "WHERE  P.project_leader_id  IN(" & memberList & " ) AND ")
                    ViewState("61-90") = ViewState("61-90").ToString.Replace("WHERE", "WHERE  P.project_leader_id  IN(" & memberList & " ) AND ")
                    ViewState(">90") = ViewState(">90").ToString.Replace("WHERE", "WHERE  P.project_leader_id  IN(" & memberList & " ) AND ")
                    ' Any of the three earlier project-based filters means project p is already
                    ' joined in the total query.
                    If filters.listPrincipal IsNot Nothing OrElse filters.listDepartment IsNot Nothing OrElse filters.activeProjects = True Then
                        where = where.Replace("WHERE", "WHERE  P.project_leader_id  IN(" & memberList & " ) AND ")
                    Else
                        where = where.Replace("WHERE", " left join project p on p.project_id=i.project_id WHERE  P.project_leader_id  IN(" & memberList & " ) AND ")
                    End If


                End If
                ' Runs only on the filtered path. It empties the chart's series collection so that
                ' the four series added below are the only ones present.
                _morethan_thirty.Points.Clear()
                _morethan_sixty.Points.Clear()
                _morethan_ninety.Points.Clear()
                _morethan_TotaltoLastNinety.Points.Clear()
                AR_Chart.Series.Clear()
            End If

            ' These are the four x categories. Every series gets a zero point at each of them so
            ' all columns share the same x positions; each bucket query then sets only its own
            ' index, 0 to 3.
            Dim _xValues As New ArrayList
            _xValues.Add("0-30")
            _xValues.Add("31-60")
            _xValues.Add("61-90")
            _xValues.Add(">90")

            For i = 0 To _xValues.Count - 1
                'ADD X VALUES
                _morethan_thirty.Points.AddXY(_xValues(i), 0)
                _morethan_sixty.Points.AddXY(_xValues(i), 0)
                _morethan_ninety.Points.AddXY(_xValues(i), 0)
                _morethan_TotaltoLastNinety.Points.AddXY(_xValues(i), 0)
            Next

            ' The loop reads every returned row, so if a query returns several rows, the last
            ' TOTAL wins. Each reader is closed before the next query runs.
            dr = sqlNative.ExecuteSqlReader(ViewState("Current"))

            While dr.Read()
                ' TOTAL must be a column of each stored query. The tooltip shows the value in
                ' currency format with two decimals.
                _morethan_thirty.Points(0).SetValueY(dr("TOTAL"))
                _morethan_thirty.Points(0).ToolTip = AOCulture.gf_ApplyCurrencyFormat(dr("TOTAL"), 2)
            End While
            dr.Close()

            dr0 = sqlNative.ExecuteSqlReader(ViewState("31-60"))
            While dr0.Read()
                _morethan_sixty.Points(1).SetValueY(dr0("TOTAL"))
                _morethan_sixty.Points(1).ToolTip = AOCulture.gf_ApplyCurrencyFormat(dr0("TOTAL"), 2)
            End While
            dr0.Close()

            dr1 = sqlNative.ExecuteSqlReader(ViewState("61-90"))
            While dr1.Read()
                _morethan_ninety.Points(2).SetValueY(dr1("TOTAL"))
                _morethan_ninety.Points(2).ToolTip = AOCulture.gf_ApplyCurrencyFormat(dr1("TOTAL"), 2)
            End While
            dr1.Close()

            dr2 = sqlNative.ExecuteSqlReader(ViewState(">90"))
            While dr2.Read()
                _morethan_TotaltoLastNinety.Points(3).SetValueY(dr2("TOTAL"))
                _morethan_TotaltoLastNinety.Points(3).ToolTip = AOCulture.gf_ApplyCurrencyFormat(dr2("TOTAL"), 2)
            End While
            dr2.Close()

            ' The order in which series are added sets both the stacking order and the legend
            ' order.
            AR_Chart.Series.Add(_morethan_thirty)
            AR_Chart.Series.Add(_morethan_sixty)
            AR_Chart.Series.Add(_morethan_ninety)
            AR_Chart.Series.Add(_morethan_TotaltoLastNinety)

            ' With no filters, the clause becomes "where flag_finalized=1". With a date filter, it
            ' becomes "WHERE I.invoice_date BETWEEN 'a' AND 'b' AND   flag_finalized=1", so the
            ' trailing AND left by the last insertion is completed here.
            If where = "WHERE" Then
                where = "where flag_finalized=1"
            Else
                where = where & "  flag_finalized=1"
            End If


            ' The CASE turns a NULL SUM into 0 when no finalized invoice matches, and the total is
            ' rounded to two places.
            Dim totalTitleAR As String = mdlData.gf_ExecuteQueryScalar("SELECT CASE WHEN ROUND(SUM(invoice_remaining),2) IS NULL THEN 0 ELSE ROUND(SUM(invoice_remaining),2) END AS TOTAL FROM invoice I  " & where, CType(Session("cnGlobal"), SqlClient.SqlConnection))
            ' Any non-numeric result from the scalar helper is replaced by "0" so the currency
            ' formatter always receives a number.
            If Not IsNumeric(totalTitleAR) Then
                totalTitleAR = "0"
            End If

            totalTitleAR = AOCulture.gf_ApplyCurrencyFormat(totalTitleAR, 2)

            ' "chartArea" must match the chart area name declared for AR_Chart.
            AR_Chart.ChartAreas("chartArea").AxisX.Title = "Total Receivables: " & totalTitleAR
            AR_Chart.ChartAreas("chartArea").AxisY.Title = AOCulture.gf_getCurrencySymbol() & " Invoiced"

            AR_Chart.ChartAreas("chartArea").AxisX.MajorGrid.Enabled = False

        Catch ex As Exception
            ' Errors are only traced; the page renders whatever chart state had been reached
            ' before the failure.
            System.Diagnostics.Trace.TraceError(ex.ToString())
        Finally
            ' Readers are closed again in case an exception skipped their inline Close. Calling
            ' Close on an already closed SqlDataReader has no effect.
            f_dt = Nothing
            If dr IsNot Nothing Then dr.Close()
            If dr0 IsNot Nothing Then dr0.Close()
            If dr1 IsNot Nothing Then dr1.Close()
            If dr2 IsNot Nothing Then dr2.Close()

        End Try
    End Function

End Class
