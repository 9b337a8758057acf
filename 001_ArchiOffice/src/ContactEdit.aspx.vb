''' <summary>
''' The contact record's page (Contact/ContactEdit.aspx): the contact's name, company and job title,
''' its address tabs with their address and communications, and the contact tabs in a frame. Opened
''' with no contact (the contact list's New), it makes a new contact first. The name, the active
''' flag, the tab flags and the tab names, order, new tabs and deletions go through
''' Contact/ContactAjax.ashx from the page's script. The tab pages use its type as the key when they
''' register their scripts.
''' </summary>
Partial Public Class ContactEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Frame that holds the contact tab page; Page_Load sets its src on every request, postbacks
    ''' included.
    ''' </summary>
    Protected WithEvents frmTab As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Carries the contact's key across postbacks. Saving, adding a tab, adding a communication and
    ''' rebinding the tabs all parse it, so it must hold a valid Guid before any postback.
    ''' </summary>
    Protected WithEvents hiddenContactId As HiddenField
    ''' <summary>
    ''' Hands the locale's contact name display format to the page's script.
    ''' </summary>
    Protected WithEvents hdnNameFormat As HiddenField
    ''' <summary>
    ''' Carries the shown tab's number, which ContactAjax's per-tab requests identify the tab by.
    ''' </summary>
    Protected WithEvents hdnTabNumber As HiddenField
    ''' <summary>
    ''' Filled by the page's script before btnAddTab posts back; it is cleared again after use.
    ''' </summary>
    Protected WithEvents hdnNewTabName As HiddenField
    Protected WithEvents lblContactName As Label
    Protected WithEvents txtFirstName As TextBox
    Protected WithEvents txtMiddleInitial As TextBox
    Protected WithEvents txtLastName As TextBox
    Protected WithEvents txtCompany As TextBox
    Protected WithEvents txtJobTitle As TextBox
    Protected WithEvents chkActive As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents ddTab As DropDownList
    Protected WithEvents txtTabName As TextBox
    Protected WithEvents btnRenameTab As Button
    Protected WithEvents btnMoveTab As Button
    Protected WithEvents btnAddTab As Button
    Protected WithEvents btnDeleteTab As Button
    Protected WithEvents chkBilling As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents chkDirectory As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents chkMailing As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents chkSync As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents txtAddress1 As TextBox
    Protected WithEvents txtAddress2 As TextBox
    Protected WithEvents txtCity As TextBox
    Protected WithEvents txtState As TextBox
    Protected WithEvents txtZip As TextBox
    Protected WithEvents txtCountry As TextBox
    Protected WithEvents gridCommunication As GridView
    Protected WithEvents ddNewCommunication As DropDownList
    Protected WithEvents txtNewDescription As TextBox
    Protected WithEvents txtNewExtension As TextBox
    Protected WithEvents btnAddCommunication As Button
    Protected WithEvents lnkSave As LinkButton

    ''' <summary>The tabs read Session("ContactId") and Session("SecContact"); the tab shown is PanelToShow (else cancel).</summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A request whose session does not carry the signed-in ID gets the timeout message, and
        ' Response.End stops it before anything reads session data.
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' Without ContactId in the query, Session keeps the contact opened last; the tab pages and
        ' the cancel/PanelToShow links depend on that.
        If Request.QueryString("ContactId") <> "" Then Session("ContactId") = Request.QueryString("ContactId")
        Session("SecContact") = Security.gf_getSecurity(Security.SecModules.Contacts)
        ' The first non-Nothing value wins: PanelToShow, then cancel, then Contact_Log.aspx. For
        ' example, ?cancel=Contact_Notes.aspx with no PanelToShow loads Contact_Notes.aspx in the
        ' frame.
        Dim tab As String = If(Request.QueryString("PanelToShow"), If(Request.QueryString("cancel"), "Contact_Log.aspx"))
        ' InnerLink is URL-encoded before it is passed on to the tab page, so characters such as &
        ' inside it cannot split the frame's query string.
        frmTab.Attributes("src") = tab & If(Request.QueryString("InnerLink") <> "", "?InnerLink=" & HttpUtility.UrlEncode(Request.QueryString("InnerLink")), "")
        ' Postbacks keep the values in their controls; everything below runs only on the first
        ' request.
        If IsPostBack Then Exit Sub

        ' Only a request with none of the three query values makes a new contact. A request with
        ' cancel or PanelToShow but no ContactId reopens the contact in Session.
        If Request.QueryString("ContactId") Is Nothing AndAlso Request.QueryString("cancel") Is Nothing AndAlso Request.QueryString("PanelToShow") Is Nothing Then
            fp_NewContact()
            Exit Sub
        End If
        If Session("ContactId") & "" = "" Then Response.Redirect("ContactList.aspx?Page=Contact")
        ' Guid.Parse throws if Session("ContactId") does not hold a valid Guid.
        Dim objContact As New Contact(Guid.Parse(Session("ContactId").ToString))
        hiddenContactId.Value = objContact.contact_id.ToString
        lblContactName.Text = HttpUtility.HtmlEncode(objContact.contact_name)
        txtFirstName.Text = objContact.first_name
        txtMiddleInitial.Text = objContact.middle_initial
        txtLastName.Text = objContact.last_name
        txtCompany.Text = objContact.company_name
        txtJobTitle.Text = objContact.job_title
        chkActive.Checked = (objContact.clc_flag_active = 1)
        hdnNameFormat.Value = pref_User_functions.gf_GetPreferenceLocaleValue("contact_name_display_format")

        ' the communication types, as ContactAjax's GETNEWCOMMUNICATIONTYPE reads them
        Session("CommunicationDD") = gf_GetDataTable2(CType(Session("cnGlobal"), SqlClient.SqlConnection), "SELECT description, communication_type_id, item_image, system_type_id FROM pref_communication_types ORDER BY sort_order")
        ddNewCommunication.DataSource = Session("CommunicationDD")
        ddNewCommunication.DataBind()
        fp_BindTabs()
    End Sub

    ''' <summary>
    ''' A new contact with an address tab for each entry of value list 19 (address tabs) and, on each
    ''' tab, a communication of each type marked to be added; then the page opens it.
    ''' </summary>
    Private Sub fp_NewContact()
        ' The contact row is written before any address row, so each new tab can refer to its
        ' contact_id.
        Dim objContact As Contact = Contact.Newcontact(Guid.NewGuid)
        objContact.ol_client_id = Session("gs_ol_client")
        objContact.clc_flag_billing = "white"
        objContact.create_date = Date.Now
        objContact.modify_date = Date.Now
        objContact.created_by_id = Guid.Parse(Session("gs_user_id").ToString)
        objContact.modified_by_id = objContact.created_by_id
        objContact.Create()

        Dim cn As SqlClient.SqlConnection = CType(Session("cnGlobal"), SqlClient.SqlConnection)
        Dim dtTypes As DataTable = gf_GetDataTable2(cn, "SELECT communication_type_id, system_type_id, sort_order FROM pref_communication_types WHERE addflag <> 0")
        ' rank() numbers the tabs 1, 2, 3 in sort_order. Tied sort_order values share a rank and
        ' the next rank is skipped, for example 1, 1, 3.
        Dim dtTabs As DataTable = gf_GetDataTable2(cn, "SELECT rank() OVER (ORDER BY sort_order) as tab_number, convert(varchar(100),[value_lists_values].description) AS name from [value_lists_values] WHERE vl_id=19 order by tab_number")
        For Each drTab As DataRow In dtTabs.Rows
            Dim objAddress As New ContactAddressdetails
            objAddress.address_id = Guid.NewGuid
            objAddress.contact_id = objContact.contact_id
            objAddress.ol_client_id = objContact.ol_client_id
            objAddress.tab_name = drTab("name") & ""
            objAddress.tab_number = drTab("tab_number")
            objAddress.modify_date = Date.Now
            objAddress.InsertAddressDetails()
            For Each drType As DataRow In dtTypes.Rows
                ' CInt("0" & value) turns an empty or NULL value into 0 and leaves digits as they
                ' are: "" becomes "0", and "3" becomes "03", which is 3. Each new communication
                ' starts with an empty description and extension.
                fp_AddCommunication(objContact.contact_id, objAddress.address_id, drType("communication_type_id"), CInt("0" & drType("system_type_id").ToString), "", "", CInt("0" & drType("sort_order").ToString))
            Next
        Next
        ' Reloading by ContactId sends the new contact through the normal load path. Redirect ends
        ' this response.
        Response.Redirect("ContactEdit.aspx?Page=Contact&ContactId=" & objContact.contact_id.ToString)
    End Sub

    Private Sub fp_AddCommunication(ByVal pContactId As Guid, ByVal pAddressId As Guid, ByVal pTypeId As Guid, ByVal pSystemTypeId As Integer, ByVal pDescription As String, ByVal pExtension As String, ByVal pSortOrder As Integer)
        Dim objCommunication As New ContactCommunicationDetails
        ' Every communication gets a new key, so adding the same type twice makes two rows.
        objCommunication.communication_id = Guid.NewGuid
        objCommunication.communication_type_id = pTypeId
        objCommunication.contact_id = pContactId
        objCommunication.address_id = pAddressId
        objCommunication.ol_client_id = Session("gs_ol_client")
        objCommunication.description = pDescription
        objCommunication.extension = pExtension
        objCommunication.sort_order = pSortOrder
        objCommunication.system_type_id = pSystemTypeId
        objCommunication.InsertCommunicatDetails()
    End Sub

    ''' <summary>The system type (phone, e-mail, ...) of a communication type, from Session("CommunicationDD").</summary>
    Private Function fp_SystemType(ByVal pTypeId As Guid) As Integer
        ' The type's Guid is quoted in a DataTable filter expression over the cached types.
        Dim rows() As DataRow = CType(Session("CommunicationDD"), DataTable).Select("communication_type_id = '" & pTypeId.ToString & "'")
        ' A type missing from the cache, or one whose system type is NULL, gives 0.
        If rows.Length = 0 Then Return 0
        Return CInt("0" & rows(0)("system_type_id").ToString)
    End Function

    ''' <summary>The contact's address tabs in their order; the one chosen before stays chosen.</summary>
    Private Sub fp_BindTabs(Optional ByVal pAddressId As String = Nothing)
        ' With no argument, the current selection is kept through the rebind. btnAddTab passes the
        ' new tab's id, and btnDeleteTab passes "".
        If pAddressId Is Nothing Then pAddressId = ddTab.SelectedValue
        Dim oNative As New SQLNative
        oNative.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, Guid.Parse(hiddenContactId.Value))
        ddTab.DataSource = oNative.ExecuteSqlDatatable("SELECT address_id, tab_name, tab_number FROM address WHERE contact_id = @contact_id ORDER BY tab_number")
        ddTab.DataBind()
        ' When the value is no longer listed (a deleted tab, or ""), the list's default selection
        ' (its first item) is left in place.
        If ddTab.Items.FindByValue(pAddressId) IsNot Nothing Then ddTab.SelectedValue = pAddressId
        fp_ShowTab()
    End Sub

    ''' <summary>The chosen tab's name, flags, address and communications.</summary>
    Private Sub fp_ShowTab()
        Dim objAddress As New ContactAddressdetails
        ' With no tabs the blank object is shown, and the communications below are then queried
        ' with Guid.Empty.
        If ddTab.SelectedValue <> "" Then objAddress = New ContactAddressdetails(Guid.Parse(ddTab.SelectedValue))
        txtTabName.Text = objAddress.tab_name
        hdnTabNumber.Value = objAddress.tab_number
        chkBilling.Checked = (objAddress.billing_flag = 1)
        chkDirectory.Checked = (objAddress.directory_flag = 1)
        chkMailing.Checked = (objAddress.mailing_flag = 1)
        chkSync.Checked = (objAddress.sync_flag = 1)
        txtAddress1.Text = objAddress.address1
        txtAddress2.Text = objAddress.address2
        txtCity.Text = objAddress.city
        txtState.Text = objAddress.state
        txtZip.Text = objAddress.zip
        txtCountry.Text = objAddress.country

        Dim oNative As New SQLNative
        oNative.AddParameter("@address_id", SqlDbType.UniqueIdentifier, objAddress.address_id)
        ' sort_order sets the row order; btnAddCommunication appends after the rows currently
        ' shown.
        gridCommunication.DataSource = oNative.ExecuteSqlDatatable("SELECT communication_id, communication_type_id, description, extension FROM communications WHERE address_id = @address_id ORDER BY sort_order")
        gridCommunication.DataBind()
    End Sub

    Private Sub gridCommunication_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles gridCommunication.RowDataBound
        If e.Row.RowType <> DataControlRowType.DataRow Then Exit Sub
        Dim ddCommunication As DropDownList = CType(e.Row.FindControl("ddCommunication"), DropDownList)
        ddCommunication.DataSource = Session("CommunicationDD")
        ddCommunication.DataBind()
        ' The row's type becomes the selection only if it is in the cached list. Otherwise the
        ' first type stays selected, and fp_Save then stores that type.
        Dim lsType As String = DataBinder.Eval(e.Row.DataItem, "communication_type_id").ToString
        If ddCommunication.Items.FindByValue(lsType) IsNot Nothing Then ddCommunication.SelectedValue = lsType
    End Sub

    ''' <summary>
    ''' Saves the company and job title (the name is saved through ContactAjax first), the chosen
    ''' tab's address and its communications.
    ''' </summary>
    Private Sub fp_Save()
        ' The contact is read fresh from the database, so the name, active flag and other columns
        ' written by ContactAjax stay as stored.
        Dim objContact As New Contact(Guid.Parse(hiddenContactId.Value))
        objContact.company_name = txtCompany.Text.Trim
        objContact.job_title = txtJobTitle.Text.Trim
        objContact.modify_date = Date.Now
        objContact.modified_by_id = Guid.Parse(Session("gs_user_id").ToString)
        objContact.Update()
        ' Shows the stored name after the update.
        lblContactName.Text = HttpUtility.HtmlEncode(objContact.contact_name)

        ' With no tab there is no address or communication to save.
        If ddTab.SelectedValue = "" Then Exit Sub
        ' The row is loaded first because UpdateAddressDetails writes every detail column; the
        ' name and tab fields keep their stored values.
        Dim objAddress As New ContactAddressdetails(Guid.Parse(ddTab.SelectedValue))
        ' The tab's company is copied from the contact rather than edited per tab.
        objAddress.company_name = objContact.company_name
        objAddress.address1 = txtAddress1.Text.Trim
        objAddress.address2 = txtAddress2.Text.Trim
        objAddress.city = txtCity.Text.Trim
        objAddress.state = txtState.Text.Trim
        objAddress.zip = txtZip.Text.Trim
        objAddress.country = txtCountry.Text.Trim
        objAddress.modify_date = Date.Now
        objAddress.UpdateAddressDetails()

        For Each row As GridViewRow In gridCommunication.Rows
            ' Cells(0) must hold the communication_id text; each row is loaded by it before the
            ' edited fields are set and written back.
            Dim objCommunication As New ContactCommunicationDetails(Guid.Parse(row.Cells(0).Text))
            objCommunication.communication_type_id = Guid.Parse(CType(row.FindControl("ddCommunication"), DropDownList).SelectedValue)
            ' The system type is recomputed from the chosen type, so changing a row's type also
            ' updates it.
            objCommunication.system_type_id = fp_SystemType(objCommunication.communication_type_id)
            objCommunication.description = CType(row.FindControl("txtDescription"), TextBox).Text.Trim
            objCommunication.extension = CType(row.FindControl("txtExtension"), TextBox).Text.Trim
            objCommunication.UpdateCommunicationDetails()
        Next
    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSave.Click
        fp_Save()
        ' Reloads the tab from the database, so the controls show what was stored.
        fp_ShowTab()
    End Sub

    Private Sub ddTab_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddTab.SelectedIndexChanged
        fp_ShowTab()
    End Sub

    ''' <summary>A communication of the chosen type on the chosen tab, after the tab's changes are saved.</summary>
    Private Sub btnAddCommunication_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddCommunication.Click
        If ddTab.SelectedValue = "" Then Exit Sub
        ' The tab is saved first, because fp_ShowTab rebinds the grid and would otherwise drop
        ' unsaved edits.
        fp_Save()
        Dim lTypeId As Guid = Guid.Parse(ddNewCommunication.SelectedValue)
        ' The new row's sort order is one past the rows shown; with 3 rows it gets 4.
        fp_AddCommunication(Guid.Parse(hiddenContactId.Value), Guid.Parse(ddTab.SelectedValue), lTypeId, fp_SystemType(lTypeId),
                            txtNewDescription.Text.Trim, txtNewExtension.Text.Trim, gridCommunication.Rows.Count + 1)
        txtNewDescription.Text = ""
        txtNewExtension.Text = ""
        fp_ShowTab()
    End Sub

    Private Sub gridCommunication_RowCommand(ByVal sender As Object, ByVal e As GridViewCommandEventArgs) Handles gridCommunication.RowCommand
        If e.CommandName <> "deleterow" Then Exit Sub
        Dim objCommunication As New ContactCommunicationDetails
        ' CommandArgument is the index of the clicked row, and that row's first cell gives the
        ' communication's key.
        objCommunication.DeleteCommunicationDetail(Guid.Parse(gridCommunication.Rows(CInt(e.CommandArgument)).Cells(0).Text))
        fp_ShowTab()
    End Sub

    ''' <summary>ContactAjax renamed or moved the tab: the tabs are shown anew.</summary>
    Private Sub btnRenameTab_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRenameTab.Click, btnMoveTab.Click
        ' One handler serves both buttons, since either change only needs the tab list reread with
        ' the current selection kept.
        fp_BindTabs()
    End Sub

    ''' <summary>A new address tab, after the others, with the name the user chose (hdnNewTabName).</summary>
    Private Sub btnAddTab_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddTab.Click
        If hdnNewTabName.Value.Trim = "" Then Exit Sub
        Dim objAddress As New ContactAddressdetails
        objAddress.address_id = Guid.NewGuid
        objAddress.contact_id = Guid.Parse(hiddenContactId.Value)
        objAddress.ol_client_id = Session("gs_ol_client")
        objAddress.tab_name = hdnNewTabName.Value.Trim
        Dim oNative As New SQLNative
        oNative.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, objAddress.contact_id)
        ' MAX over no rows gives DBNull. Its ToString is "", which "0" & makes 0, so the first tab
        ' is 1. With tabs 1 to 3 the new tab is 4.
        objAddress.tab_number = CInt("0" & oNative.ExecuteScalar("SELECT MAX(tab_number) FROM address WHERE contact_id = @contact_id").ToString) + 1
        objAddress.modify_date = Date.Now
        objAddress.InsertAddressDetails()
        hdnNewTabName.Value = ""
        ' Selects the new tab after the rebind.
        fp_BindTabs(objAddress.address_id.ToString)
    End Sub

    ''' <summary>The chosen tab and its communications; ContactAjax's CANDELETETAB allowed it.</summary>
    Private Sub btnDeleteTab_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDeleteTab.Click
        If ddTab.SelectedValue = "" Then Exit Sub
        Dim lAddressId As Guid = Guid.Parse(ddTab.SelectedValue)
        Dim objCommunication As New ContactCommunicationDetails
        ' The tab's communications are deleted before the address row itself.
        objCommunication.DeleteCommmunicationDetailsOfAddressTab(lAddressId)
        Dim oNative As New SQLNative
        oNative.AddParameter("@address_id", SqlDbType.UniqueIdentifier, lAddressId)
        oNative.ExecuteSql("DELETE FROM address WHERE address_id = @address_id", True)
        ' Passing "" matches no tab, so the first remaining tab is shown. The other tabs keep
        ' their numbers; gaps stay, and the next added tab still takes the highest number plus
        ' one.
        fp_BindTabs("")
    End Sub
End Class
