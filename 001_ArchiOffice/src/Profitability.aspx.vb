Imports Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Web.UI.DataVisualization.Charting
Imports ArchiOffice.AOCulture
''' <summary>
''' Builds a monthly profitability chart with three series: gross, cost, and profit as gross minus
''' cost. The SQL for each series is stored in chart definition tables. On the first load the page
''' reads this chart's series rows into a DataTable kept in ViewState, so postbacks reuse it without
''' another lookup. Each request copies the Gross, Cost and UnionQuery text out of that table and
''' rewrites their WHERE clauses. It uses the saved filters when they apply and a last-year date
''' range otherwise. The union query sets the month labels and their order, the gross and cost
''' readers fill values into those slots, and profit is derived point by point.
''' </summary>
Public Class Profitability
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Created anew on each build and used only to run the gross and cost queries as readers.
    ''' </summary>
    Private nativeSql As SQLNative




    ''' <summary>
    ''' Holds the chart definition rows only until they are stored in ViewState, and is reset to
    ''' Nothing on both the normal and the error path.
    ''' </summary>
    Private f_dt As DataTable = Nothing
    Private f_sql As String = ""

    ''' <summary>
    ''' Runs on every request, postbacks included, so the chart is rebuilt each time from the
    ''' ViewState copy of the definitions.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.fp_BuildProfitabilityChart()
    End Sub

    ''' <summary>
    ''' Declared as a Function but returns nothing. All work happens through side effects on
    ''' Profitability_Chart and ViewState.
    ''' </summary>
    Private Function fp_BuildProfitabilityChart()
        ' The readers are declared outside the Try so that Finally can close them even when an
        ' exception stops reading partway.
        Dim dr As SqlDataReader = Nothing
        Dim drGross As SqlDataReader = Nothing
        Dim drCost As SqlDataReader = Nothing
        nativeSql = New SQLNative

        Dim _chartFilters As chartRTFilters
        Dim _filtersObj As New ChartFilters

        ' Loads the saved filters for the same chart id that the definition query below selects,
        ' so the filters and the queries refer to one chart.
        _chartFilters = _filtersObj.LoadFilterData("969EA518-5D3C-4FC1-AAF7-629D435A1206")


        Try

            ''STEP 1: PREPARE chart based on datatable from DB

            Dim serie As Series
            Dim serie2 As Series
            Dim serie3 As Series

            'to load chart once after postbacks
            If Not (Page.IsPostBack) Then
                'Query from DB
                Me.f_sql = "SELECT chart.chart_id,chart.chart_name,chart_series.series_sql_query,chart_series.series_label from chart INNER JOIN chart_series ON chart.chart_id=chart_series.chart_id WHERE chart.chart_id='" & "969EA518-5D3C-4FC1-AAF7-629D435A1206" & "' ORDER By chart_name ASC;"

                ' The columns come back in SELECT order, so index 2 of each row is
                ' series_sql_query. The Select calls below rely on this.
                f_dt = gf_GetDataTable2(Session("cnGlobal"), f_sql)

                ' Kept in ViewState so that postbacks skip the definition query. Only this table
                ' persists, not the rewritten SQL.
                ViewState("dt_Profit") = f_dt
            End If


            ' With no definition rows, Exit Try skips the whole build and Finally still runs.
            If ViewState("dt_Profit") Is Nothing OrElse CType(ViewState("dt_Profit"), DataTable).Rows.Count = 0 Then
                Exit Try
            End If


            ''STEP 3: DECLARE series
            serie = New Series
            serie2 = New Series
            serie3 = New Series


            ''STEP 4: APPLY series properties
            serie.LegendText = "Gross"
            serie.ChartType = SeriesChartType.Column
            serie.Color = ColorTranslator.FromHtml("#2F9143")
            serie.BackSecondaryColor = ColorTranslator.FromHtml("#96C440")
            serie.BackGradientStyle = GradientStyle.TopBottom


            serie2.LegendText = "Cost"
            serie2.Color = Color.Red
            serie2.ChartType = SeriesChartType.Column

            serie3.LegendText = "Profit"
            serie3.Color = ColorTranslator.FromHtml("#3D89C8")
            ' The profit series is a thick line drawn over the gross and cost columns.
            serie3.ChartType = SeriesChartType.Line
            serie3.BorderWidth = 5

            ' Each request re-reads the query text from the stored table, so filter conditions
            ' added below never pile up across postbacks. If no row has the label, indexing (0)
            ' throws and the Catch handles it.
            ViewState("FullQueryGross") = CType(ViewState("dt_Profit"), DataTable).Select("series_label='Gross'")(0).ItemArray(2).ToString()

            ViewState("FullQueryCost") = CType(ViewState("dt_Profit"), DataTable).Select("series_label='Cost'")(0).ItemArray(2).ToString()

            ViewState("Unionquery") = CType(ViewState("dt_Profit"), DataTable).Select("series_label='UnionQuery'")(0).ItemArray(2).ToString()


            ' The filter path is taken when the postback came from btnSaveFilters or when saved
            ' filters exist. Otherwise the default last-year range is used.
            If (Not Request(postEventSourceID) Is Nothing AndAlso Request(postEventSourceID).Equals("btnSaveFilters")) OrElse _chartFilters.hasFilters Then

                'ReceiveDate
                If _chartFilters.fromDate IsNot Nothing AndAlso _chartFilters.toDate IsNot Nothing AndAlso _chartFilters.fromDate.ToString() <> "" AndAlso _chartFilters.toDate.ToString() <> "" Then

                    ' String.Replace changes every "WHERE" in one pass without rescanning the
                    ' inserted text. Each WHERE clause in the gross and cost queries therefore
                    ' gets the condition once.
                    ViewState("FullQueryGross") = ViewState("FullQueryGross").ToString().Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & gf_ConvertToSystemDate(_chartFilters.fromDate) & "' AND '" & gf_ConvertToSystemDate(_chartFilters.toDate) & "' AND ")

                    ViewState("FullQueryCost") = ViewState("FullQueryCost").ToString().Replace("WHERE", "WHERE TE.slip_date BETWEEN '" & gf_ConvertToSystemDate(_chartFilters.fromDate) & "' AND '" & gf_ConvertToSystemDate(_chartFilters.toDate) & "' AND ")

                    ' For the union query the replacement targets the two exact clause prefixes.
                    ' This puts invoice_date only on the invoice part and slip_date only on the
                    ' time entry part.
                    ViewState("Unionquery") = ViewState("Unionquery").ToString().Replace("WHERE  I.ol_client_id = 1 AND", "WHERE  I.ol_client_id = 1 AND I.invoice_date BETWEEN '" & gf_ConvertToSystemDate(_chartFilters.fromDate) & "' AND '" & gf_ConvertToSystemDate(_chartFilters.toDate) & "'  AND ").Replace("WHERE TE.ol_client_id = 1 AND", "WHERE TE.ol_client_id = 1 AND  TE.slip_date BETWEEN '" & gf_ConvertToSystemDate(_chartFilters.fromDate) & "' AND '" & gf_ConvertToSystemDate(_chartFilters.toDate) & "' AND ")
                End If

                'ExcludeCurrentMonth
                If _chartFilters.excludeCurrMonth Then
                    ' Compares "month-year" strings with no leading zeros on either side. Month 3
                    ' gives '3-' followed by the year, both from MONTH() in SQL and from Now.Month
                    ' here.
                    ViewState("FullQueryGross") = ViewState("FullQueryGross").ToString().Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(I.invoice_date))+'-'+  Convert(varchar(100),YEAR(I.invoice_date))  <> '" & Now.Month & "-" & Now.Year & "' AND ")

                    ViewState("FullQueryCost") = ViewState("FullQueryCost").ToString().Replace("WHERE", "WHERE (CONVERT(varchar(100), MONTH(TE.slip_date))+'-'+  Convert(varchar(100),YEAR(TE.slip_Date))  <> '" & Now.Month & "-" & Now.Year & "') AND  ")

                    ViewState("Unionquery") = ViewState("Unionquery").ToString().Replace("WHERE  I.ol_client_id = 1 AND", "WHERE  I.ol_client_id = 1 AND CONVERT(varchar(100), MONTH(I.invoice_date))+'-'+  Convert(varchar(100),YEAR(I.invoice_date))  <> '" & Now.Month & "-" & Now.Year & "' AND ").Replace("WHERE TE.ol_client_id = 1 AND", "WHERE TE.ol_client_id = 1 AND CONVERT(varchar(100), MONTH(TE.Slip_date))+'-'+  Convert(varchar(100),YEAR(TE.Slip_Date))  <> '" & Now.Month & "-" & Now.Year & "' AND ")
                End If

                'ListPrincipal
                If _chartFilters.listPrincipal IsNot Nothing Then
                    ' Builds a quoted, comma-separated list and doubles single quotes. For
                    ' example, items A and O'B give 'A','O''B'.
                    Dim strChart As String = ""
                    For Each str As String In _chartFilters.listPrincipal
                        If strChart = "" Then
                            strChart = strChart & "'" & Replace(str, "'", "''") & "'"
                        Else
                            strChart = strChart & ",'" & Replace(str, "'", "''") & "'"
                        End If
                    Next

                    ViewState("FullQueryGross") = ViewState("FullQueryGross").ToString().Replace("WHERE", "WHERE  p.principle_id  IN(" + strChart + " ) AND ")

                    ViewState("FullQueryCost") = ViewState("FullQueryCost").ToString().Replace("WHERE", "WHERE  p.principle_id  IN(" + strChart + " ) AND ")

                    ' Unlike the date filters, this replaces every WHERE in the union query, so
                    ' both of its parts are limited.
                    ViewState("Unionquery") = ViewState("Unionquery").ToString().Replace("WHERE", "WHERE  p.principle_id  IN(" + strChart + " ) AND ")

                End If

                'ListDepartment
                If _chartFilters.listDepartment IsNot Nothing Then
                    ' Same list building as for principals, applied to P.department.
                    Dim strChart As String = ""
                    For Each str As String In _chartFilters.listDepartment
                        If strChart = "" Then
                            strChart = strChart & "'" & Replace(str, "'", "''") & "'"
                        Else
                            strChart = strChart & ",'" & Replace(str, "'", "''") & "'"
                        End If
                    Next

                    ViewState("FullQueryGross") = ViewState("FullQueryGross").ToString().Replace("WHERE", "WHERE  P.department  IN(" + strChart + " ) AND ")

                    ViewState("FullQueryCost") = ViewState("FullQueryCost").ToString().Replace("WHERE", "WHERE  P.department  IN(" + strChart + " ) AND ")

                    ViewState("Unionquery") = ViewState("Unionquery").ToString().Replace("WHERE", "WHERE  P.department  IN(" + strChart + " ) AND ")

                End If

                'Active
                If _chartFilters.activeProjects Then
                    ' The join text goes in front of each WHERE, which limits rows to Active
                    ' projects where the session user is a project member. Conditions inserted
                    ' earlier stay after the WHERE keyword, so the join still comes before it.
                    ViewState("FullQueryGross") = ViewState("FullQueryGross").ToString().Replace("WHERE", " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Replace(CStr(Session("gs_user_id")), "'", "''") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                    ViewState("FullQueryCost") = ViewState("FullQueryCost").ToString().Replace("WHERE", " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Replace(CStr(Session("gs_user_id")), "'", "''") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                    ViewState("Unionquery") = ViewState("Unionquery").ToString().Replace("WHERE", " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Replace(CStr(Session("gs_user_id")), "'", "''") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                End If

                ''STEP 2: REMOVE any existing series
                serie.Points.Clear()
                serie2.Points.Clear()
                serie3.Points.Clear()
                ' Removes any series already on the chart before the three new ones are added. The
                ' Clear calls on the new series find no points.
                Profitability_Chart.Series.Clear()

            Else
                If 1 = 1 Then
                    ' The default range runs from one year before today up to today. Dates use the
                    ' invariant yyyyMMdd form so SQL Server reads them the same under any culture.
                    ViewState("FullQueryGross") = ViewState("FullQueryGross").ToString().Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today()).ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "' AND '" & Today().ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "' AND ")

                    ViewState("FullQueryCost") = ViewState("FullQueryCost").ToString().Replace("WHERE", "WHERE TE.slip_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today()).ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "' AND '" & Today().ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "' AND ")

                    ViewState("Unionquery") = ViewState("Unionquery").ToString().Replace("WHERE  I.ol_client_id = 1 AND", "WHERE  I.ol_client_id = 1 AND I.invoice_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today()).ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "' AND '" & Today().ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "' AND ").Replace("WHERE TE.ol_client_id = 1 AND", "WHERE TE.ol_client_id = 1 AND TE.slip_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today()).ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "' AND '" & Today().ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "' AND ")

                End If
            End If

            ' Each row's MyMonthName becomes one x position, and the row order fixes the index
            ' that the readers below write to.
            Dim dtUnionSeries As DataTable = gf_GetDataTable2(Session("cnGlobal"), ViewState("Unionquery"))

            ' Every series gets a zero point per month at the same index. A month missing from the
            ' gross or cost results therefore stays at zero.
            For i = 0 To dtUnionSeries.Rows.Count - 1 Step 1
                'need to insert 0 value first otherwise same labels would be overridden
                serie.Points.AddXY(dtUnionSeries.Rows(i).Item("MyMonthName"), 0)
                serie2.Points.AddXY(dtUnionSeries.Rows(i).Item("MyMonthName"), 0)
                serie3.Points.AddXY(dtUnionSeries.Rows(i).Item("MyMonthName"), 0)

            Next


            ''STEP 5: POPULATE series with values from data table
            dr = nativeSql.ExecuteSqlReader(ViewState("FullQueryGross"))

            While dr.Read

                ' Finds the union row with the same month name, and its row index is the point
                ' index. A month absent from the union result makes (0) throw, which the Catch
                ' handles.
                Dim rowIndex = dtUnionSeries.Rows.IndexOf(dtUnionSeries.Select("MyMonthName='" & dr("MyMonthName") & "'")(0))

                serie.Points(rowIndex).SetValueY(dr("MyRevenue"))
                ' Tooltips show the value in currency format with 2 decimals.
                serie.Points(rowIndex).ToolTip = gf_ApplyCurrencyFormat(dr("MyRevenue"), 2)


            End While
            dr.Close()

            drCost = nativeSql.ExecuteSqlReader(ViewState("FullQueryCost"))
            While drCost.Read
                ' Same month-to-index lookup as for gross, applied to the cost reader.
                Dim rowIndex2 = dtUnionSeries.Rows.IndexOf(dtUnionSeries.Select("MyMonthName='" & drCost("MyMonthName") & "'")(0))
                serie2.Points(rowIndex2).SetValueY(drCost("TOTALCOST"))
                serie2.Points(rowIndex2).ToolTip = gf_ApplyCurrencyFormat(drCost("TOTALCOST") & "", 2)


            End While
            drCost.Close()

            ' Profit is the gross minus the cost at each index. For example, gross 1200 and cost
            ' 450 give 750. A month with only cost shows a negative profit.
            For j = 0 To dtUnionSeries.Rows.Count - 1

                serie3.Points(j).SetValueY(serie.Points(j).YValues(0) - serie2.Points(j).YValues(0))
                serie3.Points(j).ToolTip = gf_ApplyCurrencyFormat(serie.Points(j).YValues(0) - serie2.Points(j).YValues(0), 2)

            Next

            ' A line through a single point draws no segment, so with one month the profit is
            ' shown as a column instead.
            If dtUnionSeries.Rows.Count = 1 Then

                serie3.ChartType = SeriesChartType.Column
                serie3.BorderWidth = 0

            End If
            ' The series are added only after all their points and values are set.
            Profitability_Chart.Series.Add(serie)
            Profitability_Chart.Series.Add(serie2)
            Profitability_Chart.Series.Add(serie3)

            Profitability_Chart.ChartAreas("chartArea").AxisX.Title = "Month/Year"
            ' The Y axis title uses the currency symbol from gf_getCurrencySymbol.
            Profitability_Chart.ChartAreas("chartArea").AxisY.Title = gf_getCurrencySymbol() + " Amount"
            Profitability_Chart.ChartAreas("chartArea").AxisX.MajorGrid.Enabled = False

            f_dt = Nothing

        Catch ex As Exception
            ' Any error is traced and swallowed, so the page still renders, showing whatever
            ' series were added before the failure.
            System.Diagnostics.Trace.TraceError(ex.ToString())
        Finally
            f_dt = Nothing

            ' Closing again after an earlier Close is harmless for a SqlDataReader, so these
            ' checks cover both finished and interrupted reads.
            If Not dr Is Nothing Then dr.Close()
            If Not drCost Is Nothing Then drCost.Close()
            If Not drGross Is Nothing Then drGross.Close()

        End Try
    End Function

End Class
