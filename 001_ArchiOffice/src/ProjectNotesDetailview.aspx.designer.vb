Partial Public Class ProjectNotesDetailview_aspx
    
    '''<summary>
    '''Head1 control.
    '''</summary>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    
    '''<summary>
    '''NotesDetailFrm control.
    '''</summary>
    Protected WithEvents NotesDetailFrm As Global.System.Web.UI.HtmlControls.HtmlForm
    
    '''<summary>
    '''lnkfind control.
    '''</summary>
    Protected WithEvents lnkfind As Global.System.Web.UI.HtmlControls.HtmlAnchor
    
    '''<summary>
    '''lnkrefind control.
    '''</summary>
    Protected WithEvents lnkrefind As Global.System.Web.UI.HtmlControls.HtmlAnchor
    
    '''<summary>
    '''lnkPrintNote control.
    '''</summary>
    Protected WithEvents lnkPrintNote As Global.System.Web.UI.WebControls.LinkButton
    
    '''<summary>
    '''LnkDel control.
    '''</summary>
    Protected WithEvents LnkDel As Global.System.Web.UI.WebControls.LinkButton
    
    '''<summary>
    '''Label7 control.
    '''</summary>
    Protected WithEvents Label7 As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''txtfilterNoteFrom control.
    '''</summary>
    Protected WithEvents txtfilterNoteFrom As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''txtfilterNoteTo control.
    '''</summary>
    Protected WithEvents txtfilterNoteTo As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''drNotes control.
    '''</summary>
    Protected WithEvents drNotes As Global.ArchiOffice.DateTimeRangeSelector
    
    '''<summary>
    '''clr_filter control.
    '''</summary>
    Protected WithEvents clr_filter As Global.System.Web.UI.WebControls.ImageButton
    
    '''<summary>
    '''Label10 control.
    '''</summary>
    Protected WithEvents Label10 As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''ddlfilterCreatedBy control.
    '''</summary>
    Protected WithEvents ddlfilterCreatedBy As Global.System.Web.UI.WebControls.DropDownList
    
    '''<summary>
    '''Label11 control.
    '''</summary>
    Protected WithEvents Label11 As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''ddlfilterType control.
    '''</summary>
    Protected WithEvents ddlfilterType As Global.System.Web.UI.WebControls.DropDownList
    
    '''<summary>
    '''gridNotes control.
    '''</summary>
    Protected WithEvents gridNotes As Global.System.Web.UI.WebControls.DataGrid
    
    '''<summary>
    '''Label2 control.
    '''</summary>
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''txtfilterNoteComment control.
    '''</summary>
    Protected WithEvents txtfilterNoteComment As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''Label5 control.
    '''</summary>
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''txtCreatedDate control.
    '''</summary>
    Protected WithEvents txtCreatedDate As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''Label6 control.
    '''</summary>
    Protected WithEvents Label6 As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''txtCreateTime control.
    '''</summary>
    Protected WithEvents txtCreateTime As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''lnlkAssingProject control.
    '''</summary>
    Protected WithEvents lnlkAssingProject As Global.System.Web.UI.WebControls.LinkButton
    
    '''<summary>
    '''lnkbtnviewproject control.
    '''</summary>
    Protected WithEvents lnkbtnviewproject As Global.System.Web.UI.WebControls.LinkButton
    
    '''<summary>
    '''txtclcprojectnamefull control.
    '''</summary>
    Protected WithEvents txtclcprojectnamefull As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''Label8 control.
    '''</summary>
    Protected WithEvents Label8 As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''ddlNoteType control.
    '''</summary>
    Protected WithEvents ddlNoteType As Global.System.Web.UI.WebControls.DropDownList
    
    '''<summary>
    '''Label20 control.
    '''</summary>
    Protected WithEvents Label20 As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''txtComments control.
    '''</summary>
    Protected WithEvents txtComments As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''Label1 control.
    '''</summary>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''gridContact control.
    '''</summary>
    Protected WithEvents gridContact As Global.System.Web.UI.WebControls.DataGrid
    
    '''<summary>
    '''Label4 control.
    '''</summary>
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''tbDocsGridHeader control.
    '''</summary>
    Protected WithEvents tbDocsGridHeader As Global.System.Web.UI.HtmlControls.HtmlTable
    
    '''<summary>
    '''gridDocs control.
    '''</summary>
    Protected WithEvents gridDocs As Global.System.Web.UI.WebControls.DataGrid
    
    '''<summary>
    '''donBtn control.
    '''</summary>
    Protected WithEvents donBtn As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''ddlprojectContact control.
    '''</summary>
    Protected WithEvents ddlprojectContact As Global.System.Web.UI.WebControls.DropDownList
    
    '''<summary>
    '''btnContactSearch control.
    '''</summary>
    Protected WithEvents btnContactSearch As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''btnAddAllContact control.
    '''</summary>
    Protected WithEvents btnAddAllContact As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''btnAddContact control.
    '''</summary>
    Protected WithEvents btnAddContact As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''fileUploaddocument control.
    '''</summary>
    Protected WithEvents fileUploaddocument As Global.System.Web.UI.WebControls.FileUpload
    
    '''<summary>
    '''btnSearch control.
    '''</summary>
    Protected WithEvents btnSearch As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''hdn_contact control.
    '''</summary>
    Protected WithEvents hdn_contact As Global.System.Web.UI.WebControls.HiddenField
    
    '''<summary>
    '''hdnAssignNotesContact control.
    '''</summary>
    Protected WithEvents hdnAssignNotesContact As Global.System.Web.UI.WebControls.HiddenField
    
    '''<summary>
    '''hdnAssignNotesDocument control.
    '''</summary>
    Protected WithEvents hdnAssignNotesDocument As Global.System.Web.UI.WebControls.HiddenField
    
    '''<summary>
    '''hdnDelNotes control.
    '''</summary>
    Protected WithEvents hdnDelNotes As Global.System.Web.UI.WebControls.HiddenField
    
    '''<summary>
    '''hdnDelNotesall control.
    '''</summary>
    Protected WithEvents hdnDelNotesall As Global.System.Web.UI.WebControls.HiddenField
    
    '''<summary>
    '''hdnContactName control.
    '''</summary>
    Protected WithEvents hdnContactName As Global.System.Web.UI.WebControls.HiddenField
    
    '''<summary>
    '''hdnStoreDocPath control.
    '''</summary>
    Protected WithEvents hdnStoreDocPath As Global.System.Web.UI.WebControls.HiddenField
    
    '''<summary>
    '''hdnEditSecurity control.
    '''</summary>
    Protected WithEvents hdnEditSecurity As Global.System.Web.UI.WebControls.HiddenField
    
    '''<summary>
    '''hdnModule control.
    '''</summary>
    Protected WithEvents hdnModule As Global.System.Web.UI.WebControls.HiddenField
    
    '''<summary>
    '''hdnAOMode control.
    '''</summary>
    Protected WithEvents hdnAOMode As Global.System.Web.UI.WebControls.HiddenField
End Class
