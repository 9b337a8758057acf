''' <summary>
''' Declares only a private constructor, so code outside the class cannot create instances.
''' </summary>
Public Class InvoiceDefaultDAL
    Private Sub New()

    End Sub



End Class
