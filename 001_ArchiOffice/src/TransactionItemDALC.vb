' Reads and writes rows of the transaction_items table for TransactionItem objects. Each public
' method takes an open connection and a transaction from the caller, builds a fresh command on
' that connection, attaches the transaction and executes it. Inserts name their columns in a fixed
' list and fill the matching parameters by reflection through lf_AddParameters, so the column
' names must match the TransactionItem property names. Updates pass the same list to TypeHelper,
' deletes go by transaction_item_id, and reads go by trans_id.
Imports System.Data.SqlClient
Public Class TransactionItemDALC
    ''' <summary>
    ''' Not used by the methods below; each builds its own local command from the connection it is given.
    ''' </summary>
    Private Shared _cmd As SqlCommand
    ''' <summary>
    ''' The constructor is private, so the class is never instantiated and is used only through its
    ''' Shared members.
    ''' </summary>
    Private Sub New()

    End Sub
    ''' <summary>
    ''' Returns the ExecuteNonQuery count, which is 1 when the row is inserted.
    ''' </summary>
    Public Shared Function gf_CreateNewTransactionItem(ByVal _transItem As TransactionItem, _
         ByVal _con As SqlConnection, _
         ByVal _trn As SqlTransaction) As Integer
        Dim _cmd As SqlCommand = _con.CreateCommand()
        With _cmd
            .CommandText = "INSERT INTO transaction_items " & _
                "(transaction_item_id, account_code, account_text, amount, contact_id, project_id, ol_client_id, invoice_id, " & _
                "invoice_id_last, invoice_id_on, flag_retainer, " & _
                " flag_retainer_payment_to, flag_payment, flag_refund, flag_credit, flag_exported_for_accounting, flag_export_overpaid, tran_item_date, created_by_id, " & _
                " modified_by_id, create_date, modify_date, flag_retainer_refund, trans_type, trans_id, flag_adjustment, notes, refund_id, amount_refund, " & _
                " amount_refund_retainer, temp_project_number, clc_credit, clc_payment, clc_retainer, clc_refund, clc_retainerrefund, qblinkid) " & _
                " VALUES( @transaction_item_id, @account_code, @account_text, @amount, @contact_id, @project_id, @ol_client_id, @invoice_id, @invoice_id_last, @invoice_id_on, @flag_retainer, " & _
                " @flag_retainer_payment_to, @flag_payment, @flag_refund, @flag_credit, @flag_exported_for_accounting, @flag_export_overpaid, @tran_item_date, @created_by_id, " & _
                " @modified_by_id, @create_date, @modify_date, @flag_retainer_refund, @trans_type, @trans_id, @flag_adjustment, @notes, @refund_id, @amount_refund, " & _
                " @amount_refund_retainer, @temp_project_number, @clc_credit, @clc_payment, @clc_retainer, @clc_refund, @clc_retainerrefund, @qblinkid)"


            .CommandType = CommandType.Text
            .Transaction = _trn
            .Parameters.Clear()
        End With

        ' Parameters are added only for columns that have a same-named property on the item. So
        ' every @name placeholder in the INSERT needs such a property, or the statement has an
        ' unbound parameter.
        lf_AddParameters(_cmd, _transItem)
        Return _cmd.ExecuteNonQuery()

    End Function
    Private Shared Function lf_getUpdteString(ByVal basestr As String) As String
        Dim _str() As String = basestr.Split(",")
        Dim sb As New System.Text.StringBuilder("")
        For Each i As String In _str
            sb.Append(i & "= @" & i & ",")
        Next
        ' The comma always sits at the end when the input is non-empty, so this check removes
        ' exactly one trailing separator.
        If sb.ToString.LastIndexOf(",") = sb.Length - 1 Then
            Return sb.ToString.Substring(0, sb.Length - 1)
        End If
        Return sb.ToString
    End Function
    Public Shared Function gf_UpdateTransactionItem(ByVal _transItem As TransactionItem, _
         ByVal _con As SqlConnection, _
         ByVal _trn As SqlTransaction) As Integer
        Dim _cmd As SqlCommand = _con.CreateCommand()
        ' The transaction is set before TypeHelper builds the command, so the update runs inside
        ' the caller's transaction.
        _cmd.Transaction = _trn
        Dim str As String = "transaction_item_id, account_code, account_text, amount, contact_id, project_id, ol_client_id, invoice_id, " & _
                "invoice_id_last, invoice_id_on, flag_retainer, " & _
                " flag_retainer_payment_to, flag_payment, flag_refund, flag_credit, flag_exported_for_accounting, flag_export_overpaid, tran_item_date, created_by_id, " & _
                " modified_by_id, create_date, modify_date, flag_retainer_refund, trans_type, trans_id, flag_adjustment, notes, refund_id, amount_refund, " & _
                " amount_refund_retainer, temp_project_number, clc_credit, clc_payment, clc_retainer, clc_refund, clc_retainerrefund, qblinkid"

        ' transaction_item_id is passed as the key column. It identifies the row to update and
        ' also appears in the column list.
        TypeHelper.gf_InitilizeUpdateCommand(_cmd, "transaction_items", str, "transaction_item_id", _transItem)
        Return _cmd.ExecuteNonQuery()

    End Function
    Public Shared Function gf_DeleteTransactionItem(ByVal transactionitemid As System.Guid, _
         ByVal _con As SqlConnection, _
         ByVal _trn As SqlTransaction) As Integer
        Dim _cmd As SqlCommand = _con.CreateCommand()
        _cmd.Transaction = _trn
        ' Returns the number of rows deleted, which is 0 when no row has that id.
        _cmd.CommandText = " delete from transaction_items  where transaction_item_id=@transaction_item_id"
        _cmd.CommandType = CommandType.Text
        _cmd.Parameters.Clear()
        _cmd.Parameters.Add(New SqlParameter("@transaction_item_id", SqlDbType.UniqueIdentifier)).Value = transactionitemid

        Return _cmd.ExecuteNonQuery()

    End Function
    Public Shared Function gf_GetTransactionItemsByTransID(ByVal transid As System.Guid, _
        ByVal _con As SqlConnection, _
        ByVal _trn As SqlTransaction) As DataTable
        Dim _cmd As SqlCommand = _con.CreateCommand()
        With _cmd
            ' The left joins keep items that have no project or invoice, with the joined columns
            ' then null. tInvoice_id_on is null for retainer payments (flag_retainer_payment_to=1)
            ' that have invoice_id_on set. Otherwise it repeats invoice_id_on.
            .CommandText = "select transaction_items.*,p.project_number as _tProjectnumber ,p.project_name as _tProjectName, i.invoice_number as TInvoice_Number,case when (invoice_id_on IS not null and flag_retainer_payment_to=1) then null else invoice_id_on end as tInvoice_id_on" & _
                " from  transaction_items left outer join project p on p.project_id= transaction_items.project_id left join invoice i on i.invoice_id=transaction_items.invoice_id" & _
                " where  trans_id=@trans_id"

            .CommandType = CommandType.Text
            .Transaction = _trn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@trans_id", SqlDbType.UniqueIdentifier)).Value = transid

        End With

        Dim dt As New DataTable("Transaction Items")
        Dim da As New SqlDataAdapter(_cmd)
        ' The adapter fills the table with every row whose trans_id matches. The result is an
        ' empty table when none match.
        da.Fill(dt)
        Return dt

    End Function

    ''' <summary>
    ''' Clears any existing parameters and rebuilds one parameter per listed column. The returned
    ''' value is always 1.
    ''' </summary>
    Public Shared Function lf_AddParameters(ByRef _cmd As SqlCommand, _
         ByVal _trnItem As TransactionItem) As Integer

        Dim _type As Type = _trnItem.GetType()
        Dim _properties As String() = ("transaction_item_id, account_code, account_text, amount, contact_id, project_id, ol_client_id, invoice_id, " & _
                "invoice_id_last, invoice_id_on, flag_retainer, " & _
                " flag_retainer_payment_to, flag_payment, flag_refund, flag_credit, flag_exported_for_accounting, flag_export_overpaid, tran_item_date, created_by_id, " & _
                " modified_by_id, create_date, modify_date, flag_retainer_refund, trans_type, trans_id, flag_adjustment, notes, refund_id, amount_refund, " & _
                " amount_refund_retainer, temp_project_number, clc_credit, clc_payment, clc_retainer, clc_refund, clc_retainerrefund, qblinkid").Split(",")

        Dim _prmDbtype As SqlDbType = SqlDbType.Variant
        Dim _prmvalue As Object = DBNull.Value
        _cmd.Parameters.Clear()
        Dim _prm As New SqlParameter
        Dim _info As System.Reflection.PropertyInfo
        For Each _item As String In _properties
            ' The names are trimmed because the list is split on "," and keeps the spaces that
            ' follow each comma. GetProperty here is case-sensitive and public-only.
            _info = _type.GetProperty(_item.Trim())
            If Not _info Is Nothing Then

                _prmDbtype = SqlDbType.Variant
                ' A Nothing property value becomes DBNull before type mapping. Variant is the type
                ' left in place when TypeHelper does not change it.
                _prmvalue = If(_info.GetValue(_trnItem, Nothing), DBNull.Value)
                TypeHelper.gf_SetPrmSQlTypeAndValue(_trnItem, _info, _prmDbtype, _prmvalue)
                _prm = New SqlParameter
                _prm.SqlDbType = _prmDbtype
                _prm.ParameterName = "@" & _item.Trim()
                _prm.Value = _prmvalue
                _cmd.Parameters.Add(_prm)

            End If
        Next
        Return 1

    End Function

    ''' <summary>
    ''' Picks the SqlDbType by testing whether the property's full type name contains a CLR type
    ''' name. Because Nullable(Of Int32) has a full name that contains "System.Int32", nullable
    ''' forms map the same way as their base types.
    ''' </summary>
    Private Shared Sub lf_SetPrmSQlTypeAndValue(ByVal _trnItem As TransactionItem, _
               ByVal _pr As System.Reflection.PropertyInfo, _
               ByRef _prmsqltype As SqlDbType, _
               ByRef _prmvalue As Object)
        Dim tempprmValue As Object
        If _pr.PropertyType.FullName.Contains("System.Int32") Then
            _prmsqltype = SqlDbType.Int
            tempprmValue = _pr.GetValue(_trnItem, Nothing)

        ElseIf _pr.PropertyType.FullName.Contains("System.Guid") Then
            _prmsqltype = SqlDbType.UniqueIdentifier

        ElseIf _pr.PropertyType.FullName.Contains("System.DateTime") Then
            _prmsqltype = SqlDbType.DateTime

        ElseIf _pr.PropertyType.FullName.Contains("System.Double") Then
            ' Double properties are sent as Decimal parameters.
            _prmsqltype = SqlDbType.Decimal

        ElseIf _pr.PropertyType.FullName.Contains("System.String") Then
            _prmsqltype = SqlDbType.NVarChar

        End If
        tempprmValue = _pr.GetValue(_trnItem, Nothing)
        If _prmsqltype = SqlDbType.NVarChar Then
            ' Strings that are Nothing or empty are stored as NULL rather than as an empty string.
            ' For example, "" becomes DBNull and "x" stays "x".
            If tempprmValue Is Nothing OrElse _
            String.IsNullOrEmpty(tempprmValue.ToString()) Then
                _prmvalue = DBNull.Value
            Else
                _prmvalue = tempprmValue
            End If
        ElseIf _prmsqltype <> SqlDbType.Variant Then
            If tempprmValue Is Nothing Then
                _prmvalue = DBNull.Value
            Else
                _prmvalue = tempprmValue
            End If
        End If

    End Sub

End Class
