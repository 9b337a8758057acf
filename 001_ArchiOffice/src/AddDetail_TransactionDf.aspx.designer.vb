Option Strict On
Option Explicit On


Partial Public Class TransactionDetail

    '''<summary>
    '''Head1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''TransactionDetailFrm control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TransactionDetailFrm As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''lnklist control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnklist As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkfind control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkfind As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''transnoTxt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents transnoTxt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''refernceTxt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents refernceTxt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''clinetLnl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents clinetLnl As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''billingclinetTXt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents billingclinetTXt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''notesTxt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents notesTxt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''transDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents transDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkexported control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkexported As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''selectedtranstype1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents selectedtranstype1 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''paymentRdo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents paymentRdo As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''retainerRdo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents retainerRdo As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''creditRdo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents creditRdo As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''refundRdo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents refundRdo As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''amountbalanceTxt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents amountbalanceTxt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''amountTxt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents amountTxt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''retainerbalanceTxt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents retainerbalanceTxt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''amountremaingTxt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents amountremaingTxt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''hiddenamountremain control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hiddenamountremain As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''amounttoapplyTxt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents amounttoapplyTxt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''donBtn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents donBtn As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''creditaccountlst control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents creditaccountlst As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''Label1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlproject control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlproject As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlprojectname control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlprojectname As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''btncancelallocation control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btncancelallocation As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnallocatfund control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnallocatfund As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btncancelcredit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btncancelcredit As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btndisccredit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btndisccredit As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''selectedtranstype control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents selectedtranstype As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''_creditAcCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents _creditAcCode As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''_creditAcName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents _creditAcName As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''_paymentToRetainer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents _paymentToRetainer As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''_retainerBalance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents _retainerBalance As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''_transAmt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents _transAmt As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''_amtRemaning control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents _amtRemaning As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnDelTran control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnDelTran As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hndTransactionTypeStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hndTransactionTypeStatus As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnclientid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnclientid As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdntranProjectID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdntranProjectID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnRefundAmount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnRefundAmount As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''crInfocontainer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents crInfocontainer As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''CrSymbol control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CrSymbol As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''CrDecimalSeperator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CrDecimalSeperator As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''CrGroupSeperator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CrGroupSeperator As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''AODateFormat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AODateFormat As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''crTestValue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents crTestValue As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnTransactionAmount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnTransactionAmount As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnRequestFrom control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnRequestFrom As Global.System.Web.UI.WebControls.HiddenField
End Class
