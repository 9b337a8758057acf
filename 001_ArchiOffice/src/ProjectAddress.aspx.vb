' Declares the server controls of a single web page and checks the session before any page work
' runs. Each request compares a session-stored ID with the current session ID and, on a mismatch,
' writes a timeout message and ends the response. On the first request only, Page_Load runs a
' fixed series of fill and bind calls to populate the page. The remaining members gate TreeView
' event handlers through the shared tvUser flag. OnPreLoad clears the flag, RaisePostBackEvent
' sets it when a TreeView caused the post-back, and tvSkip consumes it, so for each such window a
' handler runs for one raised event and skips the events that code-set selections or checks cause.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BQ = BQTimeLock2016Netx64
Imports System.Web.UI.DataVisualization.Charting
Imports System.Drawing
Imports System.Drawing.Imaging

Partial Public Class ProjectAddress
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each field is declared WithEvents so that Handles clauses can attach to the control's
    ''' events. ASP.NET assigns each field the control in the markup whose ID matches the field
    ''' name, so renaming one side without the other leaves the field Nothing.
    ''' </summary>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlbox As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents txtPrjNo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents divProjectDetail As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlProjectDetail As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label14 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtPrjName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label15 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddPrjType As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblDepartment As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDepartment As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label17 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddPrjStatus As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label20 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Panel5 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents radBillable As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents radRFP As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents radInternal As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents pnlAddress As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents btnUseBillingClient As Global.System.Web.UI.WebControls.Button
    Protected WithEvents txtAddress1 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label7 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtAddress2 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCity As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtState As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCountry As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label6 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtZip As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnlKeyPeople As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents btnBillingClient As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents txtBillClient As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnReassign As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Label10 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtOriginator As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdClearOriginator As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents Label19 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtPrincipal As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdClearPrincipal As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents Label18 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtProjectLeader As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdClearLeader As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkhelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkbtnAssignEmployee As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnAssignTeam As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnupdaterates As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents grid As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents lnkbtnSavePhases As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents linkAddMainphase As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPhaseSortAToZ As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPhaseSortZToA As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents linkAddChildPhase As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkbtnDeletePhases As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPhaseMoveup As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPhaseMoveDown As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlphaseTop As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents labelphasetemp As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmdLoadDefaults As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents labelphasemail As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmdAddRoot As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents labelphasesub As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmdAddChild As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents Label11 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents imgbtnDeletePhases As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents imgbtnSavePhases As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents Label12 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label27 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtStartDate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label28 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtEndDate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label8 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmdClearPhaseParent As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents gridCheckList As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents lnkbtnSaveJobcodes As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents linkAddMainJobcode As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSortTasksAToZ As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSortTasksZToA As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents linkAddChildJobcode As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkbtnDeleteJobcodes As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkJobCodeMoveup As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkJobCodeMovedown As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents label9 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Img1 As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents label16 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ImageButton2 As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents label23 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ImageButton3 As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents Label24 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ImageButton4 As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents LinkButton13 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ImageButton5 As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents LinkButton14 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label25 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmdClearJobCodeParent As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents Label26 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents DataGrid1 As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents divJobcodes As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents pnlJobCodesTop As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lbljobtemp As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbljobmain As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmdAddRootJobcode As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lbljobsub As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmdAddChildJobcode As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents pnlJobcodestreeview As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnljobcodesctrls As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents btnDeleteJobcodes As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents imgbtnSaveJobcodes As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents Label111 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Panel4 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Label13 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label21 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label22 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlEmployees As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnOk As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents ddlTeam As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnTeamOk As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnTeamCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents grid_active As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents imgInfoActive As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnActive As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btniInactive As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnActiveCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents ddlprojectPhase As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnPhaseOk As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnPhaseCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnDialogAll As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnDialogCurrent As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnDialogNone As Global.System.Web.UI.WebControls.Button
    Protected WithEvents listJobcodes As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents btnjobcodeOk As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnjobcodeCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents btnOkInfo As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Image1 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents btnYes As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnNo As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnCancelProjectChange As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Hidden fields carry their Value through the posted form, so what one request stores in them
    ''' is read back on the next post-back even when view state is not involved.
    ''' </summary>
    Protected WithEvents hdnPanelToShow As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdn_phase As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnParentPhaseId As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdn_EmpId As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdn_TeamId As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnCreatePhase As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnDeletePhase As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnJobCodeCreate As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnCanAssignTeam As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnTabSelected As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnStoredProjectData As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnSortOrderFirst As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnSortOrderSecond As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnSelectedPhaseNodeSortOrder As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnpreVal As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnPhaseJobcodeSlips As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenDepartment As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddentxtCountry As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenOriginator As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenPrincipal As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenProjectLeader As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnActiveInactive As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnProjectType As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnProjectTypeId As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnDeleteJobCode As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnUpdateProjectNo As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnUpdateProjectName As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnProjectNameNumber As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnTaskReq As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnPhaseScrollPos As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnJobScrollPos As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnBufferState As Global.System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' A new page instance is created for every request, so these fields start at their defaults
    ''' each time and hold values only within one request.
    ''' </summary>
    Dim strValues As String
    Dim intOldSortOrder As Integer
    Dim intNewSortOrder As Integer
    Dim strOldProjectMemberId As String

    ''' <summary>
    ''' Runs on every request, post-backs included. The session check comes first so that nothing
    ''' below it runs for a request without a matching session.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Session("ID") is an Object, so this is a late-bound comparison. A missing key yields
        ' Nothing, which VB compares as an empty string. It never equals the non-empty SessionID,
        ' so a session that never stored an ID is treated as expired, just like one holding a
        ' stale ID.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            ' Ending the response here stops the page for this request. The first-load block below
            ' and any control event handlers never run for an expired session, and the client
            ' receives only what was written above.
            Response.End()
        End If
        ' IsPostBack is False only on the page's first request. The calls below therefore run
        ' once, in this order, and post-backs rely on what the controls restore from view state
        ' and posted values. Adding a call here does not refresh data on later post-backs; that
        ' needs a call from an event handler.
        If Not IsPostBack Then
            fp_fillDropDown()
            BindData()
            fp_PopulateRootLevel()
            PopulateJobCodeRootLevel()
            bindGrid()
            fp_fill_Employee_Dropdown()
            fp_ValidateProjectNumber()
            fillAjaxSessions()
        End If
    End Sub

    ''' <summary>
    ''' Mono's TreeView raises SelectedNodeChanged and TreeNodeCheckChanged whenever code sets a
    ''' node's Selected or Checked, .NET only for the user's click or check box. tvUser lets one
    ''' raised event through while the post data loads or a tree's post-back event is raised; the
    ''' handlers skip the others (direct calls pass Nothing and always run).
    ''' </summary>
    Dim tvUser As Boolean = True

    ''' <summary>
    ''' In the page lifecycle PreLoad comes after the first pass of post data loading and before
    ''' Load. So the initial True value of tvUser covers that early window, and from here on the
    ''' flag is False unless RaisePostBackEvent sets it.
    ''' </summary>
    Protected Overrides Sub OnPreLoad(e As EventArgs)
        ' Cleared before the base call so that PreLoad handlers, Page_Load and any binding it does
        ' all see False. Selections and checks set by code during Load are then skipped by
        ' handlers that ask tvSkip.
        tvUser = False
        ' The base call raises the PreLoad event, so the flag is already False for any PreLoad
        ' handler.
        MyBase.OnPreLoad(e)
    End Sub

    ''' <summary>
    ''' The page calls this once per post-back to raise the event of the control that caused it.
    ''' That happens after Load and after changed-data events, so the flag set here applies only to
    ''' the handlers this call triggers and to anything they set off.
    ''' </summary>
    Protected Overrides Sub RaisePostBackEvent(sourceControl As IPostBackEventHandler, eventArgument As String)
        ' The flag is assigned on every post-back event, not only set. A button or other non-tree
        ' source therefore leaves it False, and TypeOf is False when sourceControl is Nothing.
        ' Example: clicking a tree node gives True, so the first tree handler that asks tvSkip
        ' runs; clicking a button gives False, so tree events fired by the button's code are
        ' skipped.
        tvUser = TypeOf sourceControl Is TreeView
        MyBase.RaisePostBackEvent(sourceControl, eventArgument)
    End Sub

    ''' <summary>
    ''' Returns True when a TreeView handler should ignore the event it was raised for. Handlers
    ''' call it first and return early on True.
    ''' </summary>
    Private Function tvSkip(e As EventArgs) As Boolean
        ' A direct call from code passes Nothing as e. It always runs, and it leaves tvUser as it
        ' is, so it does not use up the pass for a real event that may follow.
        If e Is Nothing Then Return False
        ' Reports skip when no user event is pending. Example: after a tree post-back tvUser is
        ' True, so the first call here returns False and that handler runs. If that handler then
        ' sets a node's Selected and the TreeView raises SelectedNodeChanged again, the second
        ' call sees False and returns True.
        tvSkip = Not tvUser
        ' Consumed on every call with a non-Nothing e, so at most one raised event per window gets
        ' through. The function result is set first, so clearing the flag afterwards does not
        ' change what this call returns.
        tvUser = False
    End Function

End Class
