Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Data.SqlClient
Imports System.Security.Cryptography

Partial Public Class Dashboard
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The page framework fills these fields by matching each name to a server control ID in the
    ''' markup. Renaming a field without renaming its control leaves the field Nothing at runtime.
    ''' WithEvents lets handler methods in this class attach with Handles clauses.
    ''' </summary>
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents info As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents CrDecimalSeperator As System.Web.UI.WebControls.HiddenField
    Protected WithEvents CrGroupSeperator As System.Web.UI.WebControls.HiddenField
    Protected WithEvents crTestValue As System.Web.UI.WebControls.HiddenField
    Protected WithEvents CrSymbol As System.Web.UI.WebControls.HiddenField
    Protected WithEvents AODateFormat As System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' A new page object is created for every request, so these fields start fresh on each
    ''' postback. Anything needed across postbacks has to go through view state or the hidden fields
    ''' above.
    ''' </summary>
    Dim sqlNative As SQLNative
    ''' <summary>
    ''' This stays Nothing until a query assigns it, so code that reads it first must check for
    ''' Nothing.
    ''' </summary>
    Dim f_dt As DataTable = Nothing
    Dim f_sql As String = ""
    ''' <summary>
    ''' With no initializer this starts as Nothing rather than "". VB's &amp; operator treats
    ''' Nothing as an empty string when concatenating.
    ''' </summary>
    Dim strWhereClause As String

End Class
