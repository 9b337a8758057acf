' Builds a stacked-column chart of monthly "Charge" and "No Charge" percentages every time the
' page loads. Three SQL texts (charge, no-charge and a union query) are read from the chart
' configuration table for one fixed chart id and cached in ViewState on the first request. On each
' request they are rewritten by text replacement, either with the saved filters or with a default
' one-year date window. The union query sets the month slots on the x-axis, and two readers then
' write Y values into those slots by matching the month name.
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web.UI.DataVisualization.Charting

Public Class Realisation
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Created fresh on every call to fp_BuildRealizationChart and used only to open the two series
    ''' readers.
    ''' </summary>
    Private sqlNative As SQLNative
    ''' <summary>
    ''' Holds the configuration rows only during the first-request fetch; the copy that is used
    ''' later lives in ViewState, and this field is cleared in Finally.
    ''' </summary>
    Dim f_dt As DataTable = Nothing
    Dim f_sql As String = ""

    ''' <summary>
    ''' Runs on every request, postbacks included, so the chart series are rebuilt each time rather
    ''' than restored.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        fp_BuildRealizationChart()
    End Sub

    ''' <summary>
    ''' Declared as a Function but returns no value, so callers use it as a procedure.
    ''' </summary>
    Private Function fp_BuildRealizationChart()

        Dim reader1 As SqlDataReader = Nothing
        Dim reader2 As SqlDataReader = Nothing

        sqlNative = New SQLNative()
        Dim filters As New ChartFilters()
        ' Uses the same chart id as the configuration query and is loaded on every request; its
        ' hasFilters flag decides below whether the filtered or the default path runs.
        Dim filterData As chartRTFilters = filters.LoadFilterData("1987C174-A270-481B-851C-950A984BC779")

        Try
            ' The configuration is read only on the first request. Postbacks reuse the ViewState
            ' copy, so edits to the chart tables are not seen until the page is loaded fresh.
            If Page.IsPostBack = False Then
                f_sql = "SELECT chart.chart_id,chart.chart_name,chart_series.series_sql_query,chart_series.series_label from chart INNER JOIN chart_series ON chart.chart_id=chart_series.chart_id WHERE chart.chart_id='1987C174-A270-481B-851C-950A984BC779' ORDER By chart_name ASC;"
                f_dt = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), f_sql)
                Me.ViewState("dt_Realization") = f_dt
            End If

            ' A missing or empty configuration skips all chart building, which leaves the chart
            ' with whatever series its markup defines.
            If Me.ViewState("dt_Realization") IsNot Nothing AndAlso CType(Me.ViewState("dt_Realization"), DataTable).Rows.Count <> 0 Then
                Dim datapoints1 As New Series()
                Dim datapoints2 As New Series()
                ' Data points 1 Settings
                datapoints1.LegendText = "Charge"
                datapoints1.ChartType = SeriesChartType.StackedColumn
                datapoints1.Color = ColorTranslator.FromHtml("#96C440")
                datapoints2.LegendText = "No Charge"
                datapoints2.ChartType = SeriesChartType.StackedColumn
                datapoints2.Color = ColorTranslator.FromHtml("#28AAE6")

                ' Each request starts again from the stored query templates, so filters added on
                ' an earlier request do not pile up. ItemArray(2) is series_sql_query, the third
                ' column of the SELECT above. If no row has the label, the (0) index throws and
                ' control goes to the Catch.
                Me.ViewState("FullQuery_Charge") = CType(Me.ViewState("dt_Realization"), DataTable).Select("series_label='Charge'")(0).ItemArray(2).ToString()
                Me.ViewState("FullQuery_NoCharge") = CType(Me.ViewState("dt_Realization"), DataTable).Select("series_label='No Charge'")(0).ItemArray(2).ToString()
                Me.ViewState("Unionquery") = CType(Me.ViewState("dt_Realization"), DataTable).Select("series_label='UnionQuery'")(0).ItemArray(2).ToString()

                ' The filtered path runs when the postback came from btnSaveFilters or when saved
                ' filters exist; otherwise the Else branch applies a default date window.
                If (Request(postEventSourceID) IsNot Nothing AndAlso Request(postEventSourceID).Equals("btnSaveFilters")) OrElse filterData.hasFilters Then
                    ' The date range is applied only when both ends are present and non-empty; a
                    ' single date is ignored.
                    If filterData.fromDate IsNot Nothing AndAlso filterData.toDate IsNot Nothing AndAlso filterData.fromDate.ToString <> "" AndAlso filterData.toDate.ToString <> "" Then
                        ' The anchor "WHERE  TE.ol_client_id = 1" (with two spaces) must appear
                        ' exactly in the template, or nothing is added. The replacement keeps the
                        ' anchor at its start, so the month and principal filters below can still
                        ' find it and chain more conditions. The second Replace does the same for
                        ' the T alias.
                        Me.ViewState("FullQuery_Charge") = Me.ViewState("FullQuery_Charge").ToString.Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND TE.Slip_Date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(filterData.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(filterData.toDate) & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.Slip_Date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(filterData.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(filterData.toDate) & "' ")
                        Me.ViewState("FullQuery_NoCharge") = Me.ViewState("FullQuery_NoCharge").ToString.Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND TE.Slip_Date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(filterData.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(filterData.toDate) & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.Slip_Date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(filterData.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(filterData.toDate) & "' ")
                        Me.ViewState("Unionquery") = Me.ViewState("Unionquery").ToString.Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND TE.Slip_Date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(filterData.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(filterData.toDate) & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.Slip_Date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(filterData.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(filterData.toDate) & "' ")
                    End If

                    If filterData.excludeCurrMonth Then
                        ' Compares month and year as text with no zero padding on either side. For
                        ' the third month the literal is "3-" followed by the year, matching what
                        ' CONVERT(varchar, MONTH(...)) produces, so every slip in the current
                        ' calendar month is dropped.
                        Me.ViewState("FullQuery_Charge") = Me.ViewState("FullQuery_Charge").ToString.Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND CONVERT(varchar(100), MONTH(TE.Slip_Date))+'-'+  Convert(varchar(100),YEAR(TE.Slip_Date))  <> '" & DateTime.Now.Month & "-" & DateTime.Now.Year & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND CONVERT(varchar(100), MONTH(T.Slip_Date))+'-'+  Convert(varchar(100),YEAR(T.Slip_Date))  <> '" & DateTime.Now.Month & "-" & DateTime.Now.Year & "' ")
                        Me.ViewState("FullQuery_NoCharge") = Me.ViewState("FullQuery_NoCharge").ToString.Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND CONVERT(varchar(100), MONTH(TE.Slip_Date))+'-'+  Convert(varchar(100),YEAR(TE.Slip_Date))  <> '" & DateTime.Now.Month & "-" & DateTime.Now.Year & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND CONVERT(varchar(100), MONTH(T.Slip_Date))+'-'+  Convert(varchar(100),YEAR(T.Slip_Date))  <> '" & DateTime.Now.Month & "-" & DateTime.Now.Year & "' ")
                        Me.ViewState("Unionquery") = Me.ViewState("Unionquery").ToString.Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND CONVERT(varchar(100), MONTH(TE.Slip_Date))+'-'+  Convert(varchar(100),YEAR(TE.Slip_Date))  <> '" & DateTime.Now.Month & "-" & DateTime.Now.Year & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND CONVERT(varchar(100), MONTH(T.Slip_Date))+'-'+  Convert(varchar(100),YEAR(T.Slip_Date))  <> '" & DateTime.Now.Month & "-" & DateTime.Now.Year & "' ")
                    End If

                    If filterData.listPrincipal IsNot Nothing Then
                        ' Builds a quoted, comma-separated list and doubles any embedded quote.
                        ' For the values A and O'B this gives 'A','O''B'. An empty list leaves the
                        ' string empty, so the IN clause gets no values.
                        Dim listPrincipalSring As String = ""
                        For Each s As String In filterData.listPrincipal
                            If listPrincipalSring = "" Then
                                listPrincipalSring += "'" & Replace(s, "'", "''") & "'"
                            Else
                                listPrincipalSring += ",'" & Replace(s, "'", "''") & "'"
                            End If
                        Next
                        Me.ViewState("FullQuery_Charge") = Me.ViewState("FullQuery_Charge").ToString.Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND   p.principle_id IN(" & listPrincipalSring & " )").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND p.principle_id  IN(" & listPrincipalSring & " ) ")
                        Me.ViewState("FullQuery_NoCharge") = Me.ViewState("FullQuery_NoCharge").ToString.Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND   p.principle_id  IN(" & listPrincipalSring & " )").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND p.principle_id  IN(" & listPrincipalSring & " ) ")
                        Me.ViewState("Unionquery") = Me.ViewState("Unionquery").ToString.Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND   p.principle_id  IN(" & listPrincipalSring & " )").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND p.principle_id  IN(" & listPrincipalSring & " ) ")
                    End If
                    If filterData.listDepartment IsNot Nothing Then
                        ' The variable reuses the principal block's name but is local to this
                        ' block and holds department values.
                        Dim listPrincipalSring As String = ""
                        For Each s As String In filterData.listDepartment
                            If listPrincipalSring = "" Then
                                listPrincipalSring += "'" & Replace(s, "'", "''") & "'"
                            Else
                                listPrincipalSring += ",'" & Replace(s, "'", "''") & "'"
                            End If
                        Next
                        ' This replaces every "WHERE", not just the anchored ones. It must run
                        ' after the date, month and principal filters, because afterwards "WHERE
                        ' TE.ol_client_id = 1" becomes "WHERE P.department IN(...) AND
                        ' TE.ol_client_id = 1" and those anchors would no longer match.
                        Me.ViewState("FullQuery_Charge") = Me.ViewState("FullQuery_Charge").ToString.Replace("WHERE", "WHERE P.department  IN(" & listPrincipalSring & " ) AND ")
                        Me.ViewState("FullQuery_NoCharge") = Me.ViewState("FullQuery_NoCharge").ToString.Replace("WHERE", "WHERE P.department  IN(" & listPrincipalSring & " ) AND ")
                        Me.ViewState("Unionquery") = Me.ViewState("Unionquery").ToString.Replace("WHERE", "WHERE P.department  IN(" & listPrincipalSring & " ) AND ")
                    End If

                    If filterData.activeProjects Then
                        ' The join to PROJECT_MEMBER is inserted before every WHERE, which limits
                        ' rows to projects the session user belongs to, and the status test is
                        ' prepended. Running after the department step gives "... INNER JOIN ...
                        ' WHERE P.Status = 'Active' AND  P.department IN(...) AND ...".
                        Me.ViewState("FullQuery_Charge") = Me.ViewState("FullQuery_Charge").ToString.Replace("WHERE", " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                        Me.ViewState("FullQuery_NoCharge") = Me.ViewState("FullQuery_NoCharge").ToString.Replace("WHERE", " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                        Me.ViewState("Unionquery") = Me.ViewState("Unionquery").ToString.Replace("WHERE", " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                    End If

                    ' The chart's series are cleared only on this path, so the two series added
                    ' below are the only ones shown after a filtered build.
                    datapoints1.Points.Clear()
                    datapoints2.Points.Clear()
                    Realization_Chart.Series.Clear()
                Else
                    ' Dates here are written as yyyyMMdd, which SQL Server reads the same way
                    ' under any language setting. The filtered path uses AOCulture.gf_ConvertToSystemDate instead.
                    Me.ViewState("FullQuery_Charge") = Me.ViewState("FullQuery_Charge").ToString.Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND TE.slip_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today()).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & Today().ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.slip_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today()).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & Today().ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' ")
                    Me.ViewState("FullQuery_NoCharge") = Me.ViewState("FullQuery_NoCharge").ToString.Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND TE.slip_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today()).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & Today().ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.slip_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today()).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & Today().ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' ")
                    Me.ViewState("Unionquery") = Me.ViewState("Unionquery").ToString.Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND TE.slip_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today()).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & Today().ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND  T.slip_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today()).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & Today().ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' ")
                End If

                ' Each row of the union result becomes one x-axis slot, in the order the query
                ' returns them.
                Dim dt As DataTable = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), CStr(Me.ViewState("Unionquery")))

                If Me.ViewState("FullQuery_Charge") IsNot Nothing Then reader1 = sqlNative.ExecuteSqlReader(CStr(Me.ViewState("FullQuery_Charge")))

                ' Both series get a zero point for every month, in the same order, so the stacked
                ' columns line up on shared x positions. A month missing from one query keeps its
                ' zero.
                For i As Integer = 0 To dt.Rows.Count - 1
                    datapoints1.Points.AddXY(dt.Rows(i)("MyMonthName"), 0)
                    datapoints2.Points.AddXY(dt.Rows(i)("MyMonthName"), 0)
                Next

                Dim index As Integer
                While reader1.Read()
                    ' The point index equals the row index in dt because the points were added in
                    ' dt's row order. For example, if dt holds Jan, Feb, Mar and the reader
                    ' returns Feb with 80, point 1 gets Y = 80 and the tooltip "80%". A month not
                    ' present in dt makes Select return no rows, and the (0) index throws.
                    index = dt.Rows.IndexOf(dt.Select("MyMonthName='" & reader1("MyMonthName") & "'")(0))
                    datapoints1.Points(index).SetValueY(reader1("EFFICIENCY"))
                    datapoints1.Points(index).ToolTip = reader1("EFFICIENCY").ToString() + "%"
                End While
                ' The reader is closed here before the second reader is opened on the same helper;
                ' Finally closes both again.
                reader1.Close()

                ' Fills the no-charge series exactly as the charge series was filled, using the
                ' same month-to-index lookup.
                If Me.ViewState("FullQuery_NoCharge") IsNot Nothing Then reader2 = sqlNative.ExecuteSqlReader(CStr(Me.ViewState("FullQuery_NoCharge")))

                While reader2.Read()
                    index = dt.Rows.IndexOf(dt.Select("MyMonthName='" & reader2("MyMonthName") & "'")(0))
                    datapoints2.Points(index).SetValueY(reader2("EFFICIENCY"))
                    datapoints2.Points(index).ToolTip = reader2("EFFICIENCY").ToString() + "%"
                End While
                reader2.Close()

                ' The series are added only after all their points are set, so a failure earlier
                ' in the Try leaves them off the chart.
                Realization_Chart.Series.Add(datapoints1)
                Realization_Chart.Series.Add(datapoints2)

                ' Fixes the Y-axis top at 100 whatever the data, since the values are percentages.
                ' "chartArea" must be the name of a ChartArea on Realization_Chart, or this lookup
                ' fails.
                Realization_Chart.ChartAreas("chartArea").AxisY.Maximum = 100
                Realization_Chart.ChartAreas("chartArea").AxisX.Title = "Month/Year"
                Realization_Chart.ChartAreas("chartArea").AxisY.Title = "% Efficiency"
                Realization_Chart.ChartAreas("chartArea").AxisX.MajorGrid.Enabled = False
            End If

        Catch ex As Exception

        Finally
            ' Runs on success and after any caught error alike, closing whichever readers were
            ' opened.
            f_dt = Nothing
            If reader1 IsNot Nothing Then reader1.Close()
            If reader2 IsNot Nothing Then reader2.Close()
        End Try

    End Function

End Class
