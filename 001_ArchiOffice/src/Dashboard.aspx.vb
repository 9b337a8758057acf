' Dashboard page whose link buttons send the user to the contact, calendar, time-and-expense and
' project pages. Every link except LinkButton4 is routed through one shared click handler, which
' picks the target page by the clicked control's ID and redirects to it with query-string
' parameters. LinkButton4 is handled separately and hands its work to Project.gp_AddNewProject.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Data.SqlClient
Imports System.Security.Cryptography

Partial Public Class Dashboard
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents info As System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Hidden fields are rendered into the form, so their values reach client script and come back
    ''' on each postback.
    ''' </summary>
    Protected WithEvents CrDecimalSeperator As System.Web.UI.WebControls.HiddenField
    Protected WithEvents CrGroupSeperator As System.Web.UI.WebControls.HiddenField
    Protected WithEvents crTestValue As System.Web.UI.WebControls.HiddenField
    Protected WithEvents CrSymbol As System.Web.UI.WebControls.HiddenField
    Protected WithEvents AODateFormat As System.Web.UI.WebControls.HiddenField

    Dim sqlNative As SQLNative
    Dim f_dt As DataTable = Nothing
    Dim f_sql As String = ""
    Dim strWhereClause As String

    ''' <summary>
    ''' The widgets' New, List and Find links open the new-record page, the list and the search page
    ''' of their records (the projects' New makes the project first).
    ''' </summary>
    Private Sub lnk_Widget_Click(sender As Object, e As EventArgs) Handles LinkButton1.Click, LinkButton3.Click, LinkButton2.Click,
            lnk_NewAppointment.Click, lnk_ListAppointment.Click, lnk_FindAppointment.Click, lnk_NewTE.Click, lnk_FindTE.Click,
            LinkButton6.Click, LinkButton5.Click, lnk_NewToDo.Click, lnk_ListToDo.Click, lnk_FindToDo.Click
        ' The cast assumes every sender wired to this handler is a LinkButton. An ID with no
        ' matching Case does nothing, and the postback finishes normally. Response.Redirect(url)
        ' ends the response, so nothing runs after a matching Case.
        Select Case CType(sender, LinkButton).ID
            Case "LinkButton1" : Response.Redirect("../Contact/ContactEdit.aspx?Page=Contact")
            Case "LinkButton3" : Response.Redirect("../Contact/ContactList.aspx?Page=Contact")
            Case "LinkButton2" : Response.Redirect("../Search/ContactSearch.aspx?Page=Contact")
            Case "lnk_NewAppointment" : Response.Redirect("../Cal/CalendarDetailView.aspx?Page=Calendar&SelectedTab=EventDetails&pEventType=Appointment")
            ' "%20" is an encoded space, so the receiving page reads pEventType as "To Do".
            Case "lnk_NewToDo" : Response.Redirect("../Cal/CalendarDetailView.aspx?Page=Calendar&SelectedTab=EventDetails&pEventType=To%20Do")
            ' Appointment and to-do links share their list and search pages, so paired IDs share
            ' one Case.
            Case "lnk_ListAppointment", "lnk_ListToDo" : Response.Redirect("../Cal/EventList.aspx?Page=Calendar")
            Case "lnk_FindAppointment", "lnk_FindToDo" : Response.Redirect("../Cal/CalendarEventSearch.aspx?Page=Calendar")
            Case "lnk_NewTE" : Response.Redirect("../TimeExpense/TimeAndExpense.aspx?Page=Time&destinationpage=TEDetail")
            Case "lnk_FindTE" : Response.Redirect("../TimeExpense/TimeSearch.aspx?Page=Time")
            Case "LinkButton6" : Response.Redirect("../Project/ProjectList.aspx?ListType=List&Page=Project")
            Case "LinkButton5" : Response.Redirect("../Search/ProjectSearch.aspx?Page=Project&requestFrom=../Project/ProjectDetailView.aspx&cancel=detailstab")
        End Select
    End Sub

    Private Sub LinkButton4_Click(sender As Object, e As EventArgs) Handles LinkButton4.Click
        ' LinkButton4 is left out of the shared handler because it starts an action rather than a
        ' plain redirect.
        Project.gp_AddNewProject()
    End Sub

End Class
