' Declares a web page class with nullable totals, a slip count, paging defaults and an index
' field, plus an empty constructor.
Option Strict On
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.DataVisualization.Charting
Imports System.Drawing
Imports System.Dynamic
Imports System.Web.Services
Imports System.Data.Common
Imports System.Web.UI.HtmlControls

Partial Public Class TEFilter
    Inherits System.Web.UI.Page
#Region "Page Level Variables"
    ''' <summary>
    ''' These are nullable, so each total stays Nothing rather than zero until it is assigned.
    ''' </summary>
    Dim time_agg_time_hours As Decimal?, time_agg_time_total As Decimal?, time_agg_exp_total As Decimal?
    Dim totalSlips As Integer
    Dim gPageCount As Integer = 10
    Dim gPagerRequest As Short = 2
#End Region

    Private iOriginalIndex As Integer

    Public Sub New()
    End Sub
End Class
