Option Strict On
Option Explicit On


Partial Public Class ProjectGeneral
    Inherits System.Web.UI.Page

    '''<summary>
    '''gridAward control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gridAward As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''lnkProjectPhotos control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkProjectPhotos As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''txtFolder control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtFolder As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''pnlQuickview control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlQuickview As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblProjNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblProjNo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtProjNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtProjNo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblProjName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblProjName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtProjName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtProjName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lnkBillingClient control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkBillingClient As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''txtBillingClient control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtBillingClient As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblTotalCostToDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTotalCostToDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtTotalCostToDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTotalCostToDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblNetBillPlusMarkup control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNetBillPlusMarkup As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtNetBillPlusMarkup control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNetBillPlusMarkup As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''viewType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents viewType As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''radioAccured control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents radioAccured As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''radioCash control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents radioCash As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''lblTotalAccuredProfit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTotalAccuredProfit As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtTotalAccuredProfit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTotalAccuredProfit As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblProfitability control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblProfitability As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtProfitability control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtProfitability As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnRefresh control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnRefresh As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''gridBasicServices control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gridBasicServices As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''gridAdditionalServices control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gridAdditionalServices As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''lblBCostToDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblBCostToDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblBBilledToDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblBBilledToDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblBTotalBilled control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblBTotalBilled As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblATotTotalHours control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblATotTotalHours As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblATotBudHours control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblATotBudHours As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblATotOverBudHours control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblATotOverBudHours As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''pnlCharts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlCharts As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''panelChartsContainer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents panelChartsContainer As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlSF330 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlSF330 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlFunctionCodes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlFunctionCodes As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlDiscTop control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlDiscTop As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''linkbtnAddFunctioncodes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents linkbtnAddFunctioncodes As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''btnAddFunctionCodes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnAddFunctionCodes As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''gridFunctionCodes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gridFunctionCodes As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''pnlProfileCodes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlProfileCodes As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlExperienceTop control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlExperienceTop As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lnkAddProfileCodes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkAddProfileCodes As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''btnAddProfileCodes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnAddProfileCodes As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''HiddenSelectedItem control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HiddenSelectedItem As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''HiddenPrev_prj_contact_id control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HiddenPrev_prj_contact_id As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''HiddenContactMemberRole control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HiddenContactMemberRole As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''HiddenEventStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HiddenEventStatus As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnproject_id control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnproject_id As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''gridProfileCodes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gridProfileCodes As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''Label12 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label12 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlMilestones control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlMilestones As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Label13 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label13 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtMilestones control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtMilestones As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnAddAllMilestone control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnAddAllMilestone As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnAddMilestones control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnAddMilestones As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnCancelMilestone control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCancelMilestone As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''tvProjectStructure control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tvProjectStructure As Global.System.Web.UI.WebControls.TreeView

    '''<summary>
    '''btnOk control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnOk As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnCancel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''grid_active control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents grid_active As Global.System.Web.UI.WebControls.DataGrid
End Class
