' Declares per-instance data fields for a web page's partial class, plus an empty constructor.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.DataVisualization.Charting
Imports System.Web.UI.WebControls

Partial Public Class Time1
    Inherits System.Web.UI.Page

    Dim dt As DataTable = Nothing, dr As DataRow = Nothing
    Dim ls_SQL As String = ""

    ''' <summary>
    ''' ASP.NET builds a new page per request, so this DataSet starts empty each time.
    ''' </summary>
    Dim data_set As New DataSet()

    Public Sub New()
    End Sub

End Class
