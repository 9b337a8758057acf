' Saves and reloads one user's chart filter settings in the chartFilters table, using the SQL
' connection stored in the session as "cnGlobal". saveChartFilters finds the row for a user, chart
' and form name, copies this object's properties into it, and writes it back through a data
' adapter. LoadFilterData reads the session user's Dashboard row for one chart and turns it into a
' chartRTFilters object: dates, flags, comma-separated lists with "N ... Selected" labels, and
' charge or reimbursement status for certain charts. Loading also needs the session value
' "gs_user_id".
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI

Public Class ChartFilters
    Public Property chart_filter_id As Guid
    Public Property user_id As Guid
    Public Property ol_client_id As Int32
    Public Property chart_id As Guid
    Public Property datefrom As Nullable(Of DateTime)
    Public Property dateto As Nullable(Of DateTime)
    Public Property employee As String
    Public Property formName As String
    Public Property flagExcludeCurMonth As Integer
    Public Property chargeStatus As Integer
    Public Property reimbStatus As Integer
    Public Property departments As String
    Public Property filterRange As String
    Public Property flagActiveProjects As Integer
    Public Property leaderFilter As String

    ''' <summary>
    ''' saveChartFilters replaces these public fields on every call, and they keep the last adapter,
    ''' data set and builder afterwards.
    ''' </summary>
    Public _da_ChartFilter As SqlDataAdapter = Nothing
    Public _ds_ChartFilter As DataSet = Nothing
    Public _dt_ChartFilter As DataTable = Nothing
    Public cb_chartFilter As SqlCommandBuilder = Nothing

    Function saveChartFilters(ByVal sUser_id As String, ByVal sChartID As String) As Boolean


        Dim sql As String = "SELECT * FROM chartFilters WHERE user_id = @user_id AND chart_id = @chart_id and upper(form_Name)=@form_name"
        Dim cmd As New SqlCommand(sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        ' If() turns a Nothing argument into an empty string, so neither parameter is ever null.
        cmd.Parameters.AddWithValue("@user_id", If(sUser_id, ""))
        cmd.Parameters.AddWithValue("@chart_id", If(sChartID, ""))
        cmd.Parameters.AddWithValue("@form_name", _formName.ToUpper)
        _da_ChartFilter = New SqlDataAdapter(cmd)
        _ds_ChartFilter = New DataSet
        _da_ChartFilter.Fill(_ds_ChartFilter)
        cb_chartFilter = New SqlCommandBuilder(_da_ChartFilter)

        Dim dr As DataRow
        ' The first matching row is edited in place; if there is none, a new detached row with the
        ' table's columns is filled instead.
        If _ds_ChartFilter.Tables(0).Rows.Count > 0 Then
            dr = _ds_ChartFilter.Tables(0).Rows(0)
        Else
            dr = _ds_ChartFilter.Tables(0).NewRow
        End If

        ' Below, comparing a Guid or Integer with Nothing compares it with its default (Guid.Empty
        ' or 0), so those properties are copied only when non-default; a string compared with
        ' Nothing also treats "" as Nothing, so an empty filterRange is skipped.
        dr.BeginEdit()

        'Enter data into the row
        If _chart_filter_id <> Nothing Then
            dr("chart_filter_id") = _chart_filter_id
        End If

        If _filterRange <> Nothing Then
            dr("filter_range") = _filterRange
        End If

        If _user_id <> Nothing Then
            dr("user_id") = _user_id
        End If

        If _ol_client_id <> Nothing Then
            dr("ol_client_id") = _ol_client_id
        End If

        If _chart_id <> Nothing Then
            dr("chart_id") = _chart_id
        Else
            If _chart_id = Nothing Then
                ' An unset chart id is stored as Guid.Empty rather than left as it was.
                dr("chart_id") = Guid.Empty
            End If
        End If

        If _datefrom Is Nothing Then
            ' An unset date clears the column to NULL, so saving without dates removes earlier
            ' stored dates.
            dr("datefrom") = System.DBNull.Value
        Else
            dr("datefrom") = _datefrom
        End If

        If _dateto Is Nothing Then
            dr("dateto") = System.DBNull.Value
        Else
            dr("dateto") = _dateto

        End If

        If _formName IsNot Nothing Then
            dr("form_name") = _formName

        End If

        If _employee IsNot Nothing Then
            dr("userfilter") = _employee
        End If

        'excludeCurMonth
        If IsNumeric(_flagExcludeCurMonth) Then
            ' An Integer always passes IsNumeric, so this flag and both status values are written
            ' on every save, including 0.
            dr("flagExcludeCurMonth") = _flagExcludeCurMonth
        End If

        If IsNumeric(_reimbStatus) Then
            dr("reimbStatus") = _reimbStatus
        End If

        If IsNumeric(_chargeStatus) Then
            dr("chargeStatus") = _chargeStatus
        End If

        If _departments IsNot Nothing Then
            dr("departmentfilter") = _departments
        End If

        If IsNumeric(_flagActiveProjects) Then
            dr("flagActiveProjects") = _flagActiveProjects
        End If

        If _leaderFilter IsNot Nothing Then
            dr("leaderFilter") = _leaderFilter
        End If

        dr.EndEdit()

        ' Only a new row is added; an existing row already belongs to the table and is marked
        ' modified by the edit.
        If _ds_ChartFilter.Tables(0).Rows.Count <= 0 Then
            _ds_ChartFilter.Tables(0).Rows.Add(dr)
        End If

        ' Update sends an INSERT for an added row or an UPDATE for a modified one.
        _da_ChartFilter.Update(_ds_ChartFilter)

        Return True

    End Function

    ''' <summary>
    ''' Returns Nothing when the session has no user. Otherwise it returns an object whose
    ''' hasFilters is True only if at least one stored setting was applied.
    ''' </summary>
    Public Function LoadFilterData(ByVal chart_id As String) As chartRTFilters
        Dim filterData As New chartRTFilters
        filterData.hasFilters = False

        If HttpContext.Current.Session("gs_user_id") Is Nothing Then Return Nothing

        ' The form name is fixed to 'Dashboard', and single quotes in both values are doubled
        ' inside the literals.
        Dim sql As String = "SELECT * FROM ChartFilters where user_id = '" & HttpContext.Current.Session("gs_user_id").ToString.Replace("'", "''") & "' AND  form_name='Dashboard' AND  chart_id = '" & chart_id.ToString.Replace("'", "''") & "'"

        Dim dt As New DataTable
        Dim cn As SqlConnection

        cn = HttpContext.Current.Session("cnGlobal")
        dt = gf_GetDataTable2(cn, sql)

        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then


            'Change DateSpan
            If dt.Rows(0)("filter_range") & "" <> "" AndAlso dt.Rows(0)("filter_range") & "" <> "Custom" AndAlso dt.Rows(0)("filter_range") & "" <> "-None-" Then
                Dim dateFrom As DateTime
                Dim dateTo As DateTime

                ' For a named range, gp_selStaticDate fills dateFrom and dateTo by reference, and
                ' the stored datefrom and dateto columns are ignored.
                gp_selStaticDate(dt.Rows(0)("filter_range") & "", dateFrom, dateTo)

                filterData.fromDate = AOCulture.gf_ConvertToSystemDate(dateFrom)
                filterData.toDate = AOCulture.gf_ConvertToSystemDate(dateTo)
                filterData.hasFilters = True
            Else
                If dt.Rows(0)("dateFrom") & "" <> "" Then
                    filterData.fromDate = CDate(dt.Rows(0)("dateFrom"))
                    filterData.hasFilters = True
                End If

                If dt.Rows(0)("dateTo") & "" <> "" Then
                    filterData.toDate = CDate(dt.Rows(0)("dateTo"))
                    filterData.hasFilters = True
                End If
            End If

            'Exclude Current Month
            If dt.Rows(0)("flagExcludeCurMonth") & "" <> "" AndAlso dt.Rows(0)("flagExcludeCurMonth") & "" <> "0" Then
                ' Empty and "0" both mean the flag is off, so only other stored values are copied.
                filterData.excludeCurrMonth = dt.Rows(0)("flagExcludeCurMonth")
                filterData.hasFilters = True
            End If

            'lista de Principales

            Dim sPrincipales As String = ""
            sPrincipales = dt.Rows(0)("userfilter") & ""
            If sPrincipales <> "" Then

                ' The string is split again on each pass. For "a,b,c" the loop runs three times,
                ' adds a, b and c, and sets the label to "3 ... Selected" each time. A trailing
                ' comma adds an empty item and counts it.
                For i = 0 To sPrincipales.Split(",").Length - 1
                    Try
                        ' The chart ids listed here store the entries as principals, and any other
                        ' chart stores them as users.
                        If chart_id.ToString.ToUpper = "00000000-0000-0000-0000-000000000000" Or chart_id.ToString.ToUpper = "DE8315BC-5331-4B88-BAF3-D5A51A4C8D3D" Or chart_id.ToString.ToUpper = "969EA518-5D3C-4FC1-AAF7-629D435A1206" Or chart_id.ToString.ToUpper = "3B3B98B5-875A-40C0-8699-CFB5E29BA0A7" Then
                            filterData.principal = sPrincipales.Split(",").Length.ToString & " Principal(s) Selected"
                            If filterData.listPrincipal Is Nothing Then filterData.listPrincipal = New List(Of String)
                            filterData.listPrincipal.Add(sPrincipales.Split(",")(i))
                        Else
                            filterData.principal = sPrincipales.Split(",").Length.ToString & " User(s) Selected"
                            If filterData.listUsers Is Nothing Then filterData.listUsers = New List(Of String)
                            filterData.listUsers.Add(sPrincipales.Split(",")(i))
                        End If

                    Catch ex As Exception

                    End Try
                    filterData.hasFilters = True
                Next
            End If

            'lista de Departamentos

            Dim sDepartments As String = ""
            sDepartments = dt.Rows(0)("departmentfilter") & ""
            If sDepartments <> "" Then
                Try
                    ' The count label is set once from the number of comma-separated parts, and
                    ' the same parts fill listDepartment.
                    filterData.department = sDepartments.Split(",").Length.ToString & " Department(s) Selected"

                    For i = 0 To sDepartments.Split(",").Length - 1
                        If filterData.listDepartment Is Nothing Then filterData.listDepartment = New List(Of String)
                        filterData.listDepartment.Add(sDepartments.Split(",")(i))
                        filterData.hasFilters = True
                    Next i

                Catch
                End Try
            End If

            'Active Projects Only
            If dt.Rows(0)("flagActiveProjects") & "" <> "" AndAlso dt.Rows(0)("flagActiveProjects") & "" <> "0" Then
                filterData.activeProjects = dt.Rows(0)("flagActiveProjects")
                filterData.hasFilters = True
            End If

            ' Charge status is read for the two chart ids in this string, and reimbursement status
            ' only for the first one. The column values are cast to the chartRTFilters enums.
            If "281CD783-2A42-4F31-ADAB-7F29CC6C61CA 8F517A2F-664D-493F-8126-39B14DEEB9BE".Contains(chart_id.ToString.ToUpper) Then

                If dt.Rows(0)("ChargeStatus") IsNot Nothing Then
                    filterData.chargeStatus = CType(dt.Rows(0)("ChargeStatus"), chartRTFilters.ChargeCats)
                End If

                If "281CD783-2A42-4F31-ADAB-7F29CC6C61CA".Contains(chart_id.ToString.ToUpper) Then
                    If dt.Rows(0)("reimbStatus") IsNot Nothing Then
                        filterData.reimbStatus = CType(dt.Rows(0)("reimbStatus"), chartRTFilters.ReimbCats)
                    End If
                End If

            End If

            'lista de Managers
            Dim sManagers As String = ""
            sManagers = dt.Rows(0)("leaderFilter") & ""
            If sManagers <> "" Then
                Try
                    ' Leaders follow the same pattern as departments: a count label, one list
                    ' entry per comma-separated part, and an empty Catch that ignores errors.
                    filterData.leader = sManagers.Split(",").Length.ToString & " Leader(s) Selected"
                    For i = 0 To sManagers.Split(",").Length - 1
                        If filterData.listLeader Is Nothing Then filterData.listLeader = New List(Of String)
                        filterData.listLeader.Add(sManagers.Split(",")(i))
                        filterData.hasFilters = True
                    Next
                Catch
                End Try
            End If
        End If

        ' With no matching row, the object comes back with hasFilters False and nothing else set.
        Return filterData
    End Function


End Class
