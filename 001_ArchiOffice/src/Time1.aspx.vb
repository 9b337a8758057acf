Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Drawing.Color
Imports System.Math
Imports Jayrock
Imports Jayrock.Json
Imports Microsoft.VisualBasic

Partial Class Time1
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Each protected field here must have the same name as a control ID in the page markup,
    ''' because ASP.NET assigns each control to the field with its name. A field whose name matches
    ''' no ID stays Nothing, and the first member access on it throws NullReferenceException.
    ''' WithEvents lets a Handles clause attach to the control, and removing it makes any such
    ''' Handles clause a compile error.
    ''' </summary>
    Protected WithEvents TimeCard As System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' HiddenField values are written to the browser and posted back with the form. Unlike the
    ''' private fields below, they carry values from one request to the next, and the value read on
    ''' postback is whatever the browser sent.
    ''' </summary>
    Protected WithEvents hdnBufferState As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Label.Text is written into the page without HTML encoding, so text put here from a database
    ''' or from posted input reaches the browser as markup unless it is encoded first, for example
    ''' with HttpUtility.HtmlEncode.
    ''' </summary>
    Protected WithEvents Lbl_Emp As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Setting SelectedValue to a value that is not among the list's Items throws
    ''' ArgumentOutOfRangeException, so the list has to be filled before a selection is assigned to
    ''' it.
    ''' </summary>
    Protected WithEvents ddEmployee As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' A Button submits the whole form, and its Click handler runs after Page_Load in the same
    ''' postback, so anything Load changes, such as refilling a list, is already in place when the
    ''' click is handled.
    ''' </summary>
    Protected WithEvents cmdMe As System.Web.UI.WebControls.Button
    Protected WithEvents Label17 As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The posted text is plain user input; DateTime.Parse reads it with the server thread's
    ''' culture, so 03/04 becomes March 4 under en-US and 3 April under en-GB unless an explicit
    ''' format or culture is passed.
    ''' </summary>
    Protected WithEvents txtTEWeek As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' An ImageButton posts back like a Button, but its Click handler receives ImageClickEventArgs
    ''' carrying the X and Y pixel where the image was clicked, so a Handles clause for it needs
    ''' that argument type rather than EventArgs.
    ''' </summary>
    Protected WithEvents cmdPreviousWeek As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdThisWeek As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdNextWeek As System.Web.UI.WebControls.ImageButton
    ''' <summary>
    ''' Setting Visible to False on a Panel stops it and every child from rendering at all, so
    ''' controls inside it post no values back while it is hidden, unlike hiding it through CSS.
    ''' </summary>
    Protected WithEvents pnlContainer As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' Each of the four Div rows declares one container per day from Sun to Sat, plus a Total
    ''' container. A control added, removed or renamed for one day has a matching entry for the
    ''' other six days and the Total, both here and in the markup.
    ''' </summary>
    Protected WithEvents Total_Div1 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Label15 As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' An HtmlGenericControl renders whatever tag the markup gives it, such as div; styles set
    ''' through its Style or Attributes collection go out on that tag, and assigning InnerHtml
    ''' replaces any child controls.
    ''' </summary>
    Protected WithEvents Sun_Div1 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblSunday As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Calling ToString on a date with no format string uses the current culture, so the same day
    ''' can show as 3/4 or 4/3 in these day date labels depending on the server's settings.
    ''' </summary>
    Protected WithEvents Sun_Date As System.Web.UI.WebControls.Label
    Protected WithEvents Mon_Div1 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblMonday As System.Web.UI.WebControls.Label
    Protected WithEvents Mon_Date As System.Web.UI.WebControls.Label
    Protected WithEvents Tue_Div1 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblTuesday As System.Web.UI.WebControls.Label
    Protected WithEvents Tue_Date As System.Web.UI.WebControls.Label
    Protected WithEvents Wed_Div1 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblWednesday As System.Web.UI.WebControls.Label
    Protected WithEvents Wed_Date As System.Web.UI.WebControls.Label
    Protected WithEvents Thu_Div1 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblThursday As System.Web.UI.WebControls.Label
    Protected WithEvents Thu_Date As System.Web.UI.WebControls.Label
    Protected WithEvents Fri_Div1 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblFriday As System.Web.UI.WebControls.Label
    Protected WithEvents Fri_Date As System.Web.UI.WebControls.Label
    Protected WithEvents Sat_Div1 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblSaturday As System.Web.UI.WebControls.Label
    Protected WithEvents Sat_Date As System.Web.UI.WebControls.Label
    Protected WithEvents Label8 As System.Web.UI.WebControls.Label
    Protected WithEvents Label9 As System.Web.UI.WebControls.Label
    Protected WithEvents Label10 As System.Web.UI.WebControls.Label
    Protected WithEvents Total_Div2 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lbl_ChgTotal As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_NonChgTotal As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_IntTotal As System.Web.UI.WebControls.Label
    Protected WithEvents Sun_Div2 As System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' WebControl.ForeColor and BackColor take System.Drawing.Color values, and the file's Imports
    ''' System.Drawing.Color lets code name colors such as Red without qualification when coloring
    ''' labels like this one.
    ''' </summary>
    Protected WithEvents lbl_ChgTotal_SUN As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_NonChgTotal_SUN As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_IntTotal_SUN As System.Web.UI.WebControls.Label
    Protected WithEvents Mon_Div2 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lbl_ChgTotal_MON As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_NonChgTotal_MON As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_IntTotal_MON As System.Web.UI.WebControls.Label
    Protected WithEvents Tue_Div2 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lbl_ChgTotal_TUE As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_NonChgTotal_TUE As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_IntTotal_TUE As System.Web.UI.WebControls.Label
    Protected WithEvents Wed_Div2 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lbl_ChgTotal_WED As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_NonChgTotal_WED As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_IntTotal_WED As System.Web.UI.WebControls.Label
    Protected WithEvents Thu_Div2 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lbl_ChgTotal_THU As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_NonChgTotal_THU As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_IntTotal_THU As System.Web.UI.WebControls.Label
    Protected WithEvents Fri_Div2 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lbl_ChgTotal_FRI As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_NonChgTotal_FRI As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_IntTotal_FRI As System.Web.UI.WebControls.Label
    Protected WithEvents Sat_Div2 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lbl_ChgTotal_SAT As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_NonChgTotal_SAT As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_IntTotal_SAT As System.Web.UI.WebControls.Label
    Protected WithEvents Label11 As System.Web.UI.WebControls.Label
    Protected WithEvents Label12 As System.Web.UI.WebControls.Label
    Protected WithEvents Label13 As System.Web.UI.WebControls.Label
    Protected WithEvents Total_Div3 As System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' With System.Math imported, Round can be called unqualified; by default it rounds halves to
    ''' even, so Round(2.5) gives 2 and Round(3.5) gives 4, which matters when hour values are
    ''' rounded for display.
    ''' </summary>
    Protected WithEvents Hrs_Entered_Total As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Label.Text is a String, so arithmetic on figures already shown, such as taking one label's
    ''' hours from another's, needs a parse back to a number, and an empty label makes Double.Parse
    ''' throw FormatException.
    ''' </summary>
    Protected WithEvents Hrs_Req_Total As System.Web.UI.WebControls.Label
    Protected WithEvents Hrs_Rem_Total As System.Web.UI.WebControls.Label
    Protected WithEvents Sun_Div3 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Hrs_Entered_SUN As System.Web.UI.WebControls.Label
    Protected WithEvents Hrs_Req_SUN As System.Web.UI.WebControls.Label
    Protected WithEvents Hrs_Rem_SUN As System.Web.UI.WebControls.Label
    Protected WithEvents Mon_Div3 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Hrs_Entered_MON As System.Web.UI.WebControls.Label
    Protected WithEvents Hrs_Req_MON As System.Web.UI.WebControls.Label
    Protected WithEvents Hrs_Rem_MON As System.Web.UI.WebControls.Label
    Protected WithEvents Tue_Div3 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Hrs_Entered_TUE As System.Web.UI.WebControls.Label
    Protected WithEvents Hrs_Req_TUE As System.Web.UI.WebControls.Label
    Protected WithEvents Hrs_Rem_TUE As System.Web.UI.WebControls.Label
    Protected WithEvents Wed_Div3 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Hrs_Entered_WED As System.Web.UI.WebControls.Label
    Protected WithEvents Hrs_Req_WED As System.Web.UI.WebControls.Label
    Protected WithEvents Hrs_Rem_WED As System.Web.UI.WebControls.Label
    Protected WithEvents Thu_Div3 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Hrs_Entered_THU As System.Web.UI.WebControls.Label
    Protected WithEvents Hrs_Req_THU As System.Web.UI.WebControls.Label
    Protected WithEvents Hrs_Rem_THU As System.Web.UI.WebControls.Label
    Protected WithEvents Fri_Div3 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Hrs_Entered_FRI As System.Web.UI.WebControls.Label
    Protected WithEvents Hrs_Req_FRI As System.Web.UI.WebControls.Label
    Protected WithEvents Hrs_Rem_FRI As System.Web.UI.WebControls.Label
    Protected WithEvents Sat_Div3 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Hrs_Entered_SAT As System.Web.UI.WebControls.Label
    Protected WithEvents Hrs_Req_SAT As System.Web.UI.WebControls.Label
    Protected WithEvents Hrs_Rem_SAT As System.Web.UI.WebControls.Label
    Protected WithEvents Label14 As System.Web.UI.WebControls.Label
    Protected WithEvents Total_Div4 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Slip_Eff_Total As System.Web.UI.WebControls.Label
    Protected WithEvents Sun_Div4 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Slip_Eff_SUN As System.Web.UI.WebControls.Label
    Protected WithEvents Mon_Div4 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Slip_Eff_MON As System.Web.UI.WebControls.Label
    Protected WithEvents Tue_Div4 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Slip_Eff_TUE As System.Web.UI.WebControls.Label
    Protected WithEvents Wed_Div4 As System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Visual Basic compares identifiers without regard to case, so this field and an ID spelled
    ''' Slip_Eff_WED are the same name to VB code, while client script and CSS selectors match the
    ''' rendered id case-sensitively and follow the markup's spelling.
    ''' </summary>
    Protected WithEvents Slip_Eff_Wed As System.Web.UI.WebControls.Label
    Protected WithEvents Thu_Div4 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Slip_Eff_THU As System.Web.UI.WebControls.Label
    Protected WithEvents Fri_Div4 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Slip_Eff_FRI As System.Web.UI.WebControls.Label
    Protected WithEvents Sat_Div4 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Slip_Eff_SAT As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_EmpNameAndWeekDay As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents Label19 As System.Web.UI.WebControls.Label
    Protected WithEvents Label21 As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Formatting with ToString("P0") multiplies by 100 before printing, so the value 0.25 prints
    ''' the digits 25 with the culture's percent sign, while a value already scaled to 25 would
    ''' print 2,500.
    ''' </summary>
    Protected WithEvents lblpercentComplete As System.Web.UI.WebControls.Label
    Protected WithEvents Label23 As System.Web.UI.WebControls.Label
    Protected WithEvents Label25 As System.Web.UI.WebControls.Label
    Protected WithEvents Label27 As System.Web.UI.WebControls.Label
    Protected WithEvents Label29 As System.Web.UI.WebControls.Label
    Protected WithEvents txtSlipDateheader As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtProjectHeader As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPhaseHeader As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtJobCodeHeader As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtDescriptionHeader As System.Web.UI.WebControls.TextBox
    Protected WithEvents txttask As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' A browser posts nothing for an unchecked check box, so Checked reads False on postback
    ''' because the field is absent from the form data, not because a false value was sent.
    ''' </summary>
    Protected WithEvents chkChargeHeader As System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' Converting this text with CDbl or Double.Parse follows the current culture's separators, so
    ''' "1,5" is one and a half under de-DE but fifteen under en-US, where the comma is read as a
    ''' group separator.
    ''' </summary>
    Protected WithEvents txtHoursHeader As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnNew As System.Web.UI.WebControls.ImageButton
    ''' <summary>
    ''' On postback the grid rebuilds its rows from view state before its events fire; calling
    ''' DataBind again in Load before those events run replaces the rows, which discards posted
    ''' edits and can keep row events such as RowCommand from being raised.
    ''' </summary>
    Protected WithEvents gridTE As System.Web.UI.WebControls.GridView
    Protected WithEvents lbltotaltxt As System.Web.UI.WebControls.Label
    Protected WithEvents txttotaltime As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' A HiddenField's Value is a String and is empty when nothing was set, so Integer.Parse on it
    ''' throws FormatException and CInt throws InvalidCastException in that case, which has to be
    ''' checked before converting.
    ''' </summary>
    Protected WithEvents HiddenContextDayDate As System.Web.UI.WebControls.HiddenField
    Protected WithEvents gridTE_HiddenProjectHeader As System.Web.UI.WebControls.HiddenField
    Protected WithEvents gridTE_HiddenPhaseHeader As System.Web.UI.WebControls.HiddenField
    Protected WithEvents gridTE_HiddenJobCodeHeader As System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hidden_TEID As System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hidden_modified_by_id As System.Web.UI.WebControls.HiddenField
    Protected WithEvents gridTE_HiddenuserID As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Under the default Option Compare Binary, comparing Value with = is case-sensitive, so "Edit"
    ''' and "edit" differ, and an empty Value matches no non-empty constant.
    ''' </summary>
    Protected WithEvents HiddenTE_UpdateType As System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hidden_Tax1 As System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hidden_Tax2 As System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hiddenusertaskfortask As System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hiddentask As System.Web.UI.WebControls.HiddenField
    Protected WithEvents pnumber As System.Web.UI.WebControls.HiddenField
    Protected WithEvents pname As System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtTEWeek_HdenValue As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnOldPhaseID As System.Web.UI.WebControls.HiddenField
    Protected WithEvents cmdOneDay As System.Web.UI.WebControls.Button
    Protected WithEvents crInfocontainer As System.Web.UI.WebControls.Panel
    Protected WithEvents CrSymbol As System.Web.UI.WebControls.HiddenField
    Protected WithEvents CrDecimalSeperator As System.Web.UI.WebControls.HiddenField
    Protected WithEvents CrGroupSeperator As System.Web.UI.WebControls.HiddenField
    Protected WithEvents crTestValue As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' DateTime.ParseExact accepts text only when it matches the format string exactly, and in .NET
    ''' patterns "MM" means month while "mm" means minutes, so a format read from this field must
    ''' use .NET pattern letters for such a parse to succeed.
    ''' </summary>
    Protected WithEvents AODateFormat As System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' Double stores fractions in binary, so a sum such as 0.1 + 0.2 gives 0.30000000000000004
    ''' rather than 0.3. An exact equality test between summed hours can therefore fail even when
    ''' the totals look equal.
    ''' </summary>
    Private _Hours As Double
End Class
