''' <summary>
''' The preferences container (Preference/Preference.aspx): it holds the links to the preference
''' frames and sets the Session values that the Users frames read: "AccessPreferences" and the
''' first selected user "gridUser_SelectedUserID" (the signed-in user).
''' </summary>
Public Class Preference
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        If Session("gridUser_SelectedUserID") Is Nothing Then Session("gridUser_SelectedUserID") = Session("gs_user_id")
        Session("AccessPreferences") = Security.gf_GetOneSecurity(Security.SecModules.System, Security.SystemPrivilege.preferences.ToString())
    End Sub

End Class
