' Saves the current report's filter choices for the signed-in user into a report_filters record.
' fp_RememberLastUsedFilters reads the report's row by the session report id, then copies the
' output format, dropdown selections, checkbox flags, address grid choices, as-of date, record
' count, found-set keys and date range into a report_filters object. It then inserts a new row or
' updates the existing one, keyed by report id and user id. The session values Reports_report_id
' and gs_user_id must hold Guid strings before the save runs. Page_PreRender separately applies
' date formatting to the as-of date box.
Imports System.Data.SqlClient
Imports System.Math

Imports Alvadex.LoggedInUser
Imports FPtoSQL.Data_Interchange

Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web

Imports WIN = System.Security.Principal
Imports System.Management
Imports System.Security.Cryptography
Imports System.Web



Partial Public Class Reports
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Builds the filter object from the page's controls and writes it through
    ''' Insert_report_filters or Update_report_filters, depending on whether a saved row already
    ''' exists for this report and user.
    ''' </summary>
    Private Sub fp_RememberLastUsedFilters() 'memory
        ' Single quotes in the session id are doubled so the value stays inside the SQL string
        ' literal.
        Dim sString As String = "SELECT report_id, IsCustom, base_table_name FROM report WHERE report_id = '" & Session("Reports_report_id").ToString.Replace("'", "''") & "'"
        Dim oSQLNative As New SQLNative

        Dim dr As SqlDataReader
        Dim odf As report_filters = New report_filters

        dr = oSQLNative.ExecuteSqlReader(sString)


        ' If no report row matches, every filter field keeps its default, yet the insert or update
        ' below still runs.
        If dr.HasRows Then
            dr.Read()
            ' Only the first checked radio button counts; if none is checked, report_output is
            ' left unset.
            If rdbPDF.Checked = True Then
                odf.report_output = "PDF"
            ElseIf rdbViewer.Checked = True Then
                odf.report_output = "VIEWER"
            ElseIf rdbRTF.Checked = True Then
                odf.report_output = "RTF"
            ElseIf rdbExport.Checked = True Then
                odf.report_output = "EXPORT"
            End If


            ' Parameters 02 to 06 are written only while chkEmployee is visible;
            ' DBNull.Value.ToString stores an empty string for an unselected option.
            If firstSortDD.Visible Then : odf.mreports_param01 = firstSortDD.SelectedValue : End If
            If chkEmployee.Visible Then
                If chkEmployee.Checked = True Then : odf.mreports_param02 = ddEmpRole.SelectedValue
                Else : odf.mreports_param02 = System.DBNull.Value.ToString : End If
                If chkServiceType.Visible Then
                    If chkServiceType.Checked Then : odf.mreports_param03 = 1.ToString
                    Else : odf.mreports_param03 = 0.ToString
                    End If
                End If
                If chkProject.Checked = True Then
                    odf.mreports_param04 = ddProject.SelectedValue
                    If chkPhase.Checked = True Then : odf.mreports_param05 = 1.ToString
                    Else : odf.mreports_param05 = 0.ToString
                    End If
                    ' param05 packs two flags as "phase|jobcode". For example, phase checked and
                    ' job code unchecked gives "1|0"; with no project chosen it is just "0".
                    If chkJobCode.Checked = True Then : odf.mreports_param05 &= "|" & 1.ToString
                    Else : odf.mreports_param05 &= "|" & 0.ToString
                    End If
                Else
                    odf.mreports_param04 = System.DBNull.Value.ToString : odf.mreports_param05 = 0.ToString
                End If
                If chkExpenseType.Visible Then
                    If chkExpenseType.Checked = True Then
                        odf.mreports_param06 = 1.ToString
                    Else : odf.mreports_param06 = 0.ToString
                    End If
                End If
            End If
            If ddOne.Visible Then : odf.mreports_param07 = ddOne.SelectedValue
            Else : odf.mreports_param07 = System.DBNull.Value.ToString : End If
            If ddTwo.Visible Then : odf.mreports_param08 = ddTwo.SelectedValue
            Else : odf.mreports_param08 = System.DBNull.Value.ToString : End If

            If chkAddressToUse.Checked Then
                Dim iTemp As Integer = 0

                ' Appends one flag per grid row, in row order. For example, three rows with only
                ' the second checked give "0,1,0,", including the trailing comma.
                For iCtr As Integer = 0 To gridAddressToUse.Rows.Count - 1

                    ' Each grid row is expected to contain a CheckBox with the ID chked.
                    Dim ck As CheckBox = CType(Me.gridAddressToUse.Rows(iCtr).FindControl("chked"), CheckBox)
                    If ck.Checked = True Then
                        odf.mreports_param09 &= "1,"
                        iTemp += 1
                    Else
                        odf.mreports_param09 &= "0,"
                        iTemp += 1


                    End If
                Next
            End If
            odf.embedded_eval = txtASOFDate.Text

            ' Strips the " Records found" suffix, so "42 Records found" stores 42; any text that
            ' is not numeric leaves foundset_size unchanged.
            If IsNumeric(lblRecordCount.Text.Replace(" Records found", "")) Then
                'record count
                odf.foundset_size = Integer.Parse(lblRecordCount.Text.Replace(" Records found", ""))
            End If

            ' Found-set keys are looked up only for reports whose IsCustom value is not 3.
            If dr("IsCustom").Equals(3) = False Then
                Dim s As String = dr("base_table_name").ToString.ToUpper
                ' Each base table reads its own session key holding the keys of that module's
                ' previous search. With the checkbox on but the session value empty, foundset_pks
                ' is left untouched; with it off, the keys are cleared. An unlisted table leaves
                ' it untouched.
                Select Case s
                    Case "project".ToUpper : If (chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQueryProject") & "") <> "") Then
                            odf.foundset_pks = Session("PreviousSearchQueryProject") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then : odf.foundset_pks = ""
                        End If
                    Case "contact".ToUpper : If (chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQueryContact") & "") <> "") Then
                            odf.foundset_pks = Session("PreviousSearchQueryContact") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then : odf.foundset_pks = ""
                        End If
                    Case "drawing".ToUpper : If (chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQueryDrawing") & "") <> "") Then
                            odf.foundset_pks = Session("PreviousSearchQueryDrawing") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then : odf.foundset_pks = ""
                        End If
                    Case "event".ToUpper : If (chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQueryCal") & "") <> "") Then
                            odf.foundset_pks = Session("PreviousSearchQueryCal") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then : odf.foundset_pks = ""
                        End If
                    Case "invoice".ToUpper : If (chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQueryBill") & "") <> "") Then
                            odf.foundset_pks = Session("PreviousSearchQueryBill") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then : odf.foundset_pks = ""
                        End If
                    Case "note".ToUpper : If (chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQueryNotes") & "") <> "") Then
                            odf.foundset_pks = Session("PreviousSearchQueryNotes") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then : odf.foundset_pks = ""
                        End If
                    Case "submittal".ToUpper : If (chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQuerySubmittal") & "") <> "") Then
                            odf.foundset_pks = Session("PreviousSearchQuerySubmittal") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then : odf.foundset_pks = ""
                        End If
                    Case "time_expense".ToUpper : If (chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQueryTime") & "") <> "") Then
                            odf.foundset_pks = Session("PreviousSearchQueryTime") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then : odf.foundset_pks = ""
                        End If
                    Case "transaction".ToUpper : If (chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQueryTransaction") & "") <> "") Then
                            odf.foundset_pks = Session("PreviousSearchQueryTransaction") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then : odf.foundset_pks = ""
                        End If
                    Case "document".ToUpper : If (chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQueryDoc") & "") <> "") Then
                            odf.foundset_pks = Session("PreviousSearchQueryDoc") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then : odf.foundset_pks = ""
                        End If
                    Case "task".ToUpper : If (chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQueryTask") & "") <> "") Then
                            odf.foundset_pks = Session("PreviousSearchQueryTask") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then : odf.foundset_pks = ""
                        End If
                    Case "rfi".ToUpper : If (chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQueryRFI") & "") <> "") Then
                            odf.foundset_pks = Session("PreviousSearchQueryRFI") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then : odf.foundset_pks = ""
                        End If

                End Select
            End If
            ' When sUserID differs from gs_user_id and FOUNDSETPK is present, that session value
            ' replaces any keys chosen above.
            If Session("sUserID").ToString <> Session("gs_user_id").ToString Then
                If Session("FOUNDSETPK") IsNot Nothing Then
                    odf.foundset_pks = Session("FOUNDSETPK").ToString
                End If
            End If
            ' CType(True, Integer) is -1 in VB, so Abs turns a checked box into 1; unchecked gives
            ' 0.
            odf.foundset_use = Math.Abs(CType(chkUseCurrentFoundSet.Checked, Integer))

            ' Stores the selected index, not the selected value, so it depends on the dropdown's
            ' item order.
            If ddProjectStatus.Visible Then : odf.mreports_param10 = ddProjectStatus.SelectedIndex.ToString()
            End If
            ' The range is stored as "from|to", with the range choice in param12. When FromDate is
            ' Nothing, a fixed wide range is stored instead.
            If drsstart_date_ft.Visible And Not IsNothing(drsstart_date_ft.FromDate) Then
                odf.mreports_param11 = drsstart_date_ft.FromDate & "|" & drsstart_date_ft.ToDate
                odf.mreports_param12 = drsstart_date_ft.ddRange
            ElseIf drsstart_date_ft.Visible And IsNothing(drsstart_date_ft.FromDate) Then
                odf.mreports_param11 = "1/1/1995|1/1/2090"
                odf.mreports_param12 = drsstart_date_ft.ddRange

            End If


            ' param13 is written only while chkShowHide is visible, as "1" or "0".
            If chkShowHide.Visible Then
                If chkShowHide.Checked = True Then
                    odf.mreports_param13 = 1.ToString
                Else : odf.mreports_param13 = 0.ToString
                End If
            End If


        End If
        ' Finds the id of an existing saved filter row for this report and user; an empty result
        ' means none exists yet.
        sString = "SELECT report_filters_id FROM report_filters WHERE report_id = '" & CStr(System.Web.HttpContext.Current.Session("Reports_report_id") & "").Replace("'", "''") & "' AND user_id ='" & CStr(Session("gs_user_id") & "").Replace("'", "''") & "';"
        sString = gf_ExecuteQueryScalar(sString, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        ' A new row gets a fresh Guid key, and the report and user ids are parsed from the
        ' session, so Guid.Parse throws if either value is not a Guid string.
        If String.IsNullOrEmpty(sString) Then
            odf.report_filters_id = System.Guid.NewGuid()
            odf.report_id = System.Guid.Parse(CStr(Session("Reports_report_id")))
            odf.user_id = System.Guid.Parse(CStr(Session("gs_user_id")))
            odf.Insert_report_filters()
        Else
            ' An existing row is updated by report id and user id rather than by the
            ' report_filters_id returned above.
            odf.Update_report_filters(System.Guid.Parse(CStr(System.Web.HttpContext.Current.Session("Reports_report_id"))), Session("gs_user_id").ToString)
        End If


        ' The reader is closed only after the save, so it stays open during the insert or update.
        If dr.IsClosed = False Then : dr.Close()
        End If

    End Sub

    ''' <summary>
    ''' Applies the date format to txtASOFDate on each request just before rendering.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        AOCulture.gf_ApplyFormat(AOCulture.Format.AODate, Me.txtASOFDate)
    End Sub
End Class
