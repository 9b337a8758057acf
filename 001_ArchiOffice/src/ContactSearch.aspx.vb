''' <summary>
''' The contact search (Search/ContactSearch.aspx): the contact list's Find and Refind, the
''' billing client's reassign (AssignContact) and the event's assign others (pEventID), and the
''' report centre's Search for a contact report. The contacts found go to the contact list
''' (Contact/ContactList.aspx with requestFromSearch and the caller's query string, in assign mode
''' for an assignment), or their count to the report centre.
''' </summary>
Public Class ContactSearch
    Inherits System.Web.UI.Page

    Protected WithEvents pnlmain As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents panelContactSearch As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents txtcontact_name As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtcompany_name As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtjob_title As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtcontact_type As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnsearch As Global.System.Web.UI.WebControls.Button

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Search.gp_OpenSearchPage(Me, "Contact")
    End Sub

    Protected Sub btnsearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnsearch.Click
        ' The list reads what the caller handed here. A name given twice passes its first value: the
        ' event's link names pEventID once more inside its unencoded headerPage.
        Dim lsList As String = "../Contact/ContactList.aspx?requestFromSearch=true"
        For Each key As String In Request.QueryString.AllKeys.Where(Function(k) k IsNot Nothing)
            lsList &= "&" & key & "=" & Server.UrlEncode(Request.QueryString.GetValues(key)(0))
        Next
        ' The event hands only its id: its contacts are assigned from the list as the project's are.
        If Request.QueryString("pEventID") IsNot Nothing AndAlso Request.QueryString("AssignContact") Is Nothing Then
            lsList &= "&AssignContact=y"
        End If
        Search.gp_SearchToList(Me, "Contact", ContactList.gs_SQL, "contact", "", "", New String() {}, lsList)
    End Sub
End Class
