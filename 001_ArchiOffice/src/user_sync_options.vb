' Deletes one user's sync record from one of three tables chosen by SyncRecordType. It uses its
' own SqlConnection, built from SQLNative's connection string, rather than the session connection.
' The result is the number of rows removed, or 0 on any exception.
Imports System.Data.SqlClient

Partial Public Class user_sync_options
    Public Enum SyncRecordType
        Contact
        [Event]
        Email
    End Enum

    Public Shared Function gf_DeleteUserSyncRecord(stype As SyncRecordType, userid As Guid, recordid As String, sync_id_outlook As String) As Integer
        Try
            Using conn As New SqlConnection(New SQLNative().ConnectionString)
                If conn.State = ConnectionState.Closed Then conn.Open()
                Dim cmd As New SqlCommand()
                cmd = conn.CreateCommand()
                Dim lTable As String = "user_sync_contact"
                Dim lsyncrecord As SyncRecordType

                lsyncrecord = stype
                Select Case lsyncrecord
                    Case SyncRecordType.Event : lTable = "user_sync_event"
                    Case SyncRecordType.Email : lTable = "User_Sync_Email"
                End Select

                ' The id column follows the table: user_sync_event uses event_id with an Int
                ' parameter, and the other tables use contact_id or email_id with a Guid. For
                ' example, Event with "42" deletes from user_sync_event where event_id = 42 and
                ' user_id matches.
                Dim listidname As String = If(lTable = "user_sync_contact", "contact_id", If(lTable = "user_sync_event", "event_id", "email_id"))

                With cmd
                    .CommandText = "delete from " & lTable & " where " & listidname & "=@" & listidname & " and user_id=@userid"
                    .CommandType = CommandType.Text
                    .Transaction = Nothing
                End With
                If stype = SyncRecordType.Event Then
                    cmd.Parameters.Add(New SqlParameter("@" & listidname, SqlDbType.[Int])).Value = [Integer].Parse(recordid)
                Else
                    cmd.Parameters.Add(New SqlParameter("@" & listidname, SqlDbType.UniqueIdentifier)).Value = Guid.Parse(recordid)
                End If
                cmd.Parameters.Add(New SqlParameter("@userid", SqlDbType.UniqueIdentifier)).Value = userid
                Return cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            ' A recordid that does not parse, a connection failure, and a missing row all return
            ' 0.
            Return 0
        End Try
    End Function

End Class
