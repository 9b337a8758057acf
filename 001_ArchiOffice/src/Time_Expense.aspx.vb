' Serves the time and expense slip screen. Page_Load checks the session, then loads the user's
' slip defaults (a UserTESetting cached in Session("UserTEPref")) or builds them with
' SetsettingforTimeExpesne. It then picks the slip page to show through the pagename hidden field,
' and applies a ProjectId from the query string only when the user belongs to that project. The
' Delete, Duplicate and Print links all act on the slip cached in Session("_timeExpObj"). The
' shared helpers let other pages get the same defaults, and gf_setProjectInfo fills a slip's
' project fields while recording each changed field name in a list.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Web
Imports System.Data
Imports System.Collections


Public Class TimeAndExpense
    Inherits System.Web.UI.Page

    Public sharedFrameSrc = "TEDetail.aspx"
    ''' <summary>
    ''' UserTESetting is a Structure, so this holds an unboxed copy of the session value; changes
    ''' only reach the session when it is stored back at the end of Page_Load.
    ''' </summary>
    Private userTePref As UserTESetting

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID does not match the current SessionID is treated as timed out;
        ' Response.End stops the request, so nothing below runs for it.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' These hidden fields hand the session mode, product flavor, product mode and login user
        ' id to client-side script.
        hdnAOMode.Value = Session("Mode")
        AOCulture.gf_SetUserPageView(Me, Security.SecModules.TimeExpense)
        hdnFlavour.Value = TimeLockRegLic.gs_ProdFlavorFullName

        JS.RegisterHiddenField("hdnMode", gs_ProductMode)


        Try
            ' Only on first load: the slip id from the query string goes into TEID, and the cached
            ' slip is cleared so Delete, Duplicate and Print cannot act on a slip left from an
            ' earlier visit.
            If Me.Page.IsPostBack = False Then
                If Me.Page.Request.QueryString("id") IsNot Nothing Then
                    TEID.Value = Me.Page.Request.QueryString("id")
                End If
                Session("_timeExpObj") = Nothing
            End If
            If Session("UserTEPref") IsNot Nothing Then
                userTePref = CType(Session("UserTEPref"), UserTESetting)
            Else
                ' SetsettingforTimeExpesne stores its result in Session("UserTEPref") from its
                ' Finally block, so the next line can read it back from the session.
                SetsettingforTimeExpesne(Me.Page)
                userTePref = CType(Session("UserTEPref"), UserTESetting)
            End If

            Time_Expense.SetUserSecurity(Me)
            ' Precedence for pagename: destinationpage, else the preferred slip type, and a
            ' non-empty cancel value overrides both; for example ?destinationpage=A&cancel=B ends
            ' with B.
            If Me.Page.Request.QueryString("destinationpage") IsNot Nothing Then
                pagename.Value = Me.Page.Request.QueryString("destinationpage")
            Else
                pagename.Value = userTePref.time_expense_slip_type
            End If
            If Request.QueryString("cancel") IsNot Nothing AndAlso Request.QueryString("cancel") <> "" Then
                pagename.Value = Request.QueryString("cancel")
            End If
            hdnloginusrid.Value = Session("gs_user_id")
            projctnamedisplayFormat.Value = Time_Expense.gf_GetProjectDisplayListFormat(userTePref.time_project_vl_format_Code)

            If Me.Page.Request.QueryString("ProjectId") IsNot Nothing Then

                ' lf_CheckUserProject returns the id only when the preferred slip employee is a
                ' member of that project, and an empty string otherwise.
                Dim projectFound As String = lf_CheckUserProject(Me, userTePref.time_expense_slip_emp.ToString(), Me.Page.Request.QueryString("ProjectId"))
                ' Guid.TryParse writes Guid.Empty into the out field when it fails, so a ProjectId
                ' the employee is not a member of clears any project the defaults had chosen.
                If Guid.TryParse(projectFound, userTePref.time_expense_slip_proj_id) Then
                    userTePref.hasProjectID = True
                End If
                If Me.Page.Request.QueryString("slipType") IsNot Nothing Then
                    ' Any slipType value gives Time, unless it equals EXSLIP in any letter case.
                    userTePref.time_expense_slip_type = "Time"
                    If Me.Page.Request.QueryString("slipType").ToString().ToUpper() = "EXSLIP" Then
                        userTePref.time_expense_slip_type = "Expense"
                    End If


                End If
            End If

            ' Written back because userTePref is a copy of the cached structure.
            Session("UserTEPref") = userTePref


        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Deletion is refused silently when the status image names a draft or billed slip, or an
    ''' approved slip whose flag_approved is 1; otherwise the slip is deleted, the cache is cleared
    ''' and the view returns to TEDetail.
    ''' </summary>
    Protected Sub LinkButton1_Click(sender As Object, e As EventArgs) Handles lnkdelete.Click
        Try
            If Session("_timeExpObj") IsNot Nothing Then
                Dim _timeexpobj As Time_Expense
                _timeexpobj = CType(Session("_timeExpObj"), Time_Expense)
                If _timeexpobj.completion_image IsNot Nothing Then
                    If _timeexpobj.completion_image.Trim().Contains("slip_draft") Then
                        Return
                    ElseIf _timeexpobj.completion_image.Trim().Contains("slip_billed") Then

                        Return
                    ElseIf _timeexpobj.completion_image.Trim().Contains("slip_approved") AndAlso _timeexpobj.flag_approved = 1 Then
                        Return

                    End If
                End If
                Time_Expense.DeleteTE(_timeexpobj.time_expense_id)
                Session("_timeExpObj") = Nothing
                pagename.Value = "TEDetail"
                AOCulture.gf_SaveUserPageView(Me, Security.SecModules.TimeExpense, "Time", "")
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Builds defaults from the user's settings row and their most recent slip. If there is no
    ''' settings row, the structure keeps all its default values; either way the Finally block
    ''' caches whatever was built in the session.
    ''' </summary>
    Public Shared Function SetsettingforTimeExpesne(senderPage As Page) As UserTESetting
        Dim userPrefSetting As New UserTESetting
        Try
            Dim TEsettingDt = user_hr.gf_getTimeExpenseSettings(New Guid(senderPage.Session("gs_user_id").ToString()))
            If TEsettingDt IsNot Nothing AndAlso TEsettingDt.Rows.Count > 0 Then
                Dim lstTimeExpDt As DataTable = Time_Expense.gf_GetUserLastTEDetail(New Guid(senderPage.Session("gs_user_id").ToString()))
                Dim lastTeExpense As DataRow

                If lstTimeExpDt IsNot Nothing AndAlso lstTimeExpDt.Rows.Count > 0 Then
                    lastTeExpense = lstTimeExpDt(0)
                Else
                    lastTeExpense = Nothing
                End If
                ' Only the value "1" turns on prefilled slips.
                userPrefSetting.flag_prefilledTE = If(TEsettingDt(0)("is_te_prefilled") = "1", True, False)

                ' Option values are compared in upper case. PREVIOUS RECORD uses the last slip's
                ' date, falling back to now with flagIsCurrentDate set when there is no last slip
                ' or its date cannot be parsed. BLANK leaves the date as Nothing
                ' (DateTime.MinValue). Any other value gives now.
                Dim tmp = TEsettingDt(0)("time_expense_slip_date_option").ToString().ToUpper()
                If tmp = "Previous Record".ToUpper() Then
                    If lastTeExpense Is Nothing Then
                        userPrefSetting.time_expense_slip_date = DateTime.Now()
                        userPrefSetting.flagIsCurrentDate = True

                    ElseIf Not DateTime.TryParse(lastTeExpense("slip_date").ToString(), userPrefSetting.time_expense_slip_date) Then
                        userPrefSetting.time_expense_slip_date = DateTime.Now()
                        userPrefSetting.flagIsCurrentDate = True
                    End If
                ElseIf tmp = "Blank".ToUpper() Then
                    userPrefSetting.time_expense_slip_date = Nothing
                Else
                    userPrefSetting.time_expense_slip_date = DateTime.Now()
                    userPrefSetting.flagIsCurrentDate = True
                End If


                ' The employee follows the same scheme: the last slip's user_id, falling back to
                ' the logged-in user; Guid.Empty for BLANK; the logged-in user otherwise.
                tmp = TEsettingDt(0)("time_expense_slip_emp_option").ToString().ToUpper()
                If tmp = "Previous Record".ToUpper() Then
                    If lastTeExpense Is Nothing Then
                        Guid.TryParse(senderPage.Session("gs_user_id"), userPrefSetting.time_expense_slip_emp)
                    ElseIf Not Guid.TryParse(lastTeExpense("user_id").ToString(), userPrefSetting.time_expense_slip_emp) Then
                        userPrefSetting.time_expense_slip_emp = senderPage.Session("gs_user_id")
                    End If
                ElseIf tmp = "Blank".ToUpper() Then
                    userPrefSetting.time_expense_slip_emp = Guid.Empty
                Else
                    userPrefSetting.time_expense_slip_emp = New Guid(senderPage.Session("gs_user_id").ToString())
                End If

                ' PREVIOUS RECORD takes the project of the newest slip for the chosen employee, or
                ' for the logged-in user when the employee is blank. BLANK marks defaultProject as
                ' BLNK and clears the project. Any other value leaves the project fields and
                ' defaultProject at their defaults.
                tmp = TEsettingDt(0)("time_expense_slip_proj_option").ToString().ToUpper()

                If tmp = "Previous Record".ToUpper() Then
                    userPrefSetting.defaultProject = "PREV"

                    Dim projectFound As String = ""
                    If userPrefSetting.time_expense_slip_emp = Guid.Empty Then
                        projectFound = lf_CheckUserProject(senderPage, senderPage.Session("gs_user_id").ToString(), "")
                    Else
                        projectFound = lf_CheckUserProject(senderPage, userPrefSetting.time_expense_slip_emp.ToString(), "")
                    End If
                    If Not Guid.TryParse(projectFound, userPrefSetting.time_expense_slip_proj_id) Then
                        userPrefSetting.time_expense_slip_proj_id = Guid.Empty
                        userPrefSetting.time_expense_slip_proj_name = ""
                    End If

                ElseIf tmp = "Blank".ToUpper() Then
                    userPrefSetting.defaultProject = "BLNK"
                    userPrefSetting.time_expense_slip_proj_id = Guid.Empty
                    userPrefSetting.time_expense_slip_proj_name = ""

                End If

                ' Only EXPENSE selects Expense slips; every other value, including an empty one,
                ' gives Time.
                tmp = TEsettingDt(0)("time_expense_slip_type_option").ToString().ToUpper()

                If tmp = "Time".ToUpper() Then
                    userPrefSetting.time_expense_slip_type = "Time"


                ElseIf tmp = "Expense".ToUpper() Then
                    userPrefSetting.time_expense_slip_type = "Expense"


                Else
                    userPrefSetting.time_expense_slip_type = "Time"

                End If

                ' Codes 1 to 4 map to an SQL display expression and an ORDER BY list, each with a
                ' leading space. For example, "3" gives Project_Number : Project_name ordered by
                ' number, then name. Unknown codes fall back to code 1.
                tmp = TEsettingDt(0)("time_project_vl_format").ToString().ToUpper()

                If tmp = "1".ToUpper() Then
                    userPrefSetting.time_project_vl_format = "Project_name"
                    userPrefSetting.time_project_vl_orderBy = " Project_name"
                    userPrefSetting.time_project_vl_format_Code = 1
                ElseIf tmp = "2".ToUpper() Then
                    userPrefSetting.time_project_vl_format = "Project_Number"
                    userPrefSetting.time_project_vl_orderBy = " Project_Number"
                    userPrefSetting.time_project_vl_format_Code = 2
                ElseIf tmp = "3".ToUpper() Then
                    userPrefSetting.time_project_vl_format = "isnull(Project_Number,'')+' : '+isnull(Project_name,'')"
                    userPrefSetting.time_project_vl_orderBy = " Project_Number,Project_name"
                    userPrefSetting.time_project_vl_format_Code = 3
                ElseIf tmp = "4".ToUpper() Then
                    userPrefSetting.time_project_vl_format = "isnull(Project_name,'')+' : '+isnull(Project_Number,'')"
                    userPrefSetting.time_project_vl_orderBy = " Project_name,Project_Number"
                    userPrefSetting.time_project_vl_format_Code = 4
                Else
                    userPrefSetting.time_project_vl_format = "Project_name"
                    userPrefSetting.time_project_vl_orderBy = " Project_name"
                    userPrefSetting.time_project_vl_format_Code = 1
                End If

            End If

            Return userPrefSetting

        Catch ex As Exception
        Finally
            senderPage.Session("UserTEPref") = userPrefSetting
        End Try
    End Function

    ''' <summary>
    ''' Returns a project id as text, or an empty string. Both ids are parsed as Guids first, so the
    ''' query only ever contains formatted Guid text. With no projectid, it takes the project of the
    ''' user's most recently created slip, limited to projects that have at least one project_member
    ''' row.
    ''' </summary>
    Private Shared Function lf_CheckUserProject(senderPage As Page, userid As String, Optional projectid As String = "") As String
        Dim projectFound As String
        Dim strCommand As String
        Dim userGuid As Guid
        Dim projectGuid As Guid

        If Not Guid.TryParse(userid, userGuid) Then
            Return String.Empty
        End If

        If String.IsNullOrEmpty(projectid.Trim()) Then
            strCommand = "select top (1) p.project_id from time_expense te inner join project p on p.project_id=te.project_id  inner join project_member pm on pm.project_id=p.project_id  where te.user_id='" & userGuid.ToString() & "'  order by te.create_date desc"
        Else
            If Not Guid.TryParse(projectid.Trim(), projectGuid) Then
                Return String.Empty
            End If
            strCommand = " SELECT Project_id FROM project_member WHERE project_member.project_id ='" & projectGuid.ToString() & "' AND project_member.user_id ='" & userGuid.ToString() & "'"
        End If

        ' A null scalar result becomes an empty string, so callers' Guid.TryParse simply fails
        ' instead of meeting Nothing.
        projectFound = gf_ExecuteQueryScalar(strCommand, senderPage.Session("cnGlobal"))
        If projectFound Is Nothing Then
            projectFound = String.Empty
        End If
        Return projectFound
    End Function
    ''' <summary>
    ''' Sets project_id from projctid and copies the project's name, number and approval flag onto
    ''' the slip, adding each field name to ParamFieldList. Returns False when projctid is empty or
    ''' the project row is missing; an empty projctid also makes New Guid throw, which ends in the
    ''' Catch block.
    ''' </summary>
    Public Shared Function gf_setProjectInfo(projctid As String, ByRef _timeexpobj As Time_Expense, ByRef ParamFieldList As System.Collections.ArrayList) As Boolean
        Dim bRetValue As Boolean = True
        Try
            If String.IsNullOrEmpty(projctid) OrElse Not Guid.TryParse(_timeexpobj.project_id.ToString(), _timeexpobj.project_id) Then
                _timeexpobj.project_id = Guid.Empty
                bRetValue = False
            End If

            _timeexpobj.project_id = New Guid(projctid)

            ParamFieldList.Add("project_id")
            Dim prjInfoDt As DataTable = TypeHelper.gf_GetDataTable("select isnull(flag_slip_approval,0) as flag_slip_approval,  project_Name,Project_Number from project where project_id='" & _timeexpobj.project_id.ToString() & "'")
            If Not prjInfoDt Is Nothing AndAlso prjInfoDt.Rows.Count > 0 Then
                _timeexpobj.clc_project_name = prjInfoDt(0).Item("project_Name").ToString()
                ParamFieldList.Add("clc_project_name")

                _timeexpobj.clc_project_number = prjInfoDt(0).Item("Project_Number").ToString()
                ParamFieldList.Add("clc_project_number")


                ' flag_slip_approval comes back as 0 through isnull, so only a stored 1 marks the
                ' slip as needing approval.
                If prjInfoDt(0).Item("flag_slip_approval") = 1 Then
                    _timeexpobj.clc_project_requires_approval = 1
                    ParamFieldList.Add("clc_project_requires_approval")
                Else
                    _timeexpobj.clc_project_requires_approval = 0
                    ParamFieldList.Add("clc_project_requires_approval")
                End If
            Else
                bRetValue = False
            End If

            Return bRetValue
        Catch ex As Exception
            Return False
        Finally
            ' On failure, a slip whose State is not BoState.Old has its project name, number and
            ' approval flag cleared, and those field names recorded in ParamFieldList.
            If bRetValue = False AndAlso _timeexpobj.State <> BoState.Old Then
                _timeexpobj.clc_project_name = Nothing
                ParamFieldList.Add("clc_project_name")
                _timeexpobj.clc_project_number = Nothing
                ParamFieldList.Add("clc_project_number")
                _timeexpobj.clc_project_requires_approval = 0
                ParamFieldList.Add("clc_project_requires_approval")
            End If
        End Try
    End Function

    ''' <summary>
    ''' Turns the cached slip into a copy in place: it gets a new id, is unapproved, has approved,
    ''' billed or draft status images reset to complete, and has its dates, QuickBooks link and
    ''' creator refreshed. The cache and TEID then point at the new slip; any failure clears the
    ''' cache and rethrows.
    ''' </summary>
    Protected Sub lnkduplicate_Click(sender As Object, e As EventArgs) Handles Linkduplicate.Click
        Try

            If Session("_timeExpObj") IsNot Nothing Then

                Dim _timeexpobj As Time_Expense

                _timeexpobj = CType(Session("_timeExpObj"), Time_Expense)

                If _timeexpobj IsNot Nothing Then
                    _timeexpobj.time_expense_id = Guid.NewGuid
                    _timeexpobj.flag_approved = 0
                    If _timeexpobj.completion_image IsNot Nothing Then
                        _timeexpobj.completion_image = _timeexpobj.completion_image.Replace("slip_approved.png", "slip_complete.png")
                    End If
                    _timeexpobj.modify_date = DateTime.Now
                    _timeexpobj.create_date = DateTime.Now
                    _timeexpobj.qblinkid = ""
                    If Session("gs_user_id") IsNot Nothing Then
                        _timeexpobj.created_by_id = New Guid(Session("gs_user_id").ToString())
                        _timeexpobj.modified_by_id = _timeexpobj.created_by_id
                    End If
                    ' Billed or draft slips also lose their invoice number, invoice id and
                    ' invoiced amount, so the copy starts unbilled.
                    If _timeexpobj.completion_image IsNot Nothing AndAlso (_timeexpobj.completion_image.Contains("slip_billed.png") OrElse _timeexpobj.completion_image.Contains("slip_draft.png")) Then
                        _timeexpobj.completion_image = _timeexpobj.completion_image.Replace("slip_billed.png", "slip_complete.png").Replace("slip_draft.png", "slip_complete.png")
                        _timeexpobj.invoiced_amount = 0
                        _timeexpobj.clc_invoice_number = ""
                        _timeexpobj.invoice_id = Nothing

                    End If
                    If _timeexpobj.CreateUpdateTimeExpense(False, True) = 0 Then Throw New ApplicationException("The slip could not be duplicated.")
                End If
                Session("_timeExpObj") = _timeexpobj
                TEID.Value = _timeexpobj.time_expense_id.ToString()
            End If
        Catch ex As Exception
            Session("_timeExpObj") = Nothing
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Prints the slip loaded in the frame, the one Delete and Duplicate act on, as the Time Expense
    ''' List.
    ''' </summary>
    Protected Sub lnkPrint_Click(sender As Object, e As EventArgs) Handles lnkPrint.Click
        If Session("_timeExpObj") IsNot Nothing Then
            ' The slip id is passed wrapped in single quotes.
            TEList.gp_PrintTimeExpenseList(Me, "'" & CType(Session("_timeExpObj"), Time_Expense).time_expense_id.ToString() & "'")
        End If
    End Sub

    ''' <summary>
    ''' Per-user slip defaults, cached in the session. defaultProject holds PREV, BLNK or Nothing;
    ''' time_project_vl_format is an SQL expression and time_project_vl_format_Code its matching
    ''' code from 1 to 4.
    ''' </summary>
    Structure UserTESetting
        Public time_expense_slip_date As DateTime
        Public time_expense_slip_emp As Guid
        Public time_expense_slip_proj_name As String
        Public time_expense_slip_proj_id As Guid
        Public time_expense_slip_type As String
        Public time_project_vl_format As String
        Public time_project_vl_orderBy As String
        Public time_project_vl_format_Code As Byte
        Public defaultProject As String
        Public hasProjectID As Boolean
        Public flag_prefilledTE As Boolean
        Public flagIsCurrentDate As Boolean
    End Structure
    ''' <summary>
    ''' Rebuilds the session defaults when resetSession is set or none are cached. It returns
    ''' sessionPref when one is given, even after a rebuild, and otherwise the session copy; any
    ''' failure yields a default structure.
    ''' </summary>
    Public Shared Function gf_GetUserPrefSetting(ByRef rpage As Page, Optional sessionPref As Object = Nothing, Optional resetSession As Boolean = False) As UserTESetting
        Dim objSetting As New UserTESetting
        Try
            If resetSession OrElse (rpage IsNot Nothing AndAlso rpage.Session("UserTEPref") Is Nothing) Then
                ArchiOffice.TimeAndExpense.SetsettingforTimeExpesne(rpage)
            End If
            If sessionPref IsNot Nothing Then
                objSetting = CType(sessionPref, UserTESetting)
            ElseIf rpage.Session("UserTEPref") IsNot Nothing Then
                objSetting = CType(rpage.Session("UserTEPref"), UserTESetting)
            End If
        Catch ex As Exception

        End Try
        Return objSetting
    End Function

    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' The update-group section is shown only for the ENTERPRISE product flavor, compared
        ' without regard to letter case.
        If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper() <> "ENTERPRISE" Then
            divUpdateGroup.Visible = False
        End If
    End Sub

End Class
