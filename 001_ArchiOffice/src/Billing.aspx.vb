''' <summary>
''' The billing module's tab container (Billing/Billing.aspx?Page=Billing&amp;SelTab=...): keeps the
''' user's Billing &amp; Payments privileges in Session("BillingSec") for its tabs and opens the tab
''' that SelTab names (projectsTab, Drafts, Outstanding) in its frame.
''' </summary>
Public Class Billing
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents frmTab As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        Session("BillingSec") = Security.gf_getSecurity(Security.SecModules.BillingPayments)
        Select Case Request.QueryString("SelTab") & ""
            Case "Drafts"
                frmTab.Attributes("src") = "Billing_Drafts.aspx"
            Case "Outstanding"
                frmTab.Attributes("src") = "Billing_Outstanding.aspx"
            Case Else
                frmTab.Attributes("src") = "Billing_Projects.aspx"
        End Select
    End Sub

End Class
