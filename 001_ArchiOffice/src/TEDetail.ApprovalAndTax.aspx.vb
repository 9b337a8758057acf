Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class TEDetail
    Inherits System.Web.UI.Page

    '' The following lines of code are used for the Require Approval Process
    Protected Sub chkrequireApproval_CheckedChanged(sender As Object, e As EventArgs) Handles chkrequireApproval.CheckedChanged
        ' Every step runs inside a Try whose Catch is empty, so any exception ends the handler
        ' silently and the page keeps whatever state it had reached.
        Try
            ''Checking the event Source it Should be checkbox changed only for keep the code works only if chckbox is checked or unchecked
            If Not Request.Form(postEventSourceID) Is Nothing Then
                ' ASP.NET raises CheckedChanged on any postback where the box's posted state
                ' differs, so postbacks from the save button, mark-as-billed or a row selection
                ' leave here and their own handlers deal with the slip.
                If Request.Form(postEventSourceID).Trim.Contains("saveBtn") OrElse Request.Form(postEventSourceID).Trim.Contains("markasbilled") OrElse Request.Form(postEventSourceID).Trim.Contains("selctrowid") Then
                    Exit Sub
                End If
            End If
            ' A billed or draft slip takes no approval change: nothing is saved and only the
            ' controls are rebuilt.
            If Not _timeexpenseObj Is Nothing AndAlso Not _timeexpenseObj.completion_image Is Nothing Then
                If _timeexpenseObj.completion_image.ToUpper.Contains("slip_billed.png".ToUpper) OrElse _timeexpenseObj.completion_image.ToUpper.Contains("slip_draft.png".ToUpper) Then
                    fp_InitilizeControl()
                    Exit Sub
                End If
            ElseIf Me._slipinselectdindexchanged = True Then
                Exit Sub
            End If

            ''In case of Approve slip and other drop down stetment
            Dim listOfParam As New ArrayList

            ' A charge status of -1 in the list means none is chosen: nothing is saved and only
            ' the controls are rebuilt below.
            If ddChargeStatus.SelectedValue <> "-1" Then
                ''In case require Approval is Enabled and charged status is enabled
                If Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "mark_approved") = False Then
                    Exit Sub
                End If
                ' Box checked and a charge status on the slip: the full save path handles the
                ' approval.
                If chkrequireApproval.Checked = True AndAlso _timeexpenseObj.charge_status_id <> "-1" Then
                    fp_CreateUpdate_TimeExpense(True)
                Else
                    ''In case require Approval is disbaled including the tota control statement
                    _timeexpenseObj.flag_approved = False
                    ' Box unchecked, or no charge status on the slip: approval is dropped and the
                    ' icon follows the charge status, with 0 giving the no-charge icon and any
                    ' other value the complete icon.
                    If _timeexpenseObj.charge_status_id = 0 Then
                        _timeexpenseObj.completion_image = "../AO_Images/slip_nocharge.png"
                        listOfParam.Add("completion_image")
                    Else
                        _timeexpenseObj.completion_image = "../AO_Images/slip_complete.png"
                        listOfParam.Add("completion_image")
                    End If

                    lblApprovedBy.Text = ""
                    ' The current user and time are still written as approver and approval date
                    ' even though flag_approved is now False; the label is emptied, so no approver
                    ' is shown.
                    _timeexpenseObj.approved_by_id = New Guid(Session("gs_user_id").ToString)
                    _timeexpenseObj.approved_date = Date.Now
                    listOfParam.Add("time_expense_id")
                    listOfParam.Add("approved_by_id")
                    listOfParam.Add("flag_approved")
                    listOfParam.Add("approved_date")
                    listOfParam.Add("completion_image")
                    ' Only the property names gathered in listOfParam are handed to the object
                    ' before the update call.
                    _timeexpenseObj.ParamList = listOfParam

                    _timeexpenseObj.CreateUpdateTimeExpense(True, False)
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage(' Time/Expense Updated Successfully.','MID'); </script>")
                    ' hdnBufferState goes back to "0" once the update has run.
                    hdnBufferState.Value = "0"
                End If
            End If
            ' Reached after the save paths and when no charge status is chosen, so the controls
            ' show the slip's state after this postback.
            fp_InitilizeControl()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub setapproveby()
        ' On Error Resume Next skips a failing line and runs the next, so a failed user lookup
        ' leaves ApprovedBy_Initials as it was, and the label is built from that.
        On Error Resume Next
        Dim tempval As String = _timeexpenseObj.approved_by_id.ToString
        ' An approver id that does not parse as a Guid leaves the label untouched.
        If Not Guid.TryParse(tempval, _timeexpenseObj.approved_by_id) Then
            Exit Sub
        End If
        Dim dtblapproveby As DataTable = users.gf_GetUserDetail(_timeexpenseObj.approved_by_id)
        If dtblapproveby IsNot Nothing AndAlso dtblapproveby.Rows.Count > 0 Then
            _timeexpenseObj.ApprovedBy_Initials = dtblapproveby(0)("initials")
        End If
        If String.IsNullOrEmpty(_timeexpenseObj.ApprovedBy_Initials) = False Then
            ' Shows the approver's initials and the approval date in the user's date format, e.g.
            ' "Approved by AB On" followed by that date; with no initials the label is blank.
            lblApprovedBy.Text = "Approved by " & _timeexpenseObj.ApprovedBy_Initials & " On " & AOCulture.gf_ApplyDateFormat(_timeexpenseObj.approved_date.Date)
        Else
            lblApprovedBy.Text = ""
        End If

    End Sub
    ''' <summary>
    ''' Occurs when Slip is getting selected from the listed slips 
    ''' </summary>
    ''' <remarks>
    ''' Modifications        : Global variable _timeexpenseObj,_slipinselectdindexchanged have been used and used for marking a flag for cahnge checkbox require apporval flase;In case of selecetd index go atlast of slip which is already Billed 
    ''' </remarks>
    Protected Sub gridDetails_SelectedIndexChanged(sender As Object, e As EventArgs) Handles gridDetails.SelectedIndexChanged
        ' The selected row's data key is the slip's id as text.
        _slipID = gridDetails.SelectedDataKey.Value.ToString
        _timeexpenseObj = New Time_Expense
        ' An empty or "0" key skips the lookup, so the fresh blank object is what goes into the
        ' session below.
        If Not String.IsNullOrEmpty(_slipID) AndAlso _slipID IsNot Nothing AndAlso _slipID <> "0" Then
            ' Only a selection posted as "selctrowid" records the slip id, wrapped in single
            ' quotes, in Session("CslipID").
            If Request.Form(postEventSourceID).Trim = "selctrowid" Then
                Session("CslipID") = "'" + _slipID + "'"
            End If
            _slipDetail = Time_Expense.gf_GetTimeExpenseDetail(Guid.Parse(_slipID))
            ' When the slip is not found, the handler exits before the session update and the
            ' flag, so the session keeps the slip selected earlier.
            If _slipDetail IsNot Nothing AndAlso _slipDetail.Rows.Count > 0 Then
                _row = _slipDetail.Rows(0)
                ' The row's values fill the object; project name and number are copied separately
                ' from their own columns.
                TypeHelper.gf_FillObjectProperties(_timeexpenseObj, _row)
                _timeexpenseObj.clc_project_name = _row("Project_Name").ToString
                _timeexpenseObj.clc_project_number = _row("project_number").ToString
                hdnempRate.Value = _row("cost_rate").ToString()
                HiddenProjectName.Value = Guid.Empty.ToString
                ' State Old marks a saved slip; MarkSlipasBilled leaves at once for a slip whose
                ' state is New.
                _timeexpenseObj.State = BoState.Old
                fp_InitilizeControl()
                _slipDetail = Nothing
                fp_FillTEGrid("ALL")
            Else
                Exit Sub
            End If

        End If
        ' Later postbacks read the slip from here: MarkSlipasBilled and lnkrcpt_Click both take it
        ' from Session("_timeExpObj").
        Session("_timeExpObj") = _timeexpenseObj
        ' chkrequireApproval_CheckedChanged checks this flag when the slip has no image.
        Me._slipinselectdindexchanged = True
    End Sub

    Protected Sub lf_SetTimerSettngs()
        Try
            ' The first invoice_defaults row gives the minutes the timer rounds to, which
            ' cmd_Timer_Click reads from HiddenTimerRoundToMinutes; any error, such as a null in
            ' that column, is swallowed and the field keeps its value.
            Dim sSQLQuery As String = "SELECT top(1) invoice_defaults.timer_round_to_minutes FROM invoice_defaults"
            Dim dtTimer As DataTable = TypeHelper.gf_GetDataTable(sSQLQuery)
            If dtTimer IsNot Nothing AndAlso dtTimer.Rows.Count > 0 Then
                HiddenTimerRoundToMinutes.Value = dtTimer(0)("timer_round_to_minutes")
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The slip's timer. Running (a start time and no end time, as fp_InitilizeControl shows its
    ''' icon) a click stops it: the end time, and the hours since the start, rounded up to the
    ''' firm's timer minutes where it keeps some. Otherwise a click starts it anew at this moment.
    ''' </summary>
    Protected Sub cmd_Timer_Click(sender As Object, e As ImageClickEventArgs) Handles cmd_Timer.Click
        Dim stamp As DateTime = DateTime.Now, started As DateTime, roundTo As Integer
        ' Running means a start is shown, no end is shown, and the stored start parses as a date
        ' and time.
        If txtStartTime.Text <> "" AndAlso txtEndTime.Text = "" AndAlso DateTime.TryParse(HiddenStartTime.Value, started) Then
            Dim minutes As Double = (stamp - started).TotalMinutes
            ' Example: started 9:00 and clicked at 10:07 with round-to 15 gives 67 minutes,
            ' Ceiling(67/15)=5, so 75 minutes and txtHours "1.25"; with no round-to, or 0, the
            ' exact minutes are kept.
            If Integer.TryParse(HiddenTimerRoundToMinutes.Value, roundTo) AndAlso roundTo > 0 Then minutes = Ceiling(minutes / roundTo) * roundTo
            HiddenEndTime.Value = CStr(stamp)
            txtEndTime.Text = String.Format("{0:t}", stamp)
            ' The "f" format uses the current culture's default number of decimals.
            txtHours.Text = String.Format("{0:f}", minutes / 60)
            cmd_Timer.ImageUrl = "../AO_Images/off.png"
        Else
            ' Starting again first clears any earlier start and end, then stamps the new start.
            cmd_Clear_Click(sender, e)
            HiddenStartTime.Value = CStr(stamp)
            txtStartTime.Text = String.Format("{0:t}", stamp)
            cmd_Timer.ImageUrl = "../AO_Images/on.png"
        End If
    End Sub

    ''' <summary>The timer's start and end are emptied; the timer is off.</summary>
    Protected Sub cmd_Clear_Click(sender As Object, e As ImageClickEventArgs) Handles cmd_Clear.Click
        txtStartTime.Text = "" : txtEndTime.Text = ""
        HiddenStartTime.Value = "" : HiddenEndTime.Value = ""
        cmd_Timer.ImageUrl = "../AO_Images/off.png"
    End Sub
    Protected Sub txtGridDate_TextChanged(sender As Object, e As EventArgs) Handles txtGridDate.TextChanged
        Try
            ' The date typed in the user's format is stored in system form for the grid fill; the
            ' grid is refilled, a blank slip replaces the selected one, and any error is
            ' swallowed.
            Session("gridDate") = AOCulture.gf_ConvertToSystemDate(txtGridDate.Text)
            fp_FillTEGrid("ALL")
            Session("_timeExpObj") = New Time_Expense
            fp_InitilizeControl()
            setUserName()
        Catch ex As Exception

        End Try

    End Sub
    Public Shared Sub SetTotals(ByVal oTimeExpense As Time_Expense)
        Dim Tax As Decimal = 0
        ' Rate type 1 multiplies hours by the bill rate, 2 takes the bill rate as the whole
        ' amount, and any other type leaves total as it was.
        If oTimeExpense.rate_type_id = 1 Then
            oTimeExpense.total = oTimeExpense.hours * oTimeExpense.bill_rate
        ElseIf oTimeExpense.rate_type_id = 2 Then
            oTimeExpense.total = oTimeExpense.bill_rate
        End If
        If oTimeExpense.tax_method Is Nothing Then
            oTimeExpense.tax_method = "no_tax"
        End If

        ' tax1 applies under every method except no_tax (compared ignoring case), and tax2 is
        ' added only under two_rates; e.g. total 200 with tax1 0.05 and tax2 0.07 under two_rates
        ' gives 10 + 14 and total_with_tax 224.
        If oTimeExpense.tax_method.ToUpper <> "no_tax".ToUpper Then
            Tax = CDec(oTimeExpense.tax1 * oTimeExpense.total)
        End If

        If oTimeExpense.tax_method.ToUpper = "two_rates".ToUpper Then
            Tax = CDec(Tax + oTimeExpense.tax2 * oTimeExpense.total)
        End If

        ' total_with_tax is worked out from the unrounded total; both are then rounded to three
        ' decimals with Math.Round's default, which sends exact halves to the even digit.
        oTimeExpense.total_with_tax = oTimeExpense.total + Tax
        ''Avoid more than 3 decimal point
        oTimeExpense.total = Round(oTimeExpense.total, 3)
        oTimeExpense.total_with_tax = Round(oTimeExpense.total_with_tax, 3)
    End Sub

    Public Shared Function ApplyTax(ByVal oRec As Time_Expense) As Boolean
        ' A slip without a project gets False and no change; every other path returns True.
        If oRec.project_id = Guid.Empty Then
            ApplyTax = False
            Exit Function
        End If
        ' Reads the project's billing tax settings, with nulls read as an empty method and zero
        ' rates; the project id is placed into the SQL text.
        Dim dtblTax As DataTable = CType(TypeHelper.gf_GetDataTable("select isnull(tax_method,'') as tax_method,isnull(tax_rate_time,0) as tax_rate_time , isnull(tax_rate_exp,0) as tax_rate_exp ,isnull(tax_rate1,0) as tax_rate1,isnull(tax_rate2,0) as tax_rate2 from project_bill where project_id='" & oRec.project_id.ToString & "'"), DataTable)
        Dim rate1 As Decimal
        Dim rate2 As Decimal
        ' A method already on the slip wins; only an empty one takes the project's method.
        If String.IsNullOrEmpty(oRec.tax_method) AndAlso Not dtblTax Is Nothing AndAlso dtblTax.Rows.Count > 0 Then
            oRec.tax_method = dtblTax(0)("tax_method")

        End If

        If oRec.tax_method Is Nothing OrElse String.IsNullOrEmpty(oRec.tax_method) Then
            oRec.tax_method = "no_tax"
        End If

        ' no_tax zeroes both rates and both flags and returns at once.
        If oRec.tax_method.ToUpper = "no_tax".ToUpper Then
            oRec.tax1 = 0
            oRec.tax2 = 0
            oRec.flag_tax1 = 0
            oRec.flag_tax2 = 0
            Return True
        ElseIf oRec.tax_method.ToUpper <> "no_tax".ToUpper Then
            ' A tax1 of 0 counts as not yet set and takes the project's tax_rate1, while any other
            ' value is kept as the user's own rate; a rate set to 0 on purpose therefore looks the
            ' same as an unset one.
            If oRec.tax1 = 0 Then ' Only the first time
                If Not dtblTax Is Nothing AndAlso dtblTax.Rows.Count > 0 Then
                    Double.TryParse(dtblTax(0)("tax_rate1"), rate1)
                End If
            Else ''if user change the tax from the app
                rate1 = oRec.tax1
            End If
            If oRec.tax2 = 0 Then ' Only the first time
                If Not dtblTax Is Nothing AndAlso dtblTax.Rows.Count > 0 Then
                    Double.TryParse(dtblTax(0)("tax_rate2").ToString, rate2)
                End If
            Else ''if user change the tax from the app
                rate2 = oRec.tax2
            End If
        End If

        Select Case oRec.tax_method.ToUpper
            Case "no_tax".ToUpper
                oRec.tax1 = 0
                oRec.tax2 = 0
                oRec.flag_tax1 = 0
                oRec.flag_tax2 = 0
            ' flat_rate puts rate1 on tax1 and turns flag 2 off, but leaves tax2 as it stands.
            Case "flat_rate".ToUpper
                oRec.tax1 = rate1
                oRec.flag_tax1 = 1
                oRec.flag_tax2 = 0
            Case "slip_specific".ToUpper
                ' slip_specific fills tax1 only while it is 0: the job code's own rate when above
                ' zero, otherwise the project's time rate for slip type 1 and its expense rate for
                ' any other type; tax2 and the flags change only in the job-code case.
                If oRec.tax1 = 0 Then
                    Dim dtblTaxSpcifc As DataTable = CType(TypeHelper.gf_GetDataTable("SELECT  isnull(PJC.tax_slipspecific_rate,0) as tax_slipspecific_rate  FROM " & vbTab & "project_job_code PJC " & vbTab & "WHERE  PJC.project_id = '" & oRec.project_id.ToString.Trim & "' AND  PJC.project_job_code_id ='" & oRec.job_code_id.ToString.Trim & "'"), DataTable)
                    If dtblTaxSpcifc IsNot Nothing AndAlso dtblTaxSpcifc.Rows.Count > 0 AndAlso dtblTaxSpcifc(0)("tax_slipspecific_rate") > 0 Then
                        Decimal.TryParse(dtblTaxSpcifc(0)("tax_slipspecific_rate"), oRec.tax1)
                        oRec.tax2 = 0
                        oRec.flag_tax1 = 1
                        oRec.flag_tax2 = 0
                    ElseIf Not dtblTax Is Nothing AndAlso dtblTax.Rows.Count > 0 Then
                        If oRec.slip_type_id = 1 Then
                            Double.TryParse(dtblTax(0)("tax_rate_time"), oRec.tax1)
                        Else
                            Double.TryParse(dtblTax(0)("tax_rate_exp"), oRec.tax1)
                        End If
                    End If
                End If
            Case "two_rates".ToUpper
                ' two_rates asks the job code, among rows with ol_client_id 1, which of the two
                ' project rates it uses; with no such row nothing changes.
                Dim dtblTwoRates As DataTable = CType(TypeHelper.gf_GetDataTable("SELECT isnull( PJC.tax_tworates_userate1,0) as tax_tworates_userate1, isnull(PJC.tax_tworates_userate2,0) as tax_tworates_userate2  FROM " & vbTab & "project_job_code PJC " & vbTab & "WHERE  PJC.ol_client_id = 1 AND  PJC.project_id = '" & oRec.project_id.ToString & "' AND  PJC.project_job_code_id =  '" & oRec.job_code_id.ToString & "'"), DataTable)
                If Not dtblTwoRates Is Nothing AndAlso dtblTwoRates.Rows.Count > 0 Then
                    ' Each rate is decided only while it is 0: a use flag of 1 takes the project
                    ' rate and sets its flag, and anything else keeps 0 with the flag off.
                    If oRec.tax1 = 0 Then
                        If dtblTwoRates(0)("tax_tworates_userate1") = 1 Then
                            oRec.tax1 = rate1
                            oRec.flag_tax1 = 1
                        Else
                            oRec.tax1 = 0
                            oRec.flag_tax1 = 0
                        End If
                    End If
                    If oRec.tax2 = 0 Then
                        If dtblTwoRates(0)("tax_tworates_userate2") = 1 Then
                            oRec.tax2 = rate2
                            oRec.flag_tax2 = 1

                        Else
                            oRec.tax2 = 0
                            oRec.flag_tax2 = 0
                        End If
                    End If
                End If
        End Select
        Return True
    End Function


    Private Sub downLoadFile(ByVal filename As String)
        Try
            ' Octet-stream with an attachment disposition makes the browser save the file under
            ' the given name; any error is swallowed.
            Response.ContentType = "APPLICATION/OCTET-STREAM"
            Dim Header As String = "Attachment; Filename=""" & filename & """"
            Response.AppendHeader("Content-Disposition", Header)
            Dim Dlfile As New System.IO.FileInfo(filename)
            Response.TransmitFile(filename)
            Response.WriteFile(Dlfile.FullName)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This funciton is used to download the file from the project folder
    ''' </summary>
    ''' <remarks>
    ''' Modifications        : Defined the code lines to open the documents within the browser
    ''' </remarks>
    Protected Sub lnkrcpt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkrcpt.Click
        Try
            ' The link text is the receipt's file name, and the folder comes from the project of
            ' the slip held in the session.
            Dim rctfile As String = gf_GetReciptPath(lnkrcpt.Text, CType(Session("_timeExpObj"), Time_Expense).project_id.ToString)
            ' In HOST mode with a path found, the server sends the file; otherwise the path goes
            ' to the client's fp_LaunchDoc.
            If (Not String.IsNullOrEmpty(rctfile)) And (Current.Session("Mode") = "HOST") Then
                Document.gf_DownloadFile(Response, rctfile)
            Else
                Me.ClientScript.RegisterStartupScript(Page.GetType, "OpenDoc", "<script>fp_LaunchDoc(" + rctfile + ");</script>")
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Function gf_GetReciptPath(filename As String, project_id As String) As String
        Try
            ' Returns the receipt's path with forward slashes, or empty when an argument is empty,
            ' the folder is missing, the name leads outside the folder, or anything throws; when
            ' only the file is missing, the function ends without a Return and gives Nothing,
            ' which String.IsNullOrEmpty also treats as empty.
            If (String.IsNullOrEmpty(filename)) OrElse (String.IsNullOrEmpty(project_id)) Then Return String.Empty

            Dim path As String = Document.DocumentPath(project_id, 0)
            ' The Expense_Receipts folder is joined with exactly one separator, whichever way the
            ' project path ends.
            If path.EndsWith("/") Or path.EndsWith("\") Then
                path = path & "Expense_Receipts"
            Else
                path = path & "/Expense_Receipts"
            End If
            ''This will never be. however, still doing it just to make sure.
            If Not IO.Directory.Exists(path) Then Return String.Empty

            ' The trailing separator keeps a sibling such as Expense_Receipts2 from passing the
            ' prefix test, and GetFullPath resolves ".." in the name, so a name like ..\x.pdf that
            ' lands outside the folder is refused.
            Dim receiptsFolder As String = IO.Path.GetFullPath(path).TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
            path = path & "/" & filename
            If Not IO.Path.GetFullPath(path).StartsWith(receiptsFolder, StringComparison.OrdinalIgnoreCase) Then Return String.Empty
            If IO.File.Exists(path) Then
                Return path.Replace("\", "/")
            End If
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
    Private Sub MarkSlipasBilled()
        Try
            _timeexpenseObj = CType(Session("_timeExpObj"), Time_Expense)
            ' Works on the slip held in the session; no slip, or one not yet saved, leaves at
            ' once.
            If _timeexpenseObj Is Nothing OrElse _timeexpenseObj.State = BoState.New Then
                Exit Sub
            End If
            Dim ListofParam As New ArrayList

            ''if slip is not billed with in  hour app invoice bill method
            ''T&E slip invoice id will be cleared in case there is no invoice in SR preview invoice
            If String.IsNullOrEmpty(hdninvoicid.Value) Then
                ' With no invoice chosen on the page, the slip is detached from its current
                ' invoice unless that invoice's method is Hourly Rate (compared in upper case);
                ' the icon falls back to approved or complete according to flag_approved, and the
                ' invoiced amount goes to 0.
                If If(mdlData.gf_ExecuteQueryScalar("SELECT invoice_method FROM invoice WHERE invoice_id = '" & _timeexpenseObj.invoice_id.ToString & "';", CType(Session("cnGlobal"), SqlConnection)), "").ToUpper <> "HOURLY RATE" Then
                    _timeexpenseObj.invoice_id = Guid.Empty
                    ListofParam.Add("invoice_id")
                    _timeexpenseObj.clc_invoice_number = ""
                    ListofParam.Add("clc_invoice_number")
                    If _timeexpenseObj.flag_approved = 1 Then
                        _timeexpenseObj.completion_image = "../AO_Images/slip_approved.png"
                    Else
                        _timeexpenseObj.completion_image = "../AO_Images/slip_complete.png"
                    End If

                    ListofParam.Add("completion_image")
                    ListofParam.Add("time_expense_id")
                    _timeexpenseObj.invoiced_amount = 0
                    ListofParam.Add("invoiced_amount")
                End If
            Else
                ' An invoice chosen on the page attaches the slip to it, with its number and the
                ' billed icon.
                _timeexpenseObj.invoice_id = New Guid(hdninvoicid.Value)
                ListofParam.Add("invoice_id")
                _timeexpenseObj.clc_invoice_number = hdninvoiceno.Value
                ListofParam.Add("clc_invoice_number")
                _timeexpenseObj.completion_image = "../AO_Images/slip_billed.png"
                ListofParam.Add("completion_image")
                ListofParam.Add("time_expense_id")
            End If
            _timeexpenseObj.ParamList = ListofParam

            _timeexpenseObj.CreateUpdateTimeExpense(True, False)
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage(' Time/Expense Updated Successfully.','MID'); </script>")
            fp_InitilizeControl()
            ' Stored back so later postbacks see the new invoice state; every error is swallowed.
            Session("_timeExpObj") = _timeexpenseObj

        Catch ex As Exception

        End Try
    End Sub
    Private Sub lf_SetTaxCustomLable()
        ' On Error Resume Next means one failing line does not stop the rest.
        On Error Resume Next
        Dim strsql As String = "SELECT tax_label1, tax_label2 FROM tax"
        Dim dtblTaxLbl As DataTable = TypeHelper.gf_GetDataTable(strsql)
        If Not dtblTaxLbl Is Nothing AndAlso dtblTaxLbl.Rows.Count > 0 Then
            ' The first tax row's label1 names the PST labels and label2 the GST ones, each also
            ' shown with a trailing colon.
            lblCstmTaxPST.Text = dtblTaxLbl.Rows(0).Item("tax_label1")
            lblCstmTaxGST.Text = dtblTaxLbl.Rows(0).Item("tax_label2")
            lblCstmGSTBtm.Text = lblCstmTaxGST.Text & ":"
            lblCstmPSTBtm.Text = lblCstmTaxPST.Text & ":"
            ' Both labels are joined by "|." in one hidden field.
            hdnPSTGST.Value = lblCstmTaxPST.Text & "|." & lblCstmTaxGST.Text
        End If
    End Sub
End Class
