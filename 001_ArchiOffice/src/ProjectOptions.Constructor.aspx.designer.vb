Option Strict On
Option Explicit On


Partial Public Class ProjectOptions
    Inherits System.Web.UI.Page

    Public Sub New()
    End Sub

End Class
