Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports Microsoft.Win32
Imports System.io
Imports System.Linq
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports System.Web
Imports System.Runtime.InteropServices
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Reports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Translates a comma-terminated list of display column captions into database column names and
    ''' passes the rejoined list to fp_ActualOrderBy. It has no As clause, so it returns Object.
    ''' </summary>
    Private Function fp_CreateSortBy(ByVal OrderBy As String)
        Dim OrderbyToUse As String = ""
        Dim sortByArray As String()
        Dim OrderbyString As String = ""
        ' The report's name is looked up from the report id kept in session. It decides how the
        ' captions Client, Principal and Project Leader map, because different reports expose them
        ' under different column names.
        OrderbyString = report.GetReportName(Session("Reports_report_id").ToString)
        ' Drops the trailing comma the caller appends. The input must be non-empty, otherwise
        ' Remove gets a negative index and throws ArgumentOutOfRangeException.
        OrderBy = OrderBy.Remove(OrderBy.Length - 1, 1).ToString
        sortByArray = Split(OrderBy, ",")
        For i As Integer = 0 To sortByArray.Count - 1
            ' Matching is case-insensitive through ToUpper, but entries are not trimmed, and a
            ' caption with no matching Case is kept unchanged. Example: "Company Name,Zip,"
            ' becomes COMPANY and CONZIP, joined as "COMPANY,CONZIP".
            Select Case sortByArray(i).ToUpper
                Case "COMPANY NAME"
                    sortByArray(i) = "COMPANY"
                Case "CONTACT NAME"
                    sortByArray(i) = "CONNAME"
                Case "CITY"
                    sortByArray(i) = "CONCITY"
                Case "STATE"
                    sortByArray(i) = "CONSTATE"
                Case "ZIP"
                    sortByArray(i) = "CONZIP"
                Case "CLIENT"
                    Select Case OrderbyString.ToUpper
                        Case "ACCOUNTS RECEIVABLE REPORT", "ACCOUNTS RECEIVABLE DETAIL", "ACCOUNTS RECEIVABLE 8 STEPS"
                            sortByArray(i) = "CLIENTLAST"
                        Case "CONTACT BILLS LIST", "CONTACT TRANSACTIONS LIST", "EMAIL LIST"
                            sortByArray(i) = "LNAME"
                        Case "PROJECT LIST WITH PHASES & CODES"
                            sortByArray(i) = "CLIENTNAME"
                        Case Else
                            sortByArray(i) = "CONLAST"
                    End Select
                Case "PROJECT NO", "NUMBER"
                    sortByArray(i) = "PROJNO"
                Case "PROJECT NAME"
                    sortByArray(i) = "PROJNAME"
                Case "NOTE TYPE"
                    sortByArray(i) = "NOTETYPE"
                Case "PROJECT TYPE"
                    sortByArray(i) = "PROJTYPE"
                Case "PRINCIPAL"
                    Select Case OrderbyString.ToUpper
                        Case "RETAINER REPORT"
                            sortByArray(i) = "PRINCIPAL"
                        Case "PROJECT LIST WITH PHASES & CODES"
                            sortByArray(i) = "PRINCNAME"
                        Case Else
                            sortByArray(i) = "PRINCLAST"
                    End Select
                Case "PROJECT LEADER"
                    Select Case OrderbyString.ToUpper
                        Case "PROJECT LIST WITH PHASES & CODES"
                            sortByArray(i) = "LEADERNAME"
                        Case Else
                            sortByArray(i) = "LEADER"
                    End Select
                Case "ROLE"
                    sortByArray(i) = "EMPROLE"
                Case "EMPLOYEE"
                    ' Expands to two columns, so the joined list gains an extra comma-separated
                    ' item.
                    sortByArray(i) = "EMPLAST, EMPFIRST"
                Case "PHASE"
                    sortByArray(i) = "PHASE"
                Case "JOB CODE"
                    sortByArray(i) = "JOBCODE"
                Case "FROM"
                    sortByArray(i) = "E_FROM"
                Case "DATE RECEIVED"
                    sortByArray(i) = "E_DATE"
                Case "LEADER"
                    sortByArray(i) = "LEADERFIRST"
                Case "SERVICE TYPE"
                    sortByArray(i) = "SERVICETYPE"
                Case "RESPONSIBLE"
                    sortByArray(i) = "RESPLAST"
                Case "FIRST NAME"
                    sortByArray(i) = "CONFIRST"
                Case "LAST NAME"
                    sortByArray(i) = "CONLAST"
                Case "CONTACT"
                    sortByArray(i) = "CONLAST"
            End Select
        Next

        ' Rejoins the items with a trailing comma, which the next step strips again.
        For i As Integer = 0 To sortByArray.Count - 1
            OrderbyToUse = OrderbyToUse & sortByArray(i) & ","
        Next
        OrderbyToUse = OrderbyToUse.Remove(OrderbyToUse.Length - 1, 1).ToString
        Return fp_ActualOrderBy(OrderbyToUse)
    End Function
    ''' <summary>
    ''' Builds an OR-joined filter from a comma-terminated list of address kinds. For example,
    ''' "Billing,Mailing," yields "BILLING =1 OR MAILING =1", and unrecognised kinds pass through as
    ''' written. Empty input throws at the first Remove, as in fp_CreateSortBy.
    ''' </summary>
    Private Function fp_CreateAddressToUse(ByVal AddressToUse As String)
        Dim stringCon As String = ""
        'First remove the last comma from the string
        AddressToUse = AddressToUse.Remove(AddressToUse.Length() - 1, 1).ToString
        'Convert to array, split string on comma
        Dim CAUArray As String() = AddressToUse.Split(","c)
        For i As Integer = 0 To CAUArray.Count() - 1
            Select Case CAUArray(i).ToUpper
                Case "BILLING"
                    CAUArray(i) = "BILLING =1"
                Case "MAILING"
                    CAUArray(i) = "MAILING =1"
                Case "DIRECTORY"
                    CAUArray(i) = "DIRECTORY =1"
            End Select
        Next
        'Recreate the string
        For j As Integer = 0 To CAUArray.Count - 1
            ' Each item gets a trailing " OR ", and those four characters are removed after the
            ' loop.
            stringCon = stringCon & CAUArray(j) & " OR "
        Next
        'Remove last OR
        stringCon = stringCon.Remove(stringCon.Length - 4, 4).ToString
        'Return the string
        Return stringCon
    End Function
    ''' <summary>
    ''' Returns True when the selected standard report is not offered in the licensed edition, after
    ''' registering a client script that shows the matching alert; otherwise returns False.
    ''' </summary>
    Private Function fp_EditionCheck()
        Dim GreyOut As Boolean
        ' Membership is tested by a substring search for the selected node value within this
        ' combined string, not by comparing separate list items.
        Dim strNoContactShowBasicReportsID As String = "00000025-0000-0000-0000-000000000000 , " & _
                                                       "00000026-0000-0000-0000-000000000000," & _
                                                       "00000027-0000-0000-0000-000000000000"
        ' Requires a selected node: SelectedNode is Nothing otherwise, and reading Value then
        ' throws NullReferenceException.
        If strNoContactShowBasicReportsID.Contains(tvStandardReports.SelectedNode.Value) Then
            ' Reports in the first group are blocked in both Basic and Professional editions and
            ' trigger js_FlavourAlert(2).
            If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper() = "BASIC" Or
                TimeLockRegLic.gs_ProdFlavorFullName.ToUpper() = "PROFESSIONAL" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "reportNotAvailable", _
                                                        "<script language=Javascript>  js_FlavourAlert(2); </script>")
                ' When the edition is not restricted for this report, GreyOut is never assigned
                ' and keeps the Boolean default False.
                GreyOut = True
            End If
        ElseIf "00000112-0000-0000-0000-000000000000".Contains(tvStandardReports.SelectedNode.Value) Then
            If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper() = "BASIC" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "reportNotAvailable", _
                                                        "<script language=Javascript>  js_FlavourAlert(1); </script>")
                GreyOut = True
            End If
        Else
            GreyOut = False
        End If
        Return GreyOut
    End Function
End Class
