Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web.UI.DataVisualization.Charting
Imports System.Web.UI
Imports ArchiOffice.AOCulture

''' <summary>
''' Page that draws a stacked-column chart with two series, "Payments" and "Retainer Payments", over
''' a row of month labels. The SQL for the series and for the month list is read from the chart
''' tables and then narrowed by the saved dashboard filters.
''' </summary>
Public Class Payments
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Created fresh on each chart build and used only to open the two per-series readers; the
    ''' month list and chart definition go through gf_GetDataTable2 instead.
    ''' </summary>
    Private sqlNative As SQLNative
    ''' <summary>
    ''' Holds the chart definition rows: chart id, chart name, series SQL and series label. It is
    ''' reset to Nothing in the Finally block, so it never outlives one build.
    ''' </summary>
    Dim f_dt As DataTable = Nothing
    Dim f_sql As String = ""

    ''' <summary>
    ''' Rebuilds the chart on every request, postbacks included, so filter changes saved by
    ''' btnSaveFilters show up on the same round trip.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        fp_BuildRealizationChart()

    End Sub
    ''' <summary>
    ''' Loads the series SQL into ViewState, rewrites it for the active filters or for a default
    ''' one-year window, runs the month query to lay out zero-valued points, then fills those points
    ''' from the two readers. Any exception is traced and leaves the chart with whatever was added
    ''' so far.
    ''' </summary>
    Private Function fp_BuildRealizationChart()
        Dim sqlDR_payments As SqlDataReader = Nothing
        Dim sqlDR_retainers As SqlDataReader = Nothing
        sqlNative = New SQLNative

        Dim _chartFilters As chartRTFilters
        ' The same id is used to load the saved filters and as chart.chart_id when reading the
        ' series definitions.
        Dim dashboardID As String = "C369D719-AC6D-4004-96A3-5DE1B76E67B6"
        _chartFilters = (New ChartFilters).LoadFilterData(dashboardID)

        Try
            'SQL to retreive the Data
            f_sql = "SELECT chart.chart_id,chart.chart_name,chart_series.series_sql_query,chart_series.series_label from chart INNER JOIN chart_series ON chart.chart_id=chart_series.chart_id WHERE chart.chart_id='" & dashboardID & "' ORDER By chart_name ASC;"

            'Get the chart data
            f_dt = gf_GetDataTable2(CType(Session("cnGlobal"), SqlClient.SqlConnection), f_sql)

            ViewState("dt_Payments") = f_dt

            'Data must exist
            If f_dt Is Nothing OrElse f_dt.Rows.Count = 0 Then Exit Try

            Dim seriesPayments As New Series
            Dim seriesRetainer As New Series


            seriesPayments.LegendText = "Payments"
            seriesPayments.ChartType = SeriesChartType.StackedColumn
            seriesPayments.Color = ColorTranslator.FromHtml("#449C42")

            seriesRetainer.LegendText = "Retainer Payments"
            seriesRetainer.ChartType = SeriesChartType.StackedColumn
            seriesRetainer.Color = ColorTranslator.FromHtml("#96C440")

            ' Select filters on series_label and (0) takes the first match; ItemArray(2) is
            ' series_sql_query, the third column selected above. If a label has no row, the index
            ' throws and the Catch block handles it.
            ViewState("FullQuery_Payments") = f_dt.Select("series_label='Payments'")(0).ItemArray(2).ToString
            ViewState("FullQuery_Retainer") = f_dt.Select("series_label='Retainer Payments'")(0).ItemArray(2).ToString
            ViewState("Unionquery") = f_dt.Select("series_label='UnionQuery'")(0).ItemArray(2).ToString


            ' AndAlso binds tighter than OrElse, so filtering applies when the postback came from
            ' btnSaveFilters or when saved filters exist.
            If Request(postEventSourceID) IsNot Nothing AndAlso Request(postEventSourceID).Equals("btnSaveFilters") OrElse _chartFilters.hasFilters Then
                If Not _chartFilters.fromDate Is Nothing AndAlso Not _chartFilters.toDate Is Nothing AndAlso Not _chartFilters.fromDate.ToString = "" AndAlso Not _chartFilters.toDate.ToString = "" Then
                    ' String.Replace rewrites every "WHERE" in the query, so each filter's
                    ' condition is placed right after each WHERE. Filters applied later end up
                    ' first, for example "WHERE a AND WHERE-original" becomes "WHERE b AND a AND
                    ' original".
                    ViewState("FullQuery_Payments") = ViewState("FullQuery_Payments").ToString.Replace("WHERE", "WHERE T.transaction_date BETWEEN '" & gf_ConvertToSystemDate(_chartFilters.fromDate) & "' AND '" & gf_ConvertToSystemDate(_chartFilters.toDate) & "' AND ")
                    ViewState("FullQuery_Retainer") = ViewState("FullQuery_Retainer").ToString.Replace("WHERE", "WHERE T.transaction_date BETWEEN '" & gf_ConvertToSystemDate(_chartFilters.fromDate) & "' AND '" & gf_ConvertToSystemDate(_chartFilters.toDate) & "' AND ")
                    ViewState("Unionquery") = ViewState("Unionquery").ToString.Replace("WHERE", "WHERE T.transaction_date BETWEEN '" & gf_ConvertToSystemDate(_chartFilters.fromDate) & "' AND '" & gf_ConvertToSystemDate(_chartFilters.toDate) & "' AND ")
                End If

                If _chartFilters.excludeCurrMonth Then
                    ' Leaves out the current month by comparing a "month-year" string built in SQL
                    ' with one built here. Neither side pads the month with a zero, so month 3
                    ' appears as "3-" on both sides.
                    ViewState("FullQuery_Payments") = ViewState("FullQuery_Payments").ToString.Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(T.transaction_date))+'-'+  Convert(varchar(100),YEAR(T.transaction_date))  <> '" & DateTime.Now.Month & "-" & DateTime.Now.Year & "' AND ")
                    ViewState("FullQuery_Retainer") = ViewState("FullQuery_Retainer").ToString.Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(T.transaction_date))+'-'+  Convert(varchar(100),YEAR(T.transaction_date))  <> '" & DateTime.Now.Month & "-" & DateTime.Now.Year & "' AND ")
                    ViewState("Unionquery") = ViewState("Unionquery").ToString.Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(T.transaction_date))+'-'+  Convert(varchar(100),YEAR(T.transaction_date))  <> '" & DateTime.Now.Month & "-" & DateTime.Now.Year & "' AND ")
                End If

                If Not _chartFilters.listPrincipal Is Nothing Then
                    Dim p_principals As String = ""
                    ' Builds a quoted, comma-separated IN list and doubles embedded quotes. For
                    ' example, items A and O'B become 'A','O''B'.
                    For Each item In _chartFilters.listPrincipal
                        If p_principals = "" Then
                            p_principals = p_principals & "'" & Replace(item, "'", "''") & "'"
                        Else
                            p_principals = p_principals & ",'" & Replace(item, "'", "''") & "'"
                        End If
                    Next

                    ViewState("FullQuery_Payments") = ViewState("FullQuery_Payments").ToString.Replace("WHERE", "WHERE  P.principle_id  IN(" & p_principals & " ) AND ")
                    ViewState("FullQuery_Retainer") = ViewState("FullQuery_Retainer").ToString.Replace("WHERE", "WHERE  P.principle_id  IN(" & p_principals & " ) AND ")
                    ViewState("Unionquery") = ViewState("Unionquery").ToString.Replace("WHERE", "WHERE  P.principle_id  IN(" & p_principals & " ) AND ")

                End If

                If Not _chartFilters.listDepartment Is Nothing Then
                    Dim p_department As String = ""
                    ' Same list building as for principals, applied to department values.
                    For Each itm In _chartFilters.listDepartment
                        If p_department = "" Then
                            p_department = p_department & "'" & Replace(itm, "'", "''") & "'"
                        Else
                            p_department = p_department & ",'" & Replace(itm, "'", "''") & "'"
                        End If
                    Next

                    ViewState("FullQuery_Payments") = ViewState("FullQuery_Payments").ToString.Replace("WHERE", "WHERE P.department  IN(" & p_department & " ) AND ")
                    ViewState("FullQuery_Retainer") = ViewState("FullQuery_Retainer").ToString.Replace("WHERE", "WHERE P.department  IN(" & p_department & " ) AND ")
                    ViewState("Unionquery") = ViewState("Unionquery").ToString.Replace("WHERE", "WHERE P.department  IN(" & p_department & " ) AND ")

                End If

                If _chartFilters.activeProjects Then
                    ' Because the text replaces WHERE, the PROJECT_MEMBER join lands just before
                    ' the WHERE clause. This restricts rows to active projects of which the
                    ' session user is a member.
                    ViewState("FullQuery_Payments") = ViewState("FullQuery_Payments").ToString.Replace("WHERE", " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                    ViewState("FullQuery_Retainer") = ViewState("FullQuery_Retainer").ToString.Replace("WHERE", " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                    ViewState("Unionquery") = ViewState("Unionquery").ToString.Replace("WHERE", " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")

                End If

                ' These series were just created, but the chart itself may still carry series from
                ' earlier state. Clearing it keeps the two Add calls below from duplicating them.
                seriesPayments.Points.Clear()
                seriesRetainer.Points.Clear()
                payments_Chart.Series.Clear()

            Else

                ' With no filters, adds a window from one year before today through today in
                ' yyyyMMdd form. This only happens where the query contains the exact text "WHERE
                ' T.ol_client_id = 1", with two spaces. Otherwise the query is left unchanged.
                ViewState("FullQuery_Payments") = ViewState("FullQuery_Payments").ToString.Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.transaction_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today()).ToString("yyyyMMdd") & "' AND '" & Today().ToString("yyyyMMdd") & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.transaction_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today()).ToString("yyyyMMdd") & "' AND '" & Today().ToString("yyyyMMdd") & "' ")
                ViewState("FullQuery_Retainer") = ViewState("FullQuery_Retainer").ToString.Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.transaction_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today()).ToString("yyyyMMdd") & "' AND '" & Today().ToString("yyyyMMdd") & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.transaction_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today()).ToString("yyyyMMdd") & "' AND '" & Today().ToString("yyyyMMdd") & "' ")
                ViewState("Unionquery") = ViewState("Unionquery").ToString.Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.transaction_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today()).ToString("yyyyMMdd") & "' AND '" & Today().ToString("yyyyMMdd") & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.transaction_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today()).ToString("yyyyMMdd") & "' AND '" & Today().ToString("yyyyMMdd") & "' ")
            End If


            'Add last year of months
            Dim dt As DataTable = gf_GetDataTable2(CType(Session("cnGlobal"), SqlClient.SqlConnection), ViewState("Unionquery"))


            ' The payments reader is opened only if the query text made it into ViewState.
            If Not ViewState("FullQuery_Payments") Is Nothing Then
                sqlDR_payments = sqlNative.ExecuteSqlReader(ViewState("FullQuery_Payments"))
            End If

            ' Adds one zero-valued point per month row, so months with no payments still appear.
            ' Point index N matches row N of dt, which the lookups below rely on.
            For ctr = 0 To dt.Rows.Count - 1
                'Add label with default values
                seriesPayments.Points.AddXY(dt.Rows(ctr)("MyMonthName"), {0})
                seriesRetainer.Points.AddXY(dt.Rows(ctr)("MyMonthName"), {0})
            Next

            Dim xIndexPayments As Integer
            While sqlDR_payments.Read()

                ' Finds the position of the reader's month in dt. If the month is not in the month
                ' list, Select returns no rows, (0) throws, and the Catch block ends the build.
                xIndexPayments = dt.Rows.IndexOf(dt.Select("MyMonthName='" & sqlDR_payments("MyMonthName") & "'")(0))
                ' Replaces the placeholder zero. If a month is returned twice, the last value read
                ' wins.
                seriesPayments.Points(xIndexPayments).SetValueY(sqlDR_payments("amount"))
                ' The tooltip shows the stored Y value as currency with 2 decimals.
                seriesPayments.Points(xIndexPayments).ToolTip = (gf_ApplyCurrencyFormat(seriesPayments.Points(xIndexPayments).YValues(0), 2))
            End While

            ' Closed before the retainer reader is opened. The Finally block closes it again,
            ' which is harmless for a closed reader.
            sqlDR_payments.Close()

            Dim xIndexRetainer As Integer
            If Not ViewState("FullQuery_Retainer") Is Nothing Then
                sqlDR_retainers = sqlNative.ExecuteSqlReader(ViewState("FullQuery_Retainer"))
            End If

            While sqlDR_retainers.Read()

                ' Same month-to-index lookup as for payments, against the same dt rows.
                xIndexRetainer = dt.Rows.IndexOf(dt.Select("MyMonthName='" & sqlDR_retainers("MyMonthName") & "'")(0))
                seriesRetainer.Points(xIndexRetainer).SetValueY(sqlDR_retainers("amount"))
                seriesRetainer.Points(xIndexRetainer).ToolTip = (gf_ApplyCurrencyFormat(seriesRetainer.Points(xIndexRetainer).YValues(0), 2))
            End While

            sqlDR_retainers.Close()

            ' Both series are added only after every point is filled.
            payments_Chart.Series.Add(seriesPayments)
            payments_Chart.Series.Add(seriesRetainer)

            payments_Chart.ChartAreas("chartArea").AxisX.Title = "Month/Year"
            ' The Y-axis title is prefixed with the currency symbol from gf_getCurrencySymbol.
            payments_Chart.ChartAreas("chartArea").AxisY.Title = gf_getCurrencySymbol() & " Payments"
            payments_Chart.ChartAreas("chartArea").AxisX.MajorGrid.Enabled = False


        Catch ex As Exception
            ' Errors are only traced; the page still renders with the chart in whatever state it
            ' reached.
            System.Diagnostics.Trace.TraceError(ex.ToString())

        Finally
            ' Runs on success, on exception and after Exit Try, so the definition table is dropped
            ' and any open reader is closed in every case.
            f_dt = Nothing
            If Not sqlDR_payments Is Nothing Then
                sqlDR_payments.Close()
            End If

            If Not sqlDR_retainers Is Nothing Then
                sqlDR_retainers.Close()
            End If
        End Try

    End Function

End Class
