Imports System.Data.SqlClient

''' <summary>
''' Reads and writes transaction_table rows inside a connection and transaction that the caller
''' supplies. Errors are not caught, so they reach the caller, which can roll back.
''' </summary>
Public Class TransactionDAL
    ''' <summary>
    ''' Not used by the methods below; each builds its own local command from the connection it is given.
    ''' </summary>
    Private Shared _cmd As SqlCommand

    ' The columns written from Transaction. The insert, the update and lf_AddParameters all use
    ' this list, so each @name is supplied only by lf_AddParameters.
    Private Const ms_Columns As String = "trans_id, trans_no, project_id, contact_id, ol_client_id, amount, clc_account_balance, " & _
        "clc_amount_remaining, clc_contact_name, clc_retainer_balance, flag_credit, flag_payment, flag_payment_from_retainer, " & _
        "flag_payment_to_retainer, flag_refund, flag_refund_retainer, flag_retainer, reference_no, transaction_date, transfer_trans_id"

    ''' <summary>
    ''' Returns the number of rows inserted.
    ''' </summary>
    Public Shared Function gf_AddTransaction(ByVal _trans As Transaction, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As Integer
        Dim _cmd As SqlCommand = _con.CreateCommand()
        With _cmd
            .CommandText = "INSERT INTO transaction_table (" & ms_Columns & ") VALUES (@" & ms_Columns.Replace(", ", ", @") & ")"
            .CommandType = CommandType.Text
            .Transaction = _trn
        End With
        lf_AddParameters(_cmd, _trans)
        Return _cmd.ExecuteNonQuery()
    End Function

    ''' <summary>
    ''' Rewrites every listed column of the row with the transaction's trans_id. Returns the number
    ''' of rows updated.
    ''' </summary>
    Public Shared Function gf_UpdateTransaction(ByVal _trans As Transaction, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As Integer
        Dim _cmd As SqlCommand = _con.CreateCommand()
        Dim sb As New System.Text.StringBuilder("")
        For Each i As String In ms_Columns.Split(","c)
            If i.Trim <> "trans_id" Then sb.Append(If(sb.Length > 0, ", ", "") & i.Trim & " = @" & i.Trim)
        Next
        With _cmd
            .CommandText = "UPDATE transaction_table SET " & sb.ToString & " WHERE trans_id = @trans_id"
            .CommandType = CommandType.Text
            .Transaction = _trn
        End With
        lf_AddParameters(_cmd, _trans)
        Return _cmd.ExecuteNonQuery()
    End Function

    ''' <summary>
    ''' Deletes the transaction row only; its items are deleted by the caller. Returns 0 when no row
    ''' has this id.
    ''' </summary>
    Public Shared Function gf_Delete(ByVal transid As Guid, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As Integer
        Dim _cmd As SqlCommand = _con.CreateCommand()
        With _cmd
            .CommandText = "DELETE FROM transaction_table WHERE trans_id = @trans_id"
            .CommandType = CommandType.Text
            .Transaction = _trn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@trans_id", SqlDbType.UniqueIdentifier)).Value = transid
        End With
        Return _cmd.ExecuteNonQuery()
    End Function

    ''' <summary>
    ''' The next transaction number: the highest trans_no plus one, or 1 for the first transaction.
    ''' A closed connection is opened first; one caller asks before opening it.
    ''' </summary>
    Public Shared Function gf_GetNewTransactionNumber(ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As Integer
        If _con.State <> ConnectionState.Open Then _con.Open()
        Dim _cmd As SqlCommand = _con.CreateCommand()
        With _cmd
            .CommandText = "SELECT COALESCE(MAX(trans_no), 0) + 1 FROM transaction_table"
            .CommandType = CommandType.Text
            .Transaction = _trn
            .Parameters.Clear()
        End With
        Return CInt(_cmd.ExecuteScalar())
    End Function

    ''' <summary>
    ''' The transaction row with its project's number and name as clc_project_number and
    ''' clc_project_name. The table has no rows when no transaction has this id.
    ''' </summary>
    Public Shared Function gf_GetTransactionByID(ByVal transid As Guid, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As DataTable
        Dim _cmd As SqlCommand = _con.CreateCommand()
        With _cmd
            .CommandText = "SELECT t.*, p.project_number AS clc_project_number, p.project_name AS clc_project_name " & _
                " FROM transaction_table t LEFT JOIN project p ON p.project_id = t.project_id WHERE t.trans_id = @trans_id"
            .CommandType = CommandType.Text
            .Transaction = _trn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@trans_id", SqlDbType.UniqueIdentifier)).Value = transid
        End With
        Dim dt As New DataTable("Transaction")
        Dim da As New SqlDataAdapter(_cmd)
        da.Fill(dt)
        Return dt
    End Function

    ''' <summary>
    ''' One row per transaction of the project and client dated within the range (both ends
    ''' included), with its items summed into PAYMENT, CREDIT, RETAINER and REFUND the way
    ''' Contact_Transaction sums them, and 'Lock Icon' '1' when an item was exported for accounting.
    ''' </summary>
    Public Shared Function gf_GetProjectTransactions(ByVal projectId As Guid, ByVal olclientID As Integer, ByVal fromDate As Date, ByVal toDate As Date, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As DataTable
        Dim _cmd As SqlCommand = _con.CreateCommand()
        With _cmd
            .CommandText = "SELECT T.trans_id, T.trans_no, T.transaction_date, T.reference_no, T.amount, " & _
                " SUM(COALESCE(CASE WHEN upper(TI.trans_type) = 'RETAINER' AND T.flag_payment_from_retainer = 1 AND (TI.flag_retainer_refund IS NULL OR TI.flag_retainer_refund = 0) THEN TI.amount " & _
                "   WHEN upper(TI.trans_type) = 'PAYMENT' OR upper(TI.trans_type) = 'OVERPAYMENT' THEN TI.amount ELSE 0 END, 0)) AS PAYMENT, " & _
                " SUM(COALESCE(CASE WHEN upper(TI.trans_type) = 'CREDIT' THEN TI.amount ELSE 0 END, 0)) AS CREDIT, " & _
                " SUM(COALESCE(CASE WHEN upper(TI.trans_type) = 'RETAINER' AND T.flag_payment_to_retainer = 1 THEN TI.amount " & _
                "   WHEN upper(TI.trans_type) = 'RETAINER' AND T.flag_payment_from_retainer = 1 THEN TI.amount * -1 " & _
                "   WHEN upper(TI.trans_type) = 'RETAINER' AND (T.flag_payment_from_retainer = 2 OR T.flag_payment_from_retainer = 3) THEN TI.amount ELSE 0 END, 0)) AS RETAINER, " & _
                " SUM(COALESCE(CASE WHEN upper(TI.trans_type) = 'REFUND' THEN TI.amount ELSE 0 END, 0)) AS REFUND, " & _
                " MAX(CASE WHEN TI.flag_exported_for_accounting = 1 THEN '1' END) AS 'Lock Icon' " & _
                " FROM transaction_table T INNER JOIN transaction_items TI ON TI.trans_id = T.trans_id " & _
                " WHERE TI.project_id = @project_id AND T.ol_client_id = @ol_client_id AND T.transaction_date BETWEEN @fromdate AND @todate " & _
                " GROUP BY T.trans_id, T.trans_no, T.transaction_date, T.reference_no, T.amount"
            .CommandType = CommandType.Text
            .Transaction = _trn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = projectId
            .Parameters.Add(New SqlParameter("@ol_client_id", SqlDbType.Int)).Value = olclientID
            .Parameters.Add(New SqlParameter("@fromdate", SqlDbType.DateTime)).Value = fromDate
            .Parameters.Add(New SqlParameter("@todate", SqlDbType.DateTime)).Value = toDate
        End With
        Dim dt As New DataTable("project transactions")
        Dim da As New SqlDataAdapter(_cmd)
        da.Fill(dt)
        Return dt
    End Function

    ''' <summary>
    ''' Clears the command's parameters and adds one per listed column, valued from the transaction.
    ''' Nothing becomes NULL; ol_client_id comes from cl_client_id.
    ''' </summary>
    Private Shared Sub lf_AddParameters(ByVal _cmd As SqlCommand, ByVal _trans As Transaction)
        With _cmd.Parameters
            .Clear()
            .Add(New SqlParameter("@trans_id", SqlDbType.UniqueIdentifier)).Value = _trans.trans_id
            .Add(New SqlParameter("@trans_no", SqlDbType.Int)).Value = _trans.trans_no
            .Add(New SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = If(_trans.project_id IsNot Nothing, _trans.project_id, DBNull.Value)
            .Add(New SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = If(_trans.contact_id IsNot Nothing, _trans.contact_id, DBNull.Value)
            .Add(New SqlParameter("@ol_client_id", SqlDbType.Int)).Value = If(_trans.cl_client_id IsNot Nothing, _trans.cl_client_id, DBNull.Value)
            .Add(New SqlParameter("@amount", SqlDbType.Float)).Value = If(_trans.amount IsNot Nothing, _trans.amount, DBNull.Value)
            .Add(New SqlParameter("@clc_account_balance", SqlDbType.Float)).Value = If(_trans.clc_account_balance IsNot Nothing, _trans.clc_account_balance, DBNull.Value)
            .Add(New SqlParameter("@clc_amount_remaining", SqlDbType.Float)).Value = If(_trans.clc_amount_remaining IsNot Nothing, _trans.clc_amount_remaining, DBNull.Value)
            .Add(New SqlParameter("@clc_contact_name", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(_trans.clc_contact_name), _trans.clc_contact_name, DBNull.Value)
            .Add(New SqlParameter("@clc_retainer_balance", SqlDbType.Float)).Value = If(_trans.clc_retainer_balance IsNot Nothing, _trans.clc_retainer_balance, DBNull.Value)
            .Add(New SqlParameter("@flag_credit", SqlDbType.Int)).Value = If(_trans.flag_credit IsNot Nothing, _trans.flag_credit, DBNull.Value)
            .Add(New SqlParameter("@flag_payment", SqlDbType.Int)).Value = If(_trans.flag_payment IsNot Nothing, _trans.flag_payment, DBNull.Value)
            .Add(New SqlParameter("@flag_payment_from_retainer", SqlDbType.Int)).Value = If(_trans.flag_payment_from_retainer IsNot Nothing, _trans.flag_payment_from_retainer, DBNull.Value)
            .Add(New SqlParameter("@flag_payment_to_retainer", SqlDbType.Int)).Value = If(_trans.flag_payment_to_retainer IsNot Nothing, _trans.flag_payment_to_retainer, DBNull.Value)
            .Add(New SqlParameter("@flag_refund", SqlDbType.Int)).Value = If(_trans.flag_refund IsNot Nothing, _trans.flag_refund, DBNull.Value)
            .Add(New SqlParameter("@flag_refund_retainer", SqlDbType.Int)).Value = If(_trans.flag_refund_retainer IsNot Nothing, _trans.flag_refund_retainer, DBNull.Value)
            .Add(New SqlParameter("@flag_retainer", SqlDbType.Int)).Value = If(_trans.flag_retainer IsNot Nothing, _trans.flag_retainer, DBNull.Value)
            .Add(New SqlParameter("@reference_no", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(_trans.reference_no), _trans.reference_no, DBNull.Value)
            .Add(New SqlParameter("@transaction_date", SqlDbType.DateTime)).Value = If(_trans.transaction_date IsNot Nothing, _trans.transaction_date, DBNull.Value)
            .Add(New SqlParameter("@transfer_trans_id", SqlDbType.UniqueIdentifier)).Value = If(_trans.transfer_trans_id IsNot Nothing, _trans.transfer_trans_id, DBNull.Value)
        End With
    End Sub
End Class
