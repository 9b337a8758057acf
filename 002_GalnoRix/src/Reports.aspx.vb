' Declares the server controls of the Reports web page and two page-level fields for a current
' search table. The controls cover picking a standard or custom report, choosing filters, sort
' order, an as-of date and a date range, picking an output format, and saving a custom report.
' Every control is declared WithEvents, so any method of this partial class can handle its events
' with a Handles clause. ASP.NET assigns these fields from the page markup when it builds the
' page, so code that reads them must run after construction.
Imports System.Data
Imports System.Data.SqlClient
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports System.Web.Script.Serialization
Imports System.Web.HttpContext
Imports System.Web.UI.WebControls


Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class Reports
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlMain As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The standard reports appear as a TreeView, so a user's choice reaches code as the TreeView's
    ''' selected node and its SelectedNodeChanged event, not as a list index.
    ''' </summary>
    Protected WithEvents tvStandardReports As Global.System.Web.UI.WebControls.TreeView
    ''' <summary>
    ''' This is a DataGrid, while gridAddressToUse is a GridView. Their handlers therefore use
    ''' different event and item types: ItemCommand with DataGridItem here, and RowCommand with
    ''' GridViewRow there.
    ''' </summary>
    Protected WithEvents gridCustomReports As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents ddCustomReports As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblReportName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDescription As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents imgPreview As Global.System.Web.UI.WebControls.Image
    Protected WithEvents divDisplayDetails As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblDisplayDetails As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divSortControls As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblSortBy As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkEmployee As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblEmployee As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddEmpRole As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkPageBreak As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkServiceType As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblServiceType As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkProject As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblProject As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddProject As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkPhase As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblPhase As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkJobCode As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblJobCode As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkExpenseType As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblExpenseType As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblSortddOne As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' This drop-down is declared apart from the sort check boxes above it. Any code that builds
    ''' the sort order has to read both this selection and those check boxes.
    ''' </summary>
    Protected WithEvents firstSortDD As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkAddressToUse As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblAddressToUse As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Being a GridView, this grid raises RowDataBound and RowCommand. Its rows exist only after a
    ''' DataBind call, so reading them before binding finds none.
    ''' </summary>
    Protected WithEvents gridAddressToUse As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents lblDropDownOne As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddOne As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblDropDownTwo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddTwo As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents divBottom As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents div1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblRecordsInclude As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblAsOf As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtASOFDate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkShowHide As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblShowHide As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblProjectStatus As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddProjectStatus As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblDateRange As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' This is the only control whose type is not written with a Global.System path. Its name
    ''' resolves through the project's own imports and namespace.
    ''' </summary>
    Protected WithEvents drsstart_date_ft As DateTimeRangeSelector
    Protected WithEvents chkUseCurrentFoundSet As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents btnSearch As Global.System.Web.UI.WebControls.Button
    Protected WithEvents lblRecordCount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents div2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblOutputFormat As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The four format choices are separate RadioButton fields. Whether only one can be checked
    ''' depends on their GroupName in the markup. Code that picks the output format has to test each
    ''' field in turn.
    ''' </summary>
    Protected WithEvents rdbPDF As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdbRTF As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdbExport As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdbViewer As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents btnSaveReport As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnRunReport As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' HiddenField values are sent back with the posted form. This one and the others below can
    ''' therefore carry client-side values into the next postback, where code reads them through the
    ''' Value property as strings, empty when unset.
    ''' </summary>
    Protected WithEvents hiddenDescriptionOldValue As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents pnlSaveCustomReport As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblCustomName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCustomName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkSharedReport As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents btnSaveCustomReport As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnCancelCustomReport As Global.System.Web.UI.WebControls.Button
    Protected WithEvents hdnCustomReportName As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnFlagPublic As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents VScrollPos As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnRunReport As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnSaveModify As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnShowChkShared As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents crInfocontainer As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents AODateFormat As Global.System.Web.UI.WebControls.HiddenField


#Region "Declarations"
    ''' <summary>
    ''' A class-level Dim is a Private instance field. ASP.NET creates a new page object for each
    ''' request, so this table starts empty on every postback. It only holds rows if they are loaded
    ''' again during that request or restored from session or view state.
    ''' </summary>
    Dim dt_CurrentSearchtable As New DataTable
    ''' <summary>
    ''' Like the table above, this field is reset to String.Empty on every request. A blank value is
    ''' the only sign that no search table name has been set yet.
    ''' </summary>
    Dim fstrSearchTableName As String = String.Empty
#End Region

End Class
