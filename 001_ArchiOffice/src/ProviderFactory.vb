' Builds database connections from configuration. GetProvider reads the Provider entry of the
' AppProvider config section as an EnumProviders value, and GetConnection turns that value into a
' new, unopened connection with no connection string. CreateDbConnection is a separate path: it
' looks up a DbProviderFactory by provider name and assigns the given connection string.
Imports System.Configuration
Imports System.Web
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

Public Class ProviderFactory


    Public Enum EnumProviders
        ODBC
        SQLClient
        OLEDB
        PostgreSQL
        MySQL
    End Enum

    Public Shared Function GetConnection() As IDbConnection
        Select Case GetProvider()
            Case EnumProviders.ODBC
                Return New Data.Odbc.OdbcConnection()
            Case EnumProviders.SQLClient
                Return New SqlConnection()
            Case EnumProviders.OLEDB
                Return New Data.OleDb.OleDbConnection()
            ' PostgreSQL, MySQL and any other unmatched value land here, so callers must check for
            ' Nothing.
            Case Else
                Return Nothing
        End Select
    End Function


    Public Shared Function GetProvider() As EnumProviders
        ' The stored value must convert to EnumProviders, where declaration order makes ODBC 0,
        ' SQLClient 1 and OLEDB 2.
        Return CType(CType(System.Configuration.ConfigurationManager.GetSection("AppProvider"), IDictionary)("Provider"), EnumProviders)
    End Function

    ''' <summary>
    ''' Alternate method (to be used with obtaining dbconnection).
    ''' </summary>
    Public Shared Function CreateDbConnection(ByVal providerName As String, ByVal connectionString As String) As System.Data.Common.DbConnection
        Dim connection As System.Data.Common.DbConnection = Nothing

        ' A Nothing connection string returns Nothing without showing any message.
        If (connectionString IsNot Nothing) Then
            Try
                Dim factory As System.Data.Common.DbProviderFactory = System.Data.Common.DbProviderFactories.GetFactory(providerName)
                connection = factory.CreateConnection()
                connection.ConnectionString = connectionString
            Catch ex As Exception
                ' When the provider name is unknown or the connection string is rejected, any
                ' partly built connection is dropped, the message goes to Alert.Show, and Nothing
                ' is returned.
                If (connection IsNot Nothing) Then
                    connection = Nothing
                End If

                Alert.Show(ex.Message)
            End Try
        End If

        Return connection
    End Function

End Class
