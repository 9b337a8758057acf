Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Mail
Imports System.Web
Imports System.Web.Configuration
Imports System.Web.UI.WebControls

Public Class pref_User_functions
    ''' <summary>
    ''' Returns one column, ID, holding each distinct account code as its name, the separator " |. "
    ''' and its numeric id as text, sorted by name. For name "Rent" and id 12 the value is "Rent |.
    ''' 12", so a caller can split on the separator to get the id back. The connection is opened and
    ''' disposed inside the Using block, but the filled table lives on after it.
    ''' </summary>
    Public Shared Function gf_getAccountCodes() As Data.DataTable
        Dim result As Data.DataTable
        Using cnLocal As New SqlConnection(New SQLNative().ConnectionString)
            ' A new SqlConnection starts closed, so this always opens it here; the test only
            ' leaves an already open connection alone.
            If cnLocal.State <> ConnectionState.Open Then cnLocal.Open()
            Dim UserCmd As SqlCommand = cnLocal.CreateCommand()
            UserCmd.CommandText = "SELECT distinct name + ' |. ' + CONVERT(VARCHAR(50),account_code_id) as ID From account_code order by name asc "
            UserCmd.CommandType = CommandType.Text
            UserCmd.Transaction = Nothing
            UserCmd.Parameters.Clear()
            ' "Account_code" is only the DataTable's own name; the ID column is added by the
            ' adapter when Fill runs.
            Dim result1 As New Data.DataTable("Account_code")
            Dim da As New SqlClient.SqlDataAdapter(UserCmd)
            da.Fill(result1)
            result = result1
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Reads one user's cost rate from user_hr, and isnull turns a NULL rate on an existing row
    ''' into 0. When no user_hr row matches, ExecuteScalar yields Nothing, Decimal.Parse gets no
    ''' text, and the call throws instead of returning zero.
    ''' </summary>
    Public Shared Function gf_GetCostRate(ByVal user_id As System.Guid) As Decimal
        Dim result As Decimal

        Using cn As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
            If cn.State <> ConnectionState.Open Then
                cn.Open()
            End If
            Dim cmdA As SqlClient.SqlCommand
            cmdA = cn.CreateCommand
            cmdA.CommandText = "SELECT isnull(cost_rate,0) FROM user_hr WHERE user_id = @user_id"
            cmdA.CommandType = CommandType.Text
            cmdA.Transaction = Nothing
            cmdA.Parameters.Clear()
            cmdA.Parameters.Add(New System.Data.SqlClient.SqlParameter("@user_id", SqlDbType.UniqueIdentifier)).Value = user_id
            result = Decimal.Parse(cmdA.ExecuteScalar)
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Sets flag_for_search on one user's sync record and creates the record when none exists. The
    ''' update runs first, and any positive row count returns 1 at once. Otherwise the parameters
    ''' are cleared and an insert into the chosen table runs, and its row count is returned. syncid
    ''' is text for the update, but the insert parses it by type (a Guid for contacts and emails, a
    ''' Decimal for events), so text that does not parse throws only on the insert path.
    ''' </summary>
    Public Shared Function gf_AddUpdateUserSyncOptions(ByVal user_id As System.Guid, ByVal syncid As String, ByVal UsersyncType As UserSync, ByVal isActive As Byte) As Integer
        Dim iresult As Integer
        Using cn As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
            If cn.State <> ConnectionState.Open Then
                cn.Open()
            End If
            Dim cmdA As SqlClient.SqlCommand
            cmdA = cn.CreateCommand

            Dim sTableName As String
            Dim sSelectCriteria As String
            ' The enum picks both the table and its key column; any value other than contact or
            ' event falls through to the email table for the update.
            Select Case UsersyncType
                Case UserSync.contact
                    sTableName = "user_sync_contact"
                    sSelectCriteria = "contact_id"
                Case UserSync.[event]
                    sTableName = "user_sync_event"
                    sSelectCriteria = "event_id"
                Case Else
                    sTableName = "user_sync_email"
                    sSelectCriteria = "email_id"
            End Select
            With cmdA
                ' Only the table and column names are concatenated, and they come from the fixed
                ' strings chosen above; the three values travel as parameters.
                .CommandText = "update " & sTableName & " set flag_for_search=@flag_for_search where " & sSelectCriteria & " =@syncid and user_id=@user_id"
                .CommandType = CommandType.Text
                .Transaction = Nothing
                ' isActive is a Byte sent as an Int parameter, so 0 and 1 reach the database as
                ' integers.
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@flag_for_search", SqlDbType.Int)).Value = isActive
                ' A Nothing syncid is matched as an empty string, which finds no row, so control
                ' moves on to the insert; there Guid.Parse or Decimal.Parse of Nothing throws.
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@syncid", SqlDbType.NVarChar)).Value = If(syncid, String.Empty)
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@user_id", SqlDbType.UniqueIdentifier)).Value = user_id
            End With
            ' Any positive count reports 1, even when several rows matched the user and sync id.
            If cmdA.ExecuteNonQuery() > 0 Then
                Return 1
            Else
                With cmdA
                    ' The update's three parameters are removed before the insert adds its own.
                    ' @user_id is added again after the branch so each insert sees it exactly
                    ' once.
                    .Parameters.Clear()
                    If UsersyncType = UserSync.contact Then
                        .CommandText = "insert into user_sync_contact(user_sync_contact_id,user_id,contact_id,flag_for_search) values(@user_sync_contact_id,@user_id,@contact_id,@flag_for_search)"
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@user_sync_contact_id", SqlDbType.UniqueIdentifier)).Value = Guid.NewGuid
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = Guid.Parse(syncid)
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@flag_for_search", SqlDbType.Int)).Value = isActive

                    ElseIf UsersyncType = UserSync.[event] Then
                        .CommandText = "insert into user_sync_event(user_sync_event_id,user_id,event_id,flag_for_search) values(@user_sync_event_id,@user_id,@event_id,@flag_for_search)"
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@user_sync_event_id", SqlDbType.UniqueIdentifier)).Value = Guid.NewGuid
                        ' Events are keyed by a decimal id, so syncid "42" becomes 42D here, while
                        ' contact and email ids must be Guid text.
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@event_id", SqlDbType.Decimal)).Value = Decimal.Parse(syncid)
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@flag_for_search", SqlDbType.Int)).Value = isActive

                    ElseIf UsersyncType = UserSync.email Then
                        ' The email insert writes no flag_for_search value, unlike the contact and
                        ' event inserts, so isActive is not stored for a newly created email row.
                        .CommandText = "insert into user_sync_email(user_sync_email_id,user_id,email_id) values(@user_sync_email_id,@user_id,@email_id)"
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@user_sync_email_id", SqlDbType.UniqueIdentifier)).Value = Guid.NewGuid
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@email_id", SqlDbType.UniqueIdentifier)).Value = Guid.Parse(syncid)
                    End If
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@user_id", SqlDbType.UniqueIdentifier)).Value = user_id
                    .CommandType = CommandType.Text
                    .Transaction = Nothing
                End With
                ' Returns the insert's affected-row count; the update path has already returned 1
                ' above.
                iresult = cmdA.ExecuteNonQuery()
            End If
        End Using
        Return iresult
    End Function

    ''' <summary>
    ''' Saves edits from the users grid. Only rows whose hidden field hdnRowChanged holds
    ''' "RowChanged" are processed, and the marker is cleared first so a later call does not save
    ''' the row again. Each row goes through a license-count check and, for users in group
    ''' 00000001-0000-0000-0000-000000000000, a last-administrator check. A failing row has its
    ''' controls reverted, gives at most one alert per call, and is skipped with Continue For.
    ''' Passing rows are written through Update_users, and a group change also rebuilds the user's
    ''' report and privilege rights.
    ''' </summary>
    Public Shared Sub gridUserUpdate(ByRef gridUser As DataGrid)
        Dim sSQL As String
        Dim sMessage As String
        ' Set after the first alert, so any later rejected rows in the same call are skipped
        ' without another popup.
        Dim blAmountChanged As Boolean = False

        'Declare Variables for SQL Insert/Update Function and set those values with the text box values on the data grid.
        For l As Integer = 0 To gridUser.Items.Count - 1
            'If the row has been changed then...
            If CType(gridUser.Items(l).FindControl("hdnRowChanged"), HiddenField).Value = "RowChanged" Then
                'Reset it to empty so it doesn't update it again.
                CType(gridUser.Items(l).FindControl("hdnRowChanged"), HiddenField).Value = ""

                ' The license limit applies only when a paid user count is set; with zero paid
                ' users any row may be marked licensed.
                If TimeLockRegLic.gvi_NumOfPaidUsers > 0 Then
                    'If the user is licensed and licensed checkbox has been checked.
                    If CType(gridUser.Items(l).FindControl("chkLicensed"), CheckBox).Checked = True Then
                        'Get the number of current active users.
                        sSQL = "SELECT COUNT(*) FROM [user_table] WHERE is_licensed <> 0 AND user_id <> '" & Guid.Parse(gridUser.Items(l).Cells(0).Text).ToString & "';"
                        ' sSQL is reused to hold the count, returned as text.
                        sSQL = gf_ExecuteQueryScalar(sSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "integer")
                        'If the current active users meets or exceeds the number of paid users then don't allow additional licensed users to be set. Uncheck the checkbox.
                        If Val(sSQL) >= TimeLockRegLic.gvi_NumOfPaidUsers Then
                            CType(gridUser.Items(l).FindControl("chkLicensed"), CheckBox).Checked = False
                            'Give error message here.

                            sMessage = "Number of authorized users: " & TimeLockRegLic.gvi_NumOfPaidUsers & vbCrLf
                            sMessage = sMessage & "Number of Users Marked as ArchiOffice Users: " & sSQL & vbCrLf
                            sMessage = sMessage & vbCrLf
                            sMessage = sMessage & "If you would like to obtain additional user licenses, please " & vbCrLf
                            sMessage = sMessage & "contact Contoso Ltd. at (555) 010-0100 or via " & vbCrLf
                            sMessage = sMessage & "email at sales@vendor.example" & vbCrLf

                            ' The product name written in the message is swapped for
                            ' gs_ProductMode before display.
                            sMessage = sMessage.Replace("ArchiOffice", gs_ProductMode)
                            If blAmountChanged = False Then
                                Alert.Show(sMessage)
                                blAmountChanged = True
                            End If
                            Continue For
                        End If
                    End If
                End If

                ' Cells(0) holds the row's user id, and Cells(1) holds its group id as loaded or
                ' as updated at the end of an earlier pass. The checks below apply only to users
                ' currently in group 00000001-0000-0000-0000-000000000000, which the messages call
                ' the Administrator group.
                If gridUser.Items(l).Cells(1).Text = "00000001-0000-0000-0000-000000000000" Then
                    ' The stored group differs from the dropdown choice, so this edit moves the
                    ' user out of that group.
                    If gridUser.Items(l).Cells(1).Text <> CType(gridUser.Items(l).FindControl("ddGroup"), DropDownList).SelectedItem.Value Then
                        'Check if Last Administrator Account First if that is the last admin account fail
                        If gf_IsLastAdministratorAccount(gridUser.Items(l).Cells(0).Text) = True Then
                            ' Both the dropdown and the license checkbox are put back, so the grid
                            ' shows the values the database still holds.
                            CType(gridUser.Items(l).FindControl("ddGroup"), DropDownList).SelectedValue = "00000001-0000-0000-0000-000000000000"
                            CType(gridUser.Items(l).FindControl("chkLicensed"), CheckBox).Checked = True
                            sMessage = "The user account is the last Administrator account."
                            ' In VB "\n" is two literal characters, not a line break; the text
                            ' reaches Alert.Show unchanged.
                            sMessage = sMessage & "\nWorkgroup of this user cannot be changed."
                            sMessage = sMessage & "\nYou need at least one Administrator account."
                            If blAmountChanged = False Then
                                Alert.Show(sMessage)
                                blAmountChanged = True
                            End If
                            Continue For
                        End If
                    End If
                    ' Removing the license from a user of that group is blocked the same way,
                    ' since the remaining-administrator count only includes licensed users.
                    If CType(gridUser.Items(l).FindControl("chkLicensed"), CheckBox).Checked = False Then
                        'Check if Last Administrator Account First if that is the last admin account fail
                        If gf_IsLastAdministratorAccount(gridUser.Items(l).Cells(0).Text) = True Then
                            CType(gridUser.Items(l).FindControl("chkLicensed"), CheckBox).Checked = True
                            sMessage = "The user account is the last Administrator account."
                            sMessage = sMessage & "\nLicense of this user cannot be unset."
                            sMessage = sMessage & "\nYou need at least one Administrator account."
                            If blAmountChanged = False Then
                                Alert.Show(sMessage)
                                blAmountChanged = True
                            End If
                            Continue For
                        End If
                    End If
                End If

                ' Only is_licensed and security_group_id are set on the object before Update_users
                ' runs for the row's user id.
                Dim objUsers As New users
                objUsers.is_licensed = Math.Abs(CType(CType(gridUser.Items(l).FindControl("chkLicensed"), CheckBox).Checked, Integer)) 'Use Math.Abs to get a positive value no matter what. For instance when something is checked it will go to 1, it will really go to -1, now it goes to 1.
                objUsers.security_group_id = System.Guid.Parse(CType(gridUser.Items(l).FindControl("ddGroup"), DropDownList).SelectedItem.Value)
                objUsers.Update_users(Guid.Parse(gridUser.Items(l).Cells(0).Text))

                ' A group change replaces the per-user rights. Existing report and privilege rows
                ' are deleted, the new group's rows are copied by fp_Fill_Security_Group, and
                ' Cells(1) is updated so later comparisons use the new group.
                If gridUser.Items(l).Cells(1).Text <> CType(gridUser.Items(l).FindControl("ddGroup"), DropDownList).SelectedItem.Value Then
                    Dim ObjUSR As New user_security_report
                    ObjUSR.Delete_user_security_report_by_user_id(Guid.Parse(gridUser.Items(l).Cells(0).Text))
                    Dim ObjUS As New user_security_privilege
                    ObjUS.Delete_user_security_privilege_by_user_id(Guid.Parse(gridUser.Items(l).Cells(0).Text))
                    fp_Fill_Security_Group(CType(gridUser.Items(l).FindControl("ddGroup"), DropDownList).SelectedItem.Value, gridUser.Items(l).Cells(0).Text)
                    gridUser.Items(l).Cells(1).Text = CType(gridUser.Items(l).FindControl("ddGroup"), DropDownList).SelectedItem.Value
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Counts active, licensed, undeleted users in group 00000001-0000-0000-0000-000000000000 other
    ''' than pUserID. The comparison with 0 gives a Boolean that the Integer return type turns into
    ''' -1 (no other such user) or 0. pUserID must be Guid text, or Guid.Parse throws.
    ''' </summary>
    Public Shared Function gf_IsLastAdministratorAccount(ByVal pUserID As String) As Integer
        Return gf_ExecuteQueryScalar("SELECT COUNT(*) FROM [user_table] WHERE (is_deleted = 0 OR is_deleted IS NULL) AND status='Active' AND is_licensed <> 0 AND security_group_id = '" & "00000001-0000-0000-0000-000000000000" & "' AND user_id <> '" & Guid.Parse(pUserID).ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "integer") = 0
    End Function

    ''' <summary>
    ''' Handles a delete from the users grid and returns 1 only when the user row and its dependent
    ''' rows were removed; every other outcome returns 0. It refuses when no other active licensed
    ''' user is in group 00000001-0000-0000-0000-000000000000, when in HOST mode the user has an
    ''' OnlineActID, and, without any alert, when the row is the signed-in user.
    ''' </summary>
    Public Shared Function gridUser_DeleteCommand(ByRef e As DataGridCommandEventArgs) As Integer
        ' The count excludes the row's user but does not depend on that user's own group, so a
        ' count of zero refuses the delete whichever group the user belongs to.
        If gf_ExecuteQueryScalar("SELECT COUNT(*) FROM [user_table] WHERE (is_deleted = 0 OR is_deleted IS NULL) AND status='Active' AND is_licensed <> 0 AND security_group_id = '00000001-0000-0000-0000-000000000000" & "' AND user_id <> '" & Guid.Parse(e.Item.Cells(0).Text).ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "integer") <= 0 Then
            'Cannot delete user (it is the last account and is the Administrator account)
            Alert.Show("This user account is the last Administrator account." & vbCr _
                                         & "This user cannot be deleted." & vbCr _
                                         & "You need at least one Administrator account." & vbCr)
            Return 0
        End If
        ' The online link is looked up only in HOST mode; in other modes OnlineActID does not
        ' affect deletion.
        If HttpContext.Current.Session("MODE") = "HOST" Then
            'CHECK IF THIS USER IS LINKED TO AO ONLINE
            Dim pLinkID As String = gf_ExecuteQueryScalar("SELECT onlineactid FROM [user_table] WHERE user_id = '" & Guid.Parse(e.Item.Cells(0).Text).ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            ' A non-empty OnlineActID means the user is linked to an online account, and that
            ' blocks deletion.
            If pLinkID <> "" Then
                Alert.Show("This user is linked to ArchiOffice Online." & vbCr _
                     & "This user cannot be deleted." & vbCr)
                Return 0
            End If
        End If
        Dim obj_user As New users
        ' The session value and the cell text are compared as strings, so both must use the same
        ' Guid text form for self-deletion to be recognised.
        If e.Item.Cells(0).Text = HttpContext.Current.Session("gs_user_id") Then
            Return 0
        Else
            ' Dependent rows are removed only after Delete_users reports True, in this order:
            ' report rights, privileges, home entries.
            If obj_user.Delete_users(Guid.Parse(e.Item.Cells(0).Text)) = True Then
                Dim obj_uRep As New user_security_report
                Dim obj_up As New user_security_privilege
                Dim obj_home As New home
                obj_uRep.Delete_user_security_report_by_user_id(Guid.Parse(e.Item.Cells(0).Text))
                obj_up.Delete_user_security_privilege_by_user_id(Guid.Parse(e.Item.Cells(0).Text))
                obj_home.Delete_homeUserDetails(Guid.Parse(e.Item.Cells(0).Text))
                Return 1
            Else
                Return 0
            End If
        End If
    End Function
    ''' <summary>
    ''' Copies a security group's report and privilege settings into per-user rows for lsUserID.
    ''' Each security_group_report row becomes one user_security_report row, and each
    ''' security_group_privilege row becomes one user_security_privilege row, each with a fresh id
    ''' and the session's gs_ol_client. Existing per-user rows are not removed here, so a rebuild
    ''' must delete them first, as gridUserUpdate does. Both arguments must be Guid text.
    ''' </summary>
    Public Shared Sub fp_Fill_Security_Group(ByVal lsGroupID As String, ByVal lsUserID As String)
        Dim lsSQL As String = ""
        Dim ldt_Report As Data.DataTable
        Dim udt_Row As Data.DataRow
        lsSQL = "SELECT report_id, [is_allowed] FROM [security_group_report] WHERE [security_group_id] = '" & Guid.Parse(lsGroupID).ToString & "';"
        ldt_Report = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSQL)
        ' One object is reused for every row; all its fields, including a new id, are reassigned
        ' before each Insert.
        Dim objU_rep As New user_security_report
        For Each udt_Row In ldt_Report.Rows
            objU_rep.user_id = Guid.Parse(lsUserID)
            objU_rep.users_security_report_id = Guid.NewGuid
            objU_rep.report_id = udt_Row.Item("report_id")
            objU_rep.ol_client_id = HttpContext.Current.Session("gs_ol_client")
            ' Appending "" turns DBNull into an empty string, so a NULL is_allowed is stored as 0
            ' and any other value is copied as read.
            objU_rep.is_allowed = If(udt_Row.Item("is_allowed") & "" = "", 0, udt_Row.Item("is_allowed"))
            objU_rep.Insert()
        Next
        Dim ldt_Privilege As Data.DataTable
        Dim udt_Row1 As Data.DataRow
        lsSQL = ""
        lsSQL = "SELECT security_privilege_id, [is_allowed] FROM security_group_privilege WHERE [security_group_id] = '" & Guid.Parse(lsGroupID).ToString & "';"
        ldt_Privilege = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSQL)
        Dim objU_pri As New user_security_privilege
        For Each udt_Row1 In ldt_Privilege.Rows
            objU_pri.user_id = Guid.Parse(lsUserID)
            objU_pri.user_security_privilege_id = Guid.NewGuid
            objU_pri.security_privilege_id = udt_Row1.Item("security_privilege_id")
            objU_pri.ol_client_id = HttpContext.Current.Session("gs_ol_client")
            objU_pri.is_allowed = If(udt_Row1.Item("is_allowed") & "" = "", 0, udt_Row1.Item("is_allowed"))
            objU_pri.Insert_user_security_privilege()
        Next
    End Sub

    ''' <summary>
    ''' Creates one home row for the user per home_master row, named after form_name. Six fixed form
    ''' names get flag_system 1 and all others 0. A Nothing table from gf_GetDataTable2 creates no
    ''' rows.
    ''' </summary>
    Public Shared Sub fp_Fill_Homedetails(ByVal sUserId As String)
        Dim lsSQL As String = ""
        lsSQL = "SELECT home_master_id,form_name FROM home_master;"
        Dim ldt_Home As Data.DataTable
        ldt_Home = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSQL)
        Dim obj_home As New home
        If Not ldt_Home Is Nothing Then
            For Each dr As Object In ldt_Home.Rows
                obj_home.home_id = Guid.NewGuid
                obj_home.user_id = Guid.Parse(sUserId)
                ' The & "" turns a NULL form_name into an empty name, so the comparisons below
                ' never see DBNull.
                obj_home.home_name = dr("form_name") & ""
                obj_home.home_master_id = dr("home_master_id")
                If obj_home.home_name.ToString = "News" Or obj_home.home_name.ToString = "TimeExpense" Or obj_home.home_name.ToString = "Appointments" Or obj_home.home_name.ToString = "ToDo" Or obj_home.home_name.ToString = "Invoicing" Or obj_home.home_name.ToString = "Profitability" Then
                    obj_home.flag_system = 1
                Else
                    obj_home.flag_system = 0
                End If
                obj_home.ol_client_id = HttpContext.Current.Session("gs_ol_client").ToString()
                obj_home.Insert_home()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds one report_filters row per report for the user in a single INSERT ... SELECT: a new id,
    ''' the user id, the report id, empty strings, and 'PDF' in one position. No column list is
    ''' given, so the values map by position and must match the table's column order and count.
    ''' </summary>
    Public Shared Sub fp_Fill_Report_Filters(ByVal sUserId As String)
        Dim strSQL As String
        strSQL = "INSERT INTO report_filters SELECT NEWID(), '" & Guid.Parse(sUserId).ToString & "' ,report_id, '','','','','','','','','','','','','','','','','PDF','' FROM report;"
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
    End Sub

    ''' <summary>
    ''' Creates a complete new user from name, initials, logon and password. It reads the client's
    ''' company row, the default security group and the user defaults. It then inserts, in order,
    ''' the users row, its user_hr row, its sync options, its contact, the contact checkboxes, one
    ''' address per named tab with communication rows, the copied rights, the home entries and the
    ''' report filters, and finally rewrites the display name. The ids stored on objTRU link all
    ''' these rows.
    ''' </summary>
    Public Shared Sub InsertUser(ByVal sUserName As String, ByVal sInitials As String, ByVal sLoginName As String, ByVal sPassword As String)
        Dim ldtContactCheckbox As Data.DataTable
        ' Communication types with a non-zero addflag; each one later gets a communication row for
        ' every address created below.
        ldtContactCheckbox = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "SELECT * FROM pref_communication_types WHERE addflag <> 0;")


        ' dtLink supplies company_name and the WORK tab's address. Rows(0) is read without a row
        ' check, so the client row must exist.
        Dim strSQL As String = "SELECT state,city,company_name,address1 ,zip ,id ,address2,email,fax,country FROM ol_client WHERE ol_client_id=" & HttpContext.Current.Session("gs_ol_client") & ";"
        Dim dtLink As Data.DataTable
        dtLink = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)

        strSQL = "SELECT security_group_id FROM security_group WHERE is_default <> 0 AND ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & ";"
        ' The default group id is needed both for the users row and for copying rights at the end.
        ' An empty result makes Guid.Parse below throw before any row is inserted.
        Dim sDefaultSecurityGroupID As String = gf_ExecuteQueryScalar(strSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

        Dim objTRU As New users
        objTRU.clc_user_name = sUserName
        objTRU.initials = sInitials
        objTRU.user_logon = sLoginName
        objTRU.user_password = sPassword
        objTRU.calendar_view = "Weekly"
        objTRU.todo_look_ahead = 7


        ' Looks up the value-list entry named 'Google Maps' in list 22 for this client;
        ' web_map_url_id is set only when one is found.
        Dim sMapsID = gf_ExecuteQueryScalar("SELECT [vl_values_id] FROM [value_lists_values] WHERE [vl_id] = 22 AND name = 'Google Maps' AND ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & ";", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        If (sMapsID <> "") Then
            objTRU.web_map_url_id = Guid.Parse(sMapsID)
        End If

        ' These new Guids become the keys of the related rows inserted below. They are stored on
        ' objTRU first, so the users row already refers to rows created right after it.
        objTRU.user_id = Guid.NewGuid()
        objTRU.ol_client_id = CType(HttpContext.Current.Session("gs_ol_client"), Integer)
        objTRU.security_group_id = Guid.Parse(sDefaultSecurityGroupID)
        objTRU.user_hr_id = Guid.NewGuid()
        objTRU.user_sync_options_id = Guid.NewGuid()
        objTRU.contact_id = Guid.NewGuid()
        objTRU.is_active = 1
        objTRU.status = "Active"
        objTRU.time_project_vl_format = 1
        ' An empty use_skype result (no defaults row or a NULL value) becomes 0; otherwise its
        ' text is converted with CInt.
        Dim strSkypeDefault As String = gf_ExecuteQueryScalar("SELECT use_skype FROM preferences_user_defaults WHERE ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        objTRU.skype_default_option = CInt(If(strSkypeDefault = "", 0, strSkypeDefault))
        objTRU.flag_maintain_state = 1
        objTRU.modify_date = Date.Now
        objTRU.Insert_users()

        Dim objuh As New user_hr
        objuh.time_expense_slip_date_option = "Current Date"
        objuh.time_expense_slip_proj_option = "Blank"
        objuh.time_expense_slip_emp_option = "Current User"
        objuh.time_expense_slip_type_option = "Time"
        objuh.req_hours1 = 0
        ' Required hours run 0, 8, 8, 8, 8, 8, 0 over the seven slots, 40 in total.
        objuh.req_hours2 = 8
        objuh.req_hours3 = 8
        objuh.req_hours4 = 8
        objuh.req_hours5 = 8
        objuh.req_hours6 = 8
        objuh.req_hours7 = 0
        objuh.is_te_prefilled = 1

        Dim sStrsysdef As String = "SELECT * FROM preferences_user_defaults WHERE ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "';"
        Dim dr_PudDetails As Data.DataTable
        dr_PudDetails = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sStrsysdef)
        ' Each rate and salary comes from the client's preferences_user_defaults row when that
        ' column is not NULL, and is 0 otherwise. For example, charge_rate 120 with a NULL
        ' cost_rate gives bill_rate 120 and cost_rate 0. With no defaults row, all four are 0.
        If (Not dr_PudDetails Is Nothing) AndAlso dr_PudDetails.Rows.Count > 0 Then
            objuh.bill_rate = If(dr_PudDetails.Rows(0)("charge_rate") & "" <> "", dr_PudDetails.Rows(0)("charge_rate"), 0)
            objuh.cost_rate = If(dr_PudDetails.Rows(0)("cost_rate") & "" <> "", dr_PudDetails.Rows(0)("cost_rate"), 0)
            objuh.dpe_salary = If(dr_PudDetails.Rows(0)("dpe_salary") & "" <> "", dr_PudDetails.Rows(0)("dpe_salary"), 0)
            objuh.dse_salary = If(dr_PudDetails.Rows(0)("dse_salary") & "" <> "", dr_PudDetails.Rows(0)("dse_salary"), 0)
        Else

            objuh.dse_salary = 0
            objuh.dpe_salary = 0
            objuh.bill_rate = 0
            objuh.cost_rate = 0
        End If
        objuh.user_id = objTRU.user_id
        objuh.ol_client_id = HttpContext.Current.Session("gs_ol_client")
        objuh.user_hr_id = objTRU.user_hr_id
        objuh.Insert_user_hr()

        Dim objuso As New user_sync_options
        objuso.mac_contacts_client = "AddrBook"
        objuso.mac_events_client = "iCal"
        objuso.email_signature_type = "Text"
        objuso.sync_emails_flag = 1
        objuso.use_sync_flag = 1
        objuso.mac_email_client = "AppleMail"
        objuso.pc_client = "Outlook"
        objuso.flag_attachments_encoded = 1
        objuso.user_id = objTRU.user_id
        objuso.ol_client_id = HttpContext.Current.Session("gs_ol_client")
        objuso.user_sync_options_id = objTRU.user_sync_options_id
        objuso.Insert_user_sync_options()

        Dim objC As New Contact

        objC.contact_id = objTRU.contact_id
        objC.contact_name = sUserName
        objC.ol_client_id = HttpContext.Current.Session("gs_ol_client")
        objC.company_name = dtLink.Rows(0)("company_name") & ""
        objC.category = ""
        objC.user_id = objTRU.user_id
        objC.account_number = ""
        ' The first name is the text before the first space and the last name is the text after
        ' the last one. "Ann Marie Lee" gives "Ann" and "Lee" with the middle part dropped, and
        ' "Cher" gives "Cher" and "". " Ann", with a leading space, gives an empty first name and,
        ' after Trim, no last name.
        If sUserName.Contains(" ") Then
            objC.first_name = sUserName.Split(" ")(0) & ""
        Else
            objC.first_name = sUserName
        End If
        If sUserName.Contains(" ") Then
            objC.last_name = If(sUserName.Trim().Contains(" "), sUserName.Trim().Substring(sUserName.Trim().LastIndexOf(" ") + 1), "")
        Else
            objC.last_name = ""
        End If
        ' Both names are cut to their first 50 characters.
        If objC.first_name.ToString.Length > 50 Then objC.first_name = objC.first_name.Substring(0, 50)
        If objC.last_name.ToString.Length > 50 Then objC.last_name = objC.last_name.Substring(0, 50)
        objC.name_suffix = ""
        objC.clc_contact_name_display = sUserName
        objC.clc_sync_method = "Outlook"
        objC.misc_comments = ""
        objC.misc_keywords = ""
        objC.misc_referred = ""
        objC.misc_assignedto = Guid.Empty
        objC.create_date = Date.UtcNow
        objC.modify_date = Date.UtcNow
        ' gs_user_id must be Guid text in the session; the creating user is recorded as both
        ' creator and modifier.
        objC.created_by_id = Guid.Parse(HttpContext.Current.Session("gs_user_id"))
        objC.modified_by_id = Guid.Parse(HttpContext.Current.Session("gs_user_id"))
        objC.clc_account_balance = 0
        objC.old_fmp_id = Guid.NewGuid()
        objC.clc_primary_communication = ""
        objC.clc_retainer_balance = 0
        objC.Create()


        Dim lobj_ContactC As New Contact
        Dim dtContactCheckbox As Data.DataTable

        ' One checkbox row is created per entry of value list 20, each unselected and visible with
        ' sort order 1, whatever the list's own sort_order is.
        dtContactCheckbox = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "SELECT vl_values_id,sort_order,description,0 AS is_selected FROM value_lists_values  WHERE vl_id= 20 ORDER BY description DESC ")
        ' lobj_ContactC is reused; each pass sets every field and a new id before the insert.
        For Idx As Integer = 0 To dtContactCheckbox.Rows.Count - 1
            lobj_ContactC.contact_check_box_id = Guid.NewGuid
            lobj_ContactC.contact_id = objC.contact_id
            lobj_ContactC.is_selected = 0
            lobj_ContactC.is_visible = 1
            lobj_ContactC.ol_client_id = CType(HttpContext.Current.Session("gs_ol_client"), Integer)
            lobj_ContactC.sort_order = 1
            lobj_ContactC.vl_values_id = dtContactCheckbox.Rows(Idx)("vl_values_id")
            lobj_ContactC.InsertCheckBoxDtails()
        Next

        Dim sTabsSQL As String
        Dim dt As Data.DataTable
        ' rank() numbers the tabs of value list 19 by sort_order, but the loop below keeps its own
        ' counter instead of using tab_number.
        sTabsSQL = "SELECT rank() OVER (ORDER BY sort_order) as tab_number, convert(varchar(100),[value_lists_values].description) AS name"
        sTabsSQL = sTabsSQL & " from  [value_lists_values] WHERE vl_id=19 order by tab_number "
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sTabsSQL)
        If Not dt Is Nothing Then
            ' iTabNumber advances only for tabs that have a name, so tab numbers stay consecutive
            ' from 1 even when an empty name is skipped.
            Dim iTabNumber As Integer = 1
            Dim objAddress As New ContactAddressdetails
            For Each dr As Object In dt.Rows
                objAddress.tab_name = dr("name") & ""
                If Not String.IsNullOrEmpty(objAddress.tab_name) Then
                    objAddress.address_id = Guid.NewGuid
                    objAddress.modify_date = Now
                    objAddress.billing_flag = 0
                    objAddress.create_date = Date.Today
                    objAddress.directory_flag = 0
                    objAddress.sync_flag = 0
                    objAddress.first_name = objC.first_name
                    objAddress.middle_initial = objC.middle_initial
                    objAddress.last_name = objC.last_name
                    objAddress.created_by_id = Guid.Empty
                    objAddress.modified_by_id = Guid.Empty
                    objAddress.qblinkid = ""
                    objAddress.contact_id = objTRU.contact_id
                    objAddress.ol_client_id = HttpContext.Current.Session("gs_ol_client")
                    objAddress.tab_number = iTabNumber
                    objAddress.company_name = dtLink.Rows(0)("company_name") & ""
                    ' Only the tab named WORK, in any letter case, gets the client's address
                    ' fields; every tab gets the company name.
                    If objAddress.tab_name.ToUpper = "WORK" Then
                        objAddress.address1 = dtLink.Rows(0)("address1") & ""
                        objAddress.address2 = dtLink.Rows(0)("address2") & ""
                        objAddress.state = dtLink.Rows(0)("state") & ""
                        objAddress.city = dtLink.Rows(0)("city") & ""
                        objAddress.zip = dtLink.Rows(0)("zip") & ""
                        objAddress.country = dtLink.Rows(0)("country") & ""
                    End If
                    objAddress.InsertAddressDetails()
                    iTabNumber += 1
                    ' Every address gets one communication row for each communication type read at
                    ' the start, linked by address_id. With no such types, none are created.
                    If ldtContactCheckbox IsNot Nothing AndAlso ldtContactCheckbox.Rows.Count > 0 Then
                        For i As Integer = 0 To ldtContactCheckbox.Rows.Count - 1
                            Dim objCC As New ContactCommunicationDetails
                            objCC.communication_id = Guid.NewGuid
                            ' communication_type_id and system_type_id are assigned only when the
                            ' column holds a value, so a NULL leaves the new object's default in
                            ' place.
                            If ldtContactCheckbox.Rows(i)!communication_type_id.ToString() <> String.Empty Then
                                objCC.communication_type_id = ldtContactCheckbox.Rows(i)!communication_type_id
                            End If
                            objCC.contact_id = objTRU.contact_id
                            objCC.description = ""
                            objCC.extension = ""
                            objCC.ol_client_id = CType(HttpContext.Current.Session("gs_ol_client"), Integer)
                            objCC.address_id = objAddress.address_id
                            objCC.sort_order = ldtContactCheckbox.Rows(i)!sort_order
                            objCC.shuffle = 0
                            If ldtContactCheckbox.Rows(i)!system_type_id.ToString() <> String.Empty Then
                                objCC.system_type_id = CType(ldtContactCheckbox.Rows(i)!system_type_id, Integer)
                            End If
                            objCC.qblinkid = ""
                            objCC.InsertCommunicatDetails()
                        Next
                    End If
                End If
            Next
        End If
        ' These steps need the users and contact rows above to exist. Rights are copied from the
        ' default group, and the display-name update joins contact to user_table.
        fp_Fill_Security_Group(sDefaultSecurityGroupID, objTRU.user_id.ToString)
        fp_Fill_Homedetails(objTRU.user_id.ToString)
        fp_Fill_Report_Filters(objTRU.user_id.ToString)
        gpSet_user_name_display_format(objC.user_id.ToString)
        ' The session values tell the users grid which user to select after it is bound again.
        HttpContext.Current.Session("gridUser_SelectedIndex") = -1
        HttpContext.Current.Session("gridUser_SelectedUserID") = objTRU.user_id.ToString
    End Sub

    ''' <summary>
    ''' sUserDetails is caret-separated, with the user name in the first field and the logon in the
    ''' third; "Ann Lee^AL^alee" checks "Ann Lee" and "alee". Returns "" when neither is used by
    ''' another user of this client whose is_deleted is NULL. When both are taken, only the logon
    ''' message is returned, because it is assigned second. The lookups use the gf_CleanString form
    ''' of the input, while the messages show the raw text.
    ''' </summary>
    Public Shared Function gf_ValidateUser(ByVal sUserDetails As String) As String
        Dim strMessage As String = ""
        If gf_ExecuteQueryScalar("SELECT Count(U.user_id) FROM [user_table] U WHERE U.ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " AND U.clc_user_name = '" & gf_CleanString(sUserDetails).Split("^")(0) & "' AND U.is_deleted IS NULL", CType(HttpContext.Current.Session("cnGlobal"), System.Data.SqlClient.SqlConnection)) > 0 Then
            strMessage = "The user name " & (sUserDetails.Split("^")(0)) & " is already in use with another user account. " & vbCrLf & "Please enter a distinct user name."
        End If
        If gf_ExecuteQueryScalar("SELECT Count(U.user_id) FROM [user_table] U WHERE U.ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " AND U.user_logon = '" & gf_CleanString(sUserDetails).Split("^")(2) & "' AND U.is_deleted IS NULL", CType(HttpContext.Current.Session("cnGlobal"), System.Data.SqlClient.SqlConnection)) > 0 Then
            strMessage = "The user login " & (sUserDetails.Split("^")(2)) & " is already in use with another user account. " & vbCrLf & "Please enter a distinct user login."
        End If
        Return strMessage
    End Function

    'Updates the user name display format; called when a new user is added.
    Public Shared Sub gpSet_user_name_display_format(ByVal pID As String)
        'purpose: to set the users in accordance with user defined dispplay format for users
        Dim lcPref As String = "" 'to hold preference set in the options by user
        Dim strPart2 As String = "" 'to hold first name of user set in contact window
        Dim strPart3 As String = "" 'to hold first initial of user set in contact window
        Dim strPart4 As String = "" 'to hold last name of user set in contact window
        Dim strPart5 As String = "" 'to hold last initial of user set in contact window
        Dim strPart7 As String = "" 'to hold middle initial of user set in contact window
        Dim dt As New DataTable
        Dim strDisplayFormat As String = ""
        ' The format comes from the client's locale preferences. The tokens {firstname},
        ' {lastname}, {first-initial}, {last-initial} and {middle-initial} are replaced by the
        ' contact's values, and missing parts become empty. With "{lastname}, {firstname}" and
        ' contact Ann Lee, the name becomes "Lee, Ann". With no first name it is "Lee," at first,
        ' and the trailing comma is then removed.
        lcPref = gf_GetPreferenceLocaleValue("user_name_display_format")

        ' An empty or blank preference falls back to the first name alone.
        If lcPref.Trim = "" Then
            lcPref = "{firstname}"
        End If
        ' Reads the user's own contact, matched through both user_id and contact_id; pID must be
        ' Guid text.
        Dim lsSQL As String = "SELECT U.user_id,clc_user_name, first_name, last_name,middle_initial, is_deleted FROM contact C INNER JOIN user_table U ON C.user_id = U.user_id " & _
                "AND C.contact_id = U.contact_id WHERE C.user_id = '" & Guid.Parse(pID).ToString & "';"
        Dim da As New SqlDataAdapter(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        da.Fill(dt)
        Dim dr As DataRow
        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
            dr = dt.Rows(0)
            strDisplayFormat = lcPref
            If dr("first_name").ToString <> "" Then
                strPart2 = dr("first_name").ToString
                ' ElementAt(0) takes the first character, and assigning it to a String turns "Ann"
                ' into "A".
                strPart3 = dr("first_name").ToString.ElementAt(0)
            End If
            If dr("middle_initial").ToString <> "" Then strPart7 = dr("middle_initial")

            If dr("last_name").ToString <> "" Then
                strPart4 = dr("last_name").ToString
                strPart5 = dr("last_name").ToString.ElementAt(0)
            End If
            strDisplayFormat = strDisplayFormat.Replace("{firstname}", strPart2)
            strDisplayFormat = strDisplayFormat.Replace("{lastname}", strPart4)
            strDisplayFormat = strDisplayFormat.Replace("{first-initial}", strPart3)
            strDisplayFormat = strDisplayFormat.Replace("{last-initial}", strPart5)
            strDisplayFormat = strDisplayFormat.Replace("{middle-initial}", strPart7)
            strDisplayFormat = strDisplayFormat.Trim
            ' Only one side is stripped, and a leading comma wins: ", Lee," becomes " Lee,",
            ' keeping its trailing comma.
            If strDisplayFormat.StartsWith(",") Then
                strDisplayFormat = strDisplayFormat.Substring(1)
            ElseIf strDisplayFormat.EndsWith(",") Then
                strDisplayFormat = strDisplayFormat.Substring(0, strDisplayFormat.Length - 1)
            End If
            ' A user whose is_deleted reads "1" always gets "{Deleted}", whatever the format
            ' gives.
            If dr("is_deleted").ToString = "1" Then
                strDisplayFormat = "{Deleted}"
            End If
            ' The name is cleaned with gf_CleanString and written with the N prefix, so Unicode
            ' text is kept.
            If strDisplayFormat.Trim <> "" Then ' will not make an update of the display format is an empty string
                Dim strChangeUserName As String = "UPDATE user_table SET clc_user_name = N'" & gf_CleanString(strDisplayFormat) & "' WHERE user_id = '" & dr("user_id").ToString & "'"
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), System.Data.SqlClient.SqlConnection), strChangeUserName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the users query from the filter controls and binds the grid. With the filter checkbox
    ''' on, name, status and group criteria are added; otherwise all users are listed. Both paths
    ''' then limit the list to the signed-in user when AccessPreferences is False, drop deleted
    ''' users, and order by ViewState_OrderBy, which is appended as given. The filter state is saved
    ''' to the session, and the grid's first row is selected.
    ''' </summary>
    Public Shared Sub bindGridUser(ByRef gridUser As DataGrid, ByRef chkFilter As CheckBox, ByRef txtStart As TextBox, ByRef txtContains As TextBox, ByRef ddOrAnd As DropDownList, ByRef chkActive As CheckBox, ByRef chkOnLeave As CheckBox, ByRef chkTerminated As CheckBox, ByRef ddFGroup As DropDownList, Optional ByRef bFirstLoad As Boolean = False, Optional ByRef ViewState_OrderBy As String = "clc_user_name")
        Dim sSQL As String

        If chkFilter.Checked = True Then
            Dim sCriteria1 As String = ""
            Dim sCriteria2 As String = ""
            sSQL = "SELECT user_id, clc_user_name, is_licensed, status, security_group_id, contact_id,  "
            ' OnlineActID is read only in HOST mode; other modes return an empty column with the
            ' same name, so the grid always binds the same columns.
            If HttpContext.Current.Session("Mode") = "HOST" Then
                sSQL = sSQL & "OnlineActID "
            Else
                sSQL = sSQL & " '' AS OnlineActID "
            End If
            sSQL = sSQL & " FROM [user_table] WHERE 1=1 "

            If txtStart.Text.Trim <> "" Then
                ' The opening parenthesis is added only with a starts-with text, and the closing
                ' one further down under the same test, so they always pair. A contains text on
                ' its own is added without parentheses. Single quotes are doubled in both LIKE
                ' patterns.
                sCriteria1 = " ( clc_user_name LIKE '" & txtStart.Text.Replace("'", "''") & "%' "
            End If

            If txtStart.Text.Trim <> "" And txtContains.Text <> "" Then
                ' Any dropdown value other than OR, in any case, joins the two name tests with
                ' AND.
                sCriteria1 = sCriteria1 & " " & If(String.Equals(ddOrAnd.SelectedItem.Value.Trim, "OR", StringComparison.OrdinalIgnoreCase), "OR", "AND") & " "
            End If

            If txtContains.Text.Trim <> "" Then
                sCriteria1 = sCriteria1 & " clc_user_name LIKE '%" & txtContains.Text.Replace("'", "''") & "%' "
            End If

            If txtStart.Text.Trim <> "" Then
                sCriteria1 = sCriteria1 & " ) "
            End If

            ' Checked statuses are ORed inside one parenthesis opened by the first checked box.
            ' Active and Terminated give " AND (  Status = 'Active'  OR  Status = 'Terminated'  )
            ' ".
            If chkActive.Checked = True Then
                sCriteria2 = sCriteria2 & " AND ( "
                sCriteria2 = sCriteria2 & " Status = 'Active' "
            End If

            If chkOnLeave.Checked = True Then
                If sCriteria2 <> "" Then
                    sCriteria2 = sCriteria2 & " OR "
                Else
                    sCriteria2 = sCriteria2 & " AND ( "
                End If
                sCriteria2 = sCriteria2 & " Status = 'On Leave' "
            End If

            If chkTerminated.Checked = True Then
                If sCriteria2 <> "" Then
                    sCriteria2 = sCriteria2 & " OR "
                Else
                    sCriteria2 = sCriteria2 & " AND ( "
                End If
                sCriteria2 = sCriteria2 & " Status = 'Terminated' "
            End If
            If sCriteria2 <> "" Then
                sCriteria2 = sCriteria2 & " ) "
            End If
            ' A dropdown value of Guid.Empty means all groups; any other value adds a group test.
            If ddFGroup.SelectedValue <> System.Guid.Empty.ToString Then
                sCriteria2 = sCriteria2 & " AND security_group_id = '" & Guid.Parse(ddFGroup.SelectedItem.Value).ToString & "' "
            End If
            If sCriteria1 <> "" Then
                sSQL = sSQL & " AND " & sCriteria1
            End If
            ' A leading AND is stripped before the criteria are wrapped. With only a group filter,
            ' " AND security_group_id = '...' " becomes "security_group_id = '...'", and the query
            ' gains " AND (security_group_id = '...' )".
            If sCriteria2 <> "" Then
                If sCriteria2.Trim.EndsWith("AND") Then
                    sCriteria2 = sCriteria2.Substring(0, sCriteria2.Length - 4)
                End If
                If sCriteria2.Trim.StartsWith("AND") Then
                    sCriteria2 = sCriteria2.Trim.Substring(3)
                End If
                sSQL = sSQL & " AND (" & sCriteria2 & ")"
            End If
            ' bFirstLoad is ByRef, so the caller sees True after any filtered bind.
            bFirstLoad = True
        Else
            sSQL = "SELECT user_id, clc_user_name, is_licensed, status, security_group_id, contact_id, "

            If HttpContext.Current.Session("Mode") = "HOST" Then
                sSQL = sSQL & "OnlineActID "
            Else
                sSQL = sSQL & " '' AS OnlineActID "
            End If
            sSQL = sSQL & "   FROM [user_table] "

        End If
        sSQL = If(sSQL.EndsWith("WHERE "), sSQL.Replace("where ", " "), sSQL)
        sSQL = If(sSQL.EndsWith("AND "), sSQL.Substring(0, sSQL.Length - 4), sSQL)

        ' Users without AccessPreferences see only their own row.
        If HttpContext.Current.Session("AccessPreferences") = False Then
            If sSQL.Contains("WHERE") Then
                sSQL = sSQL & " AND user_id = '" & HttpContext.Current.Session("gs_user_id").ToString & "' "
            Else
                sSQL = sSQL & " WHERE user_id = '" & HttpContext.Current.Session("gs_user_id").ToString & "' "
            End If
        End If

        ' The test is case-insensitive, so the filtered path's "WHERE 1=1" always leads to AND
        ' here. The unfiltered path has no WHERE unless the own-user limit added one.
        If sSQL.ToUpper.Contains("WHERE") Then
            sSQL = sSQL & " AND "
        Else
            sSQL = sSQL & " WHERE  "
        End If
        sSQL = sSQL & " (is_deleted = 0 or is_deleted IS NULL) "
        sSQL = sSQL & " ORDER BY " & ViewState_OrderBy


        Dim datCustomerRecords As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)

        ' A filter that matches nothing is switched off with an alert, and the method calls itself
        ' without the filter. The inner call cannot reach this branch again because chkFilter is
        ' now unchecked.
        If chkFilter.Checked = True And (datCustomerRecords IsNot Nothing AndAlso datCustomerRecords.Rows.Count = 0) Then
            Alert.Show("No users match this filter criteria.")
            chkFilter.Checked = False
            Call bindGridUser(gridUser, chkFilter, txtStart, txtContains, ddOrAnd, chkActive, chkOnLeave, chkTerminated, ddFGroup, bFirstLoad, ViewState_OrderBy)
            Exit Sub
        End If

        ' A Nothing result is replaced by an empty table with the grid's columns (WHERE 1=2
        ' returns no rows), so DataBind always gets a table.
        If datCustomerRecords Is Nothing Then
            sSQL = "SELECT user_id, clc_user_name, is_licensed, status, security_group_id, contact_id  FROM [user_table] WHERE 1=2 "
            datCustomerRecords = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)
        End If
        ' The filter state is kept in the session under fixed keys so the page can restore it
        ' later.
        HttpContext.Current.Session("gridUser_Filter_txtStartText") = txtStart.Text
        HttpContext.Current.Session("gridUser_Filter_ddOrAnd") = ddOrAnd.SelectedItem.Value
        HttpContext.Current.Session("gridUser_Filter_txtContains") = txtContains.Text
        HttpContext.Current.Session("gridUser_Filter_chkActive") = chkActive.Checked
        HttpContext.Current.Session("gridUser_Filter_chkOnLeave") = chkOnLeave.Checked
        HttpContext.Current.Session("gridUser_Filter_chkOnLeave") = chkOnLeave.Checked
        HttpContext.Current.Session("gridUser_Filter_chkTerminated") = chkTerminated.Checked
        HttpContext.Current.Session("gridUser_Filter_ddFGroup") = ddFGroup.SelectedValue
        HttpContext.Current.Session("gridUser_Filter_chkFilter") = chkFilter.Checked
        gridUser.SelectedIndex = 0
        gridUser.DataSource = datCustomerRecords
        gridUser.DataBind()
    End Sub
    ''' <summary>
    ''' Reads the single column named by pField from the client's locale preferences; pField is
    ''' inserted into the SQL as a column name. The first query needs a preferences row that points
    ''' at the locale row. When it gives an empty result, the client's first locale row is read
    ''' without that join. The function name also serves as the result variable.
    ''' </summary>
    Public Shared Function gf_GetPreferenceLocaleValue(ByVal pField As String) As String
        'Purpose Shared function to Get value from locale table
        'pField is the name of field
        Dim lsSQL As String = ""
        lsSQL = "SELECT preferences_locale." & pField & " FROM preferences_locale INNER JOIN preferences ON preferences_locale.preferences_locale_id = preferences.preferences_locale_id" & _
           " WHERE preferences_locale.ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & ";"
        gf_GetPreferenceLocaleValue = gf_ExecuteQueryScalar(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        If gf_GetPreferenceLocaleValue = "" Then
            'probably we have an ol_client whose locale_id differs from the one in the locale table
            'Taking TOP 1 from locale table
            lsSQL = "SELECT top(1) preferences_locale." & pField & " FROM preferences_locale " & _
                " WHERE ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & ";"
            gf_GetPreferenceLocaleValue = gf_ExecuteQueryScalar(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        End If
    End Function
    ''' <summary>
    ''' Uses the same fallback as gf_GetPreferenceLocaleValue but returns whole rows: first the
    ''' joined locale and preferences rows, otherwise the client's first locale row alone, which has
    ''' only preferences_locale columns. The result is whatever gf_GetDataTable2 returns, possibly
    ''' Nothing.
    ''' </summary>
    Public Shared Function gf_GetPreferenceLocaleDataTable() As DataTable
        Dim sSQLtext As String
        Dim ldt_Result As DataTable

        'select user country from ol_client
        sSQLtext = "SELECT * FROM [preferences_locale] INNER JOIN preferences ON preferences_locale.preferences_locale_id = preferences.preferences_locale_id WHERE preferences_locale.ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & ";"
        ldt_Result = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQLtext)
        If ldt_Result Is Nothing OrElse ldt_Result.Rows.Count = 0 Then
            sSQLtext = "SELECT top(1) * FROM preferences_locale " & _
              "WHERE ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & ";"
            ldt_Result = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQLtext)

        End If
        Return ldt_Result

    End Function

#Region "Locals to Globals"

    ''' <summary>
    ''' Creates an online account for an existing local user and links the two. It always returns a
    ''' message string (as Object, since no return type is declared). The message is a validation or
    ''' license refusal, an "in use" message when the email's AccountTable row has a non-empty
    ''' isValid, or the outcome of creating the account, linking OnlineActID in user_table, and
    ''' sending the confirmation email. The account and password are created on the host connection
    ''' before the local link, and the email carries that password.
    ''' </summary>
    Public Shared Function gf_MakeOnlineUser(ByVal pEmailId As String, ByVal pFirstName As String, ByVal pLastName As String, ByVal pEmpType As String, ByVal pUserID As String)
        'Return Value :
        '1. The message to be shown to the user.

        If pEmailId.Trim = "" Or pFirstName.Trim = "" Or pLastName.Trim = "" Then
            'If any value is empty then show

            Return "First name , last name, email address are rquired. Please enter these values."

        ElseIf checkRegistrationPurchased AndAlso LicUsers <= ActiveUsers Then
            'Code to check if subscription or reg is purchased.

            Return "Cannot add more users as all the licenses  purchased are in use. Click <a href='AddLicenses.aspx'>here</a> to add more licenses."
        End If

        Dim strSQL As String
        'Check if Email Address is already in used
        strSQL = "SELECT isValid FROM AccountTable WHERE actEmail='" & pEmailId.Replace("'", "''") & "';"

        Dim sAccountValid As String
        ' cnGlobalHost is a separate session connection to the host database. Account checks and
        ' inserts go there, while the link in user_table goes through cnGlobal.
        sAccountValid = gf_ExecuteQueryScalar(strSQL, CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection))

        Dim sReturnAccountPWD As String = ""
        ' Nothing compares equal to "" in VB, so both a missing row and an empty isValid count as
        ' a free email address.
        If sAccountValid Is Nothing Or sAccountValid = "" Then

            Dim onlineDBID As String = ""

            Dim pPastDatafileID As Data.DataTable
            Dim pLicenceKey As String = String.Empty
            Dim pExpDate As String = String.Empty
            Dim pNumLic As String = String.Empty
            Dim pAppVersion As String = String.Empty
            Dim pStatuscode As String = String.Empty
            Dim strContryID As String = String.Empty
            Dim pConnectionInfoID As String = ""

            strSQL = "SELECT licKey, expDate, NumofLicUser "
            strSQL = strSQL + ",AppVersion, StatusCode, CountryID, connectionInfoID "
            strSQL = strSQL + " FROM AccountDetail AS AD"
            strSQL = strSQL + " INNER JOIN AccountTable AS AT on AT.actID = AD.actID "
            strSQL = strSQL + " INNER JOIN ProfileTable AS PT ON AT.profileID = PT.profileID "
            ' Reads the license key, expiry, license count, version, status, country and
            ' connection info of the session's current account detail (adID), so the new account
            ' inherits them.
            strSQL = strSQL & " WHERE adID ='" & HttpContext.Current.Session("adID") & "';"

            pPastDatafileID = gf_GetDataTable(CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection), strSQL, 1, 1000, 1000, True)
            ' A table that is not Nothing is assumed to hold a row; values are read from Rows(0),
            ' with NULLs turned into empty strings.
            If Not pPastDatafileID Is Nothing Then
                pLicenceKey = pPastDatafileID.Rows(0)("licKey") & ""
                pExpDate = pPastDatafileID.Rows(0)("expDate") & ""
                pNumLic = pPastDatafileID.Rows(0)("NumofLicUser") & ""
                pAppVersion = pPastDatafileID.Rows(0)("AppVersion") & ""
                pStatuscode = pPastDatafileID.Rows(0)("StatusCode") & ""
                If Not IsDBNull(pPastDatafileID.Rows(0)("CountryID")) Then strContryID = pPastDatafileID.Rows(0)("CountryID").ToString & ""
                pConnectionInfoID = pPastDatafileID.Rows(0)("connectionInfoID").ToString & ""

            End If

            ' only IP should be sent when anyone is creating new account.
            Dim ipAddress As String
            ' The caller's remote address is URL-encoded and stored with the new account.
            ipAddress = HttpContext.Current.Server.UrlEncode(HttpContext.Current.Request.ServerVariables("REMOTE_ADDR"))


            ' isOwner 0 marks a non-owner account. gf_CreateNewAccount fills sReturnAccountPWD
            ' with the generated password and onlineDBID with the new AccountDetail id, both
            ' ByRef, and returns "1" on success. DBID is passed as both the data file id and the
            ' initial catalog, and SID as the server name.
            If gf_CreateNewAccount(pEmailId, HttpContext.Current.Session("CompanyName").ToString, pLastName.Trim, pFirstName.Trim, sReturnAccountPWD, strContryID, "", 0, pEmpType, HttpContext.Current.Session("DBID").ToString, HttpContext.Current.Session("SID").ToString, HttpContext.Current.Session("DBID").ToString, onlineDBID, pLicenceKey, pExpDate, pNumLic, ipAddress, pAppVersion, pStatuscode, "", 0, pConnectionInfoID, False) = "1" Then
                'Get the OnlineID and store the OnlineID of the user as db_OnlineUserId on the db of the current User.
                strSQL = "UPDATE user_table SET OnlineActID = '" & onlineDBID & "' WHERE user_id = '" & Guid.Parse(pUserID).ToString & "';"
                ' gf_ExecuteQuery returning -1 is treated as failure of the link update.
                If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL) = -1 Then
                    Return "Error linking online account with this user."

                Else
                    ' SendConfirmationEmail returns 0 when sending raised no exception, and 1
                    ' otherwise.
                    If SendConfirmationEmail(pEmailId, pFirstName, sReturnAccountPWD) = 0 Then
                        Return "User added successfully!. A confirmation email has been sent to the email address " & (pEmailId & "")
                    Else
                        Return "Status: Problem Sending Email."
                    End If
                End If
            Else
                Return "Error creating the new account."
            End If
        Else
            Return "The email ID " & pEmailId & " is already in use. Please select a new email address."
        End If

    End Function

    ''' <summary>
    ''' True when the owner AccountDetail row (isOwner = -1) of the session's data file has a
    ''' non-empty license key. DBID is wrapped in braces, the same form gf_CreateNewAccount writes.
    ''' gf_MakeOnlineUser checks the license count only when this is True: with 5 licensed users and
    ''' 5 active accounts, 5 &lt;= 5 refuses a new user.
    ''' </summary>
    Public Shared ReadOnly Property checkRegistrationPurchased() As Boolean
        Get
            If Not String.IsNullOrEmpty(gf_ExecuteQueryScalar("SELECT licKey FROM AccountDetail " & _
                                           "WHERE datafileID ='{" & HttpContext.Current.Session("DBID").ToString() & "}'  AND " & _
                                           "isOwner = -1;", CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection))) Then
                'There is a Licence Key meaning Registration has been purchased.
                Return True
            Else
                'Else there is no license meaning is a trial subscription. Registraiton has not been purchased.
                Return False
            End If

        End Get
    End Property
    ''' <summary>
    ''' Licensed user count from the owner row. An empty result (no row, or NULL) gives 0, while
    ''' non-numeric text makes Convert.ToInt32 throw.
    ''' </summary>
    Public Shared ReadOnly Property LicUsers() As Integer
        Get
            Dim reg_PaidUsers As String = gf_ExecuteQueryScalar("SELECT NumofLicUser FROM AccountDetail " &
                                           "WHERE datafileID ='{" + HttpContext.Current.Session("DBID").ToString() + "}'  AND " &
                                           "isOwner = -1;", CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection))
            If Not String.IsNullOrEmpty(reg_PaidUsers) Then
                'There is a Number of Licenses Key meaning Number of Paid users have been registered.
                Return Convert.ToInt32(reg_PaidUsers)
            Else
                Return 0
            End If
        End Get
    End Property
    ''' <summary>
    ''' Counts account details of the session's data file whose account has accountStatus -1, the
    ''' value gf_CreateNewAccount writes, so each account created there adds one. COUNT always
    ''' returns a number, so the empty branch only guards the conversion.
    ''' </summary>
    Public Shared ReadOnly Property ActiveUsers() As Integer
        Get
            Dim reg_ActiveUsers As String = gf_ExecuteQueryScalar("SELECT COUNT(AD.adID) FROM AccountDetail AS AD " &
             "INNER JOIN AccountTable AT ON AT.actID = AD.actID " &
            "WHERE AD.datafileID  = '{" & HttpContext.Current.Session("DBID").ToString() & "}' " &
            "AND AT.accountStatus = -1;", CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection))
            If Not String.IsNullOrEmpty(reg_ActiveUsers) Then
                'Number of active accounts linked to this data file.
                Return Convert.ToInt32(reg_ActiveUsers)
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Creates an online login with three inserts on the host connection: ProfileTable,
    ''' AccountTable and AccountDetail, linked by new braced Guids. The AccountDetail id is returned
    ''' through stradGUID. A random password is generated, passed through gf_CleanPassword, returned
    ''' through pstrAccountPWD, and stored after DoEncrypt. An insert returning -1 ends the call
    ''' with its message, and "1" means all three succeeded. The email (pstrAccountID) and the
    ''' company name must both be non-empty.
    ''' </summary>
    Public Shared Function gf_CreateNewAccount(ByVal pstrAccountID As String,
                                        ByVal pstrCompanyName As String,
                                        ByVal pstrLastName As String,
                                        ByVal pstrFirstName As String,
                                        ByRef pstrAccountPWD As String,
                                        ByVal strCountryID As String,
                                        ByVal strIndustryID As String,
                                        ByVal isOwner As Integer,
                                        ByVal userType As Integer,
                                        ByVal datafileID As String,
                                        ByVal serverName As String,
                                        ByVal InitialCatalog As String,
                                        ByRef stradGUID As String,
                                        ByVal LicKey As String,
                                        ByVal expDate As String,
                                        ByVal NumLic As String,
                                        ByVal ipAddress As String,
                                        Optional ByVal AppVersion As String = "",
                                        Optional ByVal StatusCode As String = "",
                                        Optional ByVal strPhoneNumber As String = "",
                                        Optional ByVal iUseSampleFile As Integer = 0,
                                        Optional ByVal strConnectionInfoID As String = "",
                                        Optional ByVal pIsQBOSubscribe As Boolean = False) As String
        'Purpose: Creating New account with given user name (Email) in online DB if not exist
        'If pstrAccountID^pstrCompanyName^ExpDate^DBID is not empty
        'Parameter
        '   pIsQBOSubscribe: TRUE - Create New Account request for Subscribe message from Quickbook
        '                    FALSE- Create New account request from System
        Dim lsSQL As String

        ' VB And evaluates both sides; if either text is empty, the call goes straight to the
        ' final message.
        If pstrAccountID <> "" And pstrCompanyName <> "" Then
            Dim strGUID As String = System.Guid.NewGuid.ToString
            Dim strGUIDProfileID As String = System.Guid.NewGuid.ToString
            stradGUID = System.Guid.NewGuid.ToString

            ' GeneratePassword(8, 0) yields 8 characters with no minimum of non-alphanumeric ones.
            ' The value left after gf_CleanPassword is the one encrypted, returned and mailed.
            pstrAccountPWD = System.Web.Security.Membership.GeneratePassword(8, 0)
            pstrAccountPWD = gf_CleanPassword(pstrAccountPWD)

            lsSQL = "INSERT INTO ProfileTable  "
            lsSQL = lsSQL & "(profileID,firstName,lastName,company,profileEmail,"
            ' Optional columns are appended to the column list here, and their values later in the
            ' same order under the same tests. Adding a column means changing both places
            ' together.
            If strCountryID <> "" Then
                lsSQL = lsSQL & "countryID,"
            End If
            If strIndustryID <> "" Then
                lsSQL = lsSQL & "industryID,"
            End If
            If strPhoneNumber <> "" Then
                lsSQL = lsSQL & "Phone,"
            End If
            lsSQL = lsSQL & "LastUpdated) VALUES ("
            lsSQL = lsSQL & "'{" & strGUIDProfileID & "}',"
            lsSQL = lsSQL & "'" & gf_CleanString(pstrFirstName) & "',"
            lsSQL = lsSQL & "'" & gf_CleanString(pstrLastName) & "',"
            lsSQL = lsSQL & "'" & gf_CleanString(pstrCompanyName) & "',"
            lsSQL = lsSQL & "'" & pstrAccountID.Replace("'", "''") & "',"
            If strCountryID <> "" Then
                lsSQL = lsSQL & "'" & strCountryID & "',"
            End If
            If strIndustryID <> "" Then
                lsSQL = lsSQL & "'" & strIndustryID & "',"
            End If
            If strPhoneNumber <> "" Then
                lsSQL = lsSQL & "'" & strPhoneNumber & "',"
            End If
            ' Dates are concatenated in Date's default string form, so the text follows the
            ' server's current culture.
            lsSQL = lsSQL & "'" & Date.UtcNow & "'"
            lsSQL = lsSQL & ")"

            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection), lsSQL) = -1 Then
                Return "Failed to create new Profile details."
            End If

            lsSQL = "INSERT INTO AccountTable  "
            lsSQL = lsSQL & "(actID, actEmail, actPassword, passwordExpiration, LastUpdated, pswdStatus, accountStatus, ipAddress,profileID) VALUES ("
            lsSQL = lsSQL & "'{" & strGUID & "}',"
            lsSQL = lsSQL & "'" & pstrAccountID.Replace("'", "''") & "',"
            lsSQL = lsSQL & "'" & DoEncrypt(pstrAccountPWD) & "',"    ' encrypt the password
            ' The password expires 24 hours after creation. It is followed by pswdStatus 1 and
            ' accountStatus -1, the status ActiveUsers counts.
            lsSQL = lsSQL & "'" & Date.UtcNow.AddHours(24) & "',"
            lsSQL = lsSQL & "'" & Date.UtcNow & "',"
            lsSQL = lsSQL & "1,"
            lsSQL = lsSQL & "-1,"
            'for very first entry of new account, add IPAddress
            lsSQL = lsSQL & "'" & ipAddress & "',"
            lsSQL = lsSQL & "'{" & strGUIDProfileID & "}'"
            lsSQL = lsSQL & ")"

            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection), lsSQL) = -1 Then
                Return "Failed to create new account."
            End If

            lsSQL = "INSERT INTO AccountDetail  "
            ' Same pairing rule as for the profile: each optional column added here gets its value
            ' added under the same condition below.
            lsSQL = lsSQL & "(adID,actID,adEmail,companyName,isOwner, UserType,LastUpdated,serverName,accountCreated"

            If datafileID <> "" Then
                lsSQL = lsSQL & ",datafileID"
            End If
            If InitialCatalog <> "" Then
                lsSQL = lsSQL & ",initialCatalog"
            End If
            If LicKey <> "" Then
                lsSQL = lsSQL & ",licKey"
            End If
            ' isOwner is an Integer compared with "0", and VB converts the text so that 0 matches.
            ' Non-owners always get expDate, which defaults to 15 days after today's UTC date when
            ' empty (the 1st gives the 16th). Owners get it only when a value is supplied.
            If isOwner = "0" Then
                lsSQL = lsSQL & ",expDate"
            Else
                If expDate <> "" Then
                    lsSQL = lsSQL & ",expDate"
                End If
            End If
            If NumLic <> "" Then
                lsSQL = lsSQL & ",NumofLicUser"
            End If
            If AppVersion <> "" Then
                lsSQL = lsSQL & ",AppVersion"
            End If
            If StatusCode <> "" Then
                lsSQL = lsSQL & ",StatusCode"
            End If
            If iUseSampleFile <> 0 Then
                lsSQL = lsSQL & ",IsSampleFile"
            End If
            If strConnectionInfoID <> "" Then
                lsSQL = lsSQL & ",connectionInfoID"
            End If
            lsSQL = lsSQL & ") VALUES ("
            lsSQL = lsSQL & "'{" & stradGUID & "}',"
            lsSQL = lsSQL & "'{" & strGUID & "}',"
            lsSQL = lsSQL & "'" & pstrAccountID.Replace("'", "''") & "',"
            lsSQL = lsSQL & "'" & gf_CleanString(pstrCompanyName) & "',"
            ' isOwner, userType, NumLic and StatusCode are written unquoted as numbers; the other
            ' values are quoted text.
            lsSQL = lsSQL & isOwner & ","
            lsSQL = lsSQL & userType & ","
            lsSQL = lsSQL & "'" & Date.UtcNow & "'"
            If serverName <> "" Then
                lsSQL = lsSQL & ",'" & serverName & "'"
            Else
                lsSQL = lsSQL & ",''"
            End If
            lsSQL = lsSQL & ",'" & Date.UtcNow & "'"
            If datafileID <> "" Then
                lsSQL = lsSQL & ",'{" & datafileID & "}'"
            End If
            If InitialCatalog <> "" Then
                lsSQL = lsSQL & ",'" & InitialCatalog & "'"
            End If
            If LicKey <> "" Then
                lsSQL = lsSQL & ",'" & LicKey & "'"
            End If
            If isOwner = "0" Then
                If expDate = "" Then
                    lsSQL = lsSQL & ",'" & Date.UtcNow.Date.AddDays(15) & "'"
                Else
                    lsSQL = lsSQL & "," & gf_AppendSQLInsertString(expDate, "date")
                End If

            Else
                If expDate <> "" Then
                    lsSQL = lsSQL & "," & gf_AppendSQLInsertString(expDate, "date")
                End If

            End If
            If NumLic <> "" Then
                lsSQL = lsSQL & "," & NumLic
            End If
            If AppVersion <> "" Then
                lsSQL = lsSQL & ",'" & AppVersion & "'"
            End If
            If StatusCode <> "" Then
                lsSQL = lsSQL & "," & StatusCode
            End If
            If iUseSampleFile <> 0 Then
                lsSQL = lsSQL & "," & iUseSampleFile
            End If
            If strConnectionInfoID <> "" Then
                lsSQL = lsSQL & ",'{" & strConnectionInfoID & "}'"
            End If
            lsSQL = lsSQL & ")"

            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection), lsSQL) = -1 Then
                Return "Failed to create new AccountDetail."
            End If
            Return "1"
        Else
            Return "Account ID and Password can not be blank."
        End If

    End Function
    ''' <summary>
    ''' Sends the first-time account email to a single address, with "Customer" in the recipient
    ''' name slot, using the FirstTimeAccountOpen.txt template under the application path. The
    ''' subject, the sender, and blank body and recipient fields are put in the session first,
    ''' because sendEmailMessages reads EmailSubject and EmailFrom from there. Passes back
    ''' sendEmailMessages' result: 0 on success, 1 on failure.
    ''' </summary>
    Private Shared Function SendConfirmationEmail(emailId As String, pFirstName As String, sReturnAccountPWD As String) As Integer
        Dim strTo(0) As String
        Dim sEmail(0) As String

        Dim sTemp As String
        strTo(0) = "Customer"
        sEmail(0) = emailId
        sTemp = HttpContext.Current.Request.PhysicalApplicationPath & "EmailTemplates\FirstTimeAccountOpen.txt"
        HttpContext.Current.Session("EmailSubject") = "ArchiOffice Online Login Confirmation"
        HttpContext.Current.Session("EmailFrom") = "onlinesales@vendor.example"
        HttpContext.Current.Session("EmailBody") = ""
        HttpContext.Current.Session("EmailTo") = ""
        HttpContext.Current.Session("EmailCc") = ""
        Return sendEmailMessages(pFirstName, strTo, sEmail, 1, "ArchiOffice Online login confirmation", "", sTemp, sReturnAccountPWD)
    End Function
    ''' <summary>
    ''' Builds and sends one email, returning 0 on success and 1 when the send block throws. With a
    ''' template file, its placeholders are filled from UserName, the first address, the password,
    ''' the date, a link built from the ValidateLink setting and, for certain subjects, fixed slots
    ''' of recName. Without a template, Body is used as is. The sender is always the session's
    ''' EmailFrom and the subject always the Subject argument. recAddress(0) is the To address, and
    ''' recAddress(1) is added as CC when recCount is above 1.
    ''' </summary>
    Public Shared Function sendEmailMessages(UserName As String, recName() As String, recAddress() As String, recCount As Integer, Subject As String, Body As String, Optional pFileName As String = "", Optional pUserPassword As String = "") As Integer

        Dim mailMessage As New MailMessage
        Dim s, s1, s0 As String
        Dim ioStream As System.IO.StreamReader = Nothing

        Dim UseHTMLBody As Boolean = False
        s = ""
        s1 = ""
        ' Template errors such as an unreadable file, an absent session value or too short a
        ' recName are not caught here. The Finally only closes the reader before the exception
        ' leaves the method.
        If pFileName <> "" Then
            Try
            ' .htm and .html templates are read whole as an HTML body. Any other file is plain
            ' text whose first line is a subject and second line a sender.
            If pFileName.ToLower.EndsWith(".htm") Or pFileName.ToLower.EndsWith(".html") Then
                UseHTMLBody = True
            End If
            If UseHTMLBody = True Then
                ioStream = New System.IO.StreamReader(pFileName)

                s = ioStream.ReadToEnd

            Else
                ioStream = New System.IO.StreamReader(pFileName)
                s1 = ioStream.ReadLine
                ' When the first line is empty, the session subject and sender stand in, and the
                ' second line stays in the body.
                If s1 = "" Then
                    s1 = HttpContext.Current.Session("EmailSubject")
                    s0 = HttpContext.Current.Session("EmailFrom")
                Else

                    s0 = ioStream.ReadLine
                    If s0 = "" Then
                        s0 = HttpContext.Current.Session("EmailFrom")
                    End If
                End If
                s = ioStream.ReadToEnd
            End If
            Try
                ' s0 is replaced by the first word of UserName ("Ann Lee" gives "Ann"), which
                ' becomes [[USERNAME]]. Split cannot fail on a non-Nothing string, so the Catch
                ' only covers a Nothing name.
                s0 = UserName.Split(" ")(0)
            Catch ex As Exception
                s0 = UserName
            End Try
            If UserName <> "" Then
                s = s.Replace("[[USERNAME]]", s0)
            Else
                s = s.Replace("[[USERNAME]]", "ArchiOffice Online Customer")
            End If
            ' [[ACCOUNTID]] is filled with the recipient's address.
            s = s.Replace("[[ACCOUNTID]]", recAddress(0))

            s = s.Replace("[[ACCOUNTPWD]]", pUserPassword)
            s = s.Replace("[DATE]", FormatDateTime(Now, DateFormat.LongDate))
            ' The link carries the address and password as URL-encoded un and pw values. For the
            ' two password-related subjects, op=changepwd is added, and the link without
            ' credentials becomes the ValidateLink setting followed by "?op=changepwd".
            Dim validatelink As String = WebConfigurationManager.AppSettings.[Get]("ValidateLink").ToString & "?un=" & HttpContext.Current.Server.UrlEncode(recAddress(0)) & "&pw=" & HttpContext.Current.Server.UrlEncode(pUserPassword)
            Dim validatelinkNoID As String = WebConfigurationManager.AppSettings.[Get]("ValidateLink").ToString
            If Subject.Equals("ArchiOffice - New password") = True Or Subject.Equals("ArchiOffice Online login confirmation") = True Then
                validatelink = WebConfigurationManager.AppSettings.[Get]("ValidateLink").ToString & "?un=" & HttpContext.Current.Server.UrlEncode(recAddress(0)) & "&pw=" & HttpContext.Current.Server.UrlEncode(pUserPassword) & "&op=changepwd"
                validatelinkNoID = WebConfigurationManager.AppSettings.[Get]("ValidateLink").ToString & "?op=changepwd"
            End If
            s = s.Replace("[[VALIDATELINKWITHID]]", validatelink)
            s = s.Replace("[[VALIDATELINK]]", validatelinkNoID)
            Dim licenseKeys As String = ""
            If (s.IndexOf("[LICENSEKEYS]") > 0 AndAlso licenseKeys <> "") Then
                s = s.Replace("[LICENSEKEYS]", licenseKeys)
            End If


            ' recName holds different fields for each subject. For the receipt and sale subjects,
            ' slots 0 to 3 are plan, users, amount and rate, and slot 4 is a card number or an
            ' email, so at least five slots are needed.
            If Subject.Equals("ArchiOffice Online Receipt") = True Or Subject.Equals("ArchiOffice Online Sale") = True Then
                s = s.Replace("[[WebsuitePlan]]", recName(0))
                s = s.Replace("[[users]]", recName(1))
                s = s.Replace("[[Amount]]", recName(2))
                s = s.Replace("[[Rate]]", recName(3))
                s = s.Replace("[[CompanyName]]", HttpContext.Current.Session("CompanyName").ToString())
            End If
            If Subject.Equals("ArchiOffice Online Receipt") = True Then
                Dim cc As String = recName(4) & ""
                ' Only the last four characters are kept: "123456789" becomes "************6789".
                ' Values of four characters or fewer pass through unchanged.
                If cc <> "" AndAlso cc.Length > 4 Then
                    cc = "************" & cc.Substring(cc.Length - 4)
                End If
                s = s.Replace("[[CCNumber]]", cc)
            ElseIf Subject.Equals("ArchiOffice Online Sale") = True Then
                s = s.Replace("[[UserEmail]]", recName(4))
            End If
            If Subject.Equals("ArchiOffice Online Support Issue") = True Then
                s = s.Replace("[[Issue]]", recName(0))
                s = s.Replace("[[Phone]]", recName(1))
                s = s.Replace("[[CompanyName]]", recName(2))
                s = s.Replace("[[UserEmail]]", recName(3))
                If recName(4) <> "" Then
                    ' Slot 4 is a file path attached as is. A failure here propagates, unlike the
                    ' conversion attachments below, whose errors are ignored.
                    mailMessage.Attachments.Add(New Attachment(recName(4)))
                End If
            End If
            If Subject.Equals("ArchiOffice Online Conversion Failure") = True Or Subject.Equals("ArchiOffice Online Conversion Success") = True Then
                s = s.Replace("[[DataFile]]", recName(0))
                s = s.Replace("[[CompanyName]]", recName(1))
                If recName(2) <> "" Then
                    Try
                        mailMessage.Attachments.Add(New Attachment(recName(2)))
                    Catch ex As Exception
                    End Try
                End If
                s = s.Replace("[[OpStatus]]", recName(3))
                s = s.Replace("[[UserEmail]]", recName(4))
                s = s.Replace("[[ConversionDate]]", recName(5))
            End If

            If Subject.Equals("ArchiOffice Online Issue") = True Then
                s = s.Replace("[[DataFile]]", recName(0))
                s = s.Replace("[[CompanyName]]", recName(1))
                s = s.Replace("[[Issue]]", recName(2))
                s = s.Replace("[[IssueHeading]]", recName(3))
            End If
            If Subject.Equals("New Signup on ArchiOffice Online") = True Or Subject.Equals("Free License Request - New Signup on ArchiOffice Online") = True Then
                s = s.Replace("[[User]]", recName(0))
                s = s.Replace("[[Phone]]", recName(1))
                s = s.Replace("[[CompanyName]]", recName(2))
                s = s.Replace("[[UserEmail]]", recName(3))
                s = s.Replace("[[Country]]", recName(4))
                s = s.Replace("[[Industry]]", recName(5))
            End If
            If Subject.Equals("Request to add a user to ArchiOffice Online") = True Then
                s = s.Replace("[[NEWUSER]]", recName(0))
                s = s.Replace("[[OWNERCOMPANYNAME]]", recName(4))
                s = s.Replace("[[NEWUSEREMAIL]]", recName(1))
            End If

            ' The Finally closes the reader again; closing an already closed StreamReader has no
            ' effect.
            ioStream.Close()
            ' This subject is replaced by the Subject argument after the branch.
            mailMessage.Subject = s1
            Finally
                If ioStream IsNot Nothing Then ioStream.Close()
            End Try
        Else
            s = Body
            mailMessage.From = New MailAddress(HttpContext.Current.Session("EmailFrom").ToString())
            mailMessage.Subject = Subject

        End If

        ' Sender and subject are set here for both branches, so a sender or subject read from the
        ' template does not reach the message.
        Dim SupportAddress As New MailAddress(HttpContext.Current.Session("EmailFrom"), "ArchiOffice Online")
        mailMessage.From = SupportAddress
        mailMessage.Subject = Subject
        mailMessage.Body = s
        ' IsBodyHtml is true only for .htm and .html templates.
        If UseHTMLBody Then mailMessage.IsBodyHtml = True Else mailMessage.IsBodyHtml = False
        mailMessage.[To].Add(recAddress(0))
        If (recCount > 1) Then
            mailMessage.CC.Add(recAddress(1))
        End If
        Try
            ' Server, port and credentials come from the SMTPServer, SMTPPort, SMTPUserID and
            ' SMTPPassword app settings. An absent setting throws inside the outer Try, and the
            ' method returns 1.
            Using smtpClient As SmtpClient = New SmtpClient(WebConfigurationManager.AppSettings.[Get]("SMTPServer").ToString(), CInt(WebConfigurationManager.AppSettings.[Get]("SMTPPort").ToString()))
            '
            ' Specify your credentials.
            '
            smtpClient.UseDefaultCredentials = False
            ' SSL use comes from the session value EnableSMTPSSL converted to Boolean; an absent
            ' value gives False.
            smtpClient.EnableSsl = HttpContext.Current.Session("EnableSMTPSSL")
            Dim nc As NetworkCredential = New NetworkCredential(WebConfigurationManager.AppSettings.[Get]("SMTPUserID").ToString(), WebConfigurationManager.AppSettings.[Get]("SMTPPassword").ToString())
            smtpClient.Credentials = nc

            Try
                ' Send the message.
                If HttpContext.Current.Request.QueryString("SendEmail") Is Nothing OrElse HttpContext.Current.Request.QueryString("SendEmail").ToUpper() <> "FALSE" Then
                    smtpClient.Send(mailMessage)
                End If
            Catch ex As SmtpException
                ' The rethrown SmtpException is caught by the outer handler, which returns 1.
                Throw ex
            End Try

            End Using
            sendEmailMessages = 0
        Catch e As Exception
            sendEmailMessages = 1
        End Try
        ' Because sending errors are caught above, the message is disposed after both outcomes; an
        ' exception raised earlier, during template handling, leaves the method before this point.
        mailMessage.Dispose()
        mailMessage = Nothing
    End Function
#End Region


End Class
