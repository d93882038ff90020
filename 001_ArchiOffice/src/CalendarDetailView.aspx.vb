Imports System.Web
Imports System.Web.UI
Imports JS = LorleNia.JS
Imports DE = ArchiOffice.DateEnhancements

Partial Public Class CalendarDetailView
    Inherits System.Web.UI.Page
        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            ' A session whose stored "ID" differs from the current SessionID is treated as
            ' expired: the timeout message is written and Response.End stops the request, so
            ' nothing below runs for it.
            If ((Session("ID") <> Session.SessionID)) Then
                Page.MaintainScrollPositionOnPostBack = False
                gp_DisplaySessionTimeOutMessage()

                Response.Write(gs_SessionExpireMessageRoot)
                Response.End()
            End If

            AOCulture.gf_SetUserPageView(Me, LorleNia.Security.SecModules.Calendar)

            JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
            JS.RegisterHiddenField("hdnMode", gs_ProductMode)

            ' When SelectedTab is in the query string, the event id and type come from the query
            ' string, and missing values become empty strings. Otherwise the hidden fields keep
            ' the values posted back with the form.
            Dim clickedSelectedTab As String = Request.QueryString("SelectedTab")

            If clickedSelectedTab IsNot Nothing Then
                hdnSelectedTab.Value = clickedSelectedTab
                If Request.QueryString("pEventID") IsNot Nothing Then
                    hdnEventId.Value = Request.QueryString("pEventID").ToString()
                Else
                    hdnEventId.Value = ""
                End If

                If Not Request.QueryString("pEventType") Is Nothing Then
                    hdnEventType.Value = Request.QueryString("pEventType").ToString()
                Else
                    hdnEventType.Value = ""
                End If

                ' hdnRepeating gets the recurrence id of the current event, which the series
                ' delete later uses as its key. fp_SqlId turns an empty or non-numeric id into
                ' NULL, so only digits reach the SQL text.
                hdnRepeating.Value = mdlData.gf_ExecuteQueryScalar("SELECT event_recurrence_id FROM event WHERE event_id = " & fp_SqlId(Me.hdnEventId.Value) & ";", HttpContext.Current.Session("cnGlobal"))
                ' Both branches register the same script key "key", so selectTab runs once on the
                ' client whichever tab is chosen.
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "key", "selectTab()", True)
            Else
                hdnSelectedTab.Value = "Calendar"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "key", "selectTab()", True)
            End If
            hdncurrentID.Value = hdnEventId.Value
            ' EventListIDs holds the browsable event ids joined by "|.", for example "5|.7|.9".
            ' When the session has none, the list is seeded with the current id alone.
            If Not Session("EventListIDs") Is Nothing Then
                hdnIDcollection.Value = Session("EventListIDs")
            Else
                hdnIDcollection.Value = hdnEventId.Value
                Session("EventListIDs") = hdnEventId.Value
            End If
            ' The permission flags are worked out only on the first load. CalenderSec is cached in
            ' the session, so later postbacks and fp_CanDeleteEvent read the same security array.
            If Not Page.IsPostBack Then
                hdnuserid.Value = mdlData.gf_ExecuteQueryScalar("select created_by_id from event WHERE event_id = " & fp_SqlId(Me.hdnEventId.Value) & ";", clsEvents.Connection)
                If Session("CalenderSec") Is Nothing Then Session("CalenderSec") = gf_getSecurity(LorleNia.Security.SecModules.Calendar)

                ' Position 1 is the right to delete one's own events. "false" results only when
                ' that right is "0" and the current user created the event. For someone else's
                ' event this flag stays "true", and hdndeleteEventothers decides instead.
                If Session("CalenderSec")(1) = "0" And hdnuserid.Value = Session("gs_user_id").ToString Then
                    hdndeleteEvent.Value = "false"
                Else
                    hdndeleteEvent.Value = "true"
                End If

                ' Position 2 works the same way for events created by other users. Example:
                ' sec(2)="0", creator 12 and user 30 gives "false".
                If Session("CalenderSec")(2) = "0" And hdnuserid.Value <> Session("gs_user_id").ToString Then
                    hdndeleteEventothers.Value = "false"
                Else
                    hdndeleteEventothers.Value = "true"
                End If

                ' Positions 5 and 6 mirror the delete rule for editing own and others' events.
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

        ''' <summary>
        ''' Example: "42" becomes "42", while "", "4x" or an overflowing value becomes "NULL", so
        ''' the SQL text never carries anything but a number or NULL.
        ''' </summary>
        Private Function fp_SqlId(ByVal value As String) As String
            Dim id As Long
            If Long.TryParse(value, id) Then Return id.ToString()
            Return "NULL"
        End Function

        ''' <summary>
        ''' Single quotes are doubled, so "O'Hare" becomes "O''Hare". Concatenating with "" turns
        ''' Nothing into an empty string.
        ''' </summary>
        Private Function fp_SqlText(ByVal value As String) As String
            Return (value & "").Replace("'", "''")
        End Function

        ''' <summary>
        ''' The rule of the page's delete flags, with the creator read from the event row whose
        ''' column has the value: own events need the delete right, others' events the delete-all right.
        ''' </summary>
        Private Function fp_CanDeleteEvent(ByVal column As String, ByVal value As Object) As Boolean
            Dim isCreator As Boolean = LorleNia.Security.gf_IsCreator("event", column, value)
            ' Example: sec(1)="0" for the creator makes the first term true, so the result is
            ' False and the click handler exits before touching any data.
            Return Not ((Session("CalenderSec")(1) = "0" And isCreator) Or (Session("CalenderSec")(2) = "0" And Not isCreator))
        End Function

        Protected Sub cmdPnlDeleteCurrentEvent_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPnlDeleteCurrentEvent.Click
            Dim result As String
            Dim eventId As Long
            ' A failed parse leaves eventId at 0, and that 0 is what the creator check receives.
            Long.TryParse(hdnEventId.Value, eventId)
            If Not fp_CanDeleteEvent("event_id", eventId) Then Exit Sub
            ' The sync call runs while the event rows still exist, before the deletes below.
            gpAddIn_sync_deleted_items(hdnEventId.Value, False, "", False, False)

            ' The deleted id is swapped for a "#" marker that fp_GetNextEID later resolves.
            ' Deleting 7 from "5|.7|.9" gives "5|.#9", and deleting 9 gives "5|.7#". A one-item
            ' list such as "5" matches neither branch, so no marker is set and the next id is "".
            If Session("EventListIDs").ToString.Contains(hdnEventId.Value & "|.") Then
                Session("EventListIDs") = Session("EventListIDs").ToString.Replace(hdnEventId.Value & "|.", "#")
            ElseIf Session("EventListIDs").ToString.EndsWith("|." & hdnEventId.Value) Then
                Session("EventListIDs") = Session("EventListIDs").ToString.Replace("|." & hdnEventId.Value, "#")
            End If
            ' If the list is left ending in a bare separator, its two characters are cut off.
            If Session("EventListIDs").ToString.EndsWith("|.") Then
                Session("EventListIDs") = Session("EventListIDs").ToString.Substring(0, Session("EventListIDs").ToString.Length - 2)
            End If
            hdnIDcollection.Value = Session("EventListIDs")

            ' The event row, attendees, documents and sync rows are each deleted by id. fp_SqlId
            ' keeps an empty id as NULL in the statement.
            gf_ExecuteQuery(clsEvents.Connection, "delete from event where event_id=" & fp_SqlId(hdnEventId.Value) & "")

            gf_ExecuteQuery(clsEvents.Connection, "delete from event_attendee where event_id=" & fp_SqlId(hdnEventId.Value) & "")

            gf_ExecuteQuery(clsEvents.Connection, "delete from [event_document] where [event_id]=" & fp_SqlId(hdnEventId.Value) & "")

            gf_ExecuteQuery(clsEvents.Connection, "DELETE FROM user_sync_event WHERE Event_id=" & fp_SqlId(hdnEventId.Value) & "")
            result = fp_GetNextEID()
            ' The id fields are cleared before the redirect, which reloads the page with the
            ' neighbouring event or with no event.
            hdnEventId.Value = ""
            hdnRepeating.Value = ""

            If result = "" Then
                Response.Redirect("~/cal/CalendarDetailView.aspx?Page=Calendar&SelectedTab=EventDetails")
            Else
                Response.Redirect("~/cal/CalendarDetailView.aspx?Page=Calendar&pEventID=" & result & "&SelectedTab=EventDetails")
            End If

        End Sub

        ''' <summary>
        ''' The "#" left by a delete handler is resolved into the id to show next, and the marker is
        ''' removed from both the session list and hdnIDcollection. A list without "#" returns "".
        ''' Any exception is swallowed, and whatever result was set so far is returned.
        ''' </summary>
        Function fp_GetNextEID() As String
            Dim result As String = ""
            Dim origstring As String
            Dim myStringArray() As String
            Try
                If CStr(Session("EventListIDs") & "").Contains("#") = True Then
                    origstring = Session("EventListIDs").ToString
                    ' The marker alone means the list held only deleted ids, so the list is
                    ' emptied and no next event exists.
                    If Session("EventListIDs").ToString = "#" Then
                        'last record deleted.
                        result = ""
                        Session("EventListIDs") = ""
                        hdnIDcollection.Value = ""
                    ElseIf Session("EventListIDs").ToString.EndsWith("#") Then
                        Session("EventListIDs") = Session("EventListIDs").ToString.Replace("#", "")
                        hdnIDcollection.Value = hdnIDcollection.Value.Replace("#", "")

                        If Session("EventListIDs").ToString.Contains("|.") Then
                            myStringArray = Session("EventListIDs").ToString.Replace("|.", "|").Split("|")
                            result = myStringArray(myStringArray.Length - 1)
                        Else
                            result = Session("EventListIDs")
                        End If
                    Else

                        ' A marker in the middle means the item after it is chosen. In "5|.#9" the
                        ' text after "#" is "9", so "9" is returned and the list becomes "5|.9".
                        origstring = Session("EventListIDs").ToString.Substring(Session("EventListIDs").ToString.IndexOf("#") + "#".Length)

                        If origstring.Contains("|.") Then
                            result = origstring.Substring(0, origstring.IndexOf("|."))
                        Else
                            result = origstring
                        End If
                        Session("EventListIDs") = Session("EventListIDs").ToString.Replace("#", "")
                        hdnIDcollection.Value = hdnIDcollection.Value.Replace("#", "")
                    End If
                End If

            Catch ex As Exception

            End Try
            Return result
        End Function

        Protected Sub cmdPnlDeletewholeSeries_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPnlDeletewholeSeries.Click
            Dim result As String
            ' hdnRepeating holds the recurrence id, so the creator check looks at events of the
            ' series rather than a single event id.
            If Not fp_CanDeleteEvent("event_recurrence_id", hdnRepeating.Value) Then Exit Sub
            gpAddIn_sync_deleted_items(hdnRepeating.Value, True, "", False, False)

            ' SQL Server's COALESCE concatenation joins every event id in the series with "|.", so
            ' ids 10, 11 and 12 give "10|.11|.12". The order is whatever the query returns.
            Dim member As String = "DECLARE @AOVar2 VARCHAR(8000) SELECT @AOVar2 = COALESCE(COALESCE(@AOVar2 + '|.', '') + convert(varchar, event_id), @AOVar2) FROM event WHERE event_recurrence_id='" & fp_SqlText(hdnRepeating.Value) & "' SELECT @AOVar2;"

            member = mdlData.gf_ExecuteQueryScalar(member, clsEvents.Connection)

            If member <> "" Then
                ' The series is replaced by "#" only if its ids appear together in the session
                ' list in this same order. Otherwise the list is unchanged and the next id comes
                ' out as "".
                If Session("EventListIDs").ToString.Contains(member & "|.") Then
                    Session("EventListIDs") = Session("EventListIDs").ToString.Replace(member & "|.", "#")
                ElseIf Session("EventListIDs").ToString.EndsWith("|." & member) Then
                    Session("EventListIDs") = Session("EventListIDs").ToString.Replace("|." & member, "#")
                End If

                If Session("EventListIDs").ToString.EndsWith("|.") Then
                    Session("EventListIDs") = Session("EventListIDs").ToString.Substring(0, Session("EventListIDs").ToString.Length - 2)
                End If
                hdnIDcollection.Value = Session("EventListIDs")
            End If

            ' The child rows are deleted first because each subquery finds its event ids through
            ' the event table. Deleting the events first would leave these subqueries with nothing
            ' to match.
            gf_ExecuteQuery(clsEvents.Connection, "DELETE FROM user_sync_event where event_id in (select event_id from event where event_recurrence_id='" & fp_SqlText(hdnRepeating.Value) & "')")

            gf_ExecuteQuery(clsEvents.Connection, "delete from event_attendee where event_id IN (select event_id from event where event_recurrence_id='" & fp_SqlText(hdnRepeating.Value) & "')")

            gf_ExecuteQuery(clsEvents.Connection, "delete from event_recurrence where event_recurrence_id = '" & fp_SqlText(hdnRepeating.Value) & "'")

            gf_ExecuteQuery(clsEvents.Connection, "delete from [event_document] where event_id IN (select event_id from event where event_recurrence_id='" & fp_SqlText(hdnRepeating.Value) & "')")

            ' The event rows of the series go last, after everything that looks them up.
            gf_ExecuteQuery(clsEvents.Connection, "delete from event where event_recurrence_id = '" & fp_SqlText(hdnRepeating.Value) & "'")
            result = fp_GetNextEID()
            hdnEventId.Value = ""
            hdnRepeating.Value = ""

            If result = "" Then
                Response.Redirect("~/cal/CalendarDetailView.aspx?Page=Calendar&SelectedTab=EventDetails")
            Else
                Response.Redirect("~/cal/CalendarDetailView.aspx?Page=Calendar&pEventID=" & result & "&SelectedTab=EventDetails")
            End If

        End Sub


        Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
            ' The delete link only opens the client-side confirmation dialog, and "return false"
            ' stops the link's own navigation.
            Me.lnkDelete.Attributes.Add("onclick", "javascript:ShowConfirmationDialog(); return false;")

        End Sub
    End Class
