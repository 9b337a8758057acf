''' <summary>
''' The filters saved for one dashboard chart, as ChartFilters.LoadFilterData reads them back.
''' hasFilters is True when at least one filter is set.
''' </summary>
Public Class chartRTFilters

    ''' <summary>
    ''' Stored as an integer in chartFilters.chargeStatus; 0 (All) is the unfiltered default.
    ''' </summary>
    Public Enum ChargeCats
        All
        Charge
        NoCharge
    End Enum

    ''' <summary>
    ''' Stored as an integer in chartFilters.reimbStatus; 0 (All) is the unfiltered default.
    ''' </summary>
    Public Enum ReimbCats
        All
        Reimbursable
        NonReimbursable
    End Enum

    Public Property hasFilters As Boolean
    Public Property fromDate As Nullable(Of DateTime)
    Public Property toDate As Nullable(Of DateTime)
    Public Property excludeCurrMonth As Boolean
    Public Property activeProjects As Boolean
    Public Property principal As String
    Public Property department As String
    Public Property leader As String
    Public Property listPrincipal As List(Of String)
    Public Property listUsers As List(Of String)
    Public Property listDepartment As List(Of String)
    Public Property listLeader As List(Of String)
    Public Property chargeStatus As ChargeCats
    Public Property reimbStatus As ReimbCats

End Class
