' Writes email records to the email table, using a connection and transaction supplied by the
' caller. gf_save inserts a new row and binds every column of the EmailBLL object as a named
' parameter, mapping empty strings and Nothing to NULL. gf_Update hands the table name, a column
' list, the key column email_id and the object to TypeHelper.gf_InitilizeUpdateCommand, which
' fills in the command's text and parameters. It then binds the transaction. Both functions return
' the affected-row count and leave commit or rollback to the caller.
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


Public Class EmailDAL
    Private Shared _cmd As SqlCommand

    ''' <summary>
    ''' Returns 1 when the row is inserted. Database errors such as a duplicate email_id surface as
    ''' exceptions rather than a 0 result.
    ''' </summary>
    Public Shared Function gf_save(_email As EmailBLL, _con As SqlConnection, _trn As SqlTransaction) As Integer
        Dim _cmd As SqlCommand = _con.CreateCommand
        With _cmd
            .CommandText = "insert into email( email_id, category, created_by_id, " & _
                "create_date, document_id, email_bcc, email_cc, email_date, email_format_type, " & _
                "email_from, email_html_body,  email_sent_on, email_status, email_subject, " & _
                "email_text_body, email_to, modify_date, modified_by_id,  receive_date, ol_client_id, email_path, clc_project_name) " & _
                " Values(@email_id, @category, @created_by_id, @create_date, " & _
                "@document_id, @email_bcc, @email_cc, @email_date, @email_format_type, " & _
                "@email_from, @email_html_body,  @email_sent_on, @email_status, @email_subject, " & _
                "@email_text_body, @email_to, @modify_date, @modified_by_id,  " & _
                "@receive_date, @ol_client_id, @email_path, @clc_project_name)"

            .CommandType = CommandType.Text
            ' Without this assignment, SqlClient rejects the command whenever the connection has
            ' an open local transaction.
            .Transaction = _trn

            .Parameters.Clear()

            ' Parameters are added in a different order from the column list in the statement.
            ' SqlClient binds them by name, so the order does not matter, but every placeholder
            ' needs a matching parameter.
            .Parameters.Add(New SqlParameter("@email_id", SqlDbType.UniqueIdentifier)).Value = _email.email_id
            ' Text fields that are Nothing or empty are stored as NULL. An empty subject or body
            ' therefore cannot be told apart from a missing one after saving.
            .Parameters.Add(New SqlParameter("@category", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(_email.category), _email.category, DBNull.Value)
            .Parameters.Add(New SqlParameter("@created_by_id", SqlDbType.UniqueIdentifier)).Value = If(_email.created_by_id IsNot Nothing, _email.created_by_id, DBNull.Value)
            .Parameters.Add(New SqlParameter("@modified_by_id", SqlDbType.UniqueIdentifier)).Value = If(_email.modified_by_id IsNot Nothing, _email.modified_by_id, DBNull.Value)
            .Parameters.Add(New SqlParameter("@document_id", SqlDbType.UniqueIdentifier)).Value = If(_email.document_id IsNot Nothing, _email.document_id, DBNull.Value)
            .Parameters.Add(New SqlParameter("@email_bcc", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(_email.email_bcc), _email.email_bcc, DBNull.Value)
            .Parameters.Add(New SqlParameter("@email_cc", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(_email.email_cc), _email.email_cc, DBNull.Value)
            ' email_format_type is bound as non-Unicode VarChar, while most other text columns use
            ' NVarChar.
            .Parameters.Add(New SqlParameter("@email_format_type", SqlDbType.VarChar)).Value = If(Not String.IsNullOrEmpty(_email.email_format_type), _email.email_format_type, DBNull.Value)
            .Parameters.Add(New SqlParameter("@email_from", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(_email.email_from), _email.email_from, DBNull.Value)
            .Parameters.Add(New SqlParameter("@email_html_body", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(_email.email_html_body), _email.email_html_body, DBNull.Value)
            ' ol_client_id has no NULL mapping, so its current value is always written.
            .Parameters.Add(New SqlParameter("@ol_client_id", SqlDbType.Int)).Value = _email.ol_client_id

            .Parameters.Add(New SqlParameter("@create_date", SqlDbType.DateTime)).Value = If(_email.create_date IsNot Nothing, _email.create_date, DBNull.Value)
            .Parameters.Add(New SqlParameter("@modify_date", SqlDbType.DateTime)).Value = If(_email.modify_date IsNot Nothing, _email.modify_date, DBNull.Value)
            .Parameters.Add(New SqlParameter("@email_sent_on", SqlDbType.DateTime)).Value = If(_email.email_sent_on IsNot Nothing, _email.email_sent_on, DBNull.Value)
            .Parameters.Add(New SqlParameter("@email_status", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(_email.email_status), _email.email_status, DBNull.Value)
            .Parameters.Add(New SqlParameter("@email_subject", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(_email.email_subject), _email.email_subject, DBNull.Value)
            ' The plain-text body is bound as NText, whereas the HTML body is bound as NVarChar.
            .Parameters.Add(New SqlParameter("@email_text_body", SqlDbType.NText)).Value = If(Not String.IsNullOrEmpty(_email.email_text_body), _email.email_text_body, DBNull.Value)
            .Parameters.Add(New SqlParameter("@email_to", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(_email.email_to), _email.email_to, DBNull.Value)
            .Parameters.Add(New SqlParameter("@email_path", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(_email.email_path), _email.email_path, DBNull.Value)
            .Parameters.Add(New SqlParameter("@clc_project_name", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(_email.clc_project_name), _email.clc_project_name, DBNull.Value)
            .Parameters.Add(New SqlParameter("@email_date", SqlDbType.DateTime)).Value = If(_email.email_date IsNot Nothing, _email.email_date, DBNull.Value)
            .Parameters.Add(New SqlParameter("@receive_date", SqlDbType.DateTime)).Value = If(_email.receive_date IsNot Nothing, _email.receive_date, DBNull.Value)

        End With
        Return _cmd.ExecuteNonQuery

    End Function
    ''' <summary>
    ''' Builds the UPDATE through the helper rather than writing SQL here. Its return value is the
    ''' affected-row count, which is 0 when no row has the given email_id.
    ''' </summary>
    Public Shared Function gf_Update(_email As EmailBLL, _con As SqlConnection, _trn As SqlTransaction) As Integer
        Dim _cmd As SqlCommand = _con.CreateCommand

        ' This list contains the same columns as the insert plus not_in_email. It goes to the
        ' helper as the third argument.
        Dim _ColumnsSetNotRequired As String = "email_id, category, created_by_id, " & _
                "create_date, document_id, email_bcc, email_cc, email_date, email_format_type, " & _
                "email_from, email_html_body,  email_sent_on, email_status, email_subject, " & _
                "email_text_body, email_to, modify_date, modified_by_id, not_in_email, receive_date, ol_client_id, email_path, clc_project_name "

        ' The helper receives the command itself, so the command text and parameters must be in
        ' place before the transaction is bound and the command executed.
        TypeHelper.gf_InitilizeUpdateCommand(_cmd, " EMAIL", _ColumnsSetNotRequired, "email_id", _email)
        ' This is set after the helper runs, so that the command the helper prepared is the one
        ' enlisted in the caller's transaction.
        _cmd.Transaction = _trn

        Return _cmd.ExecuteNonQuery

    End Function
End Class
