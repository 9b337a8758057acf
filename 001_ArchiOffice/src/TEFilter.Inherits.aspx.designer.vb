Option Strict On
Option Explicit On


Partial Public Class TEFilter
    Inherits System.Web.UI.Page

End Class
