''' <summary>
''' The contact record's page (Contact/ContactEdit.aspx) that holds the contact tabs. The tab pages
''' use its type as the key when they register their scripts.
''' </summary>
Partial Public Class ContactEdit
    Inherits System.Web.UI.Page
End Class
