Imports System.Data.SqlClient

''' <summary>
''' One transaction_items row. TransactionItemDALC reads these properties by name through
''' reflection, so each column it lists stands here as a public property of Int32, Guid, DateTime,
''' Double or String type (nullable where the column may be null).
''' </summary>
Public Class TransactionItem

    Public Property transaction_item_id As Guid = Guid.NewGuid()
    Public Property trans_id As Guid
    Public Property account_code As String
    Public Property account_text As String
    Public Property amount As Nullable(Of Double)
    Public Property contact_id As Nullable(Of Guid)
    Public Property project_id As Nullable(Of Guid)
    Public Property ol_client_id As Integer
    Public Property invoice_id As Nullable(Of Guid)
    Public Property invoice_id_last As Nullable(Of Guid)
    Public Property invoice_id_on As Nullable(Of Guid)
    Public Property flag_retainer As Nullable(Of Integer)
    Public Property flag_retainer_payment_to As Nullable(Of Integer)
    Public Property flag_payment As Nullable(Of Integer)
    Public Property flag_refund As Nullable(Of Integer)
    Public Property flag_credit As Nullable(Of Integer)
    Public Property flag_exported_for_accounting As Nullable(Of Integer)
    Public Property flag_export_overpaid As Nullable(Of Integer)
    Public Property tran_item_date As Nullable(Of Date)
    Public Property created_by_id As Nullable(Of Guid)
    Public Property modified_by_id As Nullable(Of Guid)
    Public Property create_date As Nullable(Of Date)
    Public Property modify_date As Nullable(Of Date)
    Public Property flag_retainer_refund As Nullable(Of Integer)
    Public Property trans_type As String
    Public Property flag_adjustment As Nullable(Of Integer)
    Public Property notes As String
    Public Property refund_id As Nullable(Of Guid)
    Public Property amount_refund As Nullable(Of Double)
    Public Property amount_refund_retainer As Nullable(Of Double)
    Public Property temp_project_number As String
    Public Property clc_credit As Nullable(Of Double)
    Public Property clc_payment As Nullable(Of Double)
    Public Property clc_retainer As Nullable(Of Double)
    Public Property clc_refund As Nullable(Of Double)
    Public Property clc_retainerrefund As Nullable(Of Double)
    Public Property qblinkid As String

    ' Display columns that TransactionItemDALC.gf_GetTransactionItemsByTransID joins in; they are
    ' not written back.
    Public Property _tProjectName As String
    Public Property _tProjectnumber As String
    Public Property TInvoice_Number As String

    ''' <summary>
    ''' New by default, so gf_Save inserts unless the item was loaded or State was changed.
    ''' </summary>
    Public Property State As BoState = BoState.New

    ''' <summary>
    ''' Writes this item on its own connection: New inserts, Deleted deletes, and Old or Dirty
    ''' updates the row by transaction_item_id. Returns the number of rows written.
    ''' </summary>
    Public Function gf_Save() As Integer
        Try
            Using cn As New SqlConnection(New SQLNative().ConnectionString)
                If cn.State <> ConnectionState.Open Then cn.Open()

                Select Case Me.State
                    Case BoState.New
                        Return TransactionItemDALC.gf_CreateNewTransactionItem(Me, cn, Nothing)
                    Case BoState.Deleted
                        Return TransactionItemDALC.gf_DeleteTransactionItem(Me.transaction_item_id, cn, Nothing)
                    Case Else
                        Return TransactionItemDALC.gf_UpdateTransactionItem(Me, cn, Nothing)
                End Select
            End Using
        Catch sqlExc As SqlException
            Throw sqlExc
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
