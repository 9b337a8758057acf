Imports System.Configuration
Imports System.Data.SqlClient

''' <summary>
''' Reads connection strings from the application's configuration, either by provider name or by
''' entry name.
''' </summary>
Public Class Connection
    Private ReadOnly _connStr As String
    Private _ConnectionStringByProvider As String
    Private _ConnectionStringByName As String

    Public ReadOnly Property ConnectionString As String
        Get
            ' A new SQLNative instance is created on every read.
            ConnectionString = New SQLNative().ConnectionString
        End Get
    End Property

    Public Property ConnectionStringByProvider As String
        Get
            ' The lookup runs again on every read, using the stored provider name; the result is
            ' Nothing if no entry matches.
            ConnectionStringByProvider = GetConnectionStringByProvider(_ConnectionStringByProvider)
        End Get
        Set(value As String)
            _ConnectionStringByProvider = value
        End Set
    End Property

    Public Property ConnectionStringByName As String
        Get
            ConnectionStringByName = GetConnectionStringByName(_ConnectionStringByName)
        End Get
        Set(value As String)
            _ConnectionStringByName = value
        End Set
    End Property

    ''' <summary>
    ''' Entries are scanned in configuration order, and the first whose ProviderName equals the
    ''' argument wins, so later entries with the same provider are never returned.
    ''' </summary>
    Public Function GetConnectionStringByProvider(_ConnectionStringByProvider As String) As String
        Dim _ConnectionString As String = Nothing
        Dim css As ConnectionStringSettingsCollection = System.Configuration.ConfigurationManager.ConnectionStrings

        If css IsNot Nothing Then
            For Each connStringSetting As ConnectionStringSettings In css
                If connStringSetting.ProviderName = _ConnectionStringByProvider Then
                    _ConnectionString = connStringSetting.ConnectionString
                    Exit For
                End If
            Next
        End If

        Return _ConnectionString
    End Function

    Public Function GetConnectionStringByName(_ConnectionStringByName As String) As String

        Dim _ConnectionString As String = Nothing
        ' The named indexer yields Nothing for an unknown name, so this method returns Nothing
        ' instead of throwing.
        Dim css As ConnectionStringSettings = System.Configuration.ConfigurationManager.ConnectionStrings(_ConnectionStringByName)

        If css IsNot Nothing Then
            _ConnectionString = css.ConnectionString
        End If

        Return _ConnectionString

    End Function

End Class
