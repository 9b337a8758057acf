Imports System.Data.SqlClient
Imports ArchiOffice.AOCulture

''' <summary>
''' Shows one calendar event's detail page and handles deleting that event or its whole recurring
''' series. Page_Load reads the event ID and tab from the query string, looks up the event's
''' recurrence ID, and sets hidden fields for client script. It also stores permission flags in
''' hidden fields. Both delete handlers share the session value "EventListIDs", a "|."-separated
''' list of event IDs used for next/previous browsing. Before deleting, they put a "#" marker in
''' that list where the deleted IDs were. fp_GetNextEID then reads the marker to choose the event to
''' redirect to. Delete rights come from the "CalenderSec" session value through fp_CanDelete.
''' </summary>
Public Class CalendarDetailView
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        ' A session whose stored ID differs from the current session ID gets the timeout message,
        ' and the response ends here.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False

            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()

        End If

        Call gf_SetUserPageView(Me, Security.SecModules.Calendar)

        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        Dim value As String


        ' A SelectedTab parameter means a specific event was requested. Without it the page opens
        ' on the Calendar tab, and hdnEventId keeps whatever value it already had.
        value = Request.QueryString("SelectedTab")
        If value IsNot Nothing Then
            hdnSelectedTab.Value = value

            If Not Request.QueryString("pEventID") Is Nothing Then
                hdnEventId.Value = Request.QueryString("pEventID").ToString
            Else
                hdnEventId.Value = ""
            End If
            If Not Request.QueryString("pEventType") Is Nothing Then
                hdnEventType.Value = Request.QueryString("pEventType").ToString
            Else
                hdnEventType.Value = ""
            End If

            ' A missing or non-numeric pEventID becomes "event_id = NULL" through fp_SqlNumber,
            ' which matches no row under standard SQL comparison. The recurrence ID stored in
            ' hdnRepeating is the value cmdPnlDeletewholeSeries_Click later uses to find the
            ' series.
            Dim varEventId As String = gf_ExecuteQueryScalar("SELECT event_recurrence_id FROM event WHERE event_id = " & fp_SqlNumber(hdnEventId.Value) & ";", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            hdnRepeating.Value = varEventId
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "key", "selectTab();", True)
        Else
            hdnSelectedTab.Value = "Calendar"
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "key", "selectTab();", True)
        End If
        hdncurrentID.Value = hdnEventId.Value
        '' for next previous:
        If Not Session("EventListIDs") Is Nothing Then
            hdnIDcollection.Value = Session("EventListIDs")
        Else
            hdnIDcollection.Value = hdnEventId.Value
            Session("EventListIDs") = hdnEventId.Value
        End If
        If Not Page.IsPostBack Then
            ''deletevalue
            hdnuserid.Value = gf_ExecuteQueryScalar("select created_by_id from event WHERE event_id = " & fp_SqlNumber(hdnEventId.Value) & ";", clsEvents.Connection)
            ' The security string is fetched once and cached in the session. fp_CanDelete caches
            ' it the same way.
            If IsNothing(Session("CalenderSec")) Then
                Session("CalenderSec") = Security.gf_getSecurity(Security.SecModules.Calendar)
            End If
            ' Character 1 governs deleting your own events and character 2 deleting other users'
            ' events, where "0" means denied. A flag is "false" only when that right is denied and
            ' the ownership matches. So for an event someone else created, hdndeleteEvent is
            ' always "true", and the client must check the flag that matches ownership.
            If Session("CalenderSec")(1) = "0" And hdnuserid.Value = Session("gs_user_id").ToString Then
                hdndeleteEvent.Value = "false"
            Else
                hdndeleteEvent.Value = "true"
            End If
            If Session("CalenderSec")(2) = "0" And hdnuserid.Value <> Session("gs_user_id").ToString Then
                hdndeleteEventothers.Value = "false"
            Else
                hdndeleteEventothers.Value = "true"
            End If

            ''editvalue
            If Session("CalenderSec")(5) = "0" And hdnuserid.Value = Session("gs_user_id").ToString Then
                hdnEditEvent.Value = "false"
            Else
                hdnEditEvent.Value = "true"
            End If
            If Session("CalenderSec")(6) = "0" And hdnuserid.Value <> Session("gs_user_id").ToString Then
                hdnEditEventOthers.Value = "false"
            Else
                hdnEditEventOthers.Value = "true"
            End If
        End If
    End Sub
    Protected Sub cmdPnlDeleteCurrentEvent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPnlDeleteCurrentEvent.Click
        ' Nothing is deleted unless the creator passes fp_CanDelete. A missing creator ID becomes
        ' "" through the & "".
        If Not fp_CanDelete(gf_ExecuteQueryScalar("select created_by_id from event WHERE event_id = " & fp_SqlNumber(hdnEventId.Value) & ";", clsEvents.Connection) & "") Then
            Exit Sub
        End If
        'call add_in deleted_if required
        Call gpAddIn_sync_deleted_items(hdnEventId.Value, False, "", False, False)

        Dim eventList As String = Session("EventListIDs").ToString
        ' The deleted ID is replaced by "#" while keeping one separator on each side. For list
        ' "5|.7|.9", deleting 5 gives "#7|.9", deleting 7 gives "5|.#9", and deleting 9 gives
        ' "5|.7#". A one-item list such as "7" matches no branch, so it gets no marker.
        If eventList.StartsWith(hdnEventId.Value & "|.") Then
            Session("EventListIDs") = "#" & eventList.Substring((hdnEventId.Value & "|.").Length)
        ElseIf eventList.Contains("|." & hdnEventId.Value & "|.") Then
            Session("EventListIDs") = eventList.Replace("|." & hdnEventId.Value & "|.", "|.#")
        ElseIf eventList.EndsWith("|." & hdnEventId.Value) Then
            Session("EventListIDs") = eventList.Substring(0, eventList.Length - ("|." & hdnEventId.Value).Length) & "#"
        End If

        ' Trims a trailing "|." so the list never ends with an empty entry.
        If Session("EventListIDs").ToString.EndsWith("|.") Then
            Session("EventListIDs") = Session("EventListIDs").ToString.Substring(0, Session("EventListIDs").ToString.Length - 2)
        End If
        hdnIDcollection.Value = Session("EventListIDs")

        ''delete current item from event and attendee:
        gf_ExecuteQuery(clsEvents.Connection, ("delete from event where event_id=" & fp_SqlNumber(hdnEventId.Value) & ""))
        gf_ExecuteQuery(clsEvents.Connection(), ("delete from event_attendee where event_id=" & fp_SqlNumber(hdnEventId.Value) & ""))
        gf_ExecuteQuery(clsEvents.Connection(), ("delete from [event_document] where [event_id]=" & fp_SqlNumber(hdnEventId.Value) & ""))

        gf_ExecuteQuery(clsEvents.Connection(), ("DELETE FROM user_sync_event WHERE Event_id=" & fp_SqlNumber(hdnEventId.Value) & ""))
        ' The next ID must be read before the redirect, because fp_GetNextEID also removes the "#"
        ' marker from the session list.
        Dim value As String = fp_GetNextEID()
        hdnEventId.Value = ""
        hdnRepeating.Value = ""
        If value = "" Then
            Response.Redirect("~/cal/CalendarDetailView.aspx?Page=Calendar&SelectedTab=EventDetails")
        Else
            Response.Redirect("~/cal/CalendarDetailView.aspx?Page=Calendar&pEventID=" & value & "&SelectedTab=EventDetails")
        End If
    End Sub
    ''' <summary>
    ''' Returns the event to show after a delete. The result is the ID right after the "#" marker,
    ''' or the last remaining ID when the marker ends the list, or "" when the list had only the
    ''' marker or no marker at all. In every case except an unmarked list, the marker is removed
    ''' from the session and from hdnIDcollection.
    ''' </summary>
    Function fp_GetNextEID() As String
        Dim value As String = ""
        Try

            If (Session("EventListIDs") & "").Contains("#") = True Then
                Dim result As String = Session("EventListIDs").ToString
                If Session("EventListIDs").ToString = "#" Then
                    value = ""
                    Session("EventListIDs") = ""
                    hdnIDcollection.Value = ""
                Else
                    ' A marker at the end means the last entry was deleted. The new last entry is
                    ' returned, so "5|.7#" becomes "5|.7" and returns "7".
                    If Session("EventListIDs").ToString.EndsWith("#") Then
                        Session("EventListIDs") = Session("EventListIDs").ToString.Replace("#", "")
                        hdnIDcollection.Value = hdnIDcollection.Value.ToString.Replace("#", "")
                        If Session("EventListIDs").ToString.Contains("|.") Then
                            Dim parts = Session("EventListIDs").ToString.Replace("|.", "|").Split("|"c)
                            value = parts(parts.Length - 1)
                        Else
                            value = Session("EventListIDs")
                        End If
                    Else
                        ' For "5|.#9" the text after the marker is "9", which is returned, and the
                        ' list becomes "5|.9". For "#7|.9" the result is "7".
                        result = Session("EventListIDs").ToString.Substring(Session("EventListIDs").ToString.IndexOf("#") + "#".Length)
                        If result.Contains("|.") Then
                            value = result.Substring(0, result.IndexOf("|."))
                        Else
                            value = result
                        End If

                        Session("EventListIDs") = Session("EventListIDs").ToString.Replace("#", "")
                        hdnIDcollection.Value = hdnIDcollection.Value.ToString.Replace("#", "")
                    End If
                End If
            End If
            Return value

        Catch ex As Exception

        End Try
        Return value

    End Function

    Protected Sub cmdPnlDeletewholeSeries_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPnlDeletewholeSeries.Click
        ' Every distinct creator in the series must pass fp_CanDelete. One failure stops the whole
        ' delete before any row is removed.
        For Each creator As DataRow In gf_GetDataTable2(clsEvents.Connection, "select DISTINCT created_by_id from event WHERE event_recurrence_id = '" & hdnRepeating.Value.Replace("'", "''") & "';").Rows
            If Not fp_CanDelete(creator(0).ToString) Then
                Exit Sub
            End If
        Next
        'call add_in deleted_if required
        Call gpAddIn_sync_deleted_items(hdnRepeating.Value, True, "", False, False)
        Dim query As String
        ' Joins all event IDs of the series with "|.". For example, IDs 3, 4 and 5 give "3|.4|.5".
        ' The query has no ORDER BY.
        query = "DECLARE @AOVar2 VARCHAR(8000) " &
            "SELECT @AOVar2 = COALESCE(COALESCE(@AOVar2 + '|.', '') + convert(varchar, event_id), @AOVar2) " &
            "FROM event WHERE event_recurrence_id='" & hdnRepeating.Value.Replace("'", "''") & "' " &
            "SELECT @AOVar2;"
        Dim idstring As String
        idstring = gf_ExecuteQueryScalar(query, clsEvents.Connection)
        ' The series IDs are marked as one run in the session list, using the same three cases as
        ' the single delete. The list is changed only when it contains exactly that joined text as
        ' a contiguous block.
        If idstring <> "" Then
            Dim eventList As String = Session("EventListIDs").ToString
            If eventList.StartsWith(idstring & "|.") Then
                Session("EventListIDs") = "#" & eventList.Substring((idstring & "|.").Length)
            ElseIf eventList.Contains("|." & idstring & "|.") Then
                Session("EventListIDs") = eventList.Replace("|." & idstring & "|.", "|.#")
            ElseIf eventList.EndsWith("|." & idstring) Then
                Session("EventListIDs") = eventList.Substring(0, eventList.Length - ("|." & idstring).Length) & "#"
            End If

            If Session("EventListIDs").ToString.EndsWith("|.") Then
                Session("EventListIDs") = Session("EventListIDs").ToString.Substring(0, Session("EventListIDs").ToString.Length - 2)
            End If
            hdnIDcollection.Value = Session("EventListIDs")
        End If
        ''for sync deletion

        gf_ExecuteQuery(clsEvents.Connection, ("DELETE FROM user_sync_event where event_id in " &
                                                          "(select event_id from event where event_recurrence_id='" & hdnRepeating.Value.Replace("'", "''") & "')"))

        gf_ExecuteQuery(clsEvents.Connection, ("delete from event_attendee where event_id IN " &
                                                               "(select event_id from event where event_recurrence_id='" & hdnRepeating.Value.Replace("'", "''") & "')"))
        gf_ExecuteQuery(clsEvents.Connection, ("delete from [event_document] where event_id IN " &
                                                               "(select event_id from event where event_recurrence_id='" & hdnRepeating.Value.Replace("'", "''") & "')"))
        ''delete all event with same recurrence id(whole series):
        gf_ExecuteQuery(clsEvents.Connection, ("delete from event where event_recurrence_id = '" & hdnRepeating.Value.Replace("'", "''") & "'"))
        ' The recurrence row goes last, after every event that uses it.
        gf_ExecuteQuery(clsEvents.Connection, ("delete from event_recurrence where event_recurrence_id = '" & hdnRepeating.Value.Replace("'", "''") & "'"))
        Dim value As String = fp_GetNextEID()

        hdnEventId.Value = ""
        hdnRepeating.Value = ""
        If value = "" Then
            Response.Redirect("~/cal/CalendarDetailView.aspx?Page=Calendar&SelectedTab=EventDetails")
        Else
            Response.Redirect("~/cal/CalendarDetailView.aspx?Page=Calendar&pEventID=" & value & "&SelectedTab=EventDetails")
        End If
    End Sub

    'New: the event tab with no event, as after the last event of the list is deleted
    Protected Sub LnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkNew.Click
        ' Opens the event tab with no event ID, the same target the delete handlers use when no
        ' next event is left.
        Response.Redirect("~/cal/CalendarDetailView.aspx?Page=Calendar&SelectedTab=EventDetails")
    End Sub

    'My list: the event list, kept as the calendar's saved view (AOCulture.gf_SetUserPageView opens MyList there)
    Protected Sub lnkMyList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkMyList.Click
        AOCulture.gf_SaveUserPageView(Me, Security.SecModules.Calendar, "MyList", "")
        Response.Redirect("~/Cal/EventList.aspx?Page=Calendar")
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Returning false stops the link's own postback, so clicking it only shows the client-side
        ' confirmation dialog.
        lnkDelete.Attributes.Add("onclick", "javascript:ShowConfirmationDialog(); return false;")
    End Sub

    Private Function fp_CanDelete(ByVal createdById As String) As Boolean
        If IsNothing(Session("CalenderSec")) Then
            Session("CalenderSec") = Security.gf_getSecurity(Security.SecModules.Calendar)
        End If
        ' An event created by the current user is checked against character 1 of the security
        ' string. Any other creator, including an empty ID, is checked against character 2.
        If createdById = Session("gs_user_id").ToString Then
            Return Session("CalenderSec")(1) <> "0"
        End If
        Return Session("CalenderSec")(2) <> "0"
    End Function

    ''' <summary>
    ''' Puts only a parsed integer into SQL text. For example, "42" returns "42", while "", "abc" or
    ''' a value beyond the Long range returns "NULL".
    ''' </summary>
    Private Function fp_SqlNumber(ByVal value As String) As String
        Dim number As Long
        If Long.TryParse(value, number) Then
            Return number.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If
        Return "NULL"
    End Function
End Class
