Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class SystemDefaults
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the GUID of a record just inserted by btnAddRecord_Click; during data binding it is
    ''' overwritten with that record's row index, and it is cleared once the row has been selected.
    ''' </summary>
    Private lsAddedRecord As String


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A request whose session "ID" value differs from the current session ID gets only the
        ' expiry message, and Response.End stops all further processing of the page.
        If Not Session("ID") = Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        'Flavor and Mode are needed for UI functionality
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If Not IsPostBack Then
            ' bindGrid puts this value straight into its ORDER BY, so it must be set before the
            ' first bind; sorting replaces it later.
            ViewState("orderby") = "description ASC"
            bindGrid()
            fp_bindReportURL()
            Dim lsSQL As String
            lsSQL = "SELECT start_of_week_day_number FROM invoice_defaults WHERE ol_client_id = '" & Replace(CStr(Session("gs_ol_client")), "'", "''") & "';"

            Dim lsResult As Object = gf_ExecuteQueryScalar(lsSQL, HttpContext.Current.Session("cnGlobal"))
            ' If invoice_defaults has no value for this client, the week defaults to day 1.
            If lsResult <> "" Then
                ddStartOfWeek.SelectedValue = lsResult
            Else
                ddStartOfWeek.SelectedValue = 1
            End If

            ' In HOST mode the report center URL cannot be seen or edited, though fp_bindReportURL
            ' still fills the textbox.
            If HttpContext.Current.Session("Mode") = "HOST" Then
                txtReportCenterURL.Visible = False
                lblReportCenter.Visible = False
            End If
        End If

        If Not IsPostBack Then
            AOCulture.gf_SaveUserPageView(Me, Security.SecModules.Preferances, "Defaults:SystemDefaults", "")
        End If
    End Sub

    Protected Sub bindGrid()
        ' Lists the values for the list chosen in DropDownList1, ordered by the ViewState sort
        ' expression. Column 0 is the record GUID, which the delete, update and highlight code
        ' read back from Cells(0).
        Dim lsSQL As String = "Select [vl_values_id], [description] FROM [value_lists_values] WHERE vl_id= " & DropDownList1.SelectedItem.Value & " ORDER BY " & ViewState("orderby") & ";"
        gridDefault.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)
        gridDefault.DataBind()
    End Sub


    ''' <summary>
    ''' Only three list names change the header; any other selection keeps the previous header text.
    ''' </summary>
    Protected Sub DropDownList1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DropDownList1.SelectedIndexChanged
        'populate the lblheader
        If DropDownList1.SelectedItem.Text = "Countries" Then
            lblheader.Text = "Countries"
        ElseIf DropDownList1.SelectedItem.Text = "Phone Number Formats" Then
            lblheader.Text = "Format Mask"
        ElseIf DropDownList1.SelectedItem.Text = "States" Then
            lblheader.Text = "States/Province"
        End If

        bindGrid()
    End Sub
    Private Sub SystemDefaults_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
    End Sub
    Private Sub gridDefault_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridDefault.DeleteCommand
        Dim lo_vllv As New value_lists_values

        ' Cell 0 holds the row's GUID, which identifies the record to delete; the grid is rebound
        ' afterwards so the row disappears.
        lo_vllv.Delete_value_lists_values(Guid.Parse(e.Item.Cells(0).Text))
        bindGrid()
    End Sub
    Private Sub gridDefault_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridDefault.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            ' lnkSave_Click saves only rows whose hdnRowChanged field reads "RowChanged".
            CType(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            'highlight new record
            If lsAddedRecord & "" <> "" Then
                ' For example, if the new GUID is in the row with ItemIndex 3, lsAddedRecord
                ' becomes "3", which btnAddRecord_Click then uses as the selected index.
                If lsAddedRecord = e.Item.Cells(0).Text Then
                    lsAddedRecord = e.Item.ItemIndex
                End If
            End If
        End If

    End Sub
    Private Sub gridDefault_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridDefault.SortCommand

        ' Clicking the same column again flips its direction. Clicking "description" first gives
        ' "description ASC", a second click gives "description DESC", and clicking a different
        ' column starts that column at ASC.
        If ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("orderby") = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else

                ViewState("orderby") = e.SortExpression.ToString & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"

            End If
        Else
            ViewState("orderby") = e.SortExpression.ToString & " ASC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder") = "ASC"

        End If
        bindGrid()
    End Sub
    ''' <summary>
    ''' When pFromCode is True, as when btnAddRecord_Click calls it, the rebind and the success
    ''' message are skipped.
    ''' </summary>
    Private Sub lnkSave_Click(sender As Object, e As EventArgs, Optional pFromCode As Boolean = False) Handles lnkSave.Click
        Dim lo_vllv As New value_lists_values
        Dim lo_ug As New security_group
        Dim li_Count As Integer

        'Check if the record has been changed and only then update the values
        For li_Count = 0 To gridDefault.Items.Count - 1 Step 1
            ' The flag is cleared before updating so the row is not saved again on the next save
            ' unless it is edited again.
            If CType(gridDefault.Items(li_Count).FindControl("hdnRowChanged"), HiddenField).Value & "" = "RowChanged" Then
                CType(gridDefault.Items(li_Count).FindControl("hdnRowChanged"), HiddenField).Value = ""
                ' One object is reused for every changed row; only its description is set before
                ' each update by GUID.
                lo_vllv.description = CType(gridDefault.Items(li_Count).FindControl("txtDescription"), TextBox).Text
                lo_vllv.Update_value_lists_values(Guid.Parse(gridDefault.Items(li_Count).Cells(0).Text))
            End If
        Next li_Count

        'save startWeekNumber
        If ddStartOfWeek.SelectedItem IsNot Nothing Then
            Dim invoice_default As New invoice_defaults
            invoice_default.start_of_week_day_number = ddStartOfWeek.SelectedValue

            Dim lsSQL As String
            lsSQL = "SELECT invoice_defaults_id FROM invoice_defaults WHERE ol_client_id = '" & Replace(CStr(Session("gs_ol_client")), "'", "''") & "';"
            Dim lsResult As String = gf_ExecuteQueryScalar(lsSQL, HttpContext.Current.Session("cnGlobal"))
            ' The start-of-week value is saved only when the client already has an
            ' invoice_defaults row; otherwise nothing is stored.
            If lsResult <> "" Then
                invoice_default.Update(Guid.Parse(lsResult))
            End If
        End If

        ' A blank URL is not written to the settings, but the session value below still becomes
        ' blank.
        If txtReportCenterURL.Text & "" <> "" Then
            gf_WriteSettings("", "REPORTCENTER_URL", txtReportCenterURL.Text)
        End If
        Session("ReportCenterURL") = txtReportCenterURL.Text
        If Not pFromCode Then
            bindGrid()
            'display information saved successfully prompt
            ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        End If
    End Sub

    Private Sub btnAddRecord_Click(sender As Object, e As ImageClickEventArgs) Handles btnAddRecord.Click
        ' Pending grid edits are saved first, because the rebind below would otherwise discard
        ' them.
        lnkSave_Click(lnkSave, New EventArgs, True)  ' Save the current grid
        'Add a new record for the selected system default
        Dim lo_vllv As New value_lists_values
        lo_vllv.vl_values_id = Guid.NewGuid
        lo_vllv.sort_order = 0
        lo_vllv.description = ""
        ' Convert.ToInt32 throws if the session client value is not numeric.
        lo_vllv.ol_client_id = Convert.ToInt32(Session("gs_ol_client"))
        lo_vllv.vl_id = DropDownList1.SelectedItem.Value
        lo_vllv.Insert_value_lists_values()
        'highlight the new record
        lsAddedRecord = lo_vllv.vl_values_id.ToString

        bindGrid()

        'select and focus on the desc box of the record just added.
        If (gridDefault.Items.Count > 0) Then
            ' If the new row was found during binding, lsAddedRecord now holds its index; if not,
            ' it still holds a GUID, which is not numeric, so the first row is selected.
            gridDefault.SelectedIndex = If(IsNumeric(lsAddedRecord), lsAddedRecord, 0)
            gridDefault.SelectedItem.FindControl("txtDescription").Focus()
        End If
        ' Cleared so that later binds in this request do not try to match rows against it.
        lsAddedRecord = ""

    End Sub
    ''' <summary>
    ''' Bind the Report Center URL
    ''' </summary>
    Private Sub fp_bindReportURL()
        ' The URL is worked out once per session; later loads reuse the session value.
        If Session("ReportCenterURL") Is Nothing Then
            Dim lsReportURL As String = ""
            Try
                Dim request As HttpRequest = HttpContext.Current.Request
                Dim appUrl As String = HttpRuntime.AppDomainAppVirtualPath
                ' When the virtual path is empty or whitespace, appending "/" means TrimEnd then
                ' strips it, so no double slash appears.
                If String.IsNullOrWhiteSpace(appUrl) Then
                    appUrl += "/"
                End If
                lsReportURL = String.Format("{0}://{1}{2}", request.Url.Scheme, request.Url.Authority, appUrl.TrimEnd("/")) & "/ReportCenter/Default.aspx"
            Catch ex As Exception

            End Try
            ' The computed URL, or an empty string if building it threw, is passed to
            ' gf_GetSettings together with the REPORTCENTER_URL setting name.
            Session("ReportCenterURL") = gf_GetSettings("", "REPORTCENTER_URL", lsReportURL, "String")
        End If

        txtReportCenterURL.Text = Session("ReportCenterURL")
    End Sub
End Class
