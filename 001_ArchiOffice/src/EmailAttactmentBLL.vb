Imports System.Data.SqlClient

''' <summary>
''' One email_attachment row. The name is spelled as its callers spell it; EmailAttachmentDAL
''' writes it.
''' </summary>
Public Class EmailAttactmentBLL

    Public Property email_attachment_id() As Guid
    Public Property email_id() As Guid
    Public Property document_id() As Nullable(Of Guid)
    Public Property filepath() As String
    Public Property filename_original() As String
    Public Property filename_encoded() As String
    Public Property filename_used() As String
    Public Property create_date() As Nullable(Of DateTime)
    Public Property created_by_id() As Nullable(Of Guid)
    Public Property modify_date() As Nullable(Of DateTime)
    Public Property modified_by_id() As Nullable(Of Guid)
    Public Property ol_client_id() As Int32

    ''' <summary>
    ''' Inserts this attachment on its own connection. Returns the number of rows inserted.
    ''' </summary>
    Function gf_save() As Int32
        Using cn As New SqlConnection(New SQLNative().ConnectionString)
            If cn.State <> ConnectionState.Open Then cn.Open()
            Return EmailAttachmentDAL.gf_save(Me, cn, Nothing)
        End Using
    End Function

End Class
