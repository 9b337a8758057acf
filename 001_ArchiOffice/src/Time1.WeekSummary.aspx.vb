' Builds a one-row weekly hours summary for the employee chosen in ddEmployee and writes it into
' the page's weekly and per-day labels. fp_FillWeekSummary assembles one aggregate SQL statement
' over Time_Expense joined to Project for the seven days starting at ViewState("TEWeek"). The
' statement returns charge, non-charge, internal, entered and required hours for the whole week
' and for each date read from the Sun_Date through Sat_Date text boxes. Remaining hours and slip
' efficiency come back as placeholder zeros and are turned into computed columns once the
' DataTable returns. The day boxes and ViewState("TEWeek") must already hold the week before the
' method runs, and the employee value must parse as a Guid.
Imports ArchiOffice.mdlGeneral
Imports System.Data.SqlClient
Imports System.Globalization.CultureInfo
Imports Jayrock.Json
Imports System.Management
Imports System.Security.Cryptography
Imports ArchiOffice.MicrosoftAzureMediaService
Imports System.Drawing

Partial Public Class Time1
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Reads the selected employee, the week start in ViewState and the seven day text boxes, makes
    ''' one database round trip through gf_GetDataTable2, then formats every summary label from the
    ''' single result row. Nothing is returned; the method's only output is label text.
    ''' </summary>
    Private Sub fp_FillWeekSummary()
        ' Any exception raised below, whether from date conversion, the query or label formatting,
        ' is caught and discarded. Labels assigned before the failure keep their new text and the
        ' rest keep what they showed before.
        Try
            Dim EmployeeGuid As Guid
            ' A value that does not parse as a Guid ends the method before any label is touched.
            ' Guid.Empty parses successfully, and it selects the all-employees path in the
            ' subqueries and the WHERE clause below.
            If Not Guid.TryParse(ddEmployee.SelectedValue, EmployeeGuid) Then Exit Sub

            ' Charge_Hours sums billable slips whose charge status is 1 or -1, and
            ' Non_Charge_Hours sums billable slips with status 0. A billable slip with any other
            ' status lands in neither bucket but still counts toward Hours_Entered.
            Dim strsql As String = "SELECT SUM(CASE when (charge_status_id=1 or charge_status_id=-1) and  flag_billable=1 then Hours  ELSE 0.00  END) AS Charge_Hours,"

            strsql = strsql + "SUM(CASE when charge_status_id=0 and  flag_billable=1 THEN Hours ELSE 0.00 END) AS Non_Charge_Hours,"
            ' Internal_Hours is judged without regard to the billable flag, so one slip can count
            ' both here and in a charge bucket. Hours_Entered is the plain sum of every matched
            ' slip, so the three buckets need not add up to it.
            strsql = strsql + "SUM(CASE when  (flag_internal = 1 or flag_rfp=1) THEN HOURS ELSE 0.00 END) AS Internal_Hours,SUM(Hours) AS Hours_Entered,"


            ' The weekly requirement is the sum of the seven per-day columns req_hours1 to
            ' req_hours7. With Guid.Empty selected, the subquery has no filter and totals every
            ' user_hr row; otherwise it totals only the chosen user's rows. An aggregate without
            ' GROUP BY yields a single row, so TOP 1 does not change the result. Example: 8, 8, 8,
            ' 8, 8, 0, 0 gives 40.
            strsql = strsql + " ( SELECT top 1 sum(req_hours1) + sum(req_hours2) + sum(req_hours3) + sum(req_hours4) + sum(req_hours5) + sum(req_hours6) + sum(req_hours7) FROM user_hr" + If(ddEmployee.SelectedValue = Guid.Empty.ToString, ")", "  hr WHERE hr.user_id = '" + ddEmployee.SelectedValue & "') ")
            ' Hours_Remaining and Slip_Eff are returned as constant zeros so that the DataTable
            ' has these columns. Their real values come from the column expressions set after the
            ' query.
            strsql = strsql + " AS Hours_Required,0.00 AS Hours_Remaining,"
            strsql = strsql + "0.00  AS Slip_Eff ,"
            ' gf_ConvertToSystemDate turns the text of the Sunday box into a Date. SD is
            ' concatenated into the SQL below, so the implicit Date-to-String conversion formats
            ' it and the server then parses that text.
            Dim SD As Date = AOCulture.gf_ConvertToSystemDate(Sun_Date.Text)
            ' DayOfWeek counts Sunday as 0 up to Saturday as 6, so adding 1 maps the real weekday
            ' of the date to the column suffix 1 to 7. A Sunday gives req_hours1 and a Wednesday
            ' gives req_hours4. The suffix follows the date itself, not the box it came from. The
            ' integer is implicitly converted to a String.
            Dim DayNo As String = SD.DayOfWeek + 1
            ' Each per-day column repeats the weekly bucket rule but only for slips on SD.
            ' Converting slip_date to varchar style 107 and back to DateTime drops the time of
            ' day, so a slip at any hour on that date matches.
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN  CASE when (charge_status_id=1 or charge_status_id=-1) and  flag_billable=1  THEN Hours ELSE 0 END ELSE 0 END ) AS Sun_Charge_Hours,"
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN  CASE when charge_status_id=0 and  flag_billable=1  THEN Hours ELSE 0 END ELSE 0 END) AS Sun_Non_Charge_Hours,"
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN CASE when  (flag_internal = 1 or flag_rfp=1) THEN HOURS ELSE 0 END ELSE 0 END) AS Sun_Internal_Hours,"
            ' Sun_Hours_Entered is the day's share of Hours_Entered. The seven per-day entered
            ' values add up to the weekly figure only when all seven dates fall inside the week
            ' range in the WHERE clause.
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN Hours ELSE 0 END) AS Sun_Hours_Entered,"
            ' The per-day requirement sums the single req_hours column for this weekday over the
            ' same user_hr rows as the weekly figure, with the same Guid.Empty rule.
            strsql = strsql & "(SELECT top 1 sum(req_hours" & DayNo & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = Guid.Empty.ToString, "", " WHERE hr.user_id = '" & ddEmployee.SelectedValue & "'") & ") AS Sun_Hours_Required,"
            ' Sunday's remaining hours look up the requirement of the one user whose id is the MAX
            ' of the matched Time_Expense.user_id values, converted to text for the comparison.
            ' When no slip matches, MAX is NULL, the lookup finds no row and the whole expression
            ' is NULL.
            strsql = strsql & "(SELECT top 1 req_hours" & DayNo & " FROM user_hr hr WHERE hr.user_id = Max(convert(varchar(100),Time_Expense.user_id))) "
            ' The day's entered hours are subtracted from that requirement. The column expression
            ' assigned after the query replaces this SQL value in the DataTable.
            strsql = strsql & "-SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107)) ='" & SD & "' THEN Hours ELSE 0 END) AS Sun_Hours_Remaining,"
            ' Like the weekly Slip_Eff, each per-day efficiency starts as a zero placeholder and
            ' is filled in after the query.
            strsql = strsql + "0.00  AS Sun_Slip_Eff,"
            ' SD and DayNo are reused, so each day block must recompute both before its columns
            ' are appended. Otherwise it would compare against the previous day's date and
            ' requirement column.
            SD = AOCulture.gf_ConvertToSystemDate(Mon_Date.Text)
            DayNo = SD.DayOfWeek + 1
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN  CASE when (charge_status_id=1 or charge_status_id=-1) and  flag_billable=1  THEN Hours ELSE 0 END ELSE 0 END ) AS Mon_Charge_Hours,"
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN CASE when charge_status_id=0 and  flag_billable=1 THEN Hours ELSE 0 END ELSE 0 END) AS Mon_Non_Charge_Hours,"
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN CASE when  (flag_internal = 1 or flag_rfp=1) THEN HOURS ELSE 0 END ELSE 0 END) AS Mon_Internal_Hours,"
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN Hours ELSE 0 END) AS Mon_Hours_Entered,"
            strsql = strsql & "(SELECT top 1 sum(req_hours" & DayNo & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = Guid.Empty.ToString, "", " WHERE hr.user_id = '" & ddEmployee.SelectedValue & "'") & ") AS Mon_Hours_Required,"
            ' From Monday on, the requirement subquery is repeated before the minus sign. The SQL
            ' remaining value is therefore required minus entered for the chosen user, or for all
            ' users under Guid.Empty.
            strsql = strsql & "(SELECT top 1 sum(req_hours" & DayNo & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = Guid.Empty.ToString, "", " WHERE hr.user_id = '" & ddEmployee.SelectedValue & "'") & ") "
            strsql = strsql & "-SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107)) ='" & SD & "' THEN Hours ELSE 0 END) AS Mon_Hours_Remaining,"
            strsql = strsql + " 0.00    AS Mon_Slip_Eff,"
            ' Tuesday block: the same four buckets, requirement and remaining columns, keyed to
            ' the date parsed from Tue_Date.
            SD = AOCulture.gf_ConvertToSystemDate(Tue_Date.Text)
            DayNo = SD.DayOfWeek + 1
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN  CASE when (charge_status_id=1 or charge_status_id=-1) and  flag_billable=1  THEN Hours ELSE 0 END ELSE 0 END ) AS Tue_Charge_Hours,"
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN CASE when charge_status_id=0 and  flag_billable=1 THEN Hours ELSE 0 END ELSE 0 END) AS Tue_Non_Charge_Hours,"
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN CASE when  (flag_internal = 1 or flag_rfp=1) THEN HOURS ELSE 0 END ELSE 0 END) AS Tue_Internal_Hours,"
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN Hours ELSE 0 END) AS Tue_Hours_Entered,"
            strsql = strsql & "(SELECT top 1 sum(req_hours" & DayNo & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = Guid.Empty.ToString, "", " WHERE hr.user_id = '" & ddEmployee.SelectedValue & "'") & ") AS Tue_Hours_Required,"
            strsql = strsql & "(SELECT top 1 sum(req_hours" & DayNo & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = Guid.Empty.ToString, "", " WHERE hr.user_id = '" & ddEmployee.SelectedValue & "'") & ") "
            strsql = strsql & "-SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107)) ='" & SD & "' THEN Hours ELSE 0 END) AS Tue_Hours_Remaining,"
            strsql = strsql + " 0.00  AS Tue_Slip_Eff,"
            ' Wednesday block, keyed to Wed_Date. Column aliases must match the names read back
            ' after the query exactly, apart from letter case.
            SD = AOCulture.gf_ConvertToSystemDate(Wed_Date.Text)
            DayNo = SD.DayOfWeek + 1
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN  CASE when (charge_status_id=1 or charge_status_id=-1) and  flag_billable=1  THEN Hours ELSE 0 END ELSE 0 END ) AS Wed_Charge_Hours,"
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN CASE when charge_status_id=0 and  flag_billable=1 THEN Hours ELSE 0 END ELSE 0 END) AS Wed_Non_Charge_Hours,"
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN CASE when  (flag_internal = 1 or flag_rfp=1) THEN HOURS ELSE 0 END ELSE 0 END) AS Wed_Internal_Hours,"
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN Hours ELSE 0 END) AS Wed_Hours_Entered,"
            strsql = strsql & "(SELECT top 1 sum(req_hours" & DayNo & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = Guid.Empty.ToString, "", " WHERE hr.user_id = '" & ddEmployee.SelectedValue & "'") & ") AS Wed_Hours_Required,"
            strsql = strsql & "(SELECT top 1 sum(req_hours" & DayNo & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = Guid.Empty.ToString, "", " WHERE hr.user_id = '" & ddEmployee.SelectedValue & "'") & ") "
            strsql = strsql & "-SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107)) ='" & SD & "' THEN Hours ELSE 0 END) AS Wed_Hours_Remaining,"
            strsql = strsql + " 0.00  AS Wed_Slip_Eff,"
            ' Thursday block, keyed to Thu_Date. DayNo again follows the real weekday of the
            ' parsed date.
            SD = AOCulture.gf_ConvertToSystemDate(Thu_Date.Text)
            DayNo = SD.DayOfWeek + 1
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN CASE when (charge_status_id=1 or charge_status_id=-1) and  flag_billable=1  THEN Hours ELSE 0 END ELSE 0 END ) AS Thu_Charge_Hours,"
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN CASE when charge_status_id=0 and  flag_billable=1 THEN Hours ELSE 0 END ELSE 0 END) AS Thu_Non_Charge_Hours,"
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN CASE when  (flag_internal = 1 or flag_rfp=1) THEN HOURS ELSE 0 END ELSE 0 END) AS Thu_Internal_Hours,"
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN Hours ELSE 0 END) AS Thu_Hours_Entered,"
            strsql = strsql & "(SELECT top 1 sum(req_hours" & DayNo & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = Guid.Empty.ToString, "", " WHERE hr.user_id = '" & ddEmployee.SelectedValue & "'") & ") AS Thu_Hours_Required,"
            strsql = strsql & "(SELECT top 1 sum(req_hours" & DayNo & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = Guid.Empty.ToString, "", " WHERE hr.user_id = '" & ddEmployee.SelectedValue & "'") & ") "
            strsql = strsql & "-SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107)) ='" & SD & "' THEN Hours ELSE 0 END) AS Thu_Hours_Remaining,"
            strsql = strsql + " 0.00  AS Thu_Slip_Eff,"
            ' Friday block, keyed to Fri_Date.
            SD = AOCulture.gf_ConvertToSystemDate(Fri_Date.Text)
            DayNo = SD.DayOfWeek + 1
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN CASE when (charge_status_id=1 or charge_status_id=-1) and  flag_billable=1  THEN Hours ELSE 0 END ELSE 0 END ) AS Fri_Charge_Hours,"
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN CASE when charge_status_id=0 and  flag_billable=1 THEN Hours ELSE 0 END ELSE 0 END) AS Fri_Non_Charge_Hours,"
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN CASE when  (flag_internal = 1 or flag_rfp=1) THEN HOURS ELSE 0 END ELSE 0 END) AS Fri_Internal_Hours,"
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN Hours ELSE 0 END) AS Fri_Hours_Entered,"
            strsql = strsql & "(SELECT top 1 sum(req_hours" & DayNo & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = Guid.Empty.ToString, "", " WHERE hr.user_id = '" & ddEmployee.SelectedValue & "'") & ") AS Fri_Hours_Required,"
            strsql = strsql & "(SELECT top 1 sum(req_hours" & DayNo & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = Guid.Empty.ToString, "", " WHERE hr.user_id = '" & ddEmployee.SelectedValue & "'") & ") "
            strsql = strsql & "-SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107)) ='" & SD & "' THEN Hours ELSE 0 END) AS Fri_Hours_Remaining,"
            strsql = strsql + "  0.00  AS Fri_Slip_Eff,"
            ' Saturday block, keyed to Sat_Date. It is the last group of select items.
            SD = AOCulture.gf_ConvertToSystemDate(Sat_Date.Text)
            DayNo = SD.DayOfWeek + 1
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN CASE when (charge_status_id=1 or charge_status_id=-1) and  flag_billable=1  THEN Hours ELSE 0 END ELSE 0 END  ) AS Sat_Charge_Hours,"
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN CASE when charge_status_id=0 and  flag_billable=1 THEN Hours ELSE 0 END ELSE 0 END) AS Sat_Non_Charge_Hours,"
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN CASE when  (flag_internal = 1 or flag_rfp=1) THEN HOURS ELSE 0 END ELSE 0 END) AS Sat_Internal_Hours,"
            strsql = strsql & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & SD & "' THEN Hours ELSE 0 END) AS Sat_Hours_Entered,"
            strsql = strsql & "(SELECT top 1 sum(req_hours" & DayNo & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = Guid.Empty.ToString, "", " WHERE hr.user_id = '" & ddEmployee.SelectedValue & "'") & ") AS Sat_Hours_Required,"
            strsql = strsql & "(SELECT top 1 sum(req_hours" & DayNo & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = Guid.Empty.ToString, "", " WHERE hr.user_id = '" & ddEmployee.SelectedValue & "'") & ") "
            strsql = strsql & "-SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107)) ='" & SD & "' THEN Hours ELSE 0 END) AS Sat_Hours_Remaining,"
            ' The last select item has no trailing comma because FROM follows directly.
            strsql = strsql + "0.00  AS Sat_Slip_Eff  "
            ' The INNER JOIN means a slip whose Project_ID has no matching Project row is left out
            ' of every total.
            strsql = strsql + "FROM Time_Expense INNER JOIN Project ON Project.Project_ID = Time_Expense.Project_ID WHERE "
            ' Only a specific employee adds the user filter. With Guid.Empty the sums span every
            ' user's slips. The trailing AND joins the date condition that follows.
            If ddEmployee.SelectedValue <> Guid.Empty.ToString Then
                strsql = strsql & " Time_Expense.user_id='" & ddEmployee.SelectedValue & "' AND "
            End If
            ' The week runs from ViewState("TEWeek"), inclusive, to seven days later, exclusive. A
            ' week starting on a Sunday therefore covers Sunday through Saturday. DateAdd
            ' late-binds the ViewState value to a date. Only slips with Slip_Type_Id 1 are
            ' counted. A day box whose date lies outside this range matches no slips and shows no
            ' entered hours.
            strsql += " Convert(DateTime, Convert(varchar(50), slip_date, 107)) >= '" & ViewState("TEWeek") & "' AND Convert(DateTime, Convert(varchar(50), slip_date, 107)) < '" & DateAdd("d", 7, ViewState("TEWeek")) & "'" & " and Slip_Type_Id=1"

            Dim dt As DataTable
            ' gf_GetDataTable2 runs the statement on the SqlConnection stored in
            ' Session("cnGlobal"). The result is checked for Nothing before use.
            dt = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), strsql)
            ' An aggregate query with no GROUP BY returns exactly one row even when no slip
            ' matches; each SUM is then NULL. Everything below reads only Rows(0).
            If Not dt Is Nothing Then
                ' Setting Expression makes the column computed and read-only, replacing the
                ' placeholder zero from SQL. If either operand is DBNull the result is DBNull,
                ' which the label code shows as a dash. Example: 40 required and 42.5 entered give
                ' -2.5.
                dt.Columns("Hours_Remaining").Expression = "Hours_Required-Hours_Entered"
                ' Slip efficiency is charge hours as a percentage of required hours. The guard
                ' skips the expression when the requirement is DBNull or zero, which avoids
                ' dividing by zero, and the value is set to 0 instead. The comparison is
                ' late-bound on the Object cell. Example: 30 charge hours of 40 required give 75.
                If dt.Rows(0)("Hours_Required") IsNot DBNull.Value AndAlso dt.Rows(0)("Hours_Required") <> 0 Then
                    dt.Columns("Slip_Eff").Expression = "(Charge_Hours/Hours_Required*100)"
                Else
                    ' The cell is written directly. That works only because this column has no
                    ' expression in this branch; a computed column would refuse the write.
                    dt.Rows(0)("Slip_Eff") = 0
                End If
                ' Sunday's SQL value, based on the MAX user lookup, is replaced here by the same
                ' required-minus-entered expression used for the other days.
                dt.Columns("Sun_Hours_Remaining").Expression = "Sun_Hours_Required-Sun_Hours_Entered"
                ' DataTable column lookups and expression references ignore letter case here, so
                ' sun_Hours_Required resolves to Sun_Hours_Required.
                If dt.Rows(0)("Sun_Hours_Required") IsNot DBNull.Value AndAlso dt.Rows(0)("sun_Hours_Required") <> 0 Then
                    dt.Columns("Sun_Slip_Eff").Expression = "(Sun_Charge_Hours/sun_Hours_Required*100)"
                Else
                    dt.Rows(0)("Sun_Slip_Eff") = 0
                End If
                ' Monday through Saturday repeat the same pair of steps. Each day's efficiency
                ' depends only on that day's charge and required hours, so a day with no
                ' requirement shows 0% whatever was charged.
                dt.Columns("Mon_Hours_Remaining").Expression = "Mon_Hours_Required-Mon_Hours_Entered"
                If dt.Rows(0)("Mon_Hours_Required") IsNot DBNull.Value AndAlso dt.Rows(0)("Mon_Hours_Required") <> 0 Then
                    dt.Columns("Mon_Slip_Eff").Expression = "(Mon_Charge_Hours/Mon_Hours_Required*100)"
                Else
                    dt.Rows(0)("Mon_Slip_Eff") = 0
                End If
                dt.Columns("Tue_Hours_Remaining").Expression = "Tue_Hours_Required-Tue_Hours_Entered"
                If dt.Rows(0)("Tue_Hours_Required") IsNot DBNull.Value AndAlso dt.Rows(0)("Tue_Hours_Required") <> 0 Then
                    dt.Columns("Tue_Slip_Eff").Expression = "(Tue_Charge_Hours/Tue_Hours_Required*100)"
                Else
                    dt.Rows(0)("Tue_Slip_Eff") = 0
                End If
                dt.Columns("Wed_Hours_Remaining").Expression = "Wed_Hours_Required-Wed_Hours_Entered"
                If dt.Rows(0)("Wed_Hours_Required") IsNot DBNull.Value AndAlso dt.Rows(0)("Wed_Hours_Required") <> 0 Then
                    dt.Columns("Wed_Slip_Eff").Expression = "(Wed_Charge_Hours/Wed_Hours_Required*100)"
                Else
                    dt.Rows(0)("Wed_Slip_Eff") = 0
                End If
                dt.Columns("Thu_Hours_Remaining").Expression = "Thu_Hours_Required-Thu_Hours_Entered"
                If dt.Rows(0)("Thu_Hours_Required") IsNot DBNull.Value AndAlso dt.Rows(0)("Thu_Hours_Required") <> 0 Then
                    dt.Columns("Thu_Slip_Eff").Expression = "(Thu_Charge_Hours/Thu_Hours_Required*100)"
                Else
                    dt.Rows(0)("Thu_Slip_Eff") = 0
                End If
                dt.Columns("Fri_Hours_Remaining").Expression = "Fri_Hours_Required-Fri_Hours_Entered"
                If dt.Rows(0)("Fri_Hours_Required") IsNot DBNull.Value AndAlso dt.Rows(0)("Fri_Hours_Required") <> 0 Then
                    dt.Columns("Fri_Slip_Eff").Expression = "(Fri_Charge_Hours/Fri_Hours_Required*100)"
                Else
                    dt.Rows(0)("Fri_Slip_Eff") = 0
                End If
                dt.Columns("Sat_Hours_Remaining").Expression = "Sat_Hours_Required-Sat_Hours_Entered"
                If dt.Rows(0)("Sat_Hours_Required") IsNot DBNull.Value AndAlso dt.Rows(0)("Sat_Hours_Required") <> 0 Then
                    dt.Columns("Sat_Slip_Eff").Expression = "(Sat_Charge_Hours/Sat_Hours_Required*100)"
                Else
                    dt.Rows(0)("Sat_Slip_Eff") = 0
                End If
                ' Each label shows its value as bold black text inside an anchor, formatted with
                ' 0.## so that at most two decimals appear and trailing zeros are dropped. For
                ' example, 7.50 shows as 7.5 and 8.00 as 8. DBNull or zero shows a dash. The outer
                ' If short-circuits, so the late-bound comparison never sees DBNull. IIf evaluates
                ' both branches, so the formatted string is built even when the dash is chosen.
                lbl_ChgTotal.Text = If(dt.Rows(0)("Charge_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Charge_Hours")) + "</Font></b></a>", "-"), "-")
                lbl_NonChgTotal.Text = If(dt.Rows(0)("Non_Charge_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Non_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Non_Charge_Hours")) + "</Font></b></a>", "-"), "-")
                lbl_IntTotal.Text = If(dt.Rows(0)("Internal_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Internal_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Internal_Hours")) + "</Font></b></a>", "-"), "-")
                Hrs_Entered_Total.Text = If(dt.Rows(0)("Hours_Entered") IsNot DBNull.Value, IIf(dt.Rows(0)("Hours_Entered") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Hours_Entered")) + "</Font></b></a>", "-"), "-")
                ' Required hours follow the same null and zero rule, without the bold tag.
                Hrs_Req_Total.Text = If(dt.Rows(0)("Hours_Required") IsNot DBNull.Value, IIf(dt.Rows(0)("Hours_Required") <> 0, "<a href'><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Hours_Required")) + "</Font></a>", "-"), "-")
                ' Remaining hours pick a colour by sign. A positive value, where required exceeds
                ' entered, shows brown as it is. A negative value, where more was entered than
                ' required, shows green in parentheses with the minus removed. Example: -2.5
                ' becomes (2.5) and 8 stays 8. Zero or DBNull shows a dash.
                Hrs_Rem_Total.Text = If(dt.Rows(0)("Hours_Remaining") IsNot DBNull.Value, IIf(dt.Rows(0)("Hours_Remaining") <> 0, IIf(dt.Rows(0)("Hours_Remaining") > 0, "<a href'><b><Font Color='Brown'>" + String.Format("{0:0.##}", dt.Rows(0)("Hours_Remaining")) + "</Font></b></a>", "<a href'><b><Font Color='Green'>(" + String.Format("{0:0.##}", dt.Rows(0)("Hours_Remaining")).ToString.Replace("-", "") + ")</Font></b></a>"), "-"), "-")
                ' Efficiency appends a percent sign, and zero or DBNull shows the literal 0.00%
                ' rather than a dash. Example: 75 shows 75%, and 66.666 shows 66.67%.
                Slip_Eff_Total.Text = If(dt.Rows(0)("Slip_Eff") IsNot DBNull.Value, IIf(dt.Rows(0)("Slip_Eff") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Slip_Eff")) + "%</Font></b></a>", "0.00%"), "0.00%")
                ' The per-day labels follow in groups of seven, one group per day, each using the
                ' weekly rules against that day's columns.
                lbl_ChgTotal_SUN.Text = If(dt.Rows(0)("Sun_Charge_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Sun_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Sun_Charge_Hours")) + "</Font></b></a>", "-"), "-")
                lbl_NonChgTotal_SUN.Text = If(dt.Rows(0)("Sun_Charge_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Sun_Non_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Sun_Non_Charge_Hours")) + "</Font></b></a>", "-"), "-")
                lbl_IntTotal_SUN.Text = If(dt.Rows(0)("Sun_Internal_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Sun_Internal_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Sun_Internal_Hours")) + "</Font></b></a>", "-"), "-")
                Hrs_Entered_SUN.Text = If(dt.Rows(0)("Sun_Hours_Entered") IsNot DBNull.Value, IIf(dt.Rows(0)("Sun_Hours_Entered") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Sun_Hours_Entered")) + "</Font></b></a>", "-"), "-")
                Hrs_Req_SUN.Text = If(dt.Rows(0)("Sun_Hours_Required") IsNot DBNull.Value, IIf(dt.Rows(0)("Sun_Hours_Required") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Sun_Hours_Required")) + "</Font></b></a>", "-"), "-")
                ' Example for Sunday: 8 required and 9.25 entered give -1.25, shown green as
                ' (1.25). If only the requirement is set and no slip falls on that day, entered is
                ' NULL, the expression is DBNull and a dash appears.
                Hrs_Rem_SUN.Text = If(dt.Rows(0)("Sun_Hours_Remaining") IsNot DBNull.Value, IIf(dt.Rows(0)("Sun_Hours_Remaining") <> 0, IIf(dt.Rows(0)("Sun_Hours_Remaining") > 0, "<a href'><b><Font Color='Brown'>" + String.Format("{0:0.##}", dt.Rows(0)("Sun_Hours_Remaining")) + "</Font></b></a>", "<a href'><b><Font Color='Green'>(" + String.Format("{0:0.##}", dt.Rows(0)("Sun_Hours_Remaining")).ToString.Replace("-", "") + ")</Font></b></a>"), "-"), "-")
                ' Sunday efficiency is DBNull whenever Sun_Charge_Hours is NULL, which also falls
                ' back to 0.00%.
                Slip_Eff_SUN.Text = If(dt.Rows(0)("Sun_Slip_Eff") IsNot DBNull.Value, IIf(dt.Rows(0)("Sun_Slip_Eff") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Sun_Slip_Eff")) + "%</Font></b></a>", "0.00%"), "0.00%")
                ' Monday labels read the Mon_ columns, whose date was parsed from Mon_Date.
                lbl_ChgTotal_MON.Text = If(dt.Rows(0)("Mon_Charge_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Mon_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Mon_Charge_Hours")) + "</Font></b></a>", "-"), "-")
                lbl_NonChgTotal_MON.Text = If(dt.Rows(0)("Mon_Non_Charge_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Mon_Non_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Mon_Non_Charge_Hours")) + "</Font></b></a>", "-"), "-")
                lbl_IntTotal_MON.Text = If(dt.Rows(0)("Mon_Internal_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Mon_Internal_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Mon_Internal_Hours")) + "</Font></b></a>", "-"), "-")
                Hrs_Entered_MON.Text = If(dt.Rows(0)("Mon_Hours_Entered") IsNot DBNull.Value, IIf(dt.Rows(0)("Mon_Hours_Entered") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Mon_Hours_Entered")) + "</Font></b></a>", "-"), "-")
                Hrs_Req_MON.Text = If(dt.Rows(0)("Mon_Hours_Required") IsNot DBNull.Value, IIf(dt.Rows(0)("Mon_Hours_Required") <> 0, "<a href'><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Mon_Hours_Required")) + "</Font></a>", "-"), "-")
                ' Example for Monday: 8 required and 6 entered give 2, shown brown as 2.
                Hrs_Rem_MON.Text = If(dt.Rows(0)("Mon_Hours_Remaining") IsNot DBNull.Value, IIf(dt.Rows(0)("Mon_Hours_Remaining") <> 0, IIf(dt.Rows(0)("Mon_Hours_Remaining") > 0, "<a href'><b><Font Color='Brown'>" + String.Format("{0:0.##}", dt.Rows(0)("Mon_Hours_Remaining")) + "</Font></b></a>", "<a href'><b><Font Color='Green'>(" + String.Format("{0:0.##}", dt.Rows(0)("Mon_Hours_Remaining")).ToString.Replace("-", "") + ")</Font></b></a>"), "-"), "-")
                Slip_Eff_MON.Text = If(dt.Rows(0)("Mon_Slip_Eff") IsNot DBNull.Value, IIf(dt.Rows(0)("Mon_Slip_Eff") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Mon_Slip_Eff")) + "%</Font></b></a>", "0.00%"), "0.00%")


                ' Tuesday labels read the Tue_ columns. Their figures belong to whatever date
                ' Tue_Date held, even if that date is not a Tuesday.
                lbl_ChgTotal_TUE.Text = If(dt.Rows(0)("Tue_Charge_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Tue_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Tue_Charge_Hours")) + "</Font></b></a>", "-"), "-")
                lbl_NonChgTotal_TUE.Text = If(dt.Rows(0)("Tue_Non_Charge_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Tue_Non_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Tue_Non_Charge_Hours")) + "</Font></b></a>", "-"), "-")
                lbl_IntTotal_TUE.Text = If(dt.Rows(0)("Tue_Internal_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Tue_Internal_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Tue_Internal_Hours")) + "</Font></b></a>", "-"), "-")
                Hrs_Entered_TUE.Text = If(dt.Rows(0)("Tue_Hours_Entered") IsNot DBNull.Value, IIf(dt.Rows(0)("Tue_Hours_Entered") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Tue_Hours_Entered")) + "</Font></b></a>", "-"), "-")
                Hrs_Req_TUE.Text = If(dt.Rows(0)("Tue_Hours_Required") IsNot DBNull.Value, IIf(dt.Rows(0)("Tue_Hours_Required") <> 0, "<a href'><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Tue_Hours_Required")) + "</Font></a>", "-"), "-")
                Hrs_Rem_TUE.Text = If(dt.Rows(0)("Tue_Hours_Remaining") IsNot DBNull.Value, IIf(dt.Rows(0)("Tue_Hours_Remaining") <> 0, IIf(dt.Rows(0)("Tue_Hours_Remaining") > 0, "<a href'><b><Font Color='Brown'>" + String.Format("{0:0.##}", dt.Rows(0)("Tue_Hours_Remaining")) + "</Font></b></a>", "<a href'><b><Font Color='Green'>(" + String.Format("{0:0.##}", dt.Rows(0)("Tue_Hours_Remaining")).ToString.Replace("-", "") + ")</Font></b></a>"), "-"), "-")
                Slip_Eff_TUE.Text = If(dt.Rows(0)("Tue_Slip_Eff") IsNot DBNull.Value, IIf(dt.Rows(0)("Tue_Slip_Eff") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Tue_Slip_Eff")) + "%</Font></b></a>", "0.00%"), "0.00%")

                ' Wednesday labels read the Wed_ columns, using the same rules.
                lbl_ChgTotal_WED.Text = If(dt.Rows(0)("Wed_Charge_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Wed_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Wed_Charge_Hours")) + "</Font></b></a>", "-"), "-")
                lbl_NonChgTotal_WED.Text = If(dt.Rows(0)("Wed_Non_Charge_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Wed_Non_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Wed_Non_Charge_Hours")) + "</Font></b></a>", "-"), "-")
                lbl_IntTotal_WED.Text = If(dt.Rows(0)("Wed_Internal_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Wed_Internal_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Wed_Internal_Hours")) + "</Font></b></a>", "-"), "-")
                Hrs_Entered_WED.Text = If(dt.Rows(0)("Wed_Hours_Entered") IsNot DBNull.Value, IIf(dt.Rows(0)("Wed_Hours_Entered") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Wed_Hours_Entered")) + "</Font></b></a>", "-"), "-")
                Hrs_Req_WED.Text = If(dt.Rows(0)("Wed_Hours_Required") IsNot DBNull.Value, IIf(dt.Rows(0)("Wed_Hours_Required") <> 0, "<a href'><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Wed_Hours_Required")) + "</Font></a>", "-"), "-")
                Hrs_Rem_WED.Text = If(dt.Rows(0)("Wed_Hours_Remaining") IsNot DBNull.Value, IIf(dt.Rows(0)("Wed_Hours_Remaining") <> 0, IIf(dt.Rows(0)("Wed_Hours_Remaining") > 0, "<a href'><b><Font Color='Brown'>" + String.Format("{0:0.##}", dt.Rows(0)("Wed_Hours_Remaining")) + "</Font></b></a>", "<a href'><b><Font Color='Green'>(" + String.Format("{0:0.##}", dt.Rows(0)("Wed_Hours_Remaining")).ToString.Replace("-", "") + ")</Font></b></a>"), "-"), "-")
                Slip_Eff_Wed.Text = If(dt.Rows(0)("Wed_Slip_Eff") IsNot DBNull.Value, IIf(dt.Rows(0)("Wed_Slip_Eff") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Wed_Slip_Eff")) + "%</Font></b></a>", "0.00%"), "0.00%")

                ' Thursday labels read the Thu_ columns.
                lbl_ChgTotal_THU.Text = If(dt.Rows(0)("Thu_Charge_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Thu_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Thu_Charge_Hours")) + "</Font></b></a>", "-"), "-")
                lbl_NonChgTotal_THU.Text = If(dt.Rows(0)("Thu_Non_Charge_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Thu_Non_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Thu_Non_Charge_Hours")) + "</Font></b></a>", "-"), "-")
                lbl_IntTotal_THU.Text = If(dt.Rows(0)("Thu_Internal_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Thu_Internal_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Thu_Internal_Hours")) + "</Font></b></a>", "-"), "-")
                Hrs_Entered_THU.Text = If(dt.Rows(0)("Thu_Hours_Entered") IsNot DBNull.Value, IIf(dt.Rows(0)("Thu_Hours_Entered") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Thu_Hours_Entered")) + "</Font></b></a>", "-"), "-")
                Hrs_Req_THU.Text = If(dt.Rows(0)("Thu_Hours_Required") IsNot DBNull.Value, IIf(dt.Rows(0)("Thu_Hours_Required") <> 0, "<a href'><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Thu_Hours_Required")) + "</Font></a>", "-"), "-")
                Hrs_Rem_THU.Text = If(dt.Rows(0)("Thu_Hours_Remaining") IsNot DBNull.Value, IIf(dt.Rows(0)("Thu_Hours_Remaining") <> 0, IIf(dt.Rows(0)("Thu_Hours_Remaining") > 0, "<a href'><b><Font Color='Brown'>" + String.Format("{0:0.##}", dt.Rows(0)("Thu_Hours_Remaining")) + "</Font></b></a>", "<a href'><b><Font Color='Green'>(" + String.Format("{0:0.##}", dt.Rows(0)("Thu_Hours_Remaining")).ToString.Replace("-", "") + ")</Font></b></a>"), "-"), "-")
                Slip_Eff_THU.Text = If(dt.Rows(0)("Thu_Slip_Eff") IsNot DBNull.Value, IIf(dt.Rows(0)("Thu_Slip_Eff") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Thu_Slip_Eff")) + "%</Font></b></a>", "0.00%"), "0.00%")

                ' Friday labels read the Fri_ columns.
                lbl_ChgTotal_FRI.Text = If(dt.Rows(0)("Fri_Charge_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Fri_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Fri_Charge_Hours")) + "</Font></b></a>", "-"), "-")
                lbl_NonChgTotal_FRI.Text = If(dt.Rows(0)("Fri_Non_Charge_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Fri_Non_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Fri_Non_Charge_Hours")) + "</Font></b></a>", "-"), "-")
                lbl_IntTotal_FRI.Text = If(dt.Rows(0)("Fri_Internal_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Fri_Internal_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Fri_Internal_Hours")) + "</Font></b></a>", "-"), "-")
                Hrs_Entered_FRI.Text = If(dt.Rows(0)("Fri_Hours_Entered") IsNot DBNull.Value, IIf(dt.Rows(0)("Fri_Hours_Entered") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Fri_Hours_Entered")) + "</Font></b></a>", "-"), "-")
                Hrs_Req_FRI.Text = If(dt.Rows(0)("Fri_Hours_Required") IsNot DBNull.Value, IIf(dt.Rows(0)("Fri_Hours_Required") <> 0, "<a href'><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Fri_Hours_Required")) + "</Font></a>", "-"), "-")
                Hrs_Rem_FRI.Text = If(dt.Rows(0)("Fri_Hours_Remaining") IsNot DBNull.Value, IIf(dt.Rows(0)("Fri_Hours_Remaining") <> 0, IIf(dt.Rows(0)("Fri_Hours_Remaining") > 0, "<a href'><b><Font Color='Brown'>" + String.Format("{0:0.##}", dt.Rows(0)("Fri_Hours_Remaining")) + "</Font></b></a>", "<a href'><b><Font Color='Green'>(" + String.Format("{0:0.##}", dt.Rows(0)("Fri_Hours_Remaining")).ToString.Replace("-", "") + ")</Font></b></a>"), "-"), "-")
                Slip_Eff_FRI.Text = If(dt.Rows(0)("Fri_Slip_Eff") IsNot DBNull.Value, IIf(dt.Rows(0)("Fri_Slip_Eff") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Fri_Slip_Eff")) + "%</Font></b></a>", "0.00%"), "0.00%")

                ' Saturday is the last group. After it the method returns with no further state
                ' change.
                lbl_ChgTotal_SAT.Text = If(dt.Rows(0)("Sat_Charge_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Sat_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Sat_Charge_Hours")) + "</Font></b></a>", "-"), "-")
                lbl_NonChgTotal_SAT.Text = If(dt.Rows(0)("Sat_Non_Charge_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Sat_Non_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Sat_Non_Charge_Hours")) + "</Font></b></a>", "-"), "-")
                lbl_IntTotal_SAT.Text = If(dt.Rows(0)("Sat_Internal_Hours") IsNot DBNull.Value, IIf(dt.Rows(0)("Sat_Internal_Hours") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Sat_Internal_Hours")) + "</Font></b></a>", "-"), "-")
                Hrs_Entered_SAT.Text = If(dt.Rows(0)("Sat_Hours_Entered") IsNot DBNull.Value, IIf(dt.Rows(0)("Sat_Hours_Entered") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Sat_Hours_Entered")) + "</Font></b></a>", "-"), "-")
                Hrs_Req_SAT.Text = If(dt.Rows(0)("Sat_Hours_Required") IsNot DBNull.Value, IIf(dt.Rows(0)("Sat_Hours_Required") <> 0, "<a href'><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Sat_Hours_Required")) + "</Font></a>", "-"), "-")
                Hrs_Rem_SAT.Text = If(dt.Rows(0)("Sat_Hours_Remaining") IsNot DBNull.Value, IIf(dt.Rows(0)("Sat_Hours_Remaining") <> 0, IIf(dt.Rows(0)("Sat_Hours_Remaining") > 0, "<a href'><b><Font Color='Brown'>" + String.Format("{0:0.##}", dt.Rows(0)("Sat_Hours_Remaining")) + "</Font></b></a>", "<a href'><b><Font Color='Green'>(" + String.Format("{0:0.##}", dt.Rows(0)("Sat_Hours_Remaining")).ToString.Replace("-", "") + ")</Font></b></a>"), "-"), "-")
                ' Example for Saturday: 0 required means no efficiency expression was set, so the
                ' value is 0 and the label shows 0.00%.
                Slip_Eff_SAT.Text = If(dt.Rows(0)("Sat_Slip_Eff") IsNot DBNull.Value, IIf(dt.Rows(0)("Sat_Slip_Eff") <> 0, "<a href'><b><Font Color='Black'>" + String.Format("{0:0.##}", dt.Rows(0)("Sat_Slip_Eff")) + "%</Font></b></a>", "0.00%"), "0.00%")


            End If
        Catch ex As Exception

        End Try


    End Sub

End Class
