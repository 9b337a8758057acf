Partial Public Class ProjectLogs

    '''<summary>
    '''Head1 control.
    '''</summary>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''pnlMain control.
    '''</summary>
    Protected WithEvents pnlMain As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblcurrentform control.
    '''</summary>
    Protected WithEvents lblcurrentform As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''pnlNotes control.
    '''</summary>
    Protected WithEvents pnlNotes As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Div_Notes_filter control.
    '''</summary>
    Protected WithEvents Div_Notes_filter As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblFrom control.
    '''</summary>
    Protected WithEvents lblFrom As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtLogFrom control.
    '''</summary>
    Protected WithEvents txtLogFrom As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblTo control.
    '''</summary>
    Protected WithEvents lblTo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtLogTo control.
    '''</summary>
    Protected WithEvents txtLogTo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cmdCleardates control.
    '''</summary>
    Protected WithEvents cmdCleardates As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ddlCreatedBy control.
    '''</summary>
    Protected WithEvents ddlCreatedBy As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlLogType control.
    '''</summary>
    Protected WithEvents ddlLogType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Label6 control.
    '''</summary>
    Protected WithEvents Label6 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label7 control.
    '''</summary>
    Protected WithEvents Label7 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label9 control.
    '''</summary>
    Protected WithEvents Label9 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label10 control.
    '''</summary>
    Protected WithEvents Label10 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label11 control.
    '''</summary>
    Protected WithEvents Label11 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_date_Entry control.
    '''</summary>
    Protected WithEvents txt_date_Entry As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txt_Start control.
    '''</summary>
    Protected WithEvents txt_Start As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtType control.
    '''</summary>
    Protected WithEvents txtType As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txt_Contact_Name control.
    '''</summary>
    Protected WithEvents txt_Contact_Name As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtDescription control.
    '''</summary>
    Protected WithEvents txtDescription As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''bt_add control.
    '''</summary>
    Protected WithEvents bt_add As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''txtUserName control.
    '''</summary>
    Protected WithEvents txtUserName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Label12 control.
    '''</summary>
    Protected WithEvents Label12 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''grid control.
    '''</summary>
    Protected WithEvents grid As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''pnlSubmitals control.
    '''</summary>
    Protected WithEvents pnlSubmitals As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Div_Submittal_filter control.
    '''</summary>
    Protected WithEvents Div_Submittal_filter As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Label1 control.
    '''</summary>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtFilterSubmittalFrom control.
    '''</summary>
    Protected WithEvents txtFilterSubmittalFrom As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Label2 control.
    '''</summary>
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtFilterSubmittalTo control.
    '''</summary>
    Protected WithEvents txtFilterSubmittalTo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''imgFilterSubmittalDate control.
    '''</summary>
    Protected WithEvents imgFilterSubmittalDate As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ddlFilterSubmittalType control.
    '''</summary>
    Protected WithEvents ddlFilterSubmittalType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlFilterSubmittalStatus control.
    '''</summary>
    Protected WithEvents ddlFilterSubmittalStatus As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''gridsubmitals control.
    '''</summary>
    Protected WithEvents gridsubmitals As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''pnlDrawing control.
    '''</summary>
    Protected WithEvents pnlDrawing As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Div_Drawing_filter control.
    '''</summary>
    Protected WithEvents Div_Drawing_filter As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Label3 control.
    '''</summary>
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtFilterDrawingFrom control.
    '''</summary>
    Protected WithEvents txtFilterDrawingFrom As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Label4 control.
    '''</summary>
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtFilterDrawingTo control.
    '''</summary>
    Protected WithEvents txtFilterDrawingTo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''imgFilterDrawingDates control.
    '''</summary>
    Protected WithEvents imgFilterDrawingDates As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ddlDrawingStatus control.
    '''</summary>
    Protected WithEvents ddlDrawingStatus As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlDrwingBy control.
    '''</summary>
    Protected WithEvents ddlDrwingBy As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbldrawingno control.
    '''</summary>
    Protected WithEvents lbldrawingno As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbltitle control.
    '''</summary>
    Protected WithEvents lbltitle As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbllatestrev control.
    '''</summary>
    Protected WithEvents lbllatestrev As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblstatus control.
    '''</summary>
    Protected WithEvents lblstatus As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbldate_issued control.
    '''</summary>
    Protected WithEvents lbldate_issued As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtdrawing_no control.
    '''</summary>
    Protected WithEvents txtdrawing_no As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txttitle control.
    '''</summary>
    Protected WithEvents txttitle As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtlatestrev control.
    '''</summary>
    Protected WithEvents txtlatestrev As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtstatus control.
    '''</summary>
    Protected WithEvents txtstatus As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtdate_issued control.
    '''</summary>
    Protected WithEvents txtdate_issued As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnAddDrawing control.
    '''</summary>
    Protected WithEvents btnAddDrawing As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''gridDrawing control.
    '''</summary>
    Protected WithEvents gridDrawing As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''pnlRFI control.
    '''</summary>
    Protected WithEvents pnlRFI As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Div_RFI_filter control.
    '''</summary>
    Protected WithEvents Div_RFI_filter As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Label5 control.
    '''</summary>
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtFilterRFIFrom control.
    '''</summary>
    Protected WithEvents txtFilterRFIFrom As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Label8 control.
    '''</summary>
    Protected WithEvents Label8 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtFilterRFITo control.
    '''</summary>
    Protected WithEvents txtFilterRFITo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''imgFilterRfiDate control.
    '''</summary>
    Protected WithEvents imgFilterRfiDate As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ddlRfiStatus control.
    '''</summary>
    Protected WithEvents ddlRfiStatus As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''gridRFI control.
    '''</summary>
    Protected WithEvents gridRFI As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''hdnPanelToShow control.
    '''</summary>
    Protected WithEvents hdnPanelToShow As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''HiddenType control.
    '''</summary>
    Protected WithEvents HiddenType As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Hidden_Contact_Name control.
    '''</summary>
    Protected WithEvents Hidden_Contact_Name As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''HiddenNoteID control.
    '''</summary>
    Protected WithEvents HiddenNoteID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''HiddenSubmittalID control.
    '''</summary>
    Protected WithEvents HiddenSubmittalID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''HiddenDrawingID control.
    '''</summary>
    Protected WithEvents HiddenDrawingID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''HiddenRFIID control.
    '''</summary>
    Protected WithEvents HiddenRFIID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Hiddenstatus control.
    '''</summary>
    Protected WithEvents Hiddenstatus As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdn_Retain_ButtonFont control.
    '''</summary>
    Protected WithEvents hdn_Retain_ButtonFont As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hd1 control.
    '''</summary>
    Protected WithEvents hd1 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''btndopostback control.
    '''</summary>
    Protected WithEvents btndopostback As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''hdnNew control.
    '''</summary>
    Protected WithEvents hdnNew As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnProjectIDForSBMTL control.
    '''</summary>
    Protected WithEvents hdnProjectIDForSBMTL As Global.System.Web.UI.WebControls.HiddenField
End Class
