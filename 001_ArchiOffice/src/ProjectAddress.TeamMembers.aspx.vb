' Handles team-member edits on the project page. The dialog buttons split the comma-separated
' strValues and look up the role description's id in the value list. They then save the member
' through a Project_member record and rebind the grid. The "current" button also rewrites the
' member's existing slips on the session project that are neither billed nor drafts, updating
' rate, totals and/or role according to two flags in the same string. Sort-order and flag-only
' updates use the same session project and connection, and each one ends by rebinding the grid.
Imports System.Data.SqlClient
Imports System.Web.Security.AntiXss

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Services
Imports System.Web.Script.Serialization
Imports System.Web
Imports System.Net.Mail
Imports System.Drawing
Imports System.Linq
Imports System.Web.Configuration

Partial Public Class ProjectAddress
    Inherits System.Web.UI.Page


#Region "Function"

    ''' <summary>
    ''' Expects strValues to hold, at positions 0 to 7: member id, role description, rate, set-hours
    ''' flag, set-expense flag, user id, approve flag and active flag. The member row is saved
    ''' first; the slip updates that follow key on project and user, not on the member id.
    ''' </summary>
    Protected Sub btnDialogCurrent_Click(sender As Object, e As EventArgs) Handles btnDialogCurrent.Click
        If Not strValues Is Nothing Then
            Dim strParam As Array = strValues.Split(",")
            Dim strRoleDescription As String = strParam(1)
            Dim sqlSelect As String = "Select vl_values_id FROM [value_lists_values] WHERE vl_id=4 and description = '" & Replace(strRoleDescription, "'", "''") & "'"
            Dim strRoleID As String = gf_ExecuteQueryScalar(sqlSelect, Session("cnGlobal"))
            Dim strUserId As String = strParam(5)
            fnUpdateProjectMember(strRoleID)
            Dim strFlagSetHours As String = strParam(3)
            Dim strFlagSetExpense As String = strParam(4)
            ' The rate is parsed with the current culture but written into SQL with
            ' InvariantCulture, so the decimal separator is a point whatever the server culture.
            Dim decRate As Decimal = Convert.ToDecimal(strParam(2))
            Dim strProjectId As String = Session("pid").ToString
            ' Flags match only the exact lowercase text "true". Both true updates rate and role;
            ' hours alone updates the rate only; any other combination, including expense alone,
            ' updates the role only.
            If strFlagSetHours = "true" And strFlagSetExpense = "true" Then
                If String.IsNullOrEmpty(strRoleID) Then
                    ' A role description with no match yields an empty id, so the slips get the
                    ' empty GUID instead of an empty string.
                    strRoleID = Guid.Empty.ToString
                End If
                ' Rate type 1 charges per hour and type 2 charges the rate once; any other type
                ' gets a null total. Example: rate 50 and 3 hours at type 1 gives a total of 150.
                sqlSelect = "update time_expense set bill_rate ='" & decRate.ToString(System.Globalization.CultureInfo.InvariantCulture) & "',total = Case rate_type_id When 1 then  " & decRate.ToString(System.Globalization.CultureInfo.InvariantCulture) & " * hours When 2 then  " & decRate.ToString(System.Globalization.CultureInfo.InvariantCulture) & " End	,role_id = '" & Replace(strRoleID, "'", "''") & "',employee_role = '" & Replace(strRoleDescription, "'", "''") & "' where slip_type_id = 1 and (completion_image not like '%slip_billed%' and completion_image not like '%slip_draft%') " & _
                    "  and project_id = '" & Replace(strProjectId, "'", "''") & "' and user_id = '" & Replace(strUserId, "'", "''") & "'"
                gf_ExecuteQuery(Session("cnGlobal"), sqlSelect)
                ' Must run after the rate update because it reads the new total. With TWO_RATES,
                ' tax1 0.1 and tax2 0.05, a total of 150 becomes 150*0.05 + 150*0.1 + 150 = 172.5;
                ' a null method counts as no tax.
                sqlSelect = "update time_expense set total_with_tax = CASE UPPER(ISNULL(tax_method,'NO_TAX')) WHEN 'NO_TAX' THEN total WHEN 'TWO_RATES' THEN (total * tax2) + (total * tax1)  + total else (total * tax1) + total END where slip_type_id = 1 and (completion_image not like '%slip_billed%' and completion_image not like '%slip_draft%')  and project_id = '" & Replace(strProjectId, "'", "''") & "' and user_id = '" & Replace(strUserId, "'", "''") & "'"
                gf_ExecuteQuery(Session("cnGlobal"), sqlSelect)
            ElseIf strFlagSetHours = "true" Then
                sqlSelect = "update time_expense set bill_rate ='" & decRate.ToString(System.Globalization.CultureInfo.InvariantCulture) & "',total = Case rate_type_id When 1 then  " & decRate.ToString(System.Globalization.CultureInfo.InvariantCulture) & " * hours When 2 then  " & decRate.ToString(System.Globalization.CultureInfo.InvariantCulture) & " End	 where slip_type_id = 1 and (completion_image not like '%slip_billed%' and completion_image not like '%slip_draft%') " & _
                    "  and project_id = '" & Replace(strProjectId, "'", "''") & "' and user_id = '" & Replace(strUserId, "'", "''") & "'"
                gf_ExecuteQuery(Session("cnGlobal"), sqlSelect)
                sqlSelect = "update time_expense set total_with_tax = CASE UPPER(ISNULL(tax_method,'NO_TAX')) WHEN 'NO_TAX' THEN total WHEN 'TWO_RATES' THEN (total * tax2) + (total * tax1)  + total else (total * tax1) + total END where slip_type_id = 1 and (completion_image not like '%slip_billed%' and completion_image not like '%slip_draft%') " & _
                    "  and project_id = '" & Replace(strProjectId, "'", "''") & "' and user_id = '" & Replace(strUserId, "'", "''") & "'"
                gf_ExecuteQuery(Session("cnGlobal"), sqlSelect)
            Else
                If String.IsNullOrEmpty(strRoleID) Then
                    strRoleID = Guid.Empty.ToString
                End If
                sqlSelect = "update time_expense set role_id ='" & Replace(strRoleID, "'", "''") & "',employee_role = '" & Replace(strRoleDescription, "'", "''") & "' where slip_type_id = 1 and (completion_image not like '%slip_billed%' and completion_image not like '%slip_draft%') " & _
                    "and project_id = '" & Replace(strProjectId, "'", "''") & "' and user_id = '" & Replace(strUserId, "'", "''") & "'"
                gf_ExecuteQuery(Session("cnGlobal"), sqlSelect)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Saves the member's role, rate and flags without touching any existing slips.
    ''' </summary>
    Protected Sub btnDialogNone_Click(sender As Object, e As EventArgs) Handles btnDialogNone.Click
        If Not strValues Is Nothing Then
            Dim strParam As Array = strValues.Split(",")
            Dim strRoleDescription As String = strParam(1)
            Dim sqlSelect As String = "Select vl_values_id FROM [value_lists_values] WHERE vl_id=4 and description = '" & Replace(strRoleDescription, "'", "''") & "'"
            Dim strRoleID As String = gf_ExecuteQueryScalar(sqlSelect, Session("cnGlobal"))

            fnUpdateProjectMember(strRoleID)
        End If
    End Sub

