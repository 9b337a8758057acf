' Declares the server-control fields and page-level state of an ASP.NET web form built from text
' boxes, drop-down lists, check boxes, radio buttons, image buttons and labels, with names that
' point to an entry's employee, project, phase, task, date, hours, rate, taxes and notes. Because
' the class is partial, these fields pair with page markup, and ASP.NET fills each Protected field
' from the control whose ID matches its name when it builds the page. The WithEvents modifier lets
' handlers in the class attach to these controls with Handles clauses. The plain fields at the end
' live only for one request, because ASP.NET creates a new page instance for every request and
' postback.
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.Services
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Services.WebMethodAttribute
Imports System.Xml.Serialization
Imports System.Runtime.CompilerServices

Partial Public Class TEDetail
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The server-side form. Button, ImageButton and LinkButton controls must render inside a form
    ''' with runat="server", or ASP.NET throws when it renders the page.
    ''' </summary>
    Protected WithEvents TeDeailForm As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents Main As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Clicking this button causes a postback, and its Click event is raised after Page_Load has
    ''' run for that request. Code in Load that needs the posted values must therefore not reset
    ''' them before the handler reads them.
    ''' </summary>
    Protected WithEvents cmdAddUpdate As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Div_EditableFields As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents pnlTextFields As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtProjectName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' An Image control only renders an img tag from its ImageUrl, so any status picture has to be
    ''' set in code on each request or kept through view state.
    ''' </summary>
    Protected WithEvents imgSlipstatus As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lblTEStatus As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnlApprovedcontrols As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents chkrequireApproval As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblApprovedBy As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtPhaseName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtJobCodeName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label13 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txttask As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label6 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Two separate RadioButton fields. They exclude each other in the browser only when the markup
    ''' gives both the same GroupName, which these declarations do not set.
    ''' </summary>
    Protected WithEvents optTime As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents optExpense As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents chkER As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkEPO As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkClientNR As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkApplymarkup As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblRole_Exp_Type As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Drop-down lists keep their items and selected value across postbacks through view state when
    ''' it is enabled. Filling them again on a postback replaces the user's selection.
    ''' </summary>
    Protected WithEvents ddRole As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddExpenseType As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label8 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label9 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblHrsUsed As Global.System.Web.UI.WebControls.Label
    Protected WithEvents div_Timer As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Label11 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtStartTime As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label12 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtEndTime As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' ImageButton clicks pass the clicked point in ImageClickEventArgs rather than plain
    ''' EventArgs, so handlers for these buttons need that signature.
    ''' </summary>
    Protected WithEvents cmd_Timer As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmd_Clear As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents div_Receipt As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Label7 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lnkrcpt As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents imgbtnattachrcpt As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents imgbtnclearrecipt As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblTimedisplay As Global.System.Web.UI.WebControls.Label
    Protected WithEvents labExpenseDisplay As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblHrs_Units As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' A TextBox's Text is always a string, possibly empty. Any arithmetic on hours, rate or tax
    ''' values has to parse it and cope with blank or non-numeric input.
    ''' </summary>
    Protected WithEvents txtHours As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label14 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtRate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label15 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddRateType As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label16 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalWithTax As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label17 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddChargeStatus As Global.System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' An HtmlAnchor is an HTML server control, not a WebControls one, so code sets its target
    ''' through HRef and its text through InnerText or InnerHtml instead of NavigateUrl and Text.
    ''' </summary>
    Protected WithEvents lnkslipstatus As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents lblStatus As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblInvoiceNumber As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label19 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDescription As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label21 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtNotes As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblHrsRemaining As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TE_Entries As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Label22 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddEmployee As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label24 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label30 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCstmTaxPST As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' A CheckBox posts nothing when it is cleared, and ASP.NET reads that absence as Checked =
    ''' False. Its state after a postback therefore comes from the request, not from code.
    ''' </summary>
    Protected WithEvents chkapplyPST As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Label32 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtapplyPST As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCstmTaxGST As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkapplyGST As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Label33 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtapplyGST As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Lbel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblExt As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCstmPSTBtm As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCalTax1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCstmGSTBtm As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCalTax2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label28 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCalcTaxTotal As Global.System.Web.UI.WebControls.Label

    ''' <summary>
    ''' A page-level DataTable field. Its value is lost at the end of each request, so code that
    ''' needs it after a postback must reload it or store it in view state or session first.
    ''' </summary>
    Dim _slipDetail As DataTable
    ''' <summary>
    ''' A single DataRow reference with the same per-request lifetime as the table above. It stays
    ''' Nothing until code assigns it, so any read must come after that assignment in the same
    ''' request.
    ''' </summary>
    Dim _row As DataRow

    ''For storing the original slipID for storing in the db and/or getting it from the db.
    Dim _slipID As String

    ''For storing the objects.
    Dim _timeexpenseObj As Time_Expense

    ''Mainly for executing code after the index changed of dropdownlist. ie Project changed
End Class
