' Inserts one email attachment record into the email_attachment table, using a connection and
' transaction that the caller opens and owns. gf_save copies each field of the EmailAttactmentBLL
' object into a named parameter of a single INSERT statement. Empty strings and Nothing values
' become database NULL. It returns the affected-row count from ExecuteNonQuery. Commit and
' rollback stay with the caller, so this insert can be grouped with other writes in one
' transaction.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Web
Imports System.Data.SqlClient
Imports BQTimeLock2016Netx64
Imports IO = System.IO
Imports System.Math
Imports System.Web.UI.WebControls
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.Security
Imports System.Drawing.Color


Public Class EmailAttachmentDAL
    Private Shared _cmd As SqlCommand

    ''' <summary>
    ''' Returns what ExecuteNonQuery reports, which is 1 when the single-row insert succeeds. A
    ''' failing insert, such as a duplicate key, raises an SqlException and does not return 0.
    ''' </summary>
    Public Shared Function gf_save(_emailAtchmnt As EmailAttactmentBLL, _con As SqlConnection, _trn As SqlTransaction) As Integer
        Dim _cmd As SqlCommand = _con.CreateCommand
        With _cmd
            .CommandText = "insert into email_attachment(  email_attachment_id, email_id, filepath, " & _
                "create_date, created_by_id, modified_by_id, modify_date, ol_client_id, document_id, filename_original," & _
                " filename_encoded, filename_used ) " & _
                "Values(@email_attachment_id, @email_id, @filepath, " & _
                 "@create_date, @created_by_id, @modified_by_id, @modify_date, @ol_client_id, @document_id, @filename_original, " & _
                 "@filename_encoded, @filename_used)"

            .CommandType = CommandType.Text
            ' The command must be enlisted in the caller's transaction: SqlClient throws if a
            ' command runs on a connection with a pending local transaction while its Transaction
            ' is unset.
            .Transaction = _trn

            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@email_attachment_id", SqlDbType.UniqueIdentifier)).Value = _emailAtchmnt.email_attachment_id
            .Parameters.Add(New SqlParameter("@email_id", SqlDbType.UniqueIdentifier)).Value = _emailAtchmnt.email_id
            ' String fields are written as NULL when they are Nothing or empty. After saving, a
            ' blank path and a missing one look the same.
            .Parameters.Add(New SqlParameter("@filepath", SqlDbType.VarChar)).Value = If(Not String.IsNullOrEmpty(_emailAtchmnt.filepath), _emailAtchmnt.filepath, DBNull.Value)
            ' Fields tested with IsNot Nothing are sent as DBNull only when they hold no value.
            ' Any value they do hold is written unchanged.
            .Parameters.Add(New SqlParameter("@create_date", SqlDbType.DateTime)).Value = If(_emailAtchmnt.create_date IsNot Nothing, _emailAtchmnt.create_date, DBNull.Value)
            .Parameters.Add(New SqlParameter("@created_by_id", SqlDbType.UniqueIdentifier)).Value = If(_emailAtchmnt.created_by_id IsNot Nothing, _emailAtchmnt.created_by_id, DBNull.Value)
            .Parameters.Add(New SqlParameter("@modified_by_id", SqlDbType.UniqueIdentifier)).Value = If(_emailAtchmnt.modified_by_id IsNot Nothing, _emailAtchmnt.modified_by_id, DBNull.Value)
            .Parameters.Add(New SqlParameter("@modify_date", SqlDbType.DateTime)).Value = If(_emailAtchmnt.modify_date IsNot Nothing, _emailAtchmnt.modify_date, DBNull.Value)

            ' ol_client_id is bound directly with no NULL mapping, so its current value is always
            ' written.
            .Parameters.Add(New SqlParameter("@ol_client_id", SqlDbType.Int)).Value = _emailAtchmnt.ol_client_id
            .Parameters.Add(New SqlParameter("@document_id", SqlDbType.UniqueIdentifier)).Value = If(_emailAtchmnt.document_id IsNot Nothing, _emailAtchmnt.document_id, DBNull.Value)
            .Parameters.Add(New SqlParameter("@filename_original", SqlDbType.VarChar)).Value = If(Not String.IsNullOrEmpty(_emailAtchmnt.filename_original), _emailAtchmnt.filename_original, DBNull.Value)
            .Parameters.Add(New SqlParameter("@filename_encoded", SqlDbType.VarChar)).Value = If(Not String.IsNullOrEmpty(_emailAtchmnt.filename_encoded), _emailAtchmnt.filename_encoded, DBNull.Value)
            .Parameters.Add(New SqlParameter("@filename_used", SqlDbType.VarChar)).Value = If(Not String.IsNullOrEmpty(_emailAtchmnt.filename_used), _emailAtchmnt.filename_used, DBNull.Value)

        End With
        Return _cmd.ExecuteNonQuery

    End Function
End Class