#End Region
#Region "Procedure"

    ''' <summary>
    ''' Builds a Project_member with role, rate and flags and updates the row whose id is at
    ''' position 0. An empty role id leaves role_id unset rather than reaching Guid.Parse. The grid
    ''' is rebound even when strValues is Nothing.
    ''' </summary>
    Private Sub fnUpdateProjectMember(ByVal strRoleID As String)

        If Not strValues Is Nothing Then
            Dim strParam As Array = strValues.Split(",")
            Dim recProjectMember As New Project_member
            recProjectMember.member_role = strParam(1)
            recProjectMember.bill_rate = Convert.ToDecimal(strParam(2))
            If Not String.IsNullOrEmpty(strRoleID) Then
                recProjectMember.role_id = Guid.Parse(strRoleID)
            End If
            Dim strApprove As String = strParam(6)
            Dim strActive As String = strParam(7)
            If strApprove = "true" Then
                recProjectMember.flag_approve_slips = 1
            Else
                recProjectMember.flag_approve_slips = 0
            End If
            If strActive = "true" Then
                recProjectMember.flag_active = 1
            Else
                recProjectMember.flag_active = 0
            End If
            recProjectMember.Update_project_member(Guid.Parse(strParam(0)))
        End If
            bindGrid()
    End Sub

    ''' <summary>
    ''' Swaps positions within the session project: the row at the new position takes the old one,
    ''' then the moved member takes the new one. Example: moving a member from 3 to 1 first sets the
    ''' row at 1 to 3, then sets the member to 1. Reversing the two statements would leave both rows
    ''' at 1. Any exception is swallowed, so a failed update also skips the rebind.
    ''' </summary>
    Private Sub fnUpdateSortOrderForProjectMember(ByVal intOldSortOrder As Integer, ByVal intNewSortOrder As Integer, ByVal strOldProjectMemberId As String)
        Try

            Dim strSQL As String = "UPDATE project_member SET sort_order='" & intOldSortOrder & "' WHERE project_id='" & Session("pid") & "' " &
                                   "AND sort_order ='" & intNewSortOrder & "'"
            gf_ExecuteQuery(Session("cnGlobal"), strSQL)


            strSQL = "UPDATE project_member SET sort_order='" & intNewSortOrder & "' WHERE project_id='" & Session("pid") & "' " &
                                   "AND project_member_id='" & Replace(strOldProjectMemberId, "'", "''") & "'"
            gf_ExecuteQuery(Session("cnGlobal"), strSQL)

            bindGrid()
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Uses a shorter layout of strValues than the dialog handlers: member id, approve flag and
    ''' active flag at positions 0 to 2. It sets only the two flags on the record.
    ''' </summary>
    Private Sub fnUpdateProjectMemberFlags()
        If Not strValues Is Nothing Then
            Dim strParam As Array = strValues.Split(",")
            Dim recProjectMember As New Project_member
            Dim strApprove As String = strParam(1)
            Dim strActive As String = strParam(2)
            If strApprove = "true" Then
                recProjectMember.flag_approve_slips = 1
            Else
                recProjectMember.flag_approve_slips = 0
            End If
            If strActive = "true" Then
                recProjectMember.flag_active = 1
            Else
                recProjectMember.flag_active = 0
            End If
            recProjectMember.Update_project_member(Guid.Parse(strParam(0)))
        End If
        bindGrid()
    End Sub


#End Region

End Class
