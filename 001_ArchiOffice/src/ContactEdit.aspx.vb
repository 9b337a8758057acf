''' <summary>
''' The contact record's page (Contact/ContactEdit.aspx) that holds the contact tabs. The tab pages
''' use its type as the key when they register their scripts.
''' </summary>
Partial Public Class ContactEdit
    Inherits System.Web.UI.Page

    Protected WithEvents frmTab As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    ''' <summary>The tabs read Session("ContactId") and Session("SecContact"); the tab shown is PanelToShow (else cancel).</summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Request.QueryString("ContactId") <> "" Then Session("ContactId") = Request.QueryString("ContactId")
        Session("SecContact") = Security.gf_getSecurity(Security.SecModules.Contacts)
        Dim tab As String = If(Request.QueryString("PanelToShow"), If(Request.QueryString("cancel"), "Contact_Log.aspx"))
        frmTab.Attributes("src") = tab & If(Request.QueryString("InnerLink") <> "", "?InnerLink=" & HttpUtility.UrlEncode(Request.QueryString("InnerLink")), "")
    End Sub
End Class
