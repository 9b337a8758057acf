' Draws a single-series column chart of invoiced amounts per month from one stored SQL text. The
' chart definition is loaded on the first request and kept in ViewState. Each request starts again
' from the first row's query text and inserts filter conditions after its WHERE. The text is then
' run as a reader and bound straight to the series, with currency tooltips on each point.
Imports System.Web.UI
Imports System.Web.UI.DataVisualization.Charting
Imports ArchiOffice.AOCulture
Partial Public Class Invoicing
    Inherits System.Web.UI.Page
    Private sqlNative As SQLNative
    Dim f_dt As DataTable = Nothing
    Dim f_sql As String = ""
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        fp_BuildInvoicingChart()

    End Sub

    Private Function fp_BuildInvoicingChart()
        Dim series1 As System.Web.UI.DataVisualization.Charting.Series = New System.Web.UI.DataVisualization.Charting.Series
        Dim sdr As SqlClient.SqlDataReader = Nothing
        sqlNative = New SQLNative()
        Dim myfilters As ChartFilters = New ChartFilters()
        Dim filters As chartRTFilters = myfilters.LoadFilterData("DE8315BC-5331-4B88-BAF3-D5A51A4C8D3D")
        Try
            ' Definitions are fetched only on the first request and round-trip in ViewState, so
            ' they are specific to this page instance.
            If Me.Page.IsPostBack = False Then
                f_sql = "SELECT chart.chart_id,chart.chart_name,chart_series.series_sql_query,chart_series.series_label from chart INNER JOIN chart_series ON chart.chart_id=chart_series.chart_id " &
                        "WHERE chart.chart_id='DE8315BC-5331-4B88-BAF3-D5A51A4C8D3D' ORDER By chart_name ASC;"
                f_dt = gf_GetDataTable2(Session("cnGlobal"), f_sql)
                ViewState("dt_Invoices") = f_dt
            End If

            ' Missing or empty definitions end the build with an empty chart.
            If ViewState("dt_Invoices") Is Nothing OrElse DirectCast(ViewState("dt_Invoices"), DataTable).Rows.Count = 0 Then
                Exit Function
            End If
            ' Only the first definition row is used. Resetting FullQuery from it on every request
            ' stops filter text from earlier postbacks piling up in ViewState.
            ViewState("FullQuery") = DirectCast(ViewState("dt_Invoices"), DataTable).Rows(0)("series_sql_query").ToString()
            ' As with the hours chart, each Replace hits every uppercase "WHERE", and each later
            ' condition lands directly after WHERE, ahead of earlier ones.
            If ((Request(postEventSourceID) IsNot Nothing AndAlso Request(postEventSourceID).Equals("btnSaveFilters")) OrElse filters.hasFilters = True) Then

                If filters.fromDate IsNot Nothing AndAlso filters.toDate IsNot Nothing AndAlso filters.fromDate.ToString() <> "" AndAlso filters.toDate.ToString() <> "" Then
                    ViewState("FullQuery") = ViewState("FullQuery").ToString().Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & CStr(gf_ConvertToSystemDate(filters.fromDate)) & "' AND '" & CStr(gf_ConvertToSystemDate(filters.toDate)) & "' AND ")
                End If
                If filters.excludeCurrMonth Then
                    ViewState("FullQuery") = ViewState("FullQuery").ToString().Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(I.invoice_date))+'-'+  Convert(varchar(100),YEAR(I.invoice_date))  <> '" & System.DateTime.Now.Month & "-" & System.DateTime.Now.Year() & "' AND ")
                End If

                If filters.listPrincipal IsNot Nothing Then
                    Dim strPrinciples = ""
                    For Each principle In filters.listPrincipal
                        If strPrinciples = "" Then
                            strPrinciples = strPrinciples & "'" & Replace(principle, "'", "''") & "'"
                        Else
                            strPrinciples = strPrinciples & ",'" & Replace(principle, "'", "''") & "'"
                        End If
                    Next
                    ' Principal ids are quoted with single quotes doubled, so a and o'b become
                    ' 'a','o''b'.
                    ViewState("FullQuery") = ViewState("FullQuery").ToString().Replace("WHERE", "WHERE  P.principle_id  IN(" & strPrinciples & " ) AND ")
                End If
                If filters.listDepartment IsNot Nothing Then
                    Dim strDepartments = ""
                    For Each Department In filters.listDepartment
                        If strDepartments = "" Then
                            strDepartments = strDepartments & "'" & Replace(Department, "'", "''") & "'"
                        Else
                            strDepartments = strDepartments & ",'" & Replace(Department, "'", "''") & "'"
                        End If
                    Next
                    ViewState("FullQuery") = ViewState("FullQuery").ToString().Replace("WHERE", "WHERE  P.department  IN(" & strDepartments & " ) AND ")
                End If
                If filters.activeProjects Then
                    ' The active-project join replaces WHERE, so it comes before all earlier
                    ' conditions and is followed by WHERE P.Status = 'Active' AND.
                    ViewState("FullQuery") = ViewState("FullQuery").ToString().Replace("WHERE", " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Replace(CStr(Session("gs_user_id")), "'", "''") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                End If

                series1.Points.Clear()
                Invoicing_Chart.Series.Clear()
            Else
                'no filters, need to load current year by default.
                ViewState("FullQuery") = ViewState("FullQuery").ToString().Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & DateAdd(Microsoft.VisualBasic.DateInterval.Year, -1, Microsoft.VisualBasic.Today).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & Microsoft.VisualBasic.Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND ")

            End If
            If ViewState("FullQuery") IsNot Nothing Then
                sdr = sqlNative.ExecuteSqlReader(CStr(ViewState("FullQuery")))
            End If

            ' Adds one point per reader row, in reader order, with X from MyMonthName and Y from
            ' Amount.
            series1.Points.DataBindXY(sdr, "MyMonthName", sdr, "Amount")
            For i = 0 To series1.Points.Count() - 1
                ' Each tooltip shows the point's Y value in currency format with two decimals.
                series1.Points(i).ToolTip = gf_ApplyCurrencyFormat(series1.Points(i).YValues(0), 2)
            Next
            series1.Color = System.Drawing.ColorTranslator.FromHtml("#2F9143")
            series1.LegendText = "Invoices"
            series1.BorderWidth = 2
            series1.BackSecondaryColor = System.Drawing.ColorTranslator.FromHtml("#96C440")
            series1.BackGradientStyle = DataVisualization.Charting.GradientStyle.TopBottom
            Invoicing_Chart.Series.Add(series1)
            Invoicing_Chart.ChartAreas("chartArea").AxisX.Title = "Month/Year"
            Invoicing_Chart.ChartAreas("chartArea").AxisY.Title = gf_getCurrencySymbol() & " Invoiced"

            Invoicing_Chart.ChartAreas("chartArea").AxisX.MajorGrid.Enabled = False
            Invoicing_Chart.Series(0).ToolTip = "Percent: #Amount"
            Invoicing_Chart.Series(0).LegendToolTip = "Income in #LABEL  is #VAL Amount"
            Invoicing_Chart.Series(0).LabelToolTip = "#Amount"


            ' Setting sdr to Nothing after closing it keeps the Finally block from closing it a
            ' second time.
            sdr.Close()
            sdr = Nothing

        Catch ex As Exception
            ' Failures are written to the trace log and the chart renders without the new series.
            System.Diagnostics.Trace.TraceError("Invoicing chart failed to build: " & ex.ToString())
        Finally
            f_dt = Nothing

            If sdr IsNot Nothing Then
                sdr.Close()
            End If
        End Try

    End Function

End Class
