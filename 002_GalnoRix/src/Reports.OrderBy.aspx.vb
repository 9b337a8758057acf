' Builds the column list for a report's sort clause from the report chosen in the current session
' and the sort key the user picked. fp_ActualOrderBy looks up the report's name from the id held
' in session, then matches that name and the key against fixed pairs, each giving a
' comma-separated column list. For a group of time and expense reports the key itself is spliced
' into the clause, so fp_IsSortColumnList first checks that it is only column names with optional
' ASC or DESC. An unknown report name or key leaves the result empty.
#Region "Imports"
Imports System
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports System.Text.RegularExpressions
Imports CrystalDecisions.CrystalReports.Engine

#End Region

Partial Public Class Reports
  Inherits System.Web.UI.Page

#Region "Function fp_ActualOrderBy"

  ''' <summary>
  ''' Returns the sort column list for the current report and selectedSort, or an empty string when
  ''' no pair matches. It is declared without a return type, so the string comes back typed as
  ''' Object. Session("Reports_report_id") must be set before the call, since ToString on a missing
  ''' session value throws.
  ''' </summary>
  Private Function fp_ActualOrderBy(ByVal selectedSort As String)
    Dim ReportName As String = ""
    Dim OrderBy As String = ""

    ' The report id is turned into its display name, and the Select Case below matches on that
    ' name, so a report whose name is not listed here gets no ordering at all.
    ReportName = report.GetReportName(Session("Reports_report_id").ToString())

    ' Each report group accepts its own set of keys, and the same key can map to different columns
    ' in different groups.
    Select Case ReportName
      Case "Accounts Receivable Report", "Accounts Receivable 8 Steps", "Accounts Receivable Detail"
        Select Case selectedSort
          Case "PROJNO"
            OrderBy = "PROJNO"
          Case "PROJNAME"
            OrderBy = "PROJNAME"
          Case "PROJTYPE"
            ' Columns after the first break ties, so PROJTYPE sorts by type and then by project
            ' name within each type.
            OrderBy = "PROJTYPE, PROJNAME"
          Case "PRINCLAST"
            OrderBy = "PRINCLAST, PRINCFIRST, PROJNAME"
          Case "CLIENTLAST"
            OrderBy = "CLIENTLAST, CLIENTFIRST, PROJNAME"
          Case "LEADER"
            OrderBy = "LEADER, PROJNAME"
          Case Else
        End Select
      Case "Billing Summary", "Project Billing Summary"
        Select Case selectedSort
          Case "PROJNO"
            OrderBy = "PROJNO"
          Case "PROJNAME"
            OrderBy = "PROJNAME"
          Case "PROJTYPE"
            OrderBy = "PROJTYPE, PROJNAME"
          ' The key PRINCFIRST yields a clause that starts with PRINCLAST, so principals sort by
          ' last name, then first name.
          Case "PRINCFIRST"
            OrderBy = "PRINCLAST, PRINCFIRST, PROJNAME"
          Case "CONLAST"
            OrderBy = "CONLAST, CONFIRST, PROJNAME"
          Case "LEADER"
            OrderBy = "LEADER, PROJNAME"
          Case Else
        End Select
      Case "Detail Bill Report", "Payments"
        Select Case selectedSort
          ' "None" still orders by PROJNO, while "Date" keeps that grouping and orders each
          ' project's rows by invoice date, oldest first.
          Case "None"
            OrderBy = "PROJNO"
          Case "Date"
            OrderBy = "PROJNO, INVDATE ASC"
          Case Else
        End Select
      Case "Transactions"
        Select Case selectedSort
          Case "None"
            OrderBy = "PROJNO"
          Case "Date"
            OrderBy = "PROJNO, TRANDATE ASC"
          Case Else
        End Select
      Case "Retainer Report"
        Select Case selectedSort
          Case "PRINCIPAL"
            OrderBy = "PRINCIPAL, CONLAST, CONFIRST, TRANDATE"
          Case "LEADER"
            OrderBy = "LEADER, CONLAST, CONFIRST, TRANDATE"
          Case Else
        End Select
      Case "Note List"
        Select Case selectedSort
          Case "CONLAST"
            ' Within each contact and project, the newest notes come first because of NOTEDATE
            ' DESC.
            OrderBy = "CONLAST, CONFIRST, PROJNAME, NOTEDATE DESC "

          Case "PROJNO"
            OrderBy = "PROJNO, CONLAST, CONFIRST, NOTEDATE DESC"
          Case "PROJNAME"
            OrderBy = "PROJNAME, CONLAST, CONFIRST, NOTEDATE DESC"
          Case "NOTETYPE"
            OrderBy = "NOTETYPE, PROJNAME, CONLAST, CONFIRST, NOTEDATE DESC"
          Case Else
        End Select
      Case "Budget Hours", "Budget vs Actual", "Budgeted vs Invoiced", "Revenue Forecast"
        Select Case selectedSort
          Case "PRINCFIRST"
            ' PHASESORT is always the last key in this group, so each project's phases stay in a
            ' fixed order whichever grouping is chosen.
            OrderBy = "PRINCLAST, PRINCFIRST, PROJNAME, PHASESORT"
          Case "PROJTYPE"
            OrderBy = "PROJTYPE, PROJNAME, PHASESORT"
          Case "LEADER"
            OrderBy = "LEADER, PROJNAME, PHASESORT"
          Case Else
        End Select
      Case "Profitability - Accrued", "Profitability - Cash", "Profitability - Accrued With Expenses", "Profitability - Cash With Expenses"
        Select Case selectedSort
          Case "PRINCFIRST"
            ' These profitability reports break ties by PROJNO, not by project name.
            OrderBy = "PRINCLAST, PRINCFIRST, PROJNO"
          Case "PROJTYPE"
            OrderBy = "PROJTYPE, PROJNO"
          Case "LEADER"
            OrderBy = "LEADER, PROJNO"
          Case Else
        End Select
      Case "Email List"
        Select Case selectedSort
          Case "LNAME"
            OrderBy = "LNAME, FNAME, PROJNO, E_DATE DESC"
          Case "PROJNO"
            OrderBy = "PROJNO, E_DATE DESC"
          Case "PROJNAME"
            OrderBy = "PROJNAME, E_DATE DESC"
          Case "E_FROM"
            OrderBy = "E_FROM, E_DATE DESC"
          Case "E_DATE"
            ' Sorting by E_DATE alone uses descending order, so the newest messages are listed
            ' first.
            OrderBy = "E_DATE DESC"
          Case Else
        End Select
      Case "Project List"
        Select Case selectedSort
          Case "PROJNO"
            OrderBy = "PROJNO"
          Case "PROJNAME"
            OrderBy = "PROJNAME"
          Case "PROJTYPE"
            OrderBy = "PROJTYPE, PROJNO"
          Case "PRINCFIRST"
            OrderBy = "PRINCLAST, PRINCFIRST, PROJNO"
          Case "LEADERFIRST"
            ' For this report the leader key sorts by LEADERLAST and LEADERFIRST, not by a single
            ' LEADER column.
            OrderBy = "LEADERLAST, LEADERFIRST, PROJNO"
          Case "CONLAST"
            OrderBy = "CONLAST, CONFIRST, PROJNO"
          Case Else
        End Select
      Case "Project List with Phases & Codes"
        Select Case selectedSort
          Case "PROJNO"
            ' PHASEID comes last in every clause here, so each project's phases and codes are
            ' listed in id order.
            OrderBy = "PROJNO, PHASEID"
          Case "PROJNAME"
            OrderBy = "PROJNAME, PHASEID"
          Case "PROJTYPE"
            OrderBy = "PROJTYPE, PROJNO, PHASEID"
          Case "PRINCNAME"
            OrderBy = "PRINCNAME, PROJNO, PHASEID"
          Case "LEADERNAME"
            OrderBy = "LEADERNAME, PROJNO, PHASEID"
          Case "CLIENTNAME"
            OrderBy = "CLIENTNAME, PROJNO, PHASEID"
          Case Else
        End Select
      Case "Submittal List"
        Select Case selectedSort
          Case "PROJNO"
            OrderBy = "PROJNO, SDATE"
          Case "PROJNAME"
            OrderBy = "PROJNAME, SDATE"
          Case "LEADER"
            OrderBy = "LEADER, SDATE"
          Case "RESPLAST"
            OrderBy = "RESPLAST, RESPFIRST, SDATE"
          Case "CONLAST"
            OrderBy = "CONLAST, CONFIRST, SDATE"
          Case Else
        End Select
      Case "Expense Card Report", "Periodic Totals", "Time-Expense Report", "Time-Expense Report with Cost", "Time Card Profitability Report", "Time Card Report", "Time-Expense Report with Notes"
        ' The key is used as given instead of being looked up, so it must pass the column-list
        ' check first. For example, "PROJNO DESC" gives "PROJNO DESC, SLIPTYPE, SERVICETYPE,
        ' SLIPDATE", while "PROJNO; X" fails the check and leaves the result empty.
        If fp_IsSortColumnList(selectedSort) Then
          OrderBy = selectedSort & ", SLIPTYPE, SERVICETYPE, SLIPDATE"
        End If
      Case "Project Time-Expense Report"
        If fp_IsSortColumnList(selectedSort) Then
          ' PROJNAME always leads here, so the chosen columns order slips only within each
          ' project. For example, "SLIPDATE" gives "PROJNAME, SLIPDATE, SLIPTYPE, SERVICETYPE,
          ' SLIPDATE".
          OrderBy = "PROJNAME, " & selectedSort & ", SLIPTYPE, SERVICETYPE, SLIPDATE"
        End If
      Case "Contact List"
        Select Case selectedSort
          Case "COMPANY"
            ' TABNO is the last tie-breaker for contact listings.
            OrderBy = "Company, CONLAST, CONFIRST, TABNO"
          Case "CONNAME"
            OrderBy = "CONLAST, CONFIRST, COMPANY, TABNO"
          Case "CONCITY"
            OrderBy = "CONCITY, CONLAST, CONFIRST, Company, TABNO"
          Case "CONSTATE"
            OrderBy = "CONSTATE, CONLAST, CONFIRST, COMPANY, TABNO"
          Case "CONZIP"
            OrderBy = "CONZIP,  CONLAST, CONFIRST, COMPANY,  TABNO"
          Case Else
        End Select
      Case "Address Book"
        Select Case selectedSort
          Case "COMPANY"
            OrderBy = "Company, CONLAST, CONFIRST, TABNO"
          Case "CONFIRST"
            OrderBy = "CONFIRST, CONLAST, COMPANY, TABNO"
          Case "CONLAST"
            OrderBy = "CONLAST, CONFIRST, COMPANY, TABNO"
          Case Else
        End Select
      Case "Avery 5160", "Avery 5161", "Avery 5162", "Avery 5164", "Avery 5660"
        Select Case selectedSort
          Case "COMPANY"
            ' The label reports use ADDRNO as the last tie-breaker instead of TABNO, with the same
            ' leading columns as the contact list.
            OrderBy = "Company, CONLAST, CONFIRST, ADDRNO"
          Case "CONNAME"
            OrderBy = "CONLAST, CONFIRST, COMPANY, ADDRNO"
          Case "CONCITY"
            OrderBy = "CONCITY, CONLAST, CONFIRST, Company, ADDRNO"
          Case "CONSTATE"
            OrderBy = "CONSTATE, CONLAST, CONFIRST, COMPANY, ADDRNO"
          Case "CONZIP"
            OrderBy = "CONZIP,  CONLAST, CONFIRST, COMPANY,  ADDRNO"
          Case Else
        End Select
      Case "Document Thumbnails (3 column)", "Document Thumbnails (2 column)", "Document Thumbnails (1 column)", "Document List"
        Select Case selectedSort
          Case "PROJNO"
            ' Every document sort ends with DOCDATE DESC, so the newest documents come first
            ' within each group.
            OrderBy = "PROJNO, DOCDATE DESC"
          Case "PROJNAME"
            OrderBy = "PROJNAME, DOCDATE DESC"
          Case "CONLAST"
            OrderBy = "CONLAST, CONFIRST, DOCDATE DESC"
          Case Else
        End Select
      Case "Contact Transactions List"
        Select Case selectedSort
          Case "CONLAST"
            ' The CONLAST key is mapped to the LNAME and FNAME columns, which these contact
            ' reports use.
            OrderBy = "LNAME, FNAME, PROJNO,TRANDATE, INVNO"
          Case "PROJNO"
            OrderBy = "PROJNO, TRANDATE, INVNO"
          Case "PROJNAME"
            OrderBy = "PROJNAME, TRANDATE, INVNO"
          Case Else
        End Select
      Case "Contact Bills List"
        Select Case selectedSort
          Case "CONLAST"
            OrderBy = "LNAME, FNAME, INVDATE"
          Case "PROJNO"
            OrderBy = "PROJNO, INVDATE"
          Case "PROJNAME"
            OrderBy = "PROJNAME ,INVDATE"
          Case Else
        End Select
    End Select
    ' An empty result means the report or key was not recognised, and callers must handle that
    ' case.
    Return OrderBy
  End Function

  ''' <summary>
  ''' Returns True only for one or more comma-separated identifiers, each made of a letter or
  ''' underscore followed by letters, digits or underscores, with an optional ASC or DESC in any
  ''' letter case. "PROJNO, SLIPDATE desc" passes. An empty string fails because at least one
  ''' identifier is required, and Nothing returns False before the regex runs.
  ''' </summary>
  Private Function fp_IsSortColumnList(ByVal value As String) As Boolean
    Return value IsNot Nothing AndAlso Regex.IsMatch(value, "^\s*[A-Za-z_][A-Za-z0-9_]*(\s+(ASC|DESC))?(\s*,\s*[A-Za-z_][A-Za-z0-9_]*(\s+(ASC|DESC))?)*\s*$", RegexOptions.IgnoreCase)
  End Function

#End Region

End Class
