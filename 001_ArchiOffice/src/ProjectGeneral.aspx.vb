' Declares typed references to a web page's server controls (panels, data grids, labels, text
' boxes, buttons, hidden fields and a file upload) so that page code can reach each control
' through a field. Each field is Protected and WithEvents. The ASP.NET-generated page class can
' therefore assign the matching control, and handlers can attach with Handles clauses. The class
' holds no logic. Option Strict Off lets code in this file use late binding and implicit narrowing
' conversions.
Option Strict Off
Imports System.Data.SqlClient
Imports System.Drawing.Color
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Math
Imports ArchiOffice.DBClass

Partial Public Class ProjectGeneral
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each field name must equal the ID of its control in the markup. If only one side is renamed,
    ''' the field stays Nothing and the first member access throws NullReferenceException.
    ''' </summary>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' Being an HtmlGenericControl, this renders as whatever tag the markup gives it and has no
    ''' Text property, so its content is set through InnerText or InnerHtml.
    ''' </summary>
    Protected WithEvents lblcurrentform As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents pnlMain As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlInfo As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlInfoprjcontacts As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pncontactsTop As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents linkbtnAddContacts As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' A DataGrid shows rows only after a data source is assigned and DataBind is called; until
    ''' then it renders no rows.
    ''' </summary>
    Protected WithEvents gridInfoprjcontacts As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents pnlInfoprjmilestones As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlmilestoneTop As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkbtnAddMilestones As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents gridInfoprjMilestone As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents pnlMisc As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' An ImageButton raises Click with ImageClickEventArgs, which carry the click coordinates, so
    ''' its handler signature differs from the plain EventArgs of the LinkButton declared next.
    ''' </summary>
    Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSaveMisc As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtNotes As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Panel2 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents GridCustomfield As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents pnlData As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlData1 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblDiscShort As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDiscShort As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblDiscLong As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDiscLong As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents pnlGridTeam As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlteamTop As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents gridTeam As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents Panel3 As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' Despite its name, this is an HtmlGenericControl, not a Panel, so Panel members such as
    ''' ScrollBars or DefaultButton are not available on it.
    ''' </summary>
    Protected WithEvents Panel7 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lnkChangeFolder As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents gridProjectPhoto As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents pnlData2 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents imgbtnSaveData As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblDateStart As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' TextBox.Text is always a string. Under Option Strict Off, assigning it to a Date converts
    ''' using the current culture, so "03/04/2020" gives March 4 under en-US but April 3 under
    ''' en-GB, and a blank box throws InvalidCastException.
    ''' </summary>
    Protected WithEvents txtDateStarted As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblComplete As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtComplete As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblConstrCost As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The same implicit conversion applies to numeric targets: "1,500" becomes 1500 as a Decimal
    ''' under en-US, while "abc" throws InvalidCastException.
    ''' </summary>
    Protected WithEvents txtConstrCost As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblUnits As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblSiteArea As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtSiteArea As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSiteAreaUnits As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblBuildArea As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtBuildArea As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtBuildAreaUnits As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblMisc As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtMisc As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents panelPublication As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Panel5 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkbtnNewPublication As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents gridPublications As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents pnlGridAwards As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkbtnAwards As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents imgInfoActive As Global.System.Web.UI.WebControls.ImageButton
    ''' <summary>
    ''' Buttons run the page's validators before their Click handler unless CausesValidation is set
    ''' to False, so a cancel-style button that should skip validation needs that setting.
    ''' </summary>
    Protected WithEvents btnActive As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btniInactive As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnActiveCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents btnOkInfo As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Image1 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents btnCancelDoc As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnLinkDoc As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnBothDoc As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' HiddenField.Value travels with each postback as a string and is an empty String until
    ''' something sets it. Client script and server code can share values through it across
    ''' requests.
    ''' </summary>
    Protected WithEvents hdnPanelToShow As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnPnlName As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnddlMilestoneName As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdntxtMilestoneName As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnMilestoneId As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnGeneralQV As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnGeneralCharts As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnChekDialogState As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnActiveInactive As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Code reading an identifier from this field must convert the string. Under Option Strict Off,
    ''' "42" becomes 42 implicitly, while an empty or non-numeric value throws InvalidCastException.
    ''' </summary>
    Protected WithEvents hdnDocumentId As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnNodePath As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnContactSortOrderFirst As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnContactSortOrderSecond As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnAOMode As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' The uploaded file is available only on the postback that submits it. HasFile is False when
    ''' no file was chosen, and the control does not keep the file across later postbacks.
    ''' </summary>
    Protected WithEvents uploadPhoto As Global.System.Web.UI.WebControls.FileUpload

End Class
