Option Strict On
Option Explicit On

Imports ArchiOffice

Partial Public Class DateTimeRangeSelector

    '''<summary>
    '''ddlrange control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlrange As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtfromdate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtfromdate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txttodate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txttodate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''AODateFormat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AODateFormat As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtPostback control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPostback As Global.System.Web.UI.WebControls.TextBox
End Class
