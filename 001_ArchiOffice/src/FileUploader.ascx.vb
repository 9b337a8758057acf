' Wraps an ASP.NET FileUpload control as a user control that reports whether a file was posted and
' its name, and accepts an upload location.
Imports System.Web.UI

Public Class FileUploader
    Inherits System.Web.UI.UserControl

    Protected WithEvents gcFileUpload As Global.System.Web.UI.WebControls.FileUpload

    Private _uploadLocation As String

    Public ReadOnly Property hasFile As Boolean
        Get
            Return gcFileUpload.HasFile
        End Get
    End Property

    Public ReadOnly Property fileName As String
        Get
            ' Any exception while reading the posted name is swallowed, and an empty string is
            ' returned instead.
            Try
                Return gcFileUpload.FileName
            Catch e As Exception
                Return String.Empty
            End Try

        End Get
    End Property

    Public WriteOnly Property uploadLocation As String
        Set(value As String)
            _uploadLocation = value
        End Set
    End Property

End Class
