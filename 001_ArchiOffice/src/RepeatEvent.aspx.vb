Imports System.Data.SqlClient

''' <summary>
''' The event's repeat window (Cal/RepeatEvent.aspx), opened by the repeat link of EventDetails with
''' the event, its date and times, and its series (event_recurrence_id) when it has one: the event
''' repeats every so many days for a number of occurrences. An event already in a series shows the
''' series' pattern.
''' </summary>
Partial Public Class RepeatEvent
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Days between occurrences; with txtOccurrences it is read back from event_recurrence when the
    ''' window opens on an existing series.
    ''' </summary>
    Protected WithEvents txtFrequency As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtOccurrences As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.Button
    Protected WithEvents lblMessage As Global.System.Web.UI.WebControls.Label

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The stored ID must match the current session; otherwise the timeout message is written
        ' and Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' Runs only on first load and only when a series id came with the request: the series'
        ' pattern is shown and the save button is hidden, so an event already in a series is not
        ' repeated again here.
        If Not IsPostBack AndAlso Request.QueryString("pRecurrenceID") & "" <> "" Then
            Dim cmd As New SqlCommand("SELECT frequency, number_of_occurrences FROM event_recurrence WHERE event_recurrence_id = @id")
            cmd.Parameters.AddWithValue("@id", Request.QueryString("pRecurrenceID"))
            Dim dt As DataTable = TypeHelper.gf_GetDataTable(cmd)
            If dt.Rows.Count > 0 Then
                txtFrequency.Text = dt.Rows(0)("frequency") & ""
                txtOccurrences.Text = dt.Rows(0)("number_of_occurrences") & ""
            End If
            cmdSave.Visible = False
        End If
    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim liFrequency, liOccurrences As Integer
        ' Both boxes must parse as whole numbers, with at least one day between occurrences and at
        ' least two occurrences; for example 7 and 1 are refused with the message and nothing is
        ' saved.
        If Not Integer.TryParse(txtFrequency.Text, liFrequency) OrElse liFrequency < 1 OrElse Not Integer.TryParse(txtOccurrences.Text, liOccurrences) OrElse liOccurrences < 2 Then
            lblMessage.Text = "Enter the days between occurrences and the number of occurrences (2 or more)."
            Exit Sub
        End If
        Dim objEvents As New clsEvents
        Dim lsRecurrenceID As String = ""
        If objEvents.InsertRecurrenceEntry("Daily", liFrequency.ToString(), "", "", "", Request.QueryString("pDate") & "", "", CStr(OccurrenceType.EndAfter), liOccurrences.ToString(), "", lsRecurrenceID, Request.QueryString("pStartTime") & "", Request.QueryString("pEndTime") & "") Then
            ' The count passed is one less than the number entered, so 5 entered asks for 4, and
            ' occurrences are generated only when the series row was inserted.
            objEvents.GenerateEventOcurrences2(CInt(Request.QueryString("pEventID")), lsRecurrenceID, liOccurrences - 1, liFrequency, OccurrenceType.EndAfter, "", "")
        End If
        ' Registered whether or not the insert succeeded: the opener reloads and the window
        ' closes.
        ClientScript.RegisterStartupScript(GetType(RepeatEvent), "close", "<script language=Javascript> window.opener.location.reload(); window.close(); </script>")
    End Sub
End Class
