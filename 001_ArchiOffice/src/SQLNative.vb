Imports System.Data.SqlClient

''' <summary>
''' Runs one statement at a time against the company database. New() takes the connection string
''' and command timeout that the startup put in the Session (gs_ConnectString, AOCommandTimeOut).
''' Parameters added with AddParameter go with the next Execute call and are then cleared.
''' </summary>
Public Class SQLNative
    Private _ConnectionString As String = ""
    Private _CommandTimeout As Integer = 30
    Private _Parameters As New List(Of SqlParameter)
    Private _Connection As SqlConnection

    ''' <summary>
    ''' When True (the default) each call closes its connection when done; a reader closes it
    ''' when the reader is closed.
    ''' </summary>
    Public AutoCloseConnection As Boolean = True

    Public Sub New()
        If HttpContext.Current IsNot Nothing AndAlso HttpContext.Current.Session IsNot Nothing Then
            _ConnectionString = HttpContext.Current.Session("gs_ConnectString") & ""
            If IsNumeric(HttpContext.Current.Session("AOCommandTimeOut")) Then _CommandTimeout = CInt(HttpContext.Current.Session("AOCommandTimeOut"))
        End If
    End Sub

    Public Sub New(ByVal pConnectionString As String, ByVal pCommandTimeout As Integer)
        _ConnectionString = pConnectionString
        _CommandTimeout = pCommandTimeout
    End Sub

    Public ReadOnly Property ConnectionString As String
        Get
            Return _ConnectionString
        End Get
    End Property

    Public Sub AddParameter(ByVal pName As String, ByVal pType As SqlDbType, ByVal pValue As Object)
        Dim lParam As New SqlParameter(pName, pType)
        lParam.Value = If(pValue Is Nothing, DBNull.Value, pValue)
        _Parameters.Add(lParam)
    End Sub

    ''' <summary>
    ''' Runs an INSERT, UPDATE or DELETE and returns the number of rows it touched. The connection
    ''' stays open for the next call only when pCloseConnection and AutoCloseConnection are both False.
    ''' </summary>
    Public Function ExecuteSql(ByVal pSQL As String, ByVal pCloseConnection As Boolean) As Integer
        Dim lCmd As SqlCommand = lf_Command(pSQL, CommandType.Text)
        Try
            Return lCmd.ExecuteNonQuery()
        Finally
            If pCloseConnection OrElse AutoCloseConnection Then lp_Close()
        End Try
    End Function

    Public Function ExecuteSqlReader(ByVal pSQL As String) As SqlDataReader
        Dim lCmd As SqlCommand = lf_Command(pSQL, CommandType.Text)
        Try
            If AutoCloseConnection Then
                Dim lReader As SqlDataReader = lCmd.ExecuteReader(CommandBehavior.CloseConnection)
                _Connection = Nothing
                Return lReader
            End If
            Return lCmd.ExecuteReader()
        Catch
            lp_Close()
            Throw
        End Try
    End Function

    Public Function ExecuteScalar(ByVal pSQL As String) As Object
        Dim lCmd As SqlCommand = lf_Command(pSQL, CommandType.Text)
        Try
            Return lCmd.ExecuteScalar()
        Finally
            If AutoCloseConnection Then lp_Close()
        End Try
    End Function

    ''' <summary>The rows go into a table named pTableName.</summary>
    Public Function ExecuteSqlDataSet(ByVal pSQL As String, Optional ByVal pTableName As String = "Table") As DataSet
        Dim lCmd As SqlCommand = lf_Command(pSQL, CommandType.Text)
        Dim lDS As New DataSet
        Try
            Using lDA As New SqlDataAdapter(lCmd)
                lDA.Fill(lDS, pTableName)
            End Using
            Return lDS
        Finally
            If AutoCloseConnection Then lp_Close()
        End Try
    End Function

    ''' <summary>Runs a stored procedure; its rows go into a table named pTableName.</summary>
    Public Function ExecuteSPDataSet(ByVal pProcedureName As String, ByVal pTableName As String) As DataSet
        Dim lCmd As SqlCommand = lf_Command(pProcedureName, CommandType.StoredProcedure)
        Dim lDS As New DataSet
        Try
            Using lDA As New SqlDataAdapter(lCmd)
                lDA.Fill(lDS, pTableName)
            End Using
            Return lDS
        Finally
            If AutoCloseConnection Then lp_Close()
        End Try
    End Function

    Public Function ExecuteSqlDatatable(ByVal pSQL As String) As DataTable
        Return ExecuteSqlDataSet(pSQL).Tables(0)
    End Function

    Public Sub ExecuteSP(ByVal pProcedureName As String)
        Dim lCmd As SqlCommand = lf_Command(pProcedureName, CommandType.StoredProcedure)
        Try
            lCmd.ExecuteNonQuery()
        Finally
            If AutoCloseConnection Then lp_Close()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the connection if needed and builds the command with the parameters added so far,
    ''' which are then cleared.
    ''' </summary>
    Private Function lf_Command(ByVal pText As String, ByVal pType As CommandType) As SqlCommand
        If _Connection Is Nothing Then _Connection = New SqlConnection(_ConnectionString)
        If _Connection.State <> ConnectionState.Open Then _Connection.Open()
        Dim lCmd As New SqlCommand(pText, _Connection)
        lCmd.CommandType = pType
        lCmd.CommandTimeout = _CommandTimeout
        lCmd.Parameters.AddRange(_Parameters.ToArray())
        _Parameters.Clear()
        Return lCmd
    End Function

    Private Sub lp_Close()
        If _Connection IsNot Nothing Then
            _Connection.Close()
            _Connection = Nothing
        End If
    End Sub
End Class
