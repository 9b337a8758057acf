' Holds one row of the project_job_code table as nullable properties and moves it to and from SQL
' Server, together with shared queries over the tree of job codes linked through parent_id. Insert
' and Update fill a DataSet through a SqlDataAdapter on the session's cnGlobal connection, copy
' only the properties that have a value, and let a SqlCommandBuilder write the change. Insert and
' Delete then call fp_UpdateJobCodeSortOrder, which walks the project's tree depth-first and
' rewrites invoice_sort_order and node_level for every loaded row; Update does not.
' gf_getProjectJobCode, gf_GetBillRate and gf_GetProjectDetailJobCodes open their own connection
' from SQLNative on each call. gf_CheckInUse, the renumbering and the project lookup in Delete use
' cnGlobal instead.
Imports System.Web
Imports System.Data.SqlClient

Public Class project_job_code
    ''' <summary>
    ''' Each field backs the property and table column of the same name. A Nothing value, or the
    ''' empty GUID for Guid fields, means "not set", and Insert and Update then leave that column
    ''' untouched.
    ''' </summary>
    Dim _project_job_code_id As Guid
    Dim _flag_active As Nullable(Of Short)
    Dim _bill_rate As Nullable(Of Double)
    Dim _budget_fees As Nullable(Of Double)
    Dim _budget_hours As Nullable(Of Double)
    Dim _flag_cap As Nullable(Of Short)
    Dim _project_id As Guid
    Dim _sort_order As Nullable(Of Short)
    Dim _shuffle As Nullable(Of Short)
    Dim _ol_client_id As Nullable(Of Short)
    Dim _job_code_name As String
    Dim _parent_id As Guid
    Dim _pref_job_code_id As Guid
    Dim _node_expanded As Nullable(Of Short)
    Dim _node_has_children As Nullable(Of Short)
    Dim _node_last_child As Nullable(Of Short)
    Dim _node_is_parent As Nullable(Of Short)
    Dim _clc_actual_fees As Nullable(Of Double)
    Dim _clc_actual_hours As Nullable(Of Double)
    Dim _clc_actual_percent As Nullable(Of Double)
    Dim _clc_actual_rate As Nullable(Of Double)
    Dim _clc_budget_rate As Nullable(Of Double)
    Dim _clc_invoiced_fees As Nullable(Of Double)
    Dim _clc_invoiced_percent As Nullable(Of Double)
    Dim _clc_invoiced_remaining As Nullable(Of Double)
    Dim _budget_rate As Nullable(Of Double)
    Dim _tax_slipspecific_rate As Nullable(Of Double)
    Dim _tax_tworates_userate1 As Nullable(Of Short)
    Dim _tax_tworates_userate2 As Nullable(Of Short)
    Dim _clc_qv_cost As Nullable(Of Double)
    Dim _clc_qv_billed As Nullable(Of Double)
    Dim _clc_qv_remaining As Nullable(Of Double)
    Dim _clc_budget_hours As Nullable(Of Double)
    Dim _clc_budget_fees As Nullable(Of Double)
    Dim _clc_quickview_bars As String
    Dim _qblinkid As String
    Dim _clc_display_jobcodename As String
    Dim _parent_id_copy As Nullable(Of Short)
    Dim _modify_date As Nullable(Of DateTime)

    ''' <summary>
    ''' Insert and Update rebuild these three objects on every call and leave them here afterwards.
    ''' No other member reads them.
    ''' </summary>
    Dim _ds_project_job_code As DataSet
    Dim _da_project_job_code As SqlDataAdapter
    Dim _cmdBuilder As SqlCommandBuilder

    ''' <summary>
    ''' Primary key of the row. Insert omits it when it is the empty GUID, so the database supplies
    ''' the key in that case.
    ''' </summary>
    Public Property project_job_code_id() As Guid
        Get
            Return _project_job_code_id
        End Get
        Set(ByVal Value As Guid)
            _project_job_code_id = Value
        End Set
    End Property

    Public Property flag_active() As Nullable(Of Short)
        Get
            Return _flag_active
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _flag_active = Value
        End Set
    End Property

    Public Property bill_rate() As Nullable(Of Double)
        Get
            Return _bill_rate
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _bill_rate = Value
        End Set
    End Property

    Public Property budget_fees() As Nullable(Of Double)
        Get
            Return _budget_fees
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _budget_fees = Value
        End Set
    End Property

    Public Property budget_hours() As Nullable(Of Double)
        Get
            Return _budget_hours
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _budget_hours = Value
        End Set
    End Property

    Public Property flag_cap() As Nullable(Of Short)
        Get
            Return _flag_cap
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _flag_cap = Value
        End Set
    End Property

    Public Property project_id() As Guid
        Get
            Return _project_id
        End Get
        Set(ByVal Value As Guid)
            _project_id = Value
        End Set
    End Property

    Public Property sort_order() As Nullable(Of Short)
        Get
            Return _sort_order
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _sort_order = Value
        End Set
    End Property

    Public Property shuffle() As Nullable(Of Short)
        Get
            Return _shuffle
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _shuffle = Value
        End Set
    End Property

    Public Property ol_client_id() As Nullable(Of Short)
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _ol_client_id = Value
        End Set
    End Property

    Public Property job_code_name() As String
        Get
            Return _job_code_name
        End Get
        Set(ByVal Value As String)
            _job_code_name = Value
        End Set
    End Property

    ''' <summary>
    ''' Links a code to its parent code. Insert leaves the column null when this is the empty GUID,
    ''' and null is what fp_UpdateJobCodeSortOrder treats as a top-level code.
    ''' </summary>
    Public Property parent_id() As Guid
        Get
            Return _parent_id
        End Get
        Set(ByVal Value As Guid)
            _parent_id = Value
        End Set
    End Property

    Public Property pref_job_code_id() As Guid
        Get
            Return _pref_job_code_id
        End Get
        Set(ByVal Value As Guid)
            _pref_job_code_id = Value
        End Set
    End Property

    Public Property node_expanded() As Nullable(Of Short)
        Get
            Return _node_expanded
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _node_expanded = Value
        End Set
    End Property

    Public Property node_has_children() As Nullable(Of Short)
        Get
            Return _node_has_children
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _node_has_children = Value
        End Set
    End Property

    Public Property node_last_child() As Nullable(Of Short)
        Get
            Return _node_last_child
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _node_last_child = Value
        End Set
    End Property

    Public Property node_is_parent() As Nullable(Of Short)
        Get
            Return _node_is_parent
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _node_is_parent = Value
        End Set
    End Property

    Public Property clc_actual_fees() As Nullable(Of Double)
        Get
            Return _clc_actual_fees
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_actual_fees = Value
        End Set
    End Property

    Public Property clc_actual_hours() As Nullable(Of Double)
        Get
            Return _clc_actual_hours
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_actual_hours = Value
        End Set
    End Property

    Public Property clc_actual_percent() As Nullable(Of Double)
        Get
            Return _clc_actual_percent
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_actual_percent = Value
        End Set
    End Property

    Public Property clc_actual_rate() As Nullable(Of Double)
        Get
            Return _clc_actual_rate
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_actual_rate = Value
        End Set
    End Property

    Public Property clc_budget_rate() As Nullable(Of Double)
        Get
            Return _clc_budget_rate
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_budget_rate = Value
        End Set
    End Property

    Public Property clc_invoiced_fees() As Nullable(Of Double)
        Get
            Return _clc_invoiced_fees
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_invoiced_fees = Value
        End Set
    End Property

    Public Property clc_invoiced_percent() As Nullable(Of Double)
        Get
            Return _clc_invoiced_percent
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_invoiced_percent = Value
        End Set
    End Property

    Public Property clc_invoiced_remaining() As Nullable(Of Double)
        Get
            Return _clc_invoiced_remaining
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_invoiced_remaining = Value
        End Set
    End Property

    Public Property budget_rate() As Nullable(Of Double)
        Get
            Return _budget_rate
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _budget_rate = Value
        End Set
    End Property

    Public Property tax_slipspecific_rate() As Nullable(Of Double)
        Get
            Return _tax_slipspecific_rate
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _tax_slipspecific_rate = Value
        End Set
    End Property

    Public Property tax_tworates_userate1() As Nullable(Of Short)
        Get
            Return _tax_tworates_userate1
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _tax_tworates_userate1 = Value
        End Set
    End Property

    Public Property tax_tworates_userate2() As Nullable(Of Short)
        Get
            Return _tax_tworates_userate2
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _tax_tworates_userate2 = Value
        End Set
    End Property

    Public Property clc_qv_cost() As Nullable(Of Double)
        Get
            Return _clc_qv_cost
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_qv_cost = Value
        End Set
    End Property

    Public Property clc_qv_billed() As Nullable(Of Double)
        Get
            Return _clc_qv_billed
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_qv_billed = Value
        End Set
    End Property

    Public Property clc_qv_remaining() As Nullable(Of Double)
        Get
            Return _clc_qv_remaining
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_qv_remaining = Value
        End Set
    End Property

    Public Property clc_budget_hours() As Nullable(Of Double)
        Get
            Return _clc_budget_hours
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_budget_hours = Value
        End Set
    End Property

    Public Property clc_budget_fees() As Nullable(Of Double)
        Get
            Return _clc_budget_fees
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_budget_fees = Value
        End Set
    End Property

    Public Property clc_quickview_bars() As String
        Get
            Return _clc_quickview_bars
        End Get
        Set(ByVal Value As String)
            _clc_quickview_bars = Value
        End Set
    End Property

    Public Property qblinkid() As String
        Get
            Return _qblinkid
        End Get
        Set(ByVal Value As String)
            _qblinkid = Value
        End Set
    End Property

    Public Property clc_display_jobcodename() As String
        Get
            Return _clc_display_jobcodename
        End Get
        Set(ByVal Value As String)
            _clc_display_jobcodename = Value
        End Set
    End Property

    Public Property parent_id_copy() As Nullable(Of Short)
        Get
            Return _parent_id_copy
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _parent_id_copy = Value
        End Set
    End Property

    Public Property modify_date() As Nullable(Of DateTime)
        Get
            Return _modify_date
        End Get
        Set(ByVal Value As Nullable(Of DateTime))
            _modify_date = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the active job codes linked to one project phase as text, value, haschild and
    ''' sort_order rows. Unless getsubjobcode is True and parent_id has a value, only top-level
    ''' codes come back: those whose parent_id is null or the empty GUID. With both set, only the
    ''' direct children of parent_id come back.
    ''' </summary>
    Public Shared Function gf_getProjectJobCode(ByVal project_phase_id As Guid, Optional ByVal getsubjobcode As Boolean = False, Optional ByVal parent_id As Nullable(Of Guid) = Nothing) As DataTable
        Using cn As New SqlConnection(New SQLNative().ConnectionString)
            If cn.State <> System.Data.ConnectionState.Open Then cn.Open()
            Dim cm As SqlCommand = cn.CreateCommand

            With cm
                ' Only codes with node_has_children exactly 1 get the bare id as value. Every
                ' other code gets its id, then ' |. ', then flag_cap, so a leaf with flag_cap 1
                ' yields "<id> |. 1" and callers must split on that separator to get the id back.
                ' DISTINCT folds identical rows that the phase join repeats.
                .CommandText = "SELECT distinct job_code_name as text, " & _
                " case when node_has_children=1 then CONVERT(varchar(50), PJC.project_job_code_id)" & _
                " else CONVERT(varchar(50), PJC.project_job_code_id) + ' |. ' + CONVERT(varchar(50),PJC.flag_cap)  end as value," & _
                "node_has_children as haschild,sort_order" & _
                " From project_job_code PJC INNER JOIN [project_phase_job_code] PPJC ON PJC.project_job_code_id = PPJC.project_job_code_id WHERE flag_active=1 and PPJC.project_phase_id  = @project_phase_id " & _
                 ""
                .CommandType = CommandType.Text
                .Transaction = Nothing


                .Parameters.Clear()
                ' Both branches below add @parent_id, so the command always carries the same two
                ' parameters whatever the mode.
                .Parameters.Add(New SqlParameter("@project_phase_id", SqlDbType.UniqueIdentifier)).Value = project_phase_id
                If getsubjobcode AndAlso parent_id.HasValue Then
                    .CommandText &= " and parent_id=@parent_id"

                    .Parameters.Add(New SqlParameter("@parent_id", SqlDbType.UniqueIdentifier)).Value = parent_id

                Else
                    ' This fragment starts without a space and depends on the trailing space that
                    ' ends the base query text.
                    .CommandText &= "and (PJC.parent_id is null or PJC.parent_id=@parent_id)"
                    ' The empty GUID stands for "no parent" here, so rows stored with it join the
                    ' null-parent rows at top level.
                    .Parameters.Add(New SqlParameter("@parent_id", SqlDbType.UniqueIdentifier)).Value = Guid.Empty
                End If

                ' Codes are ordered by sort_order first, and job_code_name only breaks ties, so
                ' two codes with sort_order 1 appear alphabetically.
                .CommandText &= " order by sort_order, job_code_name asc"


            End With

            ' The Using block closes the connection on return, but the filled DataTable is
            ' disconnected and stays usable by the caller.
            Dim dt As New DataTable("project_Phase_job")
            Dim da As New SqlDataAdapter(cm)
            da.Fill(dt)

            Return dt

        End Using
    End Function

    ''' <summary>
    ''' Returns -1 when the code exists but its bill_rate is null, so callers can tell "no rate"
    ''' apart from a rate of 0. Nothing here catches errors, so database failures reach the caller.
    ''' </summary>
    Public Shared Function gf_GetBillRate(ByVal project_job_code_id As Guid) As Decimal
        Using cn As New SqlConnection(New SQLNative().ConnectionString)
            If cn.State <> System.Data.ConnectionState.Open Then cn.Open()
            Dim cm As SqlCommand = cn.CreateCommand

            cm.CommandText = "SELECT isnull(pjc.bill_rate,-1) FROM project_job_code pjc WHERE pjc.project_job_code_id = @project_job_code_id"


            cm.CommandType = CommandType.Text
            cm.Transaction = Nothing


            cm.Parameters.Clear()
            cm.Parameters.Add(New SqlParameter("@project_job_code_id", SqlDbType.UniqueIdentifier)).Value = project_job_code_id

            ' For bill_rate 85.5 the scalar formats as "85.5" and parses back to 85.5D. CStr and
            ' Decimal.Parse both use the current culture, so the text round-trips. When no row
            ' matches, the scalar is Nothing, CStr gives an empty string, and Decimal.Parse throws
            ' a FormatException.
            Dim billrate As Decimal = Decimal.Parse(CStr(cm.ExecuteScalar()))

            Return billrate
        End Using
    End Function

    ''' <summary>
    ''' Counts time_expense rows charged either to the code itself or to one of its direct children;
    ''' grandchildren are not checked. The String result is converted to Boolean on return, so "0"
    ''' gives False and any other count, such as "3", gives True.
    ''' </summary>
    Public Shared Function gf_CheckInUse(ByVal pJobCodeId As String) As Boolean
        Dim lReturn As String
        Try
            ' Single quotes in the id are doubled so that the whole value stays inside one SQL
            ' string literal, in both places it is embedded.
            Dim lSQL As String = "SELECT count(*) FROM time_expense WHERE " & _
                        " job_code_id in(Select distinct project_job_code_id from project_job_code where parent_id= '" & Replace(pJobCodeId, "'", "''") & "') or job_code_id='" & Replace(pJobCodeId, "'", "''") & "';"
            lReturn = gf_ExecuteQueryScalar(lSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            ' An empty scalar result is treated as a count of zero. On any error the code is
            ' reported as in use, which means True.
            If lReturn = "" Then lReturn = 0
        Catch ex As Exception
            lReturn = 1
        End Try
        Return lReturn
    End Function

    ''' <summary>
    ''' Renumbers every job code of one project in tree order. It writes a running position to
    ''' invoice_sort_order and the depth, with top level as 0, to node_level. Any exception ends the
    ''' method without a report, so Insert and Delete still return their own result.
    ''' </summary>
    Public Shared Sub fp_UpdateJobCodeSortOrder(ByVal pProjectId As String)
        Dim lSQL As String
        Dim lDataTable As New DataTable
        Try
            lSQL = "SELECT * FROM project_job_code WHERE project_id = '" & Replace(pProjectId, "'", "''") & "'"
            ' Loads all columns on cnGlobal, so the table carries invoice_sort_order and
            ' node_level for the Item writes below.
            lDataTable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lSQL)
            If lDataTable Is Nothing OrElse lDataTable.Rows.Count = 0 Then Exit Sub

            Dim k As Integer
            ' Roots are rows whose parent_id is null; siblings at every depth are visited in
            ' sort_order. Example: roots A (sort 1) and B (sort 2), where A has children A1 and A2
            ' and A1 has child A1a, get numbered A=1 level 0, A1=2 level 1, A1a=3 level 2, A2=4
            ' level 1, B=5 level 0.
            Dim dArray() As DataRow = lDataTable.Select("parent_id IS NULL", "sort_order")
            ' When no row has a null parent_id, nothing is numbered and no UPDATE is sent.
            If dArray.Length > 0 Then
                For Each dr As DataRow In dArray
                    k = k + 1
                    ' The lookup by id returns the same row as dr, so index 0 always exists here.
                    lDataTable.Select("project_job_code_id = '" & dr("project_job_code_id").ToString & "'")(0).Item("invoice_sort_order") = k
                    lDataTable.Select("project_job_code_id = '" & dr("project_job_code_id").ToString & "'")(0).Item("node_level") = 0
                    Dim dChildRows() As DataRow = lDataTable.Select("parent_id = '" & dr("project_job_code_id").ToString & "'", "sort_order")
                    If dChildRows.Length > 0 Then
                        For Each dr1 As DataRow In dChildRows
                            k = k + 1
                            lDataTable.Select("project_job_code_id = '" & dr1("project_job_code_id").ToString & "'")(0).Item("invoice_sort_order") = k
                            lDataTable.Select("project_job_code_id = '" & dr1("project_job_code_id").ToString & "'")(0).Item("node_level") = 1
                            ' Reassigning dChildRows does not change the loop in progress, because
                            ' For Each enumerates the array it was given at the start. The
                            ' variable now holds the grandchildren of dr1.
                            dChildRows = lDataTable.Select("parent_id = '" & dr1("project_job_code_id").ToString & "'", "sort_order")
                            If dChildRows.Length > 0 Then
                                ' k is passed ByRef, so the numbers the helper hands to deeper
                                ' levels carry on back here for dr1's next sibling.
                                fp_UpdateJobCodeChildSortOrder(lDataTable, dChildRows, dr1("project_job_code_id").ToString, k, 1)
                            End If
                        Next
                    End If
                Next
                ' Every loaded row gets its own UPDATE on cnGlobal, with no transaction. A failure
                ' part-way leaves earlier rows already written. Rows that cannot be reached from a
                ' root are written back with the values they were loaded with.
                For Each dr As DataRow In lDataTable.Rows
                    lSQL = "UPDATE project_job_code SET invoice_sort_order = " & dr.Item("invoice_sort_order").ToString & ", node_level = " & dr.Item("node_level").ToString & " WHERE project_job_code_id = '" & dr.Item("project_job_code_id").ToString & "'"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lSQL)
                Next
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Numbers one set of siblings and, recursively, each sibling's subtree right after that
    ''' sibling, which gives depth-first preorder. pNodeLevel is raised once per call, so all
    ''' siblings share one level. k is ByRef, so numbering carries on across recursion.
    ''' </summary>
    Private Shared Sub fp_UpdateJobCodeChildSortOrder(ByRef dtTemp As DataTable, ByVal dChildRows() As DataRow, ByVal pParentId As String, ByRef k As Integer, ByVal pNodeLevel As Integer)
        Try
            If dChildRows.Length > 0 Then
                pNodeLevel = pNodeLevel + 1
                For Each dr As DataRow In dChildRows
                    k = k + 1
                    dtTemp.Select("project_job_code_id = '" & dr("project_job_code_id").ToString & "'")(0).Item("invoice_sort_order") = k
                    dtTemp.Select("project_job_code_id = '" & dr("project_job_code_id").ToString & "'")(0).Item("node_level") = pNodeLevel
                    ' These are the children of dr. They get numbers before dr's next sibling
                    ' does.
                    dChildRows = dtTemp.Select("parent_id = '" & dr("project_job_code_id").ToString & "'", "sort_order")
                    If dChildRows.Length > 0 Then
                        fp_UpdateJobCodeChildSortOrder(dtTemp, dChildRows, dr("project_job_code_id").ToString, k, pNodeLevel)
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds a new row from the set properties, then renumbers the project's tree. It returns True
    ''' once the insert is sent, even if the renumbering fails silently.
    ''' </summary>
    Public Function Insert_project_job_code() As Boolean
        Try
            ' WHERE 1=2 returns no rows but gives the DataSet the table's schema, which both the
            ' new row and the command builder need.
            _da_project_job_code = New SqlDataAdapter("SELECT * FROM project_job_code WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

            _ds_project_job_code = New DataSet
            _da_project_job_code.Fill(_ds_project_job_code)

            ' The builder derives the INSERT statement from the adapter's SELECT. It must exist
            ' before Update is called on the adapter.
            _cmdBuilder = New SqlCommandBuilder(_da_project_job_code)

            Dim myDataRow As DataRow
            myDataRow = _ds_project_job_code.Tables(0).NewRow
            myDataRow.BeginEdit()
            ' Guid properties count as unset when they equal the empty GUID. Nullable and String
            ' properties count as unset when they are Nothing. Unset columns stay out of the row
            ' and get the database default.
            If project_job_code_id <> Nothing Then myDataRow.Item("project_job_code_id") = project_job_code_id
            If flag_active IsNot Nothing Then myDataRow.Item("flag_active") = flag_active
            If bill_rate IsNot Nothing Then myDataRow.Item("bill_rate") = bill_rate
            If budget_fees IsNot Nothing Then myDataRow.Item("budget_fees") = budget_fees
            If budget_hours IsNot Nothing Then myDataRow.Item("budget_hours") = budget_hours
            If flag_cap IsNot Nothing Then myDataRow.Item("flag_cap") = flag_cap
            If project_id <> Nothing Then myDataRow.Item("project_id") = project_id
            If sort_order IsNot Nothing Then myDataRow.Item("sort_order") = sort_order
            If shuffle IsNot Nothing Then myDataRow.Item("shuffle") = shuffle
            If ol_client_id IsNot Nothing Then myDataRow.Item("ol_client_id") = ol_client_id
            If job_code_name IsNot Nothing Then myDataRow.Item("job_code_name") = job_code_name
            If parent_id <> Nothing Then myDataRow.Item("parent_id") = parent_id
            If pref_job_code_id <> Nothing Then myDataRow.Item("pref_job_code_id") = pref_job_code_id
            If node_expanded IsNot Nothing Then myDataRow.Item("node_expanded") = node_expanded
            If node_has_children IsNot Nothing Then myDataRow.Item("node_has_children") = node_has_children
            If node_last_child IsNot Nothing Then myDataRow.Item("node_last_child") = node_last_child
            If node_is_parent IsNot Nothing Then myDataRow.Item("node_is_parent") = node_is_parent
            If clc_actual_fees IsNot Nothing Then myDataRow.Item("clc_actual_fees") = clc_actual_fees
            If clc_actual_hours IsNot Nothing Then myDataRow.Item("clc_actual_hours") = clc_actual_hours
            If clc_actual_percent IsNot Nothing Then myDataRow.Item("clc_actual_percent") = clc_actual_percent
            If clc_actual_rate IsNot Nothing Then myDataRow.Item("clc_actual_rate") = clc_actual_rate
            If clc_budget_rate IsNot Nothing Then myDataRow.Item("clc_budget_rate") = clc_budget_rate
            If clc_invoiced_fees IsNot Nothing Then myDataRow.Item("clc_invoiced_fees") = clc_invoiced_fees
            If clc_invoiced_percent IsNot Nothing Then myDataRow.Item("clc_invoiced_percent") = clc_invoiced_percent
            If clc_invoiced_remaining IsNot Nothing Then myDataRow.Item("clc_invoiced_remaining") = clc_invoiced_remaining
            If budget_rate IsNot Nothing Then myDataRow.Item("budget_rate") = budget_rate
            If tax_slipspecific_rate IsNot Nothing Then myDataRow.Item("tax_slipspecific_rate") = tax_slipspecific_rate
            If tax_tworates_userate1 IsNot Nothing Then myDataRow.Item("tax_tworates_userate1") = tax_tworates_userate1
            If tax_tworates_userate2 IsNot Nothing Then myDataRow.Item("tax_tworates_userate2") = tax_tworates_userate2
            If clc_qv_cost IsNot Nothing Then myDataRow.Item("clc_qv_cost") = clc_qv_cost
            If clc_qv_billed IsNot Nothing Then myDataRow.Item("clc_qv_billed") = clc_qv_billed
            If clc_qv_remaining IsNot Nothing Then myDataRow.Item("clc_qv_remaining") = clc_qv_remaining
            If clc_budget_hours IsNot Nothing Then myDataRow.Item("clc_budget_hours") = clc_budget_hours
            If clc_budget_fees IsNot Nothing Then myDataRow.Item("clc_budget_fees") = clc_budget_fees
            If clc_quickview_bars IsNot Nothing Then myDataRow.Item("clc_quickview_bars") = clc_quickview_bars
            If qblinkid IsNot Nothing Then myDataRow.Item("qblinkid") = qblinkid
            If clc_display_jobcodename IsNot Nothing Then myDataRow.Item("clc_display_jobcodename") = clc_display_jobcodename
            If parent_id_copy IsNot Nothing Then myDataRow.Item("parent_id_copy") = parent_id_copy
            ' modify_date is always overwritten with the web server's local clock, whatever the
            ' property holds.
            myDataRow.Item("modify_date") = Date.Now
            myDataRow.EndEdit()

            _ds_project_job_code.Tables(0).Rows.Add(myDataRow)
            ' This sends a single INSERT for the one Added row.
            _da_project_job_code.Update(_ds_project_job_code)
            ' Renumbering runs after the insert, so the new code gets its invoice_sort_order and
            ' node_level from its place in the tree.
            fp_UpdateJobCodeSortOrder(project_id.ToString)
            Return True
        Catch ex As Exception
            ' Any failure, in the insert or before it, comes back only as False with no detail.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Overwrites the columns whose properties are set on the row whose id is p_id. It returns
    ''' False when the row is missing or any step throws.
    ''' </summary>
    Public Function Update_project_job_code(ByVal p_id As Guid) As Boolean
        Try
            ' SELECT * brings in the key column, which the command builder needs in order to
            ' generate the UPDATE for this row.
            _da_project_job_code = New SqlDataAdapter("SELECT * FROM project_job_code WHERE project_job_code_id = '" & p_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

            _ds_project_job_code = New DataSet
            _da_project_job_code.Fill(_ds_project_job_code)

            _cmdBuilder = New SqlCommandBuilder(_da_project_job_code)

            ' An id with no row ends here before any change is made.
            If _ds_project_job_code.Tables(0).Rows.Count = 0 Then Return False

            Dim myDataRow As DataRow
            myDataRow = _ds_project_job_code.Tables(0).Rows(0)
            myDataRow.BeginEdit()
            ' Only set properties overwrite stored values. Leaving a property as Nothing keeps the
            ' column as it is, so this method cannot put a column back to null.
            If project_job_code_id <> Nothing Then myDataRow.Item("project_job_code_id") = project_job_code_id
            If flag_active IsNot Nothing Then myDataRow.Item("flag_active") = flag_active
            If bill_rate IsNot Nothing Then myDataRow.Item("bill_rate") = bill_rate
            If budget_fees IsNot Nothing Then myDataRow.Item("budget_fees") = budget_fees
            If budget_hours IsNot Nothing Then myDataRow.Item("budget_hours") = budget_hours
            If flag_cap IsNot Nothing Then myDataRow.Item("flag_cap") = flag_cap
            If project_id <> Nothing Then myDataRow.Item("project_id") = project_id
            If sort_order IsNot Nothing Then myDataRow.Item("sort_order") = sort_order
            If shuffle IsNot Nothing Then myDataRow.Item("shuffle") = shuffle
            If ol_client_id IsNot Nothing Then myDataRow.Item("ol_client_id") = ol_client_id
            If job_code_name IsNot Nothing Then myDataRow.Item("job_code_name") = job_code_name
            If parent_id <> Nothing Then myDataRow.Item("parent_id") = parent_id
            If pref_job_code_id <> Nothing Then myDataRow.Item("pref_job_code_id") = pref_job_code_id
            If node_expanded IsNot Nothing Then myDataRow.Item("node_expanded") = node_expanded
            If node_has_children IsNot Nothing Then myDataRow.Item("node_has_children") = node_has_children
            If node_last_child IsNot Nothing Then myDataRow.Item("node_last_child") = node_last_child
            If node_is_parent IsNot Nothing Then myDataRow.Item("node_is_parent") = node_is_parent
            If clc_actual_fees IsNot Nothing Then myDataRow.Item("clc_actual_fees") = clc_actual_fees
            If clc_actual_hours IsNot Nothing Then myDataRow.Item("clc_actual_hours") = clc_actual_hours
            If clc_actual_percent IsNot Nothing Then myDataRow.Item("clc_actual_percent") = clc_actual_percent
            If clc_actual_rate IsNot Nothing Then myDataRow.Item("clc_actual_rate") = clc_actual_rate
            If clc_budget_rate IsNot Nothing Then myDataRow.Item("clc_budget_rate") = clc_budget_rate
            If clc_invoiced_fees IsNot Nothing Then myDataRow.Item("clc_invoiced_fees") = clc_invoiced_fees
            If clc_invoiced_percent IsNot Nothing Then myDataRow.Item("clc_invoiced_percent") = clc_invoiced_percent
            If clc_invoiced_remaining IsNot Nothing Then myDataRow.Item("clc_invoiced_remaining") = clc_invoiced_remaining
            If budget_rate IsNot Nothing Then myDataRow.Item("budget_rate") = budget_rate
            If tax_slipspecific_rate IsNot Nothing Then myDataRow.Item("tax_slipspecific_rate") = tax_slipspecific_rate
            If tax_tworates_userate1 IsNot Nothing Then myDataRow.Item("tax_tworates_userate1") = tax_tworates_userate1
            If tax_tworates_userate2 IsNot Nothing Then myDataRow.Item("tax_tworates_userate2") = tax_tworates_userate2
            If clc_qv_cost IsNot Nothing Then myDataRow.Item("clc_qv_cost") = clc_qv_cost
            If clc_qv_billed IsNot Nothing Then myDataRow.Item("clc_qv_billed") = clc_qv_billed
            If clc_qv_remaining IsNot Nothing Then myDataRow.Item("clc_qv_remaining") = clc_qv_remaining
            If clc_budget_hours IsNot Nothing Then myDataRow.Item("clc_budget_hours") = clc_budget_hours
            If clc_budget_fees IsNot Nothing Then myDataRow.Item("clc_budget_fees") = clc_budget_fees
            If clc_quickview_bars IsNot Nothing Then myDataRow.Item("clc_quickview_bars") = clc_quickview_bars
            If qblinkid IsNot Nothing Then myDataRow.Item("qblinkid") = qblinkid
            If clc_display_jobcodename IsNot Nothing Then myDataRow.Item("clc_display_jobcodename") = clc_display_jobcodename
            If parent_id_copy IsNot Nothing Then myDataRow.Item("parent_id_copy") = parent_id_copy
            ' modify_date is refreshed on every update, even when no other column changed.
            myDataRow.Item("modify_date") = Date.Now
            myDataRow.EndEdit()

            ' Unlike Insert and Delete, no renumbering follows, so changes to parent_id or
            ' sort_order show in invoice_sort_order and node_level only after a later renumbering.
            _da_project_job_code.Update(_ds_project_job_code)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes either the row p_id or, when deleteByParentaId is given, every direct child of that
    ''' parent; in the second mode p_id itself stays. In both modes the project of p_id is the one
    ''' renumbered afterwards.
    ''' </summary>
    Public Function Delete_project_job_code(ByVal p_id As Guid, Optional ByVal deleteByParentaId As String = "") As Boolean
        Try
            Dim lsql As String = "SELECT project_id from project_job_code WHERE project_job_code_id = '" & p_id.ToString & "'"
            ' The project is looked up before deleting, while the row still exists. An empty
            ' result counts as an unknown id and returns False without deleting anything.
            Dim lProjectId As String = mdlData.gf_ExecuteQueryScalar(lsql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

            If lProjectId = "" Then
                Return False
            End If
            If deleteByParentaId = "" Then
                lsql = "DELETE FROM project_job_code WHERE project_job_code_id = '" & p_id.ToString & "';"
            Else
                ' Only rows whose parent_id matches directly are removed; grandchildren of
                ' deleteByParentaId are not touched by this statement.
                lsql = "DELETE FROM project_job_code WHERE parent_id = '" & Replace(deleteByParentaId, "'", "''") & "';"
            End If
            Dim sqln As New SQLNative()

            ' The delete runs through SQLNative rather than cnGlobal. Its Integer result becomes
            ' the Boolean return, so any nonzero value means True and zero means False.
            Dim lReturn As Integer = sqln.ExecuteSql(lsql, False)
            ' Renumbering runs whatever the delete reported, so the remaining codes close the gaps
            ' in invoice_sort_order.
            fp_UpdateJobCodeSortOrder(lProjectId)
            Return lReturn

        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Returns every column of every job code in one project, active or not, in no set order, on a
    ''' connection of its own. Errors are thrown back to the caller.
    ''' </summary>
    Public Shared Function gf_GetProjectDetailJobCodes(ByVal project_id As Guid) As DataTable
        Try
            Using cn As New SqlConnection(New SQLNative().ConnectionString)
                If cn.State <> System.Data.ConnectionState.Open Then cn.Open()
                Dim cm As SqlCommand = cn.CreateCommand

                cm.CommandText = "SELECT * FROM [project_job_code] WHERE ([project_id] = @project_id)"

                cm.CommandType = CommandType.Text
                cm.Transaction = Nothing


                cm.Parameters.Add(New SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = project_id

                Dim dt As New DataTable("project JobCodes")
                Dim da As New SqlDataAdapter(cm)
                da.Fill(dt)

                Return dt
            End Using
        Catch ex As SqlException

            Throw ex

        Catch ex As Exception
            Throw ex
        End Try

    End Function

End Class
