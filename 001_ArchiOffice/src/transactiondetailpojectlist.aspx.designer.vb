Partial Public Class TransactionDetailPojectList

    '''<summary>
    '''Head1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''TransactionDetailProjectListFrm control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TransactionDetailProjectListFrm As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''_maintransData control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents _maintransData As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''projectsGrd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents projectsGrd As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''_hiddenTrans control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents _hiddenTrans As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''lblretainerbalance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblretainerbalance As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblprojectbalance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblprojectbalance As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''transItemDetailGrd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents transItemDetailGrd As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''lbltransactiontotal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbltransactiontotal As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''transFieldspnl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents transFieldspnl As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''_transAmount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents _transAmount As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''_transAmountApply control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents _transAmountApply As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''_transAmountRemaing control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents _transAmountRemaing As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''_transNotes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents _transNotes As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''_transDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents _transDate As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''_transType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents _transType As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''_transCreditCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents _transCreditCode As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''_transCreditName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents _transCreditName As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''_paymentToRetainer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents _paymentToRetainer As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''_transAppliedAmount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents _transAppliedAmount As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''_hiddenprojectbalance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents _hiddenprojectbalance As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''_hiddenretainerbalance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents _hiddenretainerbalance As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''rowid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rowid As Global.System.Web.UI.WebControls.HiddenField
End Class
