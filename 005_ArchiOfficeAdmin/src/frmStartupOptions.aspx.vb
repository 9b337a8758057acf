''' <summary>
''' The start-up options that 001 opens through Session("strAdminPage")
''' (frmStartupOptions.aspx?ReturnURL=…&amp;ReturnPath=…): keeps where to return and 001's settings
''' file for the admin pages, and leads to a new, existing or sample data file.
''' </summary>
Public Class frmStartupOptions
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Request.QueryString("ReturnURL") IsNot Nothing Then
            Session("strRequestReturnURL") = Request.QueryString("ReturnURL")
        End If
        If Request.QueryString("ReturnPath") IsNot Nothing Then
            Session("gs_SettingPath") = Request.QueryString("ReturnPath") & "\Setting\AO2016Setting.ini"
        End If
    End Sub

End Class
