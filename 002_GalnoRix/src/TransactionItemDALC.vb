' Provides static routines that insert, update, delete and read rows of the transaction_items
' table, each running on a connection and transaction supplied by the caller. Insert builds its
' parameters by reflection, reading the TransactionItem property named by each entry of a fixed
' column list; update hands the same list to a TypeHelper routine. The create, update, delete and
' read routines each place their command in the thread-local _cmd before executing it. They return
' either the affected row count or a filled DataTable. Opening the connection and starting,
' committing or rolling back the transaction remain with the caller.
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Text
Imports System.Reflection
Public Class TransactionItemDALC

    ''' <summary>
    ''' ThreadStatic gives each thread its own copy of this shared field, so calls on different
    ''' threads do not replace one another's command; calls on the same thread take turns using it.
    ''' </summary>
    <System.ThreadStatic()> Private Shared _cmd As SqlCommand

    ''' <summary>
    ''' Private so the class cannot be instantiated; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function gf_CreateNewTransactionItem(ByVal _transItem As TransactionItem, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As Integer

        'Define New Command
        _cmd = _con.CreateCommand()
        _cmd.CommandText = "INSERT INTO transaction_items " & _
                    "(transaction_item_id, account_code, account_text, amount, " & _
                    "contact_id, project_id, ol_client_id, invoice_id, invoice_id_last, " & _
                    "invoice_id_on, flag_retainer, " & _
                    " flag_retainer_payment_to, flag_payment, flag_refund, flag_credit, " & _
                    "flag_exported_for_accounting, flag_export_overpaid, tran_item_date, " & _
                    "created_by_id, " & _
                    " modified_by_id, create_date, modify_date, flag_retainer_refund, " & _
                    "trans_type, " & _
                    "trans_id, flag_adjustment, notes, refund_id, amount_refund, " & _
                    " amount_refund_retainer, temp_project_number, " & _
                    "clc_credit, clc_payment, clc_retainer, clc_refund, " & _
                    "clc_retainerrefund, qblinkid) " & _
                    " VALUES( @transaction_item_id, @account_code, @account_text, @amount, " & _
                    "@contact_id, @project_id, @ol_client_id, @invoice_id, @invoice_id_last, " & _
                    "@invoice_id_on, @flag_retainer, " & _
                    " @flag_retainer_payment_to, @flag_payment, @flag_refund, @flag_credit, " & _
                    "@flag_exported_for_accounting, @flag_export_overpaid, @tran_item_date, @created_by_id, " & _
                    " @modified_by_id, @create_date, @modify_date, @flag_retainer_refund, @trans_type, " & _
                    "@trans_id, @flag_adjustment, @notes, @refund_id, @amount_refund, " & _
                    " @amount_refund_retainer, @temp_project_number, " & _
                    "@clc_credit, @clc_payment, @clc_retainer, @clc_refund, " & _
                    "@clc_retainerrefund, @qblinkid)"
        _cmd.CommandType = CommandType.Text
        ' SqlClient requires a command on a connection with an open local transaction to carry
        ' that transaction, so this assignment is needed whenever _trn is set.
        _cmd.Transaction = _trn
        _cmd.Parameters.Clear()

        Call lf_AddParameters(_cmd, _transItem)

        Dim intAffectedRecords As Integer = _cmd.ExecuteNonQuery()

        Return intAffectedRecords

    End Function

    Private Shared Function lf_getUpdteString(ByVal basestr As String) As String
        Dim tlist() As String
        tlist = basestr.Split(","c)

        Dim sb As StringBuilder = New StringBuilder("")
        Dim str As String
        For Each str In tlist
            sb.Append(str + "= @" + str + ",")
        Next
        ' Split always yields at least one item, so the builder ends in a comma here and exactly
        ' that one character is removed.
        If sb.ToString.LastIndexOf(",") = sb.Length - 1 Then
            Return sb.ToString.Substring(0, sb.Length - 1)
        End If
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Passes the table name, the column list, transaction_item_id as the key column and the item
    ''' to TypeHelper.gf_InitilizeUpdateCommand. The result is whatever ExecuteNonQuery reports for
    ''' _cmd as that helper leaves it.
    ''' </summary>
    Public Shared Function gf_UpdateTransactionItem(ByVal _transItem As TransactionItem, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As Integer
        _cmd = _con.CreateCommand
        _cmd.Transaction = _trn
        Dim fields As String = "transaction_item_id, account_code, account_text, amount, " & _
                    "contact_id, project_id, ol_client_id, invoice_id, invoice_id_last, " & _
                    "invoice_id_on, flag_retainer, " & _
                    " flag_retainer_payment_to, flag_payment, flag_refund, flag_credit, " & _
                    "flag_exported_for_accounting, flag_export_overpaid, tran_item_date, " & _
                    "created_by_id, " & _
                    " modified_by_id, create_date, modify_date, flag_retainer_refund, " & _
                    "trans_type, " & _
                    "trans_id, flag_adjustment, notes, refund_id, amount_refund, " & _
                    " amount_refund_retainer, temp_project_number, " & _
                    "clc_credit, clc_payment, clc_retainer, clc_refund, " & _
                    "clc_retainerrefund, qblinkid"
        TypeHelper.gf_InitilizeUpdateCommand(_cmd, "transaction_items", fields, "transaction_item_id", _transItem)


        Return _cmd.ExecuteNonQuery()
    End Function

    ''' <summary>
    ''' Removes the rows carrying this transaction_item_id and returns how many went; 0 when none
    ''' matched.
    ''' </summary>
    Public Shared Function gf_DeleteTransactionItem(ByVal transactionitemid As Guid, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As Integer
        _cmd = _con.CreateCommand
        _cmd.Transaction = _trn
        _cmd.CommandText = " delete from transaction_items " & _
                " where transaction_item_id=@transaction_item_id"
        _cmd.CommandType = CommandType.Text
        _cmd.Parameters.Clear()
        _cmd.Parameters.Add(New SqlParameter("@transaction_item_id", SqlDbType.UniqueIdentifier)).Value = transactionitemid
        Return _cmd.ExecuteNonQuery()
    End Function

    ''' <summary>
    ''' Returns every item of one transaction with its project number, project name and invoice
    ''' number attached. The left joins keep items that have no project or invoice, with those
    ''' columns NULL. tInvoice_id_on is NULL when invoice_id_on is set and flag_retainer_payment_to
    ''' is 1; with the flag 0 it repeats invoice_id_on.
    ''' </summary>
    Public Shared Function gf_GetTransactionItemsByTransID(ByVal transid As Guid, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As DataTable
        _cmd = _con.CreateCommand
        _cmd.CommandText = "select transaction_items.*,p.project_number as _tProjectnumber " & _
                            ",p.project_name as _tProjectName, i.invoice_number as TInvoice_Number," & _
                            "case when (invoice_id_on IS not null and flag_retainer_payment_to=1) then " & _
                            "null else invoice_id_on end as tInvoice_id_on " & _
                            "from  transaction_items left outer join project p on p.project_id= " & _
                            "transaction_items.project_id left join invoice i on i.invoice_id=transaction_items.invoice_id where " & _
                            " trans_id=@trans_id"

        _cmd.CommandType = CommandType.Text
        _cmd.Transaction = _trn
        _cmd.Parameters.Clear()
        _cmd.Parameters.Add(New SqlParameter("@trans_id", SqlDbType.UniqueIdentifier)).Value = transid
        Dim dtTransItems As New DataTable("Transaction Items")
        Dim daTransItems As SqlDataAdapter = New SqlDataAdapter(_cmd)
        ' Because the command carries _trn, rows written earlier in the same uncommitted
        ' transaction appear in this result.
        daTransItems.Fill(dtTransItems)
        Return dtTransItems

    End Function

    ''' <summary>
    ''' Adds one SqlParameter for each listed column that matches a public property of the item,
    ''' with TypeHelper.gf_SetPrmSQlTypeAndValue choosing its SqlDbType and value. Names without a
    ''' matching property get no parameter, and the function returns 1 in every case.
    ''' </summary>
    Public Shared Function lf_AddParameters(ByRef _cmd As SqlCommand, ByVal _trnItem As TransactionItem) As Integer

        Dim _trnItemType As Type = _trnItem.GetType()
        Dim Fields As String = "transaction_item_id, account_code, account_text, amount, " & _
                    "contact_id, project_id, ol_client_id, invoice_id, invoice_id_last, " & _
                    "invoice_id_on, flag_retainer, " & _
                    " flag_retainer_payment_to, flag_payment, flag_refund, flag_credit, " & _
                    "flag_exported_for_accounting, flag_export_overpaid, tran_item_date, " & _
                    "created_by_id, " & _
                    " modified_by_id, create_date, modify_date, flag_retainer_refund, " & _
                    "trans_type, " & _
                    "trans_id, flag_adjustment, notes, refund_id, amount_refund, " & _
                    " amount_refund_retainer, temp_project_number, " & _
                    "clc_credit, clc_payment, clc_retainer, clc_refund, " & _
                    "clc_retainerrefund, qblinkid"
        Dim _cTables() As String = Fields.Split(","c)
        ' These two are passed ByRef and reused on every pass, so anything the helper does not
        ' assign for a column carries over from the previous one.
        Dim _sqlDbType As SqlDbType = SqlDbType.Variant
        Dim _PrmValue As Object = DBNull.Value
        _cmd.Parameters.Clear()
        Dim _pr As PropertyInfo
        Dim _scomp As SqlParameter = New SqlParameter
        For Each tbl As String In _cTables
            ' Trim strips the spaces Split leaves, as in " flag_retainer_payment_to". GetProperty
            ' then matches the name case-sensitively against public properties.
            _pr = _trnItemType.GetProperty(tbl.Trim())
            If Not _pr Is Nothing Then
                'Call Method To Create Different Type Of Parameters
                TypeHelper.gf_SetPrmSQlTypeAndValue(_trnItem, _pr, _sqlDbType, _PrmValue)

                _scomp = New SqlParameter()
                _scomp.SqlDbType = _sqlDbType
                _scomp.ParameterName = "@" & tbl.Trim
                _scomp.Value = _PrmValue
                _cmd.Parameters.Add(_scomp)
            End If
        Next

        Return 1

    End Function

    ''' <summary>
    ''' Picks a SqlDbType from the property's type name and prepares the value for binding. Because
    ''' FullName.Contains is used, Nullable(Of Integer) or Nullable(Of Guid) also match, since their
    ''' full names contain the inner type's name. Double maps to Decimal. A type outside the list
    ''' keeps the incoming _prmsqltype; if that is Variant, _prmvalue is also left untouched.
    ''' </summary>
    Private Shared Sub lf_SetPrmSQlTypeAndValue(ByVal _trnItem As TransactionItem, ByVal _pr As PropertyInfo, _
                                                 ByRef _prmsqltype As SqlDbType, ByRef _prmvalue As Object)
        Dim _prmval As Object
        If _pr.PropertyType.FullName.Contains("System.Int32") Then
            _prmsqltype = SqlDbType.Int
            _prmval = _pr.GetValue(_trnItem, Nothing)
        ElseIf _pr.PropertyType.FullName.Contains("System.Guid") Then
            _prmsqltype = SqlDbType.UniqueIdentifier
        ElseIf _pr.PropertyType.FullName.Contains("System.DateTime") Then
            _prmsqltype = SqlDbType.DateTime
        ElseIf _pr.PropertyType.FullName.Contains("System.Double") Then
            _prmsqltype = SqlDbType.Decimal
        ElseIf _pr.PropertyType.FullName.Contains("System.String") Then
            _prmsqltype = SqlDbType.NVarChar

        End If
        _prmval = _pr.GetValue(_trnItem, Nothing)
        If _prmsqltype = SqlDbType.NVarChar Then
            ' Nothing and "" both bind as DBNull, so an empty string is never stored through this
            ' branch.
            If _prmval Is Nothing OrElse String.IsNullOrEmpty(_prmval.ToString) Then
                _prmvalue = DBNull.Value
            Else
                _prmvalue = _prmval
            End If
        ElseIf _prmsqltype = SqlDbType.Variant Then
            'Just Don't Insert
        Else
            ' For the other matched types only Nothing becomes DBNull; an Integer 0 or Guid.Empty
            ' is bound as is.
            If _prmval Is Nothing Then
                _prmvalue = DBNull.Value
            Else
                _prmvalue = _prmval
            End If
        End If
    End Sub

End Class
