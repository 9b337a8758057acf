' Declares two boolean flags for this web page, one starting True and one False; each request gets
' its own page instance, so their values do not carry over between requests.
Partial Class TEDetail
    Inherits System.Web.UI.Page
    Public _istime As Boolean = True
    Private _slipinselectdindexchanged As Boolean = False

    Public Sub New()
    End Sub

End Class
