''' <summary>
''' Holds the identifiers of one drawing_document record and writes them to the drawing_document
''' table through a connection kept in the web session under cnGlobal. Callers set the properties
''' first and then call Insert_drawing_document or Update_drawing_document. Each of those loads a
''' DataSet through a SqlDataAdapter, copies the set properties into a DataRow, and lets a
''' SqlCommandBuilder generate the SQL that Update runs. Delete_drawing_document builds a DELETE
''' statement and hands it to SQLNative instead. Every method returns False on an exception, so the
''' cause of a failure is not passed on.
''' </summary>
Public Class drawing_document

    Private _drawing_document_id As Guid
    Private _drawing_id As Guid
    Private _document_id As Guid
    ''' <summary>
    ''' Nullable, so a missing client id is told apart from zero; only a value that is present is
    ''' written to the row.
    ''' </summary>
    Private _ol_client_id As Short?
    ''' <summary>
    ''' The adapter, DataSet and command builder are rebuilt on each Insert or Update call, so
    ''' nothing carries over between calls.
    ''' </summary>
    Private _ds_drawing_document As DataSet
    Private _da_drawing_document As SqlClient.SqlDataAdapter
    Private _cmdBuilder As SqlClient.SqlCommandBuilder

    Public Property drawing_document_id() As Guid
        Get
            Return _drawing_document_id
        End Get
        Set(ByVal value As Guid)
            _drawing_document_id = value
        End Set
    End Property
    Public Property drawing_id() As Guid
        Get
            Return _drawing_id
        End Get
        Set(ByVal value As Guid)
            _drawing_id = value
        End Set
    End Property
    Public Property document_id() As Guid
        Get
            Return _document_id
        End Get
        Set(ByVal value As Guid)
            _document_id = value
        End Set
    End Property
    Public Property ol_client_id() As Short?
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As Short?)
            _ol_client_id = value
        End Set
    End Property

    Public Function Insert_drawing_document() As Boolean

        Try
            ' The 1=2 filter returns no rows but still loads the table's columns, so NewRow gets
            ' the right schema and the builder can derive an INSERT. A missing session connection
            ' throws, and the method then returns False.
            _da_drawing_document = New SqlClient.SqlDataAdapter("SELECT * FROM drawing_document WHERE 1=2;", CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            _ds_drawing_document = New DataSet
            _da_drawing_document.Fill(_ds_drawing_document)
            _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_drawing_document)

            Dim _dr_drawing_document As DataRow
            _dr_drawing_document = _ds_drawing_document.Tables(0).NewRow
            _dr_drawing_document.BeginEdit()


            ' Comparing a Guid with Nothing compares it with Guid.Empty, so an id never set, such
            ' as drawing_id on a fresh object, is skipped.
            If drawing_document_id <> Nothing Then _dr_drawing_document("drawing_document_id") = drawing_document_id
            If drawing_id <> Nothing Then _dr_drawing_document("drawing_id") = drawing_id
            If document_id <> Nothing Then _dr_drawing_document("document_id") = document_id
            If ol_client_id IsNot Nothing Then _dr_drawing_document("ol_client_id") = ol_client_id

            _dr_drawing_document.EndEdit()
            _ds_drawing_document.Tables(0).Rows.Add(_dr_drawing_document)
            ' The added row is sent through the INSERT generated by the builder.
            _da_drawing_document.Update(_ds_drawing_document)

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function Update_drawing_document(ByVal p_id As Guid) As Boolean

        Try
            ' Loads the one row whose drawing_document_id equals p_id, giving the builder a row to
            ' change.
            _da_drawing_document = New SqlClient.SqlDataAdapter("SELECT * FROM drawing_document WHERE drawing_document_id = '" & p_id.ToString & "';", CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            _ds_drawing_document = New DataSet
            _da_drawing_document.Fill(_ds_drawing_document)
            _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_drawing_document)
            ' With no matching row there is nothing to update, so False comes back before any
            ' edit.
            If _ds_drawing_document.Tables(0).Rows.Count = 0 Then
                Return False
            End If

            Dim _dr_drawing_document As DataRow
            _dr_drawing_document = _ds_drawing_document.Tables(0).Rows(0)
            _dr_drawing_document.BeginEdit()


            ' Properties left at Guid.Empty or without a value keep what the database already
            ' holds.
            If drawing_document_id <> Nothing Then _dr_drawing_document("drawing_document_id") = drawing_document_id
            If drawing_id <> Nothing Then _dr_drawing_document("drawing_id") = drawing_id
            If document_id <> Nothing Then _dr_drawing_document("document_id") = document_id
            If ol_client_id IsNot Nothing Then _dr_drawing_document("ol_client_id") = ol_client_id

            _dr_drawing_document.EndEdit()
            _da_drawing_document.Update(_ds_drawing_document)

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function Delete_drawing_document(ByVal p_id As Guid) As Boolean

        Try
            Dim strSQL As String
            strSQL = "DELETE FROM drawing_document WHERE drawing_document_id = '" & p_id.ToString & "';"
            Dim SQLExecuter As New SQLNative
            ' Returns the result of ExecuteSql directly; an exception from it also gives False.
            Return (SQLExecuter.ExecuteSql(strSQL, False))
        Catch ex As Exception
            Return False
        End Try

    End Function

End Class
