Partial Public Class TEList
    Inherits System.Web.UI.Page

End Class
