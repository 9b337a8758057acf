Imports ArchiOffice
Imports System.Data.SqlClient
Imports System.Web
Imports System.Data
Imports System.IO
Imports System.Threading
Imports System.Web.UI
Imports System.Web.UI.WebControls


    ''' <summary>
    ''' The members share state through the ASP.NET Session rather than through fields. cnGlobal and
    ''' cnGlobalArk hold the open SqlConnection objects, and gs_ConnectString and
    ''' gs_ConnectStringArk hold the strings those connections were built from. AOCommandTimeOut,
    ''' when set, becomes the timeout of each SqlCommand created here. Members that fall back on the
    ''' session connection or read that timeout need HttpContext.Current, so they run only inside a
    ''' web request.
    ''' </summary>
    Public Module mdlData

#Region " Data Functions "

        ''' <summary>
        ''' Runs a query expected to yield one value and returns that value as text. It returns ""
        ''' for a blank command, for a NULL result, when no row comes back, and after an error while
        ''' executing. An execution error goes to gp_ExceptionHandler first. A caller therefore
        ''' can't tell an empty value from a failure. When pCN is Nothing, the method uses the
        ''' session connection that gp_cnGlobal prepares.
        ''' </summary>
        Public Function gf_ExecuteQueryScalar(ByVal pString As String, ByVal pCN As SqlConnection) As String
            'Arguments       String = Command
            '                SqlConnection = Connection object 

            Dim sql As SqlCommand
            Dim lo_DataScalar As Object

            ' Only blank or whitespace text takes this early exit. A Nothing command throws here,
            ' because Trim is called on it.
            If pString.Trim = String.Empty Then
                Return String.Empty
            End If

            ' gp_cnGlobal opens or rebuilds Session("cnGlobal"). When it writes an error page it
            ' also calls Response.End, which stops the request, so the cast below is not reached
            ' on those paths.
            If pCN Is Nothing Then
                gp_cnGlobal()
                pCN = CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)
            Else
                ' If a passed connection is closed, it is opened here and left open afterwards. A
                ' connection in any other state is used as it is.
                If pCN.State = ConnectionState.Closed Then pCN.Open()
            End If

            sql = New SqlCommand(pString, pCN)
            ' The session value is assigned to the Integer CommandTimeout by late-bound
            ' conversion, so it must hold a number. When the value is absent, the SqlCommand
            ' default of 30 seconds applies.
            If HttpContext.Current.Session("AOCommandTimeOut") IsNot Nothing Then sql.CommandTimeout = HttpContext.Current.Session("AOCommandTimeOut")

            Try
                lo_DataScalar = sql.ExecuteScalar
                ' ExecuteScalar returns Nothing when the query yields no rows, and DBNull when the
                ' first column of the first row is NULL. Both become "".
                If IsDBNull(lo_DataScalar) Or lo_DataScalar Is Nothing Then
                    lo_DataScalar = ""
                End If
                Return lo_DataScalar.ToString()
            Catch ex As Exception
                ' The exception is handed to gp_ExceptionHandler and is not rethrown. The caller
                ' only sees "".
                gp_ExceptionHandler(ex)
                Return String.Empty
            Finally
                sql = Nothing
            End Try

        End Function
        Public Function gf_ExecuteQueryScalar(ByVal pString As String, ByVal pCN As SqlConnection, pdataType As String) As Double
            'Arguments       String = Command
            '                SqlConnection = Connection object 

            Dim sql As SqlCommand
            Dim lo_DataScalar As Object

            If pString.Trim = String.Empty Then
                Return 0.0
            End If

            If pCN Is Nothing Then
                gp_cnGlobal()
                pCN = CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)
            Else
                If pCN.State = ConnectionState.Closed Then pCN.Open()
            End If

            sql = New SqlCommand(pString, pCN)
            If HttpContext.Current.Session("AOCommandTimeOut") IsNot Nothing Then sql.CommandTimeout = HttpContext.Current.Session("AOCommandTimeOut")

            Try
                lo_DataScalar = sql.ExecuteScalar

                If IsDBNull(lo_DataScalar) Or lo_DataScalar Is Nothing Then
                    Return 0.0
                Else
                    Return Convert.ToDouble(lo_DataScalar)
                End If

            Catch ex As Exception
                Return 0.0
            Finally
                sql = Nothing
            End Try

        End Function
        ''' <summary>
        ''' Runs a command that returns no rows and yields ExecuteNonQuery's count of affected rows.
        ''' The result starts at -1 and stays -1 for a blank command or when execution raises an
        ''' error. ExecuteNonQuery itself also returns -1 for statements that report no row count,
        ''' such as DDL. So -1 alone does not mean failure.
        ''' </summary>
        Public Function gf_ExecuteQuery(ByVal pCN As SqlConnection, ByVal pString As String) As Integer
            'Arguments       String = Command
            'Function Purpose:  This routine to execute query 
            'Function Overview: This routine to execute query 

            Dim sql As SqlCommand

            gf_ExecuteQuery = -1
            If pString.Trim = "" Then Exit Function
            If pCN Is Nothing Then
                gp_cnGlobal()
                pCN = CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)
            Else
                If pCN.State = ConnectionState.Closed Then pCN.Open()
            End If
            ' From here on, errors don't propagate. If ExecuteNonQuery fails, On Error Resume Next
            ' skips its assignment and the function returns the -1 set above. The connection
            ' fallback above still runs outside this handler.
            On Error Resume Next
            sql = New SqlCommand(pString, pCN)
            If HttpContext.Current.Session("AOCommandTimeOut") IsNot Nothing Then sql.CommandTimeout = HttpContext.Current.Session("AOCommandTimeOut")
            gf_ExecuteQuery = sql.ExecuteNonQuery()
            sql = Nothing
        End Function

        ''' <summary>
        ''' Fills a DataTable named "AO" from SQL, either one page at a time or all at once.
        ''' pCurrentPage is zero-based. Each Fill is tried twice, with a three-second pause between
        ''' the attempts. If the second attempt fails, the error goes to gp_ExceptionHandler and the
        ''' function returns Nothing. The adapter opens pcnGlobal itself if the connection is
        ''' closed, and closes it again after the fill.
        ''' </summary>
        Public Function gf_GetDataTable(ByRef pcnGlobal As SqlConnection, ByVal SQL As String, ByVal pCurrentPage As Short, ByVal pPageSize As Short, ByVal maxRecords As Integer, Optional ByVal GetAllRows As Boolean = False) As DataTable
            '****************************************************
            '* Function Name : gf_GetDataTable()
            '* Purpose       : To get the dataset in dataadapter 
            '* Arguments     : pcnGlobal - global connection
            '*             : SQL command

            '* Returns       : DataTable          
            '****************************************************
            Dim adp As SqlDataAdapter
            Dim DsData As DataSet
            Dim DtData As DataTable
            Dim ln_StartRow As Integer

            gf_GetDataTable = Nothing
            ' This is the zero-based row offset. The Short page number is widened to Integer
            ' first, so the product is computed as an Integer. Example: page 2 with a page size of
            ' 20 gives 40, and the page holds source rows 40 to 59.
            ln_StartRow = CInt(pCurrentPage) * pPageSize

            adp = New SqlDataAdapter(SQL, pcnGlobal)

            DsData = New DataSet()
            DtData = New DataTable

            Try
                ' With EnforceConstraints off, loading rows does not fail on constraint violations
                ' inside the DataSet.
                DsData.EnforceConstraints = False
                ' When GetAllRows is True, the paging arguments are ignored. A maxRecords above 0
                ' caps the row count from the first row; 0 or less reads every row.
                If GetAllRows = True Then
                    'Retrieving full data
                    If maxRecords > 0 Then
                        Try
                            adp.Fill(DsData, 0, maxRecords, "AO")
                        Catch ex As Exception
                            ' A single retry after a three-second pause covers a transient
                            ' failure. If the retry also fails, its exception reaches the outer
                            ' Catch.
                            Thread.Sleep(3000)
                            adp.Fill(DsData, 0, maxRecords, "AO")
                        End Try
                    Else
                        Try
                            adp.Fill(DsData, "AO")
                        Catch ex As Exception
                            Thread.Sleep(3000)
                            adp.Fill(DsData, "AO")
                        End Try
                    End If
                    DtData = DsData.Tables("AO")
                    Return DtData
                End If
                ' Fill skips the first ln_StartRow rows and keeps the next pPageSize; a page size
                ' of 0 keeps every row from ln_StartRow on. The server still sends the skipped
                ' rows, so later pages read more data. gf_GetPaginatedQuery instead limits the
                ' rows inside the SQL.
                Try
                    adp.Fill(DsData, ln_StartRow, pPageSize, "AO")
                Catch ex As Exception
                    Thread.Sleep(3000)
                    adp.Fill(DsData, ln_StartRow, pPageSize, "AO")
                End Try

                DtData = DsData.Tables("AO")
                Return DtData

            Catch ex As Exception
                ' gp_ExceptionHandler receives only the error from the second attempt, or a
                ' failure outside the fills. The caller gets Nothing and has to test for it.
                gp_ExceptionHandler(ex)
                Return Nothing
            Finally
                DtData.Dispose()
                DsData.Dispose()
                adp.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' The one-argument form: the query runs on the program's connection string.
        ''' </summary>
        Public Function gf_GetDataTable(ByVal SQL As String) As DataTable
            Return TypeHelper.gf_GetDataTable(SQL)
        End Function

        ''' <summary>
        ''' All rows up to MaximumRecord (0: all); the grid that shows them pages them itself, so
        ''' Obj_PageCntrl is not read. With cache the table read for page 0 is kept in the Session
        ''' and used again for the later pages of the same query.
        ''' </summary>
        Public Function gf_GetDataTable(ByRef pcnGlobal As SqlConnection, ByVal SQL As String, ByVal pCurrentPage As Integer, ByVal Obj_PageCntrl As Object, ByVal MaximumRecord As Integer, ByVal cache As Boolean) As DataTable
            ' The cache key is the full SQL text. Each distinct query string has its own Session
            ' entry, so two queries that differ only in spacing are cached separately.
            Dim ls_Key As String = "gf_GetDataTable_" & SQL
            ' Page 0 always queries again and refreshes the entry. Later pages reuse the entry
            ' only when a DataTable is stored. After a failed read the stored value is Nothing, so
            ' the TypeOf test fails and the next page queries again.
            If cache AndAlso pCurrentPage > 0 AndAlso TypeOf HttpContext.Current.Session(ls_Key) Is DataTable Then Return HttpContext.Current.Session(ls_Key)
            ' The named arguments select the Short-paged overload. Because GetAllRows is True, its
            ' page size of 0 is unused and MaximumRecord caps the rows (0 or less means all).
            ' Example: a MaximumRecord of 500 returns at most the first 500 rows, whatever the
            ' page number.
            gf_GetDataTable = gf_GetDataTable(pcnGlobal, SQL, pCurrentPage:=0, pPageSize:=0, maxRecords:=MaximumRecord, GetAllRows:=True)
            If cache Then HttpContext.Current.Session(ls_Key) = gf_GetDataTable
        End Function

        ''' <summary>
        ''' Unpaged form of the fill above. It reads every row of SQL into a table named "AO" and
        ''' retries once after three seconds. After a second failure it calls gp_ExceptionHandler
        ''' and returns Nothing.
        ''' </summary>
        Public Function gf_GetDataTable2(ByRef pcnGlobal As SqlConnection, ByVal SQL As String) As DataTable
            '****************************************************
            '* Function Name : gf_GetDataTable2()
            '* Purpose       : To get the dataset in dataadapter 
            '* Arguments     : pcnGlobal - global connection
            '*             : SQL command

            '* Returns       : DataTable          
            '****************************************************
            Dim adp As SqlDataAdapter
            Dim DsData As DataSet
            Dim DtData As DataTable

            adp = New SqlDataAdapter(SQL, pcnGlobal)

            DsData = New DataSet()
            DtData = New DataTable

            DsData.EnforceConstraints = False
            Try

                Try
                    adp.Fill(DsData, "AO")
                Catch ex As Exception
                    Thread.Sleep(3000)
                    adp.Fill(DsData, "AO")
                End Try

                DtData = DsData.Tables("AO")
                Return DtData

            Catch ex As Exception
                gp_ExceptionHandler(ex)
                Return Nothing
            Finally
                DtData.Dispose()
                DsData.Dispose()
                adp.Dispose()
            End Try

        End Function
        ''' <summary>
        ''' Asks the stored procedure spGetPaginatedRecords for one page of Query sorted by sortby.
        ''' All four values are passed as typed input parameters. The method makes two attempts, and
        ''' if both fail it returns Nothing without calling gp_ExceptionHandler.
        ''' </summary>
        Public Function gf_GetAllPaginatedRecords(ByVal pcnGlobal As SqlConnection, ByVal startIndex As Integer, ByVal pageSize As Integer, ByVal sortby As String, ByVal Query As String) As DataTable

            Dim Cmd As New SqlCommand
            Dim param As SqlParameter
            Dim adp As SqlDataAdapter
            Dim DtData As DataTable

            Cmd.Connection = pcnGlobal
            Cmd.CommandText = "spGetPaginatedRecords"
            Cmd.CommandType = CommandType.StoredProcedure

            'Create param
            param = New SqlParameter("@startIndex", startIndex)
            param.Direction = ParameterDirection.Input
            param.DbType = DbType.Int32
            Cmd.Parameters.Add(param)

            param = New SqlParameter("@pageSize", pageSize)
            param.Direction = ParameterDirection.Input
            param.DbType = DbType.Int32
            Cmd.Parameters.Add(param)

            param = New SqlParameter("@sortby", sortby)
            param.Direction = ParameterDirection.Input
            param.DbType = DbType.String
            Cmd.Parameters.Add(param)

            param = New SqlParameter("@query", Query)
            param.Direction = ParameterDirection.Input
            param.DbType = DbType.String
            Cmd.Parameters.Add(param)

            adp = New SqlDataAdapter(Cmd)

            DtData = New DataTable("AO")

            Try

                ' The second Fill runs immediately, without the pause used by the other fill
                ' methods.
                Try
                    adp.Fill(DtData)
                Catch ex As Exception
                    adp.Fill(DtData)
                End Try

                Return DtData

            Catch ex As Exception
                Return Nothing
            Finally
                DtData.Dispose()
                adp.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Stores in totalRecords the number of non-NULL Pk values that Query produces. Example: a
        ''' Query of "SELECT * FROM Orders" with a Pk of "OrderID" runs "Select Count(OrderID) from
        ''' (SELECT * FROM Orders ) AO". Query becomes a derived table, so SQL Server rejects an
        ''' ORDER BY in it unless TOP is present, and every column it returns needs a name.
        ''' </summary>
        Public Sub gf_GetAllPaginatedRecordsCount(ByVal pcnGlobal As SqlConnection, ByVal Query As String, ByVal Pk As String, ByRef totalRecords As Integer)
            Query = "Select Count(" & Pk & ") from (" & Query & " ) AO"
            ' gf_ExecuteQueryScalar returns "" on an error or an empty result. Val("") is 0, so a
            ' failed count reads as zero records.
            totalRecords = CInt(Val(gf_ExecuteQueryScalar(Query, pcnGlobal)))
        End Sub
        ''' <summary>
        ''' Rewrites Query in place so that it returns one window of rows, numbered by ROW_NUMBER
        ''' over SortBy. startIndex is 1-based because ROW_NUMBER starts at 1. The lower bound is
        ''' inclusive and the upper bound exclusive: a startIndex of 21 with a pageSize of 10 keeps
        ''' rowNumber 21 to 30. The result carries the extra rowNumber column. As with the count, an
        ''' ORDER BY inside Query needs TOP.
        ''' </summary>
        Public Sub gf_GetPaginatedQuery(ByRef Query As String, ByVal SortBy As String, ByVal startIndex As Integer, ByVal pageSize As Integer)
            Query = "Select * from ( SELECT  ROW_NUMBER() OVER(ORDER BY  " & SortBy & " ) AS rowNumber, * FROM ( " & Query & ") AS AOTable) As AO WHERE  rowNumber >= " & startIndex & " AND rowNumber <  " & startIndex + pageSize
        End Sub

        ''' <summary>
        ''' Reads an OLE DB query into a new DataTable. BeginLoadData and EndLoadData suspend
        ''' notifications, index upkeep and constraint checks during the load, and apply them once
        ''' at the end. Any error yields Nothing. The adapter opens pConn if it is closed and closes
        ''' it afterwards.
        ''' </summary>
        Public Function gf_GetDataTableOLEDB(ByVal pSQL As String, ByVal pConn As OleDb.OleDbConnection) As DataTable

            Dim lDA As OleDb.OleDbDataAdapter = Nothing
            Dim lDT As DataTable = Nothing

            Try
                lDT = New DataTable

                lDA = New OleDb.OleDbDataAdapter(pSQL, pConn)

                lDT.BeginLoadData()
                lDA.Fill(lDT)
                lDT.EndLoadData()

                Return lDT

            Catch ex As Exception
                Return Nothing
            Finally
                lDA.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Runs SQL on Session("cnGlobal") through gf_GetDataTable2 and returns the rows. It does
        ''' not call gp_cnGlobal, so that session entry must already hold a connection. Nothing
        ''' comes back both for an empty result and for a failed query.
        ''' </summary>
        Public Function gf_GetDataRows(ByVal SQL As String) As DataRowCollection
            '****************************************************
            '* Function Name : gf_GetDataRows()
            '* Purpose       : To get the dataset
            '* Arguments     :  SQL command
            '* Returns       :  Datarows         
            '****************************************************
            Dim LoConGlobal As SqlConnection
            Dim LoDataTable As DataTable

            LoConGlobal = CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)

            LoDataTable = gf_GetDataTable2(LoConGlobal, SQL)
            If LoDataTable IsNot Nothing AndAlso LoDataTable.Rows.Count > 0 Then
                Return LoDataTable.Rows
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Deletes the rows of ls_TableName whose ls_KeyName column equals ls_KeyValue. The key
        ''' value is sent as a parameter, while the table and column names are written into the
        ''' command text. The method returns 0 whatever number of rows was deleted, including none.
        ''' ls_DataProvider is not read, and errors are not caught here.
        ''' </summary>
        Public Function gf_DeleteRecord(ByVal ls_KeyValue As String, ByVal ls_KeyName As String, ByVal ls_TableName As String, ByVal ls_DataProvider As String, ByRef pCN As SqlConnection) As Short
            '****************************************************
            '* Function Name : gf_DeleteRecord()
            '* Purpose       : To delete record
            '* Arguments     : KeyValue - key value of record to delete
            '*             : keyname  - key name of record 
            '*             : TableName - table name
            '*             : DataProvider - data provider
            '*             : pCN - connection object
            '* Returns       : 0 - success
            '****************************************************
            Dim ls_SQL As String
            Dim cmd_SQLCmd As SqlCommand

            ' Only "" counts as empty here; a key made of spaces goes on to the DELETE. In VB
            ' string comparison Nothing equals "", so a Nothing key also returns 1.
            If ls_KeyValue = "" Then
                Return 1
            End If

            ls_SQL = "DELETE FROM " & ls_TableName & " "
            ls_SQL = ls_SQL & "WHERE " & ls_KeyName & " = @KeyValue;"

            cmd_SQLCmd = New SqlCommand(ls_SQL, pCN)
            cmd_SQLCmd.Parameters.AddWithValue("@KeyValue", ls_KeyValue)
            If HttpContext.Current.Session("AOCommandTimeOut") IsNot Nothing Then cmd_SQLCmd.CommandTimeout = HttpContext.Current.Session("AOCommandTimeOut")

            ' ExecuteNonQuery needs pCN to be open already. Unlike the query helpers, this method
            ' neither opens the connection nor falls back on the session connection.
            cmd_SQLCmd.ExecuteNonQuery()
            Return 0

        End Function
        ''' <summary>
        ''' Builds one "field = value" piece of an UPDATE statement from a string value, shaped by
        ''' pDataType. Any empty value becomes an unquoted NULL. Text and dates are quoted; numbers
        ''' and currency are not. Examples: ("Qty","","number") gives "Qty = NULL", and
        ''' ("ID","abc","guid") gives "ID = '{abc}'".
        ''' </summary>
        Public Function gf_AppendSQLUpdateString(ByVal pFieldName As String, ByVal pValue As String, Optional ByVal pDataType As String = "String") As String

            'Arguments   : pFieldName   String = Field Name
            '            : pValue       String = Field Value 
            '            : pDataType    String = Data Type 
            'Return Value:  New Values for SQL Command
            'Function Purpose:  This routine to append string to SQL Update Command

            Dim ld_CurrTimeZone As Date
            Dim ls_tmp As String
            Dim ln_value As String

            gf_AppendSQLUpdateString = ""

            ls_tmp = pValue

            ' pDataType is lower-cased, so Number and NUMBER both match. Unknown types, including
            ' the default String, are treated as text.
            Select Case pDataType.ToLower
                Case "guid"
                    If ls_tmp = "" Then
                        ls_tmp = "NULL"
                    Else
                        ls_tmp = "'{" & ls_tmp & "}'"
                    End If
                Case "number"
                    If ls_tmp = "" Then
                        ls_tmp = "NULL"
                    Else
                        ln_value = ""
                        ' A number goes through gf_ConvertUSNumToGlobalDecimal, then CDec, then
                        ' gf_ConvertNumToUSDecimal. ln_value is a String, so the Decimal is turned
                        ' back into text in between. If IsNumeric rejects it, the function returns
                        ' "" instead of a fragment.
                        ln_value = CDec(gf_ConvertUSNumToGlobalDecimal(ls_tmp))
                        If IsNumeric(ln_value) Then
                            ln_value = gf_ConvertNumToUSDecimal(ln_value)
                            ls_tmp = ln_value
                        Else
                            ls_tmp = ""
                            Exit Function
                        End If
                    End If
                Case "currency"
                    If ls_tmp = "" Then
                        ls_tmp = "NULL"
                    Else
                        ' FormatNumber rounds to two decimals. With all three TriState options
                        ' False, it adds no leading zero, no parentheses for negatives and no
                        ' digit grouping, and it uses the current culture's decimal sign. Example:
                        ' 1234.5 gives 1234.50 and 0.5 gives .50. The result is left unquoted.
                        ls_tmp = FormatNumber(CDec(ls_tmp), 2, TriState.False, TriState.False, TriState.False)
                    End If
                Case "date"
                    ' A field named lastupdated, in any case, always gets the current server time
                    ' converted to UTC and formatted by MakeUSDATE, whatever value was passed.
                    ' Other date fields use pValue as given.
                    If pFieldName.ToLower = "lastupdated" Then
                        ld_CurrTimeZone = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                        ls_tmp = MakeUSDATE(ld_CurrTimeZone, True)
                    End If
                    If ls_tmp = "" Then
                        ls_tmp = "NULL"
                    Else
                        ls_tmp = "'" & ls_tmp & "'"
                    End If
                Case Else
                    If ls_tmp = "" Then
                        ls_tmp = "NULL"
                    Else
                        ls_tmp = gf_CleanString(ls_tmp)
                        ls_tmp = "'" & ls_tmp & "'"
                    End If
            End Select
            gf_AppendSQLUpdateString = pFieldName & " = " & ls_tmp
        End Function
        ''' <summary>
        ''' Follows the same type rules as gf_AppendSQLUpdateString, but returns only the value, for
        ''' the VALUES list of an INSERT; the caller supplies the column order. It has no
        ''' lastupdated rule, and it adds the type date2. Example: ("12","currency") gives 12.00
        ''' unquoted, and ("x") gives gf_CleanString's result for x in single quotes.
        ''' </summary>
        Public Function gf_AppendSQLInsertString(ByVal pValue As String, Optional ByVal pDataType As String = "String") As String

            'Arguments   : pValue       String = Field Value 
            '            : pDataType    String = Data Type 
            'Return Value:  New Values for SQL Command
            'Function Purpose:  This routine to append string to SQL Insert Command

            Dim ls_tmp As String
            Dim ln_value As String

            gf_AppendSQLInsertString = ""

            ls_tmp = pValue

            Select Case pDataType.ToLower
                Case "guid"
                    If ls_tmp = "" Then
                        ls_tmp = "NULL"
                    Else
                        ls_tmp = "'{" & ls_tmp & "}'"
                    End If
                Case "number"
                    If ls_tmp = "" Then
                        ls_tmp = "NULL"
                    Else
                        ln_value = ""
                        ln_value = CDec(gf_ConvertUSNumToGlobalDecimal(ls_tmp))
                        If IsNumeric(ln_value) Then
                            ln_value = gf_ConvertNumToUSDecimal(ln_value)
                            ls_tmp = ln_value
                        Else
                            ls_tmp = ""
                        End If
                    End If
                Case "currency"
                    If ls_tmp = "" Then
                        ls_tmp = "NULL"
                    Else
                        ls_tmp = FormatNumber(CDec(ls_tmp), 2, TriState.False, TriState.False, TriState.False)
                    End If
                Case "date", "date2"
                    If ls_tmp = "" Then
                        ls_tmp = "NULL"
                    Else
                        ' date2 treats the value as server local time and converts it to UTC.
                        ' Because ls_tmp is a String, the Date is written back as text in the
                        ' current culture's format before quoting. A plain date is quoted exactly
                        ' as passed.
                        If pDataType.ToLower = "date2" Then
                            ls_tmp = TimeZone.CurrentTimeZone.ToUniversalTime(CDate(ls_tmp))
                        End If
                        ls_tmp = "'" & ls_tmp & "'"
                    End If
                Case Else
                    If ls_tmp = "" Then
                        ls_tmp = "NULL"
                    Else
                        ls_tmp = gf_CleanString(ls_tmp)
                        ls_tmp = "'" & ls_tmp & "'"
                    End If
            End Select
            gf_AppendSQLInsertString = ls_tmp
        End Function
        ''' <summary>
        ''' Turns a value into a trimmed string, or into DBNull.Value when it is blank. pDataType is
        ''' not read. IIf evaluates both branches, and ToString is called on pValue before any test,
        ''' so pValue must not be Nothing.
        ''' </summary>
        Public Function gf_ValidateConstraints(ByVal pValue As Object, Optional ByVal pDataType As String = "String") As Object

            gf_ValidateConstraints = IIf(pValue.ToString.Trim = "", DBNull.Value, pValue.ToString.Trim)

        End Function
        ''' <summary>
        ''' With Flag True, makes Session("cnGlobal") hold an open SqlConnection built from the
        ''' current settings; with Flag False, closes it. Settings are read before Flag is checked.
        ''' So even a close call first rebuilds gs_ConnectString, and it can end the request on a
        ''' bad configuration. Error branches write an HTML page from gf_BuildHTMLErrMsg and call
        ''' Response.End, which stops the request.
        ''' </summary>
        Public Sub gp_cnGlobal(Optional ByVal Flag As Boolean = True)

            'Arguments    : Flag = true (default) - open connection
            '                    : Flag = false - close connection
            'Return Value : None
            'Function Purpose : This routine to create global connection object
            'Function Overview : check connection state. If closed, then open the connection
            '           If pass is true, and connection status is closed, then open cn.
            '           If pass is false, and connection status is open, then close cn.

            Dim ls_DataProvider As String
            Dim ls_OpenConnectStr, ls_ErrMsg, ls_AdminReplyMsg As String

            Dim cn As SqlConnection

            'get Data Provider
            ls_DataProvider = ""
            ' In HOST mode the provider is fixed to SQL and gs_ConnectString must already be in
            ' the Session. Nothing is read from the settings, and an empty string ends the request
            ' with an error page.
            If HttpContext.Current.Session("Mode") = "HOST" Then
                HttpContext.Current.Session("gs_DataProvider") = "SQL"
                If HttpContext.Current.Session("gs_ConnectString") = "" Then
                    ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                    ls_ErrMsg = ls_ErrMsg & "<b>Database Connection String:-</b> " & HttpContext.Current.Session("gs_ConnectString") & "<BR><BR><BR>"
                    ls_AdminReplyMsg = "If the Problem still persists, please Contact Technical Support for more Assistance. "

                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_AdminReplyMsg, ""))
                    HttpContext.Current.Response.End()
                    Exit Sub
                End If
            Else
                ' Outside HOST mode, each setting is read from the APPSETTINGS section found
                ' through gs_SettingPath on every call, then kept in the Session. ProdCode and PWD
                ' pass through DoDecrypt first.
                HttpContext.Current.Session("gs_DataProvider") = ff_GetSettings("APPSETTINGS", "DataProvider", HttpContext.Current.Session("gs_SettingPath"))
                HttpContext.Current.Session("ProdCode") = DoDecrypt(ff_GetSettings("APPSETTINGS", "ProdCode", HttpContext.Current.Session("gs_SettingPath")))
                HttpContext.Current.Session("gs_ServerName") = ff_GetSettings("APPSETTINGS", "ServerName", HttpContext.Current.Session("gs_SettingPath"))
                HttpContext.Current.Session("gs_InitialCatalog") = ff_GetSettings("APPSETTINGS", "InitialCatalog", HttpContext.Current.Session("gs_SettingPath"))
                HttpContext.Current.Session("gs_saUID") = ff_GetSettings("APPSETTINGS", "UID", HttpContext.Current.Session("gs_SettingPath"))
                HttpContext.Current.Session("gs_saPWD") = DoDecrypt(ff_GetSettings("APPSETTINGS", "PWD", HttpContext.Current.Session("gs_SettingPath")))

                HttpContext.Current.Session("UseWinAuth") = ff_GetSettings("APPSETTINGS", "UseWinAuth", HttpContext.Current.Session("gs_SettingPath"))

                ' Despite its name, ls_DataProvider holds the UseWinAuth setting. A blank value
                ' counts as "0", which builds a SQL login string with user and password. Any other
                ' value builds an integrated-security (SSPI) string without credentials.
                ls_DataProvider = ff_GetSettings("APPSETTINGS", "UseWinAuth", HttpContext.Current.Session("gs_SettingPath"))

                If ls_DataProvider.Trim = "" Then ls_DataProvider = "0"
                If ls_DataProvider.Trim = "0" Then
                    ' Persist Security Info=True keeps the password in
                    ' SqlConnection.ConnectionString after Open. The opened connection's string
                    ' therefore still equals this rebuilt one in the comparison below. With
                    ' integrated security there is no password to drop.
                    HttpContext.Current.Session("gs_ConnectString") = "Persist Security Info=True;Data Source=" & HttpContext.Current.Session("gs_ServerName") & _
                                        ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";User ID=" & HttpContext.Current.Session("gs_saUID") & _
                                        ";Password=" & HttpContext.Current.Session("gs_saPWD") & ";Connection Timeout=180;"
                Else
                    HttpContext.Current.Session("gs_ConnectString") = "Persist Security Info=False;Data Source=" & HttpContext.Current.Session("gs_ServerName") & _
                                    ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";Integrated Security = SSPI;Connection Timeout=180;"
                End If
                ' The string built just above is never empty, so in this branch the check that can
                ' fail is an empty decrypted ProdCode.
                If HttpContext.Current.Session("gs_ConnectString") = "" Or HttpContext.Current.Session("ProdCode") = "" Then
                    ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                    ' The connection string shown to the user has the password replaced by *****,
                    ' e.g. "...;Password=*****;...". Each Replace runs only when its search text
                    ' is non-empty, because String.Replace throws on an empty old value. The
                    ' second pass masks Session("Password") in the already masked text, when that
                    ' text exists.
                    If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                        If HttpContext.Current.Session("gs_saPWD") <> "" Then
                            ls_OpenConnectStr = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                        End If
                        If HttpContext.Current.Session("Password") <> "" Then
                            ls_OpenConnectStr = If(ls_OpenConnectStr, HttpContext.Current.Session("gs_ConnectString").ToString).Replace(HttpContext.Current.Session("Password").ToString, "*****")
                        End If
                    Else
                        ls_OpenConnectStr = ""
                    End If

                    ls_ErrMsg = ls_ErrMsg & "Database Connection String : " & ls_OpenConnectStr & "<BR>"

                    ls_ErrMsg = ls_ErrMsg & "<b>Product Code:-</b>  " & HttpContext.Current.Session("ProdCode") & "<BR><BR>"
                    ls_AdminReplyMsg = HttpContext.Current.Session("gs_MyProductName") & " is not properly configured, please click on go to Company File Options Link." & _
                                        "<br>If the problem still persists, please Contact Technical Support for more Assistance. "
                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_AdminReplyMsg, HttpContext.Current.Session("strAdminPage") & ""))
                    HttpContext.Current.Response.End()
                    Exit Sub
                End If
            End If

            ' Flag True covers three cases. A stored connection with the same string is reopened
            ' only if it is Closed. A stored connection with a different string is replaced by a
            ' new one. When none is stored, a new one is opened and saved. A stored connection in
            ' any other state, such as Open or Broken, is left as it is.
            If Flag = True Then
                If HttpContext.Current.Session("cnGlobal") IsNot Nothing Then
                    ' Comparing the live connection's string with the rebuilt one detects settings
                    ' that changed since the connection was stored: server, catalog, user,
                    ' password or authentication mode.
                    If CType(HttpContext.Current.Session("cnGlobal"), SqlConnection).ConnectionString = HttpContext.Current.Session("gs_ConnectString") Then
                        If CType(HttpContext.Current.Session("cnGlobal"), SqlConnection).State = ConnectionState.Closed Then
                            Try
                                CType(HttpContext.Current.Session("cnGlobal"), SqlConnection).Open()
                            Catch ex As Exception
                                ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                                ls_OpenConnectStr = ""
                                If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                                    If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                        ls_OpenConnectStr = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                    End If
                                Else
                                    ls_OpenConnectStr = ""
                                End If
                                ls_ErrMsg = ls_ErrMsg & "Database Connection String : " & ls_OpenConnectStr & "<BR>"

                                ls_ErrMsg = ls_ErrMsg & "Error Message:-  " & ex.Message & "<BR>"
                                ls_ErrMsg = ls_ErrMsg & "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                                ls_ErrMsg = ls_ErrMsg & "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                                ls_AdminReplyMsg = "Please contact " & HttpContext.Current.Session("gs_MyProductName") & " administrator and refer to installation guide section - Security Permission." & "<BR>"
                                HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_AdminReplyMsg, HttpContext.Current.Session("strAdminPage")))
                                HttpContext.Current.Response.End()
                            End Try
                        End If
                    Else
                        ' The new connection is opened before the old one is closed and replaced.
                        ' If opening fails, the old one stays in the Session. Only SqlException is
                        ' caught here; any other exception from Open goes to the caller.
                        cn = New SqlConnection(HttpContext.Current.Session("gs_ConnectString"))
                        Try
                            cn.Open()
                            CType(HttpContext.Current.Session("cnGlobal"), SqlConnection).Close()
                            HttpContext.Current.Session("cnGlobal") = cn

                        Catch sqlex As SqlException
                            ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"

                            ls_OpenConnectStr = ""
                            If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                                If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                    ls_OpenConnectStr = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                End If
                            Else
                                ls_OpenConnectStr = ""
                            End If
                            ls_ErrMsg = ls_ErrMsg & "Database Connection String : " & ls_OpenConnectStr & "<BR>"
                            ls_ErrMsg = ls_ErrMsg & "Error Message:-  " & sqlex.Message & "<BR>"
                            ls_ErrMsg = ls_ErrMsg & "Error Stack Trace :-  " & sqlex.StackTrace & "<BR>"
                            ls_ErrMsg = ls_ErrMsg & "Error Source :-  " & sqlex.Source & "<BR><BR><BR>"
                            ls_AdminReplyMsg = "Please contact " & HttpContext.Current.Session("gs_MyProductName") & " administrator and refer to installation guide section - Security Permission." & "<BR>"

                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_AdminReplyMsg, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()
                        End Try
                    End If
                Else
                    ' When no connection is stored, a new one is opened and saved only after Open
                    ' succeeds, so a failed open leaves the entry Nothing.
                    cn = New SqlConnection(HttpContext.Current.Session("gs_ConnectString"))
                    Try
                        cn.Open()
                        HttpContext.Current.Session("cnGlobal") = cn

                    Catch sqlex As SqlException
                        ' A login failure gets its own message. Response.End stops the request
                        ' there, so the generic SQL error page below is written only for other
                        ' SqlExceptions.
                        If sqlex.Message.ToLower.Contains("login failed for user") Then
                            ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"

                            ls_OpenConnectStr = ""
                            If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                                If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                    ls_OpenConnectStr = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                End If
                            Else
                                ls_OpenConnectStr = ""
                            End If
                            ls_ErrMsg = ls_ErrMsg & "Database Connection String : " & ls_OpenConnectStr & "<BR>"
                            ls_ErrMsg = ls_ErrMsg & "Your database password is incorrect. "
                            ls_AdminReplyMsg = "If you are administrator, please click on below link and open your existing data file."""
                            ls_AdminReplyMsg = ls_AdminReplyMsg & "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_AdminReplyMsg, HttpContext.Current.Session("strAdminPage")))

                            HttpContext.Current.Response.End()
                        End If

                        ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"

                        ls_OpenConnectStr = ""
                        If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                ls_OpenConnectStr = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        Else
                            ls_OpenConnectStr = ""
                        End If
                        ls_ErrMsg = ls_ErrMsg & "Database Connection String : " & ls_OpenConnectStr & "<BR>"
                        ls_ErrMsg = ls_ErrMsg & "Error Message:-  " & sqlex.Message & "<BR>"
                        ls_ErrMsg = ls_ErrMsg & "Error Stack Trace :-  " & sqlex.StackTrace & "<BR>"
                        ls_ErrMsg = ls_ErrMsg & "Error Source :-  " & sqlex.Source & "<BR><BR><BR>"
                        ls_AdminReplyMsg = "Please contact " & HttpContext.Current.Session("gs_MyProductName") & " administrator and refer to installation guide section - Security Permission." & "<BR>"

                        HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_AdminReplyMsg, HttpContext.Current.Session("strAdminPage")))

                        HttpContext.Current.Response.End()

                    Catch ex As Exception
                        ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"

                        ls_OpenConnectStr = ""
                        If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                ls_OpenConnectStr = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        Else
                            ls_OpenConnectStr = ""
                        End If

                        ls_ErrMsg = ls_ErrMsg & "Database Connection String : " & ls_OpenConnectStr & "<BR>"
                        ls_ErrMsg = ls_ErrMsg & "Error Message:-  " & ex.Message & "<BR>"
                        ls_ErrMsg = ls_ErrMsg & "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                        ls_ErrMsg = ls_ErrMsg & "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                        ls_AdminReplyMsg = "Please contact " & HttpContext.Current.Session("gs_MyProductName") & " administrator and refer to installation guide section - Security Permission." & "<BR>"

                        HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_AdminReplyMsg, HttpContext.Current.Session("strAdminPage")))

                        HttpContext.Current.Response.End()
                    End Try

                End If
            Else
                ' Flag False only closes an open session connection. The object stays in the
                ' Session, and a later call with Flag True reopens it when the settings are
                ' unchanged.
                If HttpContext.Current.Session("cnGlobal") IsNot Nothing Then
                    If CType(HttpContext.Current.Session("cnGlobal"), SqlConnection).State = ConnectionState.Open Then CType(HttpContext.Current.Session("cnGlobal"), SqlConnection).Close()
                End If
            End If

        End Sub
        ''' <summary>
        ''' Binds pTable to grid. On pages named Employee, Vendor, Project or Client, a table with
        ''' fewer than 15 rows is first padded with blank rows, and the padding goes into pTable
        ''' itself. The page name is the request path's file name without .aspx, compared in upper
        ''' case.
        ''' </summary>
        Public Sub gp_BindGrid(ByRef grid As DataGrid, ByRef pTable As DataTable)
            Dim lcFilePath As String, lcfileName As String

            lcFilePath = HttpContext.Current.Request.Url.AbsolutePath
            lcfileName = (New FileInfo(lcFilePath)).Name.Replace(".aspx", "")

            If pTable.Rows.Count < 15 Then
                Select Case lcfileName.ToUpper
                    Case "EMPLOYEE", "VENDOR", "PROJECT", "CLIENT"
                        ' The loop runs from the current count to 15 inclusive, so the table ends
                        ' with 16 rows. A table of 10 rows gets 6 more; an empty table gets 16.
                        For lnIndex As Integer = pTable.Rows.Count To 15
                            Dim lcRow As DataRow
                            lcRow = pTable.NewRow
                            Select Case lcfileName.ToUpper
                                Case "EMPLOYEE", "VENDOR", "PROJECT"
                                    ' Employee, Vendor and Project rows get "" in the first
                                    ' column, so that column must accept a string. Client rows
                                    ' keep the column defaults.
                                    lcRow(0) = ""
                            End Select
                            pTable.Rows.Add(lcRow)
                        Next
                End Select
            End If

            grid.DataSource = Nothing
            grid.DataSource = pTable
            grid.DataBind()

        End Sub

        ''' <summary>
        ''' Runs a stored procedure with a single Integer input parameter named pParameterID, and
        ''' returns its first result set as a table named "AO". There is no retry, and any failure
        ''' returns Nothing without calling gp_ExceptionHandler.
        ''' </summary>
        Public Function gf_GetDataTableByProcedureCall(ByRef pcnGlobal As SqlConnection, ByVal pStoredProcedure_Name As String, ByVal pParameterID As String, ByVal pParameterValue As Integer) As DataTable

            Dim adp As SqlDataAdapter
            Dim DsData As DataSet
            Dim DtData As DataTable

            Dim param As SqlParameter


            ' The adapter's select command takes the procedure name as its text. Setting
            ' CommandType to StoredProcedure below makes SqlClient call the procedure by name with
            ' the attached parameter.
            adp = New SqlDataAdapter(pStoredProcedure_Name, pcnGlobal)
            param = New SqlParameter(pParameterID, pParameterValue)
            param.Direction = ParameterDirection.Input
            adp.SelectCommand.Parameters.Add(param)
            adp.SelectCommand.CommandType = CommandType.StoredProcedure

            If param.Value Is Nothing Or IsDBNull(param.Value) Then pParameterValue = 1234

            DsData = New DataSet()
            DtData = New DataTable

            Try
                DsData.EnforceConstraints = False
                adp.Fill(DsData, "AO")
                DtData = DsData.Tables("AO")
                Return DtData
            Catch ex As Exception
                Return Nothing
            Finally
                DtData.Dispose()
                DsData.Dispose()
                adp.Dispose()
            End Try

        End Function


#End Region
        ''' <summary>
        ''' Counterpart of gp_cnGlobal for a second database, whose catalog is the configured
        ''' InitialCatalog with ARK appended. It keeps its own Session entries:
        ''' gs_InitialCatalogArk, gs_ConnectStringArk and cnGlobalArk. It rewrites the shared
        ''' entries gs_DataProvider, ProdCode, gs_ServerName, gs_saUID, gs_saPWD and UseWinAuth with
        ''' the same values gp_cnGlobal reads. Its error branches write nothing to the response and
        ''' do not end the request, so cnGlobalArk may be absent or closed afterwards.
        ''' </summary>
        Public Sub gp_cnGlobalArk(Optional ByVal Flag As Boolean = True)

            'Arguments    : Flag = true (default) - open connection
            '                    : Flag = false - close connection
            'Return Value : None
            'Function Purpose : This routine to create global connection object
            'Function Overview : check connection state. If closed, then open the connection
            '           If pass is true, and connection status is closed, then open cn.
            '           If pass is false, and connection status is open, then close cn.

            Dim ls_DataProvider As String
            Dim ls_OpenConnectStr, ls_ErrMsg, ls_AdminReplyMsg As String

            Dim cn As SqlConnection

            'get Data Provider
            ls_DataProvider = ""
            If HttpContext.Current.Session("Mode") = "HOST" Then
                HttpContext.Current.Session("gs_DataProvider") = "SQL"
                If HttpContext.Current.Session("gs_ConnectStringArk") = "" Then
                    ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                    ls_ErrMsg = ls_ErrMsg & "<b>Database Connection String:-</b> " & HttpContext.Current.Session("gs_ConnectStringArk") & "<BR><BR><BR>"
                    ls_AdminReplyMsg = "If the Problem still persists, please Contact Technical Support for more Assistance. "

                    Exit Sub
                End If
            Else
                HttpContext.Current.Session("gs_DataProvider") = ff_GetSettings("APPSETTINGS", "DataProvider", HttpContext.Current.Session("gs_SettingPath"))
                HttpContext.Current.Session("ProdCode") = DoDecrypt(ff_GetSettings("APPSETTINGS", "ProdCode", HttpContext.Current.Session("gs_SettingPath")))
                HttpContext.Current.Session("gs_ServerName") = ff_GetSettings("APPSETTINGS", "ServerName", HttpContext.Current.Session("gs_SettingPath"))
                ' Example: a configured catalog named Main becomes MainARK. The server and
                ' credentials are the same as for the main database.
                HttpContext.Current.Session("gs_InitialCatalogArk") = ff_GetSettings("APPSETTINGS", "InitialCatalog", HttpContext.Current.Session("gs_SettingPath")) & "ARK"
                HttpContext.Current.Session("gs_saUID") = ff_GetSettings("APPSETTINGS", "UID", HttpContext.Current.Session("gs_SettingPath"))
                HttpContext.Current.Session("gs_saPWD") = DoDecrypt(ff_GetSettings("APPSETTINGS", "PWD", HttpContext.Current.Session("gs_SettingPath")))

                HttpContext.Current.Session("UseWinAuth") = ff_GetSettings("APPSETTINGS", "UseWinAuth", HttpContext.Current.Session("gs_SettingPath"))

                ls_DataProvider = ff_GetSettings("APPSETTINGS", "UseWinAuth", HttpContext.Current.Session("gs_SettingPath"))

                If ls_DataProvider.Trim = "" Then ls_DataProvider = "0"
                If ls_DataProvider.Trim = "0" Then
                    HttpContext.Current.Session("gs_ConnectStringArk") = "Persist Security Info=True;Data Source=" & HttpContext.Current.Session("gs_ServerName") & _
                                        ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalogArk") & ";User ID=" & HttpContext.Current.Session("gs_saUID") & _
                                        ";Password=" & HttpContext.Current.Session("gs_saPWD") & ";Connection Timeout=180;"
                Else
                    HttpContext.Current.Session("gs_ConnectStringArk") = "Persist Security Info=False;Data Source=" & HttpContext.Current.Session("gs_ServerName") & _
                                    ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalogArk") & ";Integrated Security = SSPI;Connection Timeout=180;"
                End If
                If HttpContext.Current.Session("gs_ConnectStringArk") = "" Or HttpContext.Current.Session("ProdCode") = "" Then
                    ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                    If HttpContext.Current.Session("gs_ConnectStringArk") <> "" Then
                        If HttpContext.Current.Session("gs_saPWD") <> "" Then
                            ls_OpenConnectStr = HttpContext.Current.Session("gs_ConnectStringArk").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                        End If
                        If HttpContext.Current.Session("Password") <> "" Then
                            ls_OpenConnectStr = HttpContext.Current.Session("gs_ConnectStringArk").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                        End If
                    Else
                        ls_OpenConnectStr = ""
                    End If

                    ls_ErrMsg = ls_ErrMsg & "Database Connection String : " & ls_OpenConnectStr & "<BR>"

                    ls_ErrMsg = ls_ErrMsg & "<b>Product Code:-</b>  " & HttpContext.Current.Session("ProdCode") & "<BR><BR>"
                    ls_AdminReplyMsg = HttpContext.Current.Session("gs_MyProductName") & " is not properly configured, please click on go to Company File Options Link." & _
                                        "<br>If the problem still persists, please Contact Technical Support for more Assistance. "
                    Exit Sub
                End If
            End If

            ' Flag True handles the same three cases as gp_cnGlobal, keyed on cnGlobalArk and
            ' gs_ConnectStringArk.
            If Flag = True Then
                If HttpContext.Current.Session("cnGlobalArk") IsNot Nothing Then
                    If CType(HttpContext.Current.Session("cnGlobalArk"), SqlConnection).ConnectionString = HttpContext.Current.Session("gs_ConnectStringArk") Then
                        If CType(HttpContext.Current.Session("cnGlobalArk"), SqlConnection).State = ConnectionState.Closed Then
                            Try
                                CType(HttpContext.Current.Session("cnGlobalArk"), SqlConnection).Open()
                            Catch ex As Exception
                                ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                                ls_OpenConnectStr = ""
                                If HttpContext.Current.Session("gs_ConnectStringArk") <> "" Then
                                    If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                        ls_OpenConnectStr = HttpContext.Current.Session("gs_ConnectStringArk").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                    End If
                                Else
                                    ls_OpenConnectStr = ""
                                End If
                                ls_ErrMsg = ls_ErrMsg & "Database Connection String : " & ls_OpenConnectStr & "<BR>"

                                ls_ErrMsg = ls_ErrMsg & "Error Message:-  " & ex.Message & "<BR>"
                                ls_ErrMsg = ls_ErrMsg & "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                                ls_ErrMsg = ls_ErrMsg & "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                                ls_AdminReplyMsg = "Please contact " & HttpContext.Current.Session("gs_MyProductName") & " administrator and refer to installation guide section - Security Permission." & "<BR>"
                            End Try
                        End If
                    Else
                        cn = New SqlConnection(HttpContext.Current.Session("gs_ConnectStringArk"))
                        Try
                            cn.Open()
                            HttpContext.Current.Session("cnGlobalArk") = cn

                        Catch sqlex As SqlException
                            ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"

                            ls_OpenConnectStr = ""
                            If HttpContext.Current.Session("gs_ConnectStringArk") <> "" Then
                                If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                    ls_OpenConnectStr = HttpContext.Current.Session("gs_ConnectStringArk").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                End If
                            Else
                                ls_OpenConnectStr = ""
                            End If
                            ls_ErrMsg = ls_ErrMsg & "Database Connection String : " & ls_OpenConnectStr & "<BR>"
                            ls_ErrMsg = ls_ErrMsg & "Error Message:-  " & sqlex.Message & "<BR>"
                            ls_ErrMsg = ls_ErrMsg & "Error Stack Trace :-  " & sqlex.StackTrace & "<BR>"
                            ls_ErrMsg = ls_ErrMsg & "Error Source :-  " & sqlex.Source & "<BR><BR><BR>"
                            ls_AdminReplyMsg = "Please contact " & HttpContext.Current.Session("gs_MyProductName") & " administrator and refer to installation guide section - Security Permission." & "<BR>"
                        End Try
                    End If
                Else
                    cn = New SqlConnection(HttpContext.Current.Session("gs_ConnectStringArk"))
                    Try
                        cn.Open()
                        HttpContext.Current.Session("cnGlobalArk") = cn

                    Catch sqlex As SqlException
                        If sqlex.Message.ToLower.Contains("login failed for user") Then
                            ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"

                            ls_OpenConnectStr = ""
                            If HttpContext.Current.Session("gs_ConnectStringArk") <> "" Then
                                If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                    ls_OpenConnectStr = HttpContext.Current.Session("gs_ConnectStringArk").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                End If
                            Else
                                ls_OpenConnectStr = ""
                            End If
                            ls_ErrMsg = ls_ErrMsg & "Database Connection String : " & ls_OpenConnectStr & "<BR>"
                            ls_ErrMsg = ls_ErrMsg & "Your database password is incorrect. "
                            ls_AdminReplyMsg = "If you are administrator, please click on below link and open your existing data file."""
                            ls_AdminReplyMsg = ls_AdminReplyMsg & "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"
                        End If

                        ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"

                        ls_OpenConnectStr = ""
                        If HttpContext.Current.Session("gs_ConnectStringArk") <> "" Then
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                ls_OpenConnectStr = HttpContext.Current.Session("gs_ConnectStringArk").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        Else
                            ls_OpenConnectStr = ""
                        End If
                        ls_ErrMsg = ls_ErrMsg & "Database Connection String : " & ls_OpenConnectStr & "<BR>"
                        ls_ErrMsg = ls_ErrMsg & "Error Message:-  " & sqlex.Message & "<BR>"
                        ls_ErrMsg = ls_ErrMsg & "Error Stack Trace :-  " & sqlex.StackTrace & "<BR>"
                        ls_ErrMsg = ls_ErrMsg & "Error Source :-  " & sqlex.Source & "<BR><BR><BR>"
                        ls_AdminReplyMsg = "Please contact " & HttpContext.Current.Session("gs_MyProductName") & " administrator and refer to installation guide section - Security Permission." & "<BR>"

                    Catch ex As Exception
                        ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"

                        ls_OpenConnectStr = ""
                        If HttpContext.Current.Session("gs_ConnectStringArk") <> "" Then
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                ls_OpenConnectStr = HttpContext.Current.Session("gs_ConnectStringArk").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        Else
                            ls_OpenConnectStr = ""
                        End If

                        ls_ErrMsg = ls_ErrMsg & "Database Connection String : " & ls_OpenConnectStr & "<BR>"
                        ls_ErrMsg = ls_ErrMsg & "Error Message:-  " & ex.Message & "<BR>"
                        ls_ErrMsg = ls_ErrMsg & "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                        ls_ErrMsg = ls_ErrMsg & "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                        ls_AdminReplyMsg = "Please contact " & HttpContext.Current.Session("gs_MyProductName") & " administrator and refer to installation guide section - Security Permission." & "<BR>"
                    End Try

                End If
            Else
                ' Closing works as in gp_cnGlobal: the connection object stays in the Session for
                ' a later reopen.
                If HttpContext.Current.Session("cnGlobalArk") IsNot Nothing Then
                    If CType(HttpContext.Current.Session("cnGlobalArk"), SqlConnection).State = ConnectionState.Open Then CType(HttpContext.Current.Session("cnGlobalArk"), SqlConnection).Close()
                End If
            End If

        End Sub
    End Module
