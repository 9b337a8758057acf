''' <summary>
''' The sync helper's calls to Ajax/AOAjax.ashx (the actions of the Mac sync: synced items, deleted items).
''' </summary>
Public Class SyncTests

    Const AdminId As String = "c1a5e2d4-3b6f-4a87-8d19-6e0f2b4c7a15"

    <Fact>
    Public Sub ClearingTheDeletedEventsLeavesOtherUsersAndTypesAlone()
        Dim mine = Guid.NewGuid(), contact = Guid.NewGuid(), other = Guid.NewGuid()
        Const row As String = "INSERT INTO sync_deleted_items (sync_deleted_item_id, user_id, item_type, ol_client_id) VALUES (@p0, @p1, @p2, 1)"
        Exec(row, mine, New Guid(AdminId), "Event")
        Exec(row, contact, New Guid(AdminId), "Contact")
        Exec(row, other, Guid.NewGuid(), "Event")
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Ajax/AOAjax.ashx?action=CLEARDELETEDITEMS&type=Events&syncApp=iCal")
        Const left As String = "SELECT COUNT(*) FROM sync_deleted_items WHERE sync_deleted_item_id=@p0"
        Assert.Equal(0, CInt(Exec(left, mine)))
        Assert.Equal(1, CInt(Exec(left, contact)))
        Assert.Equal(1, CInt(Exec(left, other)))
    End Sub

    <Fact>
    Public Sub AnEventSyncedWithATwentyFourHourTimeIsSaved()
        Dim name = Unique("Site visit")
        Dim user As New WebUser()
        user.LogIn()
        ' ID, SyncID, ..., Subject (9), StartDate (10), EndDate (11), Duration, Body, FullDay, Attendees
        Dim row = String.Join("|<|", {"0", name, "", "", "", "", "", "", "", name, "12/17/2026 13:05:00", "12/17/2026 14:05:00", "60", "", "0", ""})
        Dim sent = user.Client.PostAsync(WebBase & "/Ajax/AOAjax.ashx?action=FINALIZESYNC&type=Events&syncApp=iCal", New Net.Http.StringContent("ID,SyncID,Subject|^|" & row)).Result
        Assert.True(sent.IsSuccessStatusCode)
        Assert.Equal(New Date(2026, 12, 17, 13, 5, 0), Exec("SELECT start_datetime FROM event WHERE name=@p0", name))
    End Sub

End Class
