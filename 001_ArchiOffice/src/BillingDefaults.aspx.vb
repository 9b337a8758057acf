' Loads the billing defaults stored for the client held in session into the form, and writes the
' edited values back. Page_Load ends the response when the session check fails. On the first
' request it fills the dropdowns before the other controls, because the controls step selects
' values in those lists. Saving builds an invoice_defaults object, looks up the client's existing
' defaults row, and either inserts a new row or updates that one. PreRender wires an image's click
' to open a settings page, except in HOST mode.
Imports System.Data
Imports System.Management
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports ArchiOffice.AOCulture
Public Partial Class BillingDefaults
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'Check Login Session
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            ' Response.End stops the request here, so the hidden fields, control filling and any
            ' click handler never run for an expired session.
            Response.End()
        End If

        ' Hidden fields carry the product flavor and mode to client-side script on every request,
        ' postbacks included.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' The dropdown items must be bound before fp_fillControls sets their SelectedValue. On
        ' postbacks, view state keeps both the items and the user's edits.
        If Not IsPostBack Then
            Call fp_fillDropdowns()
            Call fp_fillControls()
        End If

        'track user view  
        If Not IsPostBack Then gf_SaveUserPageView(Me, Security.SecModules.Preferances, "Defaults:BillingDefaults", "")

    End Sub

    ''' <summary>
    ''' Copies every form control into one invoice_defaults object, then chooses between insert and
    ''' update by whether a row already exists for the session's client.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        Dim rowResult As String
        Dim _invoice_defaults As New invoice_defaults
        _invoice_defaults.invoice_number = txtInvNo.Text
        _invoice_defaults.payment_terms_days = Guid.Parse(ddPaymentTerms.SelectedItem.Value)
        ' CInt(True) is -1 in VB, so Math.Abs turns a checked box into 1 and an unchecked one into
        ' 0.
        _invoice_defaults.slips_require_approval = Math.Abs(CInt(chkSlipRequire.Checked))
        _invoice_defaults.flag_show_header_footer = Math.Abs(CInt(chkShowBillingHeaderFooter.Checked))
        ' Project balance is stored as 0 and invoice total as 1, which is the mapping
        ' fp_fillControls reads back.
        If optShowProjectBalance.Checked Then
            _invoice_defaults.invoice_balance_due = 0
        Else
            _invoice_defaults.invoice_balance_due = 1
        End If

        ' Blank or non-numeric text leaves the property unset and shows 0 in the box after the
        ' postback. For example, "abc" is not saved and is redisplayed as 0.
        If txtTimerRound.Text <> "" And IsNumeric(txtTimerRound.Text) Then
            _invoice_defaults.timer_round_to_minutes = CInt(txtTimerRound.Text)
        Else
            txtTimerRound.Text = CStr(0)
        End If

        If txtExpenseMarkup.Text <> "" And IsNumeric(txtExpenseMarkup.Text) Then
            _invoice_defaults.expense_markup = CDbl(txtExpenseMarkup.Text)
        Else
            txtExpenseMarkup.Text = CStr(0)
        End If

        _invoice_defaults.expense_markup_use_percent = CInt(ddExpenseMarkup.SelectedItem.Value)

        If txtBillingEfficiency.Text <> "" And IsNumeric(txtBillingEfficiency.Text) Then
            _invoice_defaults.billing_eff_target_prcnt = CDbl(txtBillingEfficiency.Text)
        Else
            txtBillingEfficiency.Text = CStr(0)
        End If

        _invoice_defaults.billing_period_timespan = ddBillingPeriod.SelectedItem.Value
        ' The template is set only when an item with a non-empty value is selected. Otherwise
        ' invoice_report stays unset.
        If ddInvoiceTemplate.SelectedItem IsNot Nothing Then
            If ddInvoiceTemplate.SelectedItem.Value IsNot Nothing AndAlso ddInvoiceTemplate.SelectedItem.Value <> "" Then _invoice_defaults.invoice_report = Guid.Parse(ddInvoiceTemplate.SelectedItem.Value)
        End If
        ' PDF is stored as 0 and RTF as 1. Any other state, meaning the viewer option, is stored
        ' as 2.
        If optPDF.Checked Then
            _invoice_defaults.pref_invoice_output = 0
        ElseIf optRTF.Checked Then
            _invoice_defaults.pref_invoice_output = 1
        Else
            _invoice_defaults.pref_invoice_output = 2
        End If

        _invoice_defaults.invoices_path_mac = txtInvoicePathMAC.Text
        _invoice_defaults.invoices_path_pc = txtInvoicePathPC.Text
        _invoice_defaults.flag_show_detailed_draft = Math.Abs(CInt(chkDetailedDraft.Checked))


        ' Finds the defaults row id for the session's client, doubling any single quote in the id
        ' so it stays inside the SQL string literal.
        rowResult = "SELECT invoice_defaults_id FROM invoice_defaults WHERE ol_client_id = '" & Replace(CStr(Session("gs_ol_client")), "'", "''") & "';"
        rowResult = gf_ExecuteQueryScalar(rowResult, HttpContext.Current.Session("cnGlobal"))

        ' An empty scalar result is taken to mean no row exists, so a new id and the client id are
        ' assigned before Insert. Otherwise the returned text is parsed as the row's Guid for
        ' Update.
        If rowResult = "" Then
            _invoice_defaults.ol_client_id = Session("gs_ol_client")
            _invoice_defaults.invoice_defaults_id = Guid.NewGuid()
            _invoice_defaults.Insert()
        Else
            _invoice_defaults.Update(Guid.Parse(rowResult))
        End If
        ' Shows the success message in the browser once the postback response loads.
        ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub

    ''' <summary>
    ''' Reuses the image button's handler. Passing Nothing works because cmdSave_Click never reads
    ''' its arguments.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSave.Click
        Call cmdSave_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Reads the client's defaults row, if any, and maps each column onto its control. With no row,
    ''' the controls keep their markup defaults.
    ''' </summary>
    Sub fp_fillControls()
        Dim query As String
        Dim rsData As DataTable
        query = "SELECT invoice_number,payment_terms_days,slips_require_approval,flag_show_header_footer,invoice_balance_due,timer_round_to_minutes,expense_markup,expense_markup_use_percent,billing_eff_target_prcnt,billing_period_timespan,invoice_report,pref_invoice_output,pref_invoice_output,invoices_path_pc,flag_show_detailed_draft FROM invoice_defaults WHERE ol_client_id = '" & Replace(CStr(Session("gs_ol_client")), "'", "''") & "';"
        rsData = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), query)
        If rsData IsNot Nothing AndAlso rsData.Rows.Count > 0 Then
            ' Appending "" turns a DBNull column into an empty string instead of throwing.
            txtInvNo.Text = rsData.Rows(0).Item("invoice_number") & ""
            ddPaymentTerms.SelectedValue = rsData.Rows(0).Item("payment_terms_days").ToString
            ' A null approval flag shows as unchecked.
            chkSlipRequire.Checked = IIf(IsDBNull(rsData.Rows(0).Item("slips_require_approval")), False, rsData.Rows(0).Item("slips_require_approval"))
            chkShowBillingHeaderFooter.Checked = CBool(rsData.Rows(0).Item("flag_show_header_footer"))
            ' Both radio buttons are set explicitly, so exactly one is checked. A value of 0
            ' selects project balance.
            If rsData.Rows(0).Item("invoice_balance_due") = 0 Then
                optShowProjectBalance.Checked = True
                optShowInvoiceTotal.Checked = False
            Else
                optShowProjectBalance.Checked = False
                optShowInvoiceTotal.Checked = True
            End If
            txtTimerRound.Text = rsData.Rows(0).Item("timer_round_to_minutes") & ""
            txtExpenseMarkup.Text = rsData.Rows(0).Item("expense_markup") & ""
            ddExpenseMarkup.SelectedValue = rsData.Rows(0).Item("expense_markup_use_percent") & ""
            txtBillingEfficiency.Text = rsData.Rows(0).Item("billing_eff_target_prcnt") & ""
            ddBillingPeriod.SelectedValue = rsData.Rows(0).Item("billing_period_timespan") & ""
            If rsData.Rows(0).Item("invoice_report").ToString() <> "" Then ddInvoiceTemplate.SelectedValue = rsData.Rows(0).Item("invoice_report").ToString()
            ' The comparison is done as text, so "0" selects PDF, "1" selects RTF, and null or any
            ' other value selects the viewer.
            If (rsData.Rows(0).Item("pref_invoice_output") & "") = "0" Then
                optPDF.Checked = True
                optRTF.Checked = False
                optViewer.Checked = False
            ElseIf (rsData.Rows(0).Item("pref_invoice_output") & "") = "1" Then
                optPDF.Checked = False
                optRTF.Checked = True
                optViewer.Checked = False
            Else
                optPDF.Checked = False
                optRTF.Checked = False
                optViewer.Checked = True
            End If

            txtInvoicePathPC.Text = rsData.Rows(0).Item("invoices_path_pc") & ""
            chkDetailedDraft.Checked = IIf(IsDBNull(rsData.Rows(0).Item("flag_show_detailed_draft")), False, rsData.Rows(0).Item("flag_show_detailed_draft"))
        End If
    End Sub

    ''' <summary>
    ''' Payment terms come from value-list rows whose description is numeric, sorted as numbers. For
    ''' example, 7, 15, 30 rather than the text order 15, 30, 7. The item value is the row id, which
    ''' cmdSave_Click parses as a Guid.
    ''' </summary>
    Sub fp_fillDropdowns()
        Dim rsData As DataTable
        Dim query As String

        query = "SELECT vl_values_id, description FROM value_lists_values WHERE  ISNUMERIC(description)=1 and vl_id = 6 order by cast( description as float )"
        rsData = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), query)
        ddPaymentTerms.DataSource = rsData
        ddPaymentTerms.DataValueField = "vl_values_id"
        ddPaymentTerms.DataTextField = "description"
        ddPaymentTerms.DataBind()

        ' The invoice template list is filled by a shared helper before fp_fillControls selects
        ' the stored template.
        gp_FillTemplateDD(ddInvoiceTemplate)

    End Sub

    ''' <summary>
    ''' Runs on every request, including postbacks, so the click handler is rebuilt from the current
    ''' session values each time.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim strSpecialPage As String = String.Empty

        ' In HOST mode the image gets no click handler.
        If HttpContext.Current.Session("Mode") = "HOST" Then Exit Sub
        ' Builds the settings URL by swapping the admin page name for frmOtherSettings.aspx with
        ' the invoice-path mode and the folder of this program's settings file, which the admin pages read.
        strSpecialPage = HttpContext.Current.Session("strAdminPage").ToString.Replace("frmStartupOptions.aspx?", "frmOtherSettings.aspx?Mode=SavePrefInvoicePaths&DataProviderType=SQL&SettingPath=" & HttpUtility.UrlEncode(HttpContext.Current.Session("gs_SettingPath").ToString.Replace("AO2016Setting.ini", "")) & "&")
        ' The click opens the built URL with sfromPage=Preferences appended, in a window named
        ' frmOtherSettings with fixed size and position.
        ImgPC.Attributes.Add("onclick", "javascript:OpenCustomizedPage('" & strSpecialPage & "&sfromPage=Preferences','frmOtherSettings','status=1,top=20,left=70,toolbar=0,width=850,height=650,scrollbars=1,resizable=1');")
    End Sub

End Class
