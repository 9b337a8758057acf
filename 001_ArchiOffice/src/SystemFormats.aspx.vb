' Lets a user view and save their locale format preferences: phone number format, currency locale,
' date and time formats, plus three phone and currency flags. On first load it checks the session,
' fills the phone list from value list 21 and the currency lists from .NET cultures, and then
' selects the stored preferences. Saving copies the control values into a preferences_locale
' object, inserts a new record with a fresh GUID when no stored id exists or updates the existing
' one, then reselects the controls and calls AOCulture.gf_Reset. The link and restore-default
' handlers both go through the save handler.
Imports System.Globalization
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI

Public Class SystemFormats
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Filled and written only in cmdSave_Click; a new instance is created for each request.
    ''' </summary>
    Private obj_preferences_locale As New preferences_locale

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        ' When the session "ID" does not match the current SessionID, the timeout message is
        ' written and Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' Lists are bound only on first load; on postback they come back from view state, so the
        ' user's pending choices are not overwritten.
        If IsPostBack = False Then
            fp_fillPhoneNumberFormatDropdown()
            fp_fillCurrencyFormatDropdown()
            fp_SelectInDropdowns()
        End If

        If Not IsPostBack Then AOCulture.gf_SaveUserPageView(Me, Security.SecModules.Preferances, "Formats:SystemFormats", "")
    End Sub

    Private Sub fp_fillPhoneNumberFormatDropdown()
        Dim ls_sql As String, lo_dt As System.Data.DataTable

        ls_sql = "Select vl_values_id, description" & _
                 " FROM value_lists_values" & _
                 " WHERE vl_id = 21 ;"

        lo_dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_sql)

        ' Description is both value and text, so a stored phone_number_format is matched against
        ' the description string exactly.
        ddPhoneNumberFormat.DataSource = lo_dt
        ddPhoneNumberFormat.DataValueField = "description"
        ddPhoneNumberFormat.DataTextField = "description"
        ddPhoneNumberFormat.DataBind()

    End Sub

    Private Sub fp_fillCurrencyFormatDropdown()
        Dim mdt_CurrencyLocale As New DataTable
        mdt_CurrencyLocale.Columns.Add("NameValue")
        mdt_CurrencyLocale.Columns.Add("DisplayName")
        mdt_CurrencyLocale.Columns.Add("CurrencySample")

        Dim lo_CLT As CultureInfo
        Dim cultures = CultureInfo.GetCultures(CultureTypes.AllCultures)
        For Each oCultureInfo In cultures
            ' Keeps only cultures whose name has a hyphen: the invariant culture (empty name) and
            ' neutral ones such as "en" are skipped, while "en-US" is kept.
            If oCultureInfo.Name = "" Or oCultureInfo.Name.Contains("-") = False Then
                Continue For
            End If
            lo_CLT = New CultureInfo(oCultureInfo.Name)
            ' The sample column is 1234.56 formatted as currency in that culture, for example
            ' "$1,234.56" for en-US.
            mdt_CurrencyLocale.Rows.Add(oCultureInfo.Name, oCultureInfo.DisplayName, 1234.56.ToString("c", lo_CLT))
        Next

        ' Binding a DataTable binds its DefaultView, so both currency dropdowns get the same
        ' DisplayName order and their indexes line up.
        mdt_CurrencyLocale.DefaultView.Sort = "DisplayName"

        ddCurrencyFormat.DataSource = mdt_CurrencyLocale
        ddCurrencyFormat.DataValueField = "NameValue"
        ddCurrencyFormat.DataTextField = "DisplayName"
        ddCurrencyFormat.DataBind()

        ddCurrencySample.DataSource = mdt_CurrencyLocale
        ddCurrencySample.DataValueField = "CurrencySample"
        ddCurrencySample.DataBind()
    End Sub

    Private Sub fp_SelectInDropdowns()
        Dim ldt_preferences_locale As DataTable

        ldt_preferences_locale = pref_User_functions.gf_GetPreferenceLocaleDataTable()
        If Not ldt_preferences_locale Is Nothing Then
            If ldt_preferences_locale.Rows.Count > 0 Then
                ddPhoneNumberFormat.SelectedValue = ldt_preferences_locale.Rows(0)("phone_number_format").ToString
                ' Stored locales may use an underscore, so "en_US" becomes "en-US" to match the
                ' list values.
                ddCurrencyFormat.SelectedValue = ldt_preferences_locale.Rows(0)("currency_locale").ToString.Replace("_", "-")
                ddDateFormat.SelectedValue = ldt_preferences_locale.Rows(0)("date_format").ToString
                ddTimeFormat.SelectedValue = ldt_preferences_locale.Rows(0)("time_format").ToString
                ' An empty column leaves the box unchecked; otherwise the stored value is
                ' implicitly converted to Boolean, so any nonzero value checks it.
                chkSplitExtension.Checked = If(ldt_preferences_locale.Rows(0)("phone_number_split_extension").ToString = "", 0, ldt_preferences_locale.Rows(0)("phone_number_split_extension"))
                chkUnformatted.Checked = If(ldt_preferences_locale.Rows(0)("flag_use_no_phone_format").ToString = "", 0, ldt_preferences_locale.Rows(0)("flag_use_no_phone_format"))
                chkShowdecimaltoRight.Checked = If(ldt_preferences_locale.Rows(0)("flag_show_currency_to_right").ToString = "", 0, ldt_preferences_locale.Rows(0)("flag_show_currency_to_right"))

            End If
        End If
        ' Relies on the shared sort order: the sample at the same index belongs to the selected
        ' culture.
        ddCurrencySample.SelectedIndex = ddCurrencyFormat.SelectedIndex
        lblSampleCurrencyFormat.Text = ddCurrencySample.SelectedValue
    End Sub

    Protected Sub cmdSave_Click(sender As Object, e As ImageClickEventArgs) Handles cmdSave.Click
        Dim ls_preferences_locale_id As String

        obj_preferences_locale.phone_number_format = ddPhoneNumberFormat.SelectedItem.Value
        obj_preferences_locale.currency_locale = ddCurrencyFormat.SelectedItem.Value
        obj_preferences_locale.date_format = ddDateFormat.SelectedItem.Value
        obj_preferences_locale.time_format = ddTimeFormat.SelectedItem.Value
        obj_preferences_locale.phone_number_split_extension = If(chkSplitExtension.Checked, 1, 0)
        obj_preferences_locale.flag_use_no_phone_format = If(chkUnformatted.Checked, 1, 0)
        ' CInt(True) is -1 in VB, so multiplying by -1 gives 1 when checked and 0 when not, the
        ' same result as the two lines above.
        obj_preferences_locale.flag_show_currency_to_right = CInt(chkShowdecimaltoRight.Checked) * -1
        ls_preferences_locale_id = pref_User_functions.gf_GetPreferenceLocaleValue("preferences_locale_id")

        ' An empty id means no stored record yet, so a new one is inserted with the session's
        ' client id and a new GUID.
        If ls_preferences_locale_id = "" Then
            obj_preferences_locale.ol_client_id = CInt(Session("gs_ol_client"))
            obj_preferences_locale.preferences_locale_id = Guid.NewGuid
            obj_preferences_locale.Insert_preferences_locale()
        Else
            obj_preferences_locale.Update_preferences_locale(Guid.Parse(ls_preferences_locale_id))
        End If

        ' Re-reads the stored preferences so the controls and sample label show what was saved.
        fp_SelectInDropdowns()
        AOCulture.gf_Reset()
    End Sub

    Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        ' cmdSave_Click ignores its arguments, so passing Nothing is enough.
        cmdSave_Click(Nothing, Nothing)
        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        hdnBufferState.Value = "0"
    End Sub

    Protected Sub btnrestoreDefault_Click(sender As Object, e As EventArgs) Handles btnrestoreDefault.Click
        Try
            ' Clearing the selection first stops the DropDownList from ending up with two items
            ' marked Selected. Time format is not changed by the defaults.
            ddCurrencyFormat.SelectedIndex = -1
            ddCurrencyFormat.Items.FindByValue("en-US").Selected = True
            ddDateFormat.SelectedIndex = -1
            ddDateFormat.Items.FindByValue("MM/dd/yyyy").Selected = True
            ddPhoneNumberFormat.SelectedValue = "(###) ###-####"
            chkUnformatted.Checked = False
            chkSplitExtension.Checked = True
            chkShowdecimaltoRight.Checked = False
            cmdSave_Click(Nothing, Nothing)
            ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
            hdnBufferState.Value = "0"
        Catch ex As Exception
            cmdSave_Click(Nothing, Nothing)
            ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
            hdnBufferState.Value = "0"
        End Try
    End Sub
End Class
