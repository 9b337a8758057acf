' Fills one weekday's column of hours cells and turns the time-entry header controls on or off.
' fp_FillLabelData finds the weekday label whose text matches the given day and writes the
' required-hours value into that day's cell. It then reads the day's entered-hours cell, which
' must already be filled before the call, strips its font and anchor wrapper, and computes an
' efficiency percentage and a colored remaining-hours figure. fp_EditAllUserTimeExpenseSecurity
' enables the header entry fields and the New button only when a security check or a user match
' allows it.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Configuration

Partial Public Class Time1
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' pDay is compared against each weekday label's text after upper-casing that text, so pDay
    ''' must already be upper case: a label reading "Monday" matches only "MONDAY". When no label
    ''' matches, rControl stays Nothing, Case Else returns, and no cell changes.
    ''' </summary>
    Private Sub fp_FillLabelData(ByVal pDay As String, ByVal pReqValue As String, ByVal pRemValue As String, ByVal pEff As String)
        Dim rControl As String = Nothing
        Dim tReqhrs As String
        Dim tHrsEntr As String
        ' The labels are searched in Sunday-to-Saturday order, and the loop stops at the first
        ' match.
        Dim aControLs() As Label = New Label() {lblSunday, lblMonday, lblTuesday, lblWednesday, lblThursday, lblFriday, lblSaturday}
        For Each tControl As Label In aControLs
            If tControl.Text.ToUpper = pDay Then
                rControl = tControl.ID
                Exit For
            End If
        Next

        ' Each Case repeats the same steps for its own day's Hrs_Req, Hrs_Entered, Slip_Eff and
        ' Hrs_Rem cells. A change to one day's logic has to be copied to all seven.
        Select Case rControl
            Case "lblSunday"
                Hrs_Req_SUN.Text = pReqValue
                ' The wrapper is stripped to get a bare number. The bold form is removed when the
                ' text contains "<b>", otherwise the plain form. Only these exact Black-font
                ' wrappers are removed, and any other markup left in place would make the later
                ' CDbl call throw.
                tReqhrs = If(Hrs_Req_SUN.Text.Contains("<b>"), Hrs_Req_SUN.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", ""), Hrs_Req_SUN.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", ""))
                ' The entered-hours cell is only read here, so its value comes from whatever
                ' filled it before this method ran.
                tHrsEntr = If(Hrs_Entered_SUN.Text.Contains("<b>"), Hrs_Entered_SUN.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", ""), Hrs_Entered_SUN.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", ""))

                ' "-" marks a missing value. If either side is "-", the code skips the calculation
                ' and takes the zero-efficiency fallback below.
                If tHrsEntr <> "-" AndAlso tReqhrs <> "-" Then
                    ' The literal "0" check keeps the efficiency division from dividing by a zero
                    ' required value. That case also goes to the fallback.
                    If tReqhrs <> "0" Then
                        ' Efficiency is entered / required * 100, formatted with up to two
                        ' decimals and no trailing zeros. For example, 6 of 8 hours gives "75%",
                        ' and 7 of 8 gives "87.5%".
                        Slip_Eff_SUN.Text = String.Format("{0:0.##}", CDbl(tHrsEntr) / CDbl(tReqhrs) * 100) + "%"

                        ' Remaining is required minus entered. A positive result shows in brown
                        ' bold, so 8 - 6 shows "2". A negative result has its minus sign removed
                        ' and shows in green bold inside parentheses, so 8 - 10 shows "(2)". A
                        ' difference of exactly zero shows "-". IIf formats both branches before
                        ' choosing one, which costs only extra string work.
                        Hrs_Rem_SUN.Text = IIf(CDbl(tReqhrs) - CDbl(tHrsEntr) <> 0, IIf((CDbl(tReqhrs) - CDbl(tHrsEntr) > 0), "<a href'><b><Font Color='Brown'>" & String.Format("{0:0.##}", CDbl(tReqhrs) - CDbl(tHrsEntr)) & "</Font></b></a>", "<a href'><b><Font Color='Green'>" & "(" & String.Format("{0:0.##}", CDbl(tReqhrs) - CDbl(tHrsEntr)).ToString().Replace("-", "") & ")</Font></b></a>"), "-")
                        ' Leaving the Select here skips the fallback lines, which would otherwise
                        ' overwrite the values just computed.
                        Exit Select
                    End If
                End If
                ' This fallback runs when a value is "-" or required is "0". Efficiency is set to
                ' "0.00%".
                Slip_Eff_SUN.Text = "0.00%"
                ' Remaining copies the required cell's text as it stands, wrapper markup included,
                ' because nothing was entered against it.
                Hrs_Rem_SUN.Text = Hrs_Req_SUN.Text
                Exit Select
            ' Monday follows the same steps as Sunday, using the MON cells.
            Case "lblMonday"
                Hrs_Req_MON.Text = pReqValue
                tReqhrs = If(Hrs_Req_MON.Text.Contains("<b>"), Hrs_Req_MON.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", ""), Hrs_Req_MON.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", ""))
                tHrsEntr = If(Hrs_Entered_MON.Text.Contains("<b>"), Hrs_Entered_MON.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", ""), Hrs_Entered_MON.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", ""))

                If tHrsEntr <> "-" AndAlso tReqhrs <> "-" Then
                    If tReqhrs <> "0" Then
                        Slip_Eff_MON.Text = String.Format("{0:0.##}", CDbl(tHrsEntr) / CDbl(tReqhrs) * 100) + "%"

                        Hrs_Rem_MON.Text = IIf(CDbl(tReqhrs) - CDbl(tHrsEntr) <> 0, IIf((CDbl(tReqhrs) - CDbl(tHrsEntr) > 0), "<a href'><b><Font Color='Brown'>" & String.Format("{0:0.##}", CDbl(tReqhrs) - CDbl(tHrsEntr)) & "</Font></b></a>", "<a href'><b><Font Color='Green'>" & "(" & String.Format("{0:0.##}", CDbl(tReqhrs) - CDbl(tHrsEntr)).ToString().Replace("-", "") & ")</Font></b></a>"), "-")
                        Exit Select
                    End If
                End If
                Slip_Eff_MON.Text = "0.00%"
                Hrs_Rem_MON.Text = Hrs_Req_MON.Text
                Exit Select
            ' Tuesday follows the same steps, using the TUE cells.
            Case "lblTuesday"
                Hrs_Req_TUE.Text = pReqValue
                tReqhrs = If(Hrs_Req_TUE.Text.Contains("<b>"), Hrs_Req_TUE.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", ""), Hrs_Req_TUE.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", ""))
                tHrsEntr = If(Hrs_Entered_TUE.Text.Contains("<b>"), Hrs_Entered_TUE.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", ""), Hrs_Entered_TUE.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", ""))

                If tHrsEntr <> "-" AndAlso tReqhrs <> "-" Then
                    If tReqhrs <> "0" Then
                        Slip_Eff_TUE.Text = String.Format("{0:0.##}", CDbl(tHrsEntr) / CDbl(tReqhrs) * 100) + "%"

                        Hrs_Rem_TUE.Text = IIf(CDbl(tReqhrs) - CDbl(tHrsEntr) <> 0, IIf((CDbl(tReqhrs) - CDbl(tHrsEntr) > 0), "<a href'><b><Font Color='Brown'>" & String.Format("{0:0.##}", CDbl(tReqhrs) - CDbl(tHrsEntr)) & "</Font></b></a>", "<a href'><b><Font Color='Green'>" & "(" & String.Format("{0:0.##}", CDbl(tReqhrs) - CDbl(tHrsEntr)).ToString().Replace("-", "") & ")</Font></b></a>"), "-")
                        Exit Select
                    End If
                End If
                Slip_Eff_TUE.Text = "0.00%"
                Hrs_Rem_TUE.Text = Hrs_Req_TUE.Text
                Exit Select
            ' Wednesday uses the WED cells, except for the efficiency label, which is named
            ' Slip_Eff_Wed.
            Case "lblWednesday"
                Hrs_Req_WED.Text = pReqValue
                tReqhrs = If(Hrs_Req_WED.Text.Contains("<b>"), Hrs_Req_WED.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", ""), Hrs_Req_WED.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", ""))
                tHrsEntr = If(Hrs_Entered_WED.Text.Contains("<b>"), Hrs_Entered_WED.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", ""), Hrs_Entered_WED.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", ""))

                If tHrsEntr <> "-" AndAlso tReqhrs <> "-" Then
                    If tReqhrs <> "0" Then
                        Slip_Eff_Wed.Text = String.Format("{0:0.##}", CDbl(tHrsEntr) / CDbl(tReqhrs) * 100) + "%"

                        Hrs_Rem_WED.Text = IIf(CDbl(tReqhrs) - CDbl(tHrsEntr) <> 0, IIf((CDbl(tReqhrs) - CDbl(tHrsEntr) > 0), "<a href'><b><Font Color='Brown'>" & String.Format("{0:0.##}", CDbl(tReqhrs) - CDbl(tHrsEntr)) & "</Font></b></a>", "<a href'><b><Font Color='Green'>" & "(" & String.Format("{0:0.##}", CDbl(tReqhrs) - CDbl(tHrsEntr)).ToString().Replace("-", "") & ")</Font></b></a>"), "-")
                        Exit Select
                    End If
                End If
                Slip_Eff_Wed.Text = "0.00%"
                Hrs_Rem_WED.Text = Hrs_Req_WED.Text
                Exit Select
            ' Thursday follows the same steps, using the THU cells.
            Case "lblThursday"
                Hrs_Req_THU.Text = pReqValue
                tReqhrs = If(Hrs_Req_THU.Text.Contains("<b>"), Hrs_Req_THU.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", ""), Hrs_Req_THU.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", ""))
                tHrsEntr = If(Hrs_Entered_THU.Text.Contains("<b>"), Hrs_Entered_THU.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", ""), Hrs_Entered_THU.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", ""))
                If tHrsEntr <> "-" AndAlso tReqhrs <> "-" Then
                    If tReqhrs <> "0" Then
                        Slip_Eff_THU.Text = String.Format("{0:0.##}", CDbl(tHrsEntr) / CDbl(tReqhrs) * 100) + "%"

                        Hrs_Rem_THU.Text = IIf(CDbl(tReqhrs) - CDbl(tHrsEntr) <> 0, IIf((CDbl(tReqhrs) - CDbl(tHrsEntr) > 0), "<a href'><b><Font Color='Brown'>" & String.Format("{0:0.##}", CDbl(tReqhrs) - CDbl(tHrsEntr)) & "</Font></b></a>", "<a href'><b><Font Color='Green'>" & "(" & String.Format("{0:0.##}", CDbl(tReqhrs) - CDbl(tHrsEntr)).ToString().Replace("-", "") & ")</Font></b></a>"), "-")
                        Exit Select
                    End If
                End If
                Slip_Eff_THU.Text = "0.00%"
                Hrs_Rem_THU.Text = Hrs_Req_THU.Text
                Exit Select
            ' Friday follows the same steps, using the FRI cells.
            Case "lblFriday"
                Hrs_Req_FRI.Text = pReqValue
                tReqhrs = If(Hrs_Req_FRI.Text.Contains("<b>"), Hrs_Req_FRI.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", ""), Hrs_Req_FRI.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", ""))
                tHrsEntr = If(Hrs_Entered_FRI.Text.Contains("<b>"), Hrs_Entered_FRI.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", ""), Hrs_Entered_FRI.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", ""))
                If tHrsEntr <> "-" AndAlso tReqhrs <> "-" Then
                    If tReqhrs <> "0" Then
                        Slip_Eff_FRI.Text = String.Format("{0:0.##}", CDbl(tHrsEntr) / CDbl(tReqhrs) * 100) + "%"

                        Hrs_Rem_FRI.Text = IIf(CDbl(tReqhrs) - CDbl(tHrsEntr) <> 0, IIf((CDbl(tReqhrs) - CDbl(tHrsEntr) > 0), "<a href'><b><Font Color='Brown'>" & String.Format("{0:0.##}", CDbl(tReqhrs) - CDbl(tHrsEntr)) & "</Font></b></a>", "<a href'><b><Font Color='Green'>" & "(" & String.Format("{0:0.##}", CDbl(tReqhrs) - CDbl(tHrsEntr)).ToString().Replace("-", "") & ")</Font></b></a>"), "-")
                        Exit Select
                    End If
                End If
                Slip_Eff_FRI.Text = "0.00%"
                Hrs_Rem_FRI.Text = Hrs_Req_FRI.Text
                Exit Select
            ' Saturday follows the same steps, using the SAT cells.
            Case "lblSaturday"
                Hrs_Req_SAT.Text = pReqValue
                tReqhrs = If(Hrs_Req_SAT.Text.Contains("<b>"), Hrs_Req_SAT.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", ""), Hrs_Req_SAT.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", ""))
                tHrsEntr = If(Hrs_Entered_SAT.Text.Contains("<b>"), Hrs_Entered_SAT.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", ""), Hrs_Entered_SAT.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", ""))

                If tHrsEntr <> "-" AndAlso tReqhrs <> "-" Then
                    If tReqhrs <> "0" Then
                        Slip_Eff_SAT.Text = String.Format("{0:0.##}", CDbl(tHrsEntr) / CDbl(tReqhrs) * 100) + "%"
                        ' The remaining-hours rule is the same as for the other days: brown for
                        ' hours still owed, green in parentheses for extra hours, and "-" when the
                        ' difference is exactly zero.
                        Hrs_Rem_SAT.Text = IIf(CDbl(tReqhrs) - CDbl(tHrsEntr) <> 0, IIf((CDbl(tReqhrs) - CDbl(tHrsEntr) > 0), "<a href'><b><Font Color='Brown'>" & String.Format("{0:0.##}", CDbl(tReqhrs) - CDbl(tHrsEntr)) & "</Font></b></a>", "<a href'><b><Font Color='Green'>" & "(" & String.Format("{0:0.##}", CDbl(tReqhrs) - CDbl(tHrsEntr)).ToString().Replace("-", "") & ")</Font></b></a>"), "-")
                        Exit Select
                    End If
                End If
                Slip_Eff_SAT.Text = "0.00%"
                Hrs_Rem_SAT.Text = Hrs_Req_SAT.Text
                Exit Select
            ' This case is reached only when no weekday label's upper-cased text equaled pDay.
            Case Else
                Return
        End Select
    End Sub
    ''' <summary>
    ''' Decides whether the current user may create entries for the selected employee, and sets the
    ''' header controls and the New button to match.
    ''' </summary>
    Private Sub fp_EditAllUserTimeExpenseSecurity()
        ' Lockdown needs both conditions: the user lacks the TimeExpense "edit_all" right, and the
        ' session user id differs from the selected employee value. A user with that right, or one
        ' viewing their own entries, always falls to the Else branch.
        If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "edit_all") AndAlso Session("gs_user_id") <> ddEmployee.SelectedValue Then
            ' Every header input is disabled and the New button is hidden, so no new slip can be
            ' started for someone else's timesheet.
            txtProjectHeader.Enabled = False
            txtSlipDateheader.Enabled = False
            txtPhaseHeader.Enabled = False
            txtJobCodeHeader.Enabled = False
            txtDescriptionHeader.Enabled = False
            chkChargeHeader.Enabled = False
            txtHoursHeader.Enabled = False
            btnNew.Visible = False
        Else
            ' Each control is set back on explicitly, so the result reflects only the current
            ' check and never a state left by an earlier call on the page.
            txtProjectHeader.Enabled = True
            txtSlipDateheader.Enabled = True
            txtPhaseHeader.Enabled = True
            txtJobCodeHeader.Enabled = True
            txtDescriptionHeader.Enabled = True
            chkChargeHeader.Enabled = True
            txtHoursHeader.Enabled = True
            ' Showing the New button goes together with enabling the header fields, so the two
            ' branches always leave these controls in matching states.
            btnNew.Visible = True
        End If

    End Sub
End Class
