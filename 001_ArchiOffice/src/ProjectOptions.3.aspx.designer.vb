Option Strict On
Option Explicit On


Partial Public Class ProjectOptions
    Inherits System.Web.UI.Page

End Class
