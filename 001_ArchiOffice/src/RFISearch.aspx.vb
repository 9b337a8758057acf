''' <summary>
''' The RFI search (Search/RFISearch.aspx), which the RFI list returns to and the report centre's
''' Search opens for an RFI report. The RFIs found go to the RFI list (ListForms/RFIList.aspx with
''' requestFromSearch), or their count to the report centre.
''' </summary>
Public Class RFISearch
    Inherits System.Web.UI.Page

    Protected WithEvents pnlmain As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents panelRFISearch As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents txtproject_number_ft As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtproject_name_ft As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtcontact_id_ft As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents hdncontact_id_ft As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtrfi_number As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtdescription As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents drsdate_received As Global.ArchiOffice.DateTimeRangeSelector
    Protected WithEvents drsclc_due_date As Global.ArchiOffice.DateTimeRangeSelector
    Protected WithEvents drsdate_returned As Global.ArchiOffice.DateTimeRangeSelector
    Protected WithEvents txtcreated_by_id As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtmodified_by_id As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnsearch As Global.System.Web.UI.WebControls.Button

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        txtproject_number_ft.Attributes.Add("tablename", "project")
        txtproject_name_ft.Attributes.Add("tablename", "project")
        txtcontact_id_ft.Attributes.Add("tablename", "rfi_contact")
        txtcontact_id_ft.Attributes.Add("HiddenField", "hdncontact_id_ft")
        Search.gp_OpenSearchPage(Me, "RFI")
        If Session("ProjectSec") Is Nothing Then
            Session("ProjectSec") = Security.gf_getSecurity(Security.SecModules.Projects)
        End If
    End Sub

    Protected Sub btnsearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnsearch.Click
        ' As the RFI list's Find all: without the right to see others' RFIs, only the user's own.
        Dim lsWhere As String = String.Empty
        If Session("ProjectSec")(56) = "0" Then
            lsWhere = " Where rfi.created_by_id='" & Session("gs_user_id").ToString.Replace("'", "''") & "'"
        End If
        Search.gp_SearchToList(Me, "RFI", RFIList.gs_SQL, "rfi", RFIList.gs_JoinClaus, lsWhere, New String() {"project"},
                               "../ListForms/RFIList.aspx?requestFromSearch=true&Page=" & Server.UrlEncode(Request.QueryString("Page") & ""))
    End Sub
End Class
