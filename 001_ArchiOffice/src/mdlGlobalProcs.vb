Option Strict Off
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports System.Web.HttpContext
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpServerUtility
Imports System.Data.SqlClient
Imports System.Web.SessionState
Imports System.Web.UI.WebControls.DataGrid
Imports System.Text
Imports System.text.RegularExpressions
Imports System.Configuration
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports System.Globalization
Imports System.Security.Permissions
Imports System.Security.AccessControl
Imports System.Reflection.MethodBase
Imports System.Diagnostics.StackFrame
Imports System.Diagnostics.StackTrace

''' <summary>
''' Shared helper procedures for the web pages. They keep their state in the ASP.NET session of the
''' current request and in module-level variables such as gs_decChar. gs_InitializeGlobilization
''' fills those variables before gp_AddGlobalClientVar reads them.
''' </summary>
Public Module mdlGlobalProcs
    ''' <summary>
    ''' Returns the current request's query string after a decode and re-encode round trip through
    ''' HttpUtility.ParseQueryString. Returns an empty string when the request has no query string
    ''' parameters.
    ''' </summary>
    Public Function gf_GetHostQueryString() As String
        Dim ls_ReturnQueryString As String = String.Empty

        If Not Current.Request.QueryString Is Nothing Then
            If Current.Request.QueryString.Count > 0 Then
                ' ParseQueryString decodes the raw string into a name/value collection, and its
                ' ToString encodes it again as name=value pairs joined by ampersands.
                ls_ReturnQueryString = HttpUtility.ParseQueryString(Current.Request.QueryString.ToString).ToString
            End If
        End If

        Return ls_ReturnQueryString
    End Function

    ''' <summary>
    ''' Stores number, currency and date patterns taken from the current thread culture in session
    ''' keys, so pages can format values without reading the culture again.
    ''' </summary>
    Public Sub gp_SetCultureSessions()
        ' The region's display name is stored upper-cased, for example UNITED STATES for a US
        ' region.
        Current.Session("cultureSetting") = RegionInfo.CurrentRegion.DisplayName.ToString.ToUpper
        Current.Session("currencyDecimalSeparator") = CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator.ToString
        Current.Session("CurrencySymbol") = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol.ToString
        Current.Session("CurrencyGroupSeparator") = CultureInfo.CurrentCulture.NumberFormat.CurrencyGroupSeparator.ToString
        ' Both format keys are cleared first, so the concatenation below never appends to a value
        ' left over from an earlier call in the same session.
        Current.Session("CurrencyFormat") = ""
        Current.Session("NumberFormat") = ""

        ' NumberFormat starts as "0" plus the culture's currency decimal separator. The loop then
        ' adds one "0" per currency decimal digit. For a culture with "." and two digits this
        ' gives "0.00".
        Current.Session("NumberFormat") = "0" & Current.Session("currencyDecimalSeparator")
        Dim j As Int16
        ' The loop runs CurrencyDecimalDigits times. With zero digits it does not run, and the
        ' pattern stays "0" followed by the bare separator.
        For j = 0 To CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits - 1
            Current.Session("NumberFormat") &= "0"
        Next

        ' The currency symbol is placed in front of the number pattern, so the two-digit dollar
        ' example becomes "$0.00".
        Current.Session("CurrencyFormat") = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol & Current.Session("NumberFormat")
        ' Joins the short date and short time patterns with a space, for example "M/d/yyyy h:mm
        ' tt", for pages that show a date together with a time.
        Current.Session("ShortDateTimePattern") = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern & " " & CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern

    End Sub

    ''' <summary>
    ''' Copies the current culture's date and time separators, number and currency separators,
    ''' currency symbol and short date pattern into module-level variables. The client script below
    ''' reads four of them.
    ''' </summary>
    Public Sub gs_InitializeGlobilization()
        gs_DateSeparator = DateTimeFormatInfo.CurrentInfo.DateSeparator
        gs_TimeSeparator = DateTimeFormatInfo.CurrentInfo.TimeSeparator
        gs_DecimalSeperator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        gs_decChar = CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
        gs_decGroupSep = CultureInfo.CurrentCulture.NumberFormat.CurrencyGroupSeparator
        gs_decCurrSym = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
        gs_dateFormat = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
    End Sub

    ''' <summary>
    ''' Sends the culture's decimal separator, group separator, currency symbol and date format to
    ''' the browser as JavaScript globals, so client-side scripts can parse and format values the
    ''' same way the server does.
    ''' </summary>
    Public Sub gp_AddGlobalClientVar(ByVal objPage As System.Web.UI.Page)
        ' Refreshes the module variables first, so the script always reflects the culture of the
        ' current request thread.
        gs_InitializeGlobilization()
        Dim sb As New StringBuilder
        sb.Append("<script type='text/javascript'> " & vbCrLf)
        sb.AppendFormat("var decChar = '{0}';" & vbCrLf, gs_decChar)
        sb.AppendFormat("var decGroupSep = '{0}';" & vbCrLf, gs_decGroupSep)
        sb.AppendFormat("var decCurrSym = '{0}';" & vbCrLf, gs_decCurrSym)
        ' The date pattern is lower-cased and "yyyy" is shortened to "yy". For example "M/d/yyyy"
        ' is sent as "m/d/yy".
        sb.AppendFormat("var currentDateFormat = '{0}';" & vbCrLf, gs_dateFormat.ToLower.Replace("yyyy", "yy"))
        sb.Append("</script>" & vbCrLf)
        ' RegisterClientScriptBlock emits a given page type and key combination once per page, so
        ' repeated calls during one request add the block only once.
        objPage.ClientScript.RegisterClientScriptBlock(objPage.GetType, "gf_ConvertNumToUSDecimal", sb.ToString)

    End Sub

    ''' <summary>
    ''' Shows the exception in a browser alert, but only when the session flag DisplayExceptions is
    ''' True. For every other user the exception produces no output here.
    ''' </summary>
    Public Sub gp_ExceptionHandler(ByVal ex As Exception)
        ' With Option Strict Off this is a late-bound comparison. A missing session key is
        ' Nothing, which compares as False, so nothing is shown.
        If Current.Session("DisplayExceptions") = True Then 'Only displays exception to admin
            ' The two characters backslash and n are written as literal text. Inside the
            ' JavaScript string literal built below, the browser reads them as a line break.
            Dim ls_em As String = ex.Message.ToString & "\n" & ex.TargetSite.ToString

            ' Apostrophes are removed from the message and target site because the text is placed
            ' inside a single-quoted JavaScript string.
            ls_em = ls_em.Replace("'", "")
            Dim arr As String() = ex.StackTrace.ToString().Split("\")
            ls_em = ls_em & "\n " & arr(arr.Length - 1)
            Current.Response.Write("<script language=javascript> alert('" & ls_em & "'); </script>")

        End If
    End Sub
    ''' <summary>
    ''' Fills three drop-down lists with month, day and year numbers. When pDateRequired is False,
    ''' each list also gets a placeholder item so that no date part has to be chosen.
    ''' </summary>
    Public Sub gp_FillDateDropdowns(ByVal pMonthDD As DropDownList,
                                ByVal pDayDD As DropDownList,
                                ByVal pYearDD As DropDownList,
                       Optional ByVal pDateRequired As Boolean = False)

        Dim ldtf As New DateTimeFormatInfo
        Dim Li As ListItem = Nothing
        'populate the month drop down list 
        For i As Integer = 1 To 12
            Li = New ListItem

            ' Text and Value both receive the integer, which is converted to its string form
            ' implicitly under Option Strict Off.
            Li.Text = i
            Li.Value = i
            pMonthDD.Items.Add(Li)
        Next
        ' The "MM" placeholder is added after the twelve months, so it appears as the last item,
        ' not the first.
        If pDateRequired = False Then
            pMonthDD.Items.Add("MM")
        End If
        pMonthDD.DataBind()
        Li = Nothing
        ' The day list always holds 1 through 31, whatever month is selected, so a day such as 31
        ' for a 30-day month is not filtered out here.
        For i As Integer = 1 To 31
            Li = New ListItem
            Li.Text = i
            Li.Value = i
            pDayDD.Items.Add(Li)
        Next
        If pDateRequired = False Then
            pDayDD.Items.Add("DD")
        End If
        pDayDD.DataBind()
        Li = Nothing
        ' Years run from 1970 through ten years after the current year, so the list always ends
        ' eleven entries past the year before the current one.
        For i As Integer = 1970 To Today.Year + 10
            Li = New ListItem
            Li.Text = i
            Li.Value = i
            pYearDD.Items.Add(Li)
        Next
        If pDateRequired = False Then
            pYearDD.Items.Add("YYYY")
        End If
        pYearDD.DataBind()
        Li = Nothing
    End Sub


    ' SpanDataGridFooter()
    '------------------------------------------------------------------------
    Public Sub gp_SpanDataGridFooter(ByRef pDatagrid As DataGrid)
        ' Makes the first cell of the grid's last rendered row span the whole width of the table.
        Dim dgTable As Table = Nothing

        ' After binding, a DataGrid's first child control is the Table it renders, so the rows can
        ' be reached directly.
        dgTable = pDatagrid.Controls(0) ' grab hold of the table from the datagrid

        ' The last row is taken as the footer, and the colspan is set to the number of cells in
        ' row index 1, the first row after the header. The grid must be bound and have at least
        ' two rows, otherwise the indexing throws.
        dgTable.Rows(dgTable.Rows.Count - 1).Cells(0).Attributes.Add("colspan", dgTable.Rows(1).Cells.Count.ToString())

        '-- Now, we have a column count equal to the number of items in the table.

        If Not dgTable Is Nothing Then
            dgTable.Dispose()
            dgTable = Nothing
        End If
    End Sub  ' SpanDataGridFooter()
    '------------------------------------------------------------------------

    ' gp_SetCSSGrid()
    '------------------------------------------------------------------------
    Public Sub gp_SetCSSGrid(ByRef objGrid As DataGrid)
        objGrid.CssClass = "BQDataGrid"
        objGrid.HeaderStyle.CssClass = "BQDataGridHeader"
        objGrid.FooterStyle.CssClass = "BQDataGridFooter"
        objGrid.ItemStyle.CssClass = "BQDataGridItem"
        objGrid.AlternatingItemStyle.CssClass = "BQDataGridAlternateItem"
        objGrid.SelectedItemStyle.CssClass = "BQDataGridSelectedItem"
        objGrid.PagerStyle.CssClass = "BQDataGridPager"
    End Sub
    ' gp_PopulateValueListWithTimes()
    ' This procedure will populate 96 values each drop down starting midnight with each 15 interval up to 11:45PM 
    ' [IN] pddStartTime -> Start time drop down list
    '      pddEndTime -> End time drop down list
    '      pAddTime -> Array object consisting of 2 value customize start time and end time. This procedure will returns two 
    '                  values in this object.  Based on to see if we find any duplicate value for this two customize time in 96 
    '                  time interval otherwise this customize time will add to drop down list and return it back. 
    ' [OUT] None 
    ' [ASSUMPTIONS] None
    ' [CREATED] 12/20/2004
    ' [MODIFICATIONS] 03/24/2005 -> New Formatting
    '------------------------------------------------------------------------
    Public Sub gp_PopulateValueListWithTimes(ByVal pddStartTime As DropDownList, ByVal pddEndTime As DropDownList, Optional ByVal pAddTime() As String = Nothing)
        ' Traced, the loops produce 96 strings in this order: "12:00 AM", "12:15 AM", "12:30 AM",
        ' "12:45 AM", "01:00 AM" through "11:45 AM", then the same 48 with PM. Any exception, such
        ' as a malformed filter value, ends the method silently. A list whose DataBind was not
        ' reached then keeps whatever items it already had.
        Try    'Populating start and end time list box with times in a 12 hour format
            Dim dtTime As New DataTable
            Dim dsTime As New DataSet
            Dim drTime As DataRow = dtTime.NewRow()
            dtTime.Columns.Add("Time")
            Dim lInt_HoursOfDay As Integer
            Dim lInt_MinutesOfHours As Integer
            ' Pass 0 produces the AM values and pass 1 the PM values. Each pass adds 4 entries for
            ' hour 12 and then 44 for hours 1 to 11.
            For lInt_IsThisAm As Integer = 0 To 1
                ' lInt_HoursOfDay starts with 12 then one thru 11  gives you twelve hours in a 12 hour timespan
                For lInt_HoursOfDay = 12 To 12 '12 hour intervals 01:00 - 12:00
                    ' lInt_MinutesOfHours starts with 0 then 15 then 30 and lastly 45 this give you 
                    ' the four 15 minute intervals in an hour.
                    For lInt_MinutesOfHours = 0 To 59 Step 15
                        Select Case lInt_IsThisAm
                            Case 0
                                '01:00- 12:45 am
                                drTime(0) = Trim(Format(lInt_HoursOfDay, "00") & ":" & Format(lInt_MinutesOfHours, "00") & " AM")
                            Case 1
                                '01:00-12:45 pm
                                drTime(0) = Trim(Format(lInt_HoursOfDay, "00") & ":" & Format(lInt_MinutesOfHours, "00") & " PM")
                        End Select
                        ' A DataRow can be added to a table only once, so a fresh row is created
                        ' after each add for the next value.
                        dtTime.Rows.Add(drTime)
                        drTime = dtTime.NewRow()
                    Next
                Next

                For lInt_HoursOfDay = 1 To 11 '12 hour intervals 01:00 - 12:00
                    For lInt_MinutesOfHours = 0 To 59 Step 15
                        Select Case lInt_IsThisAm
                            Case 0
                                '01:00- 12:45 am
                                drTime(0) = Trim(Format(lInt_HoursOfDay, "00") & ":" & Format(lInt_MinutesOfHours, "00") & " AM")
                            Case 1
                                '01:00-12:45 pm
                                drTime(0) = Trim(Format(lInt_HoursOfDay, "00") & ":" & Format(lInt_MinutesOfHours, "00") & " PM")
                        End Select
                        dtTime.Rows.Add(drTime)
                        drTime = dtTime.NewRow()
                    Next
                Next
            Next
            dsTime.Tables.Add(dtTime)

            pddStartTime.DataSource = dtTime
            ' The end list is bound to a copy of the table. A custom value inserted into the start
            ' list therefore does not appear in the end list, and the reverse.
            pddEndTime.DataSource = dtTime.Copy


            ' pAddTime is expected to hold the custom start time at index 0 and the custom end
            ' time at index 1. Each one is added only when the exact string is not already among
            ' the generated values.
            If Not pAddTime Is Nothing Then

                ' The value is compared as text inside a quoted filter expression. "09:30 AM"
                ' matches a generated row, while "09:20 AM" or "9:30 AM" does not and gets
                ' inserted.
                Dim drfound() As DataRow = dtTime.Select("Time = '" & pAddTime(0) & "'")

                If drfound Is Nothing OrElse drfound.Count = 0 Then

                    Dim drNew As DataRow = dtTime.NewRow()

                    drNew.Item(0) = pAddTime(0)

                    ' The start list's DataSource is dtTime itself, so the custom start time is
                    ' inserted at position 0 of dtTime and shows as the first item in the list.
                    CType(pddStartTime.DataSource, DataTable).Rows.InsertAt(drNew, 0)

                End If

            End If

            ' The start list is bound only after its optional insert, so the custom value is part
            ' of the bound items.
            pddStartTime.DataBind()

            If Not pAddTime Is Nothing Then

                Dim drfound() As DataRow = dtTime.Select("Time = '" & pAddTime(1) & "'")

                If drfound Is Nothing OrElse drfound.Count = 0 Then

                    Dim drNew As DataRow = CType(pddEndTime.DataSource, DataTable).NewRow()

                    drNew.Item(0) = pAddTime(1)

                    ' The custom end time goes into the copied table behind the end list, again at
                    ' position 0.
                    CType(pddEndTime.DataSource, DataTable).Rows.InsertAt(drNew, 0)

                End If


            End If
            pddEndTime.DataBind()

        Catch ex As Exception
            'to ignore exception

        End Try
    End Sub ' gp_PopulateValueListWithTimes()

    'Messages to display on session timeouts
    Public Sub gp_DisplaySessionTimeOutMessage()
        ' Builds the two session-expired messages for the current mode and stores them in module
        ' variables. gs_SessionExpireMessage is for pages one folder below the root, and
        ' gs_SessionExpireMessageRoot is for pages at the root.
        If ConfigurationManager.AppSettings.Item("HostMode") IsNot Nothing AndAlso ConfigurationManager.AppSettings.Item("HostMode") <> "" Then

            ' Under Option Strict Off the setting text is converted to Boolean. "True", "False"
            ' and numeric strings convert, and any other text throws.
            If ConfigurationManager.AppSettings.Item("HostMode") Then
                Dim lstr_HostCust As String
                Try
                    ' A missing HostAppURL key makes ToString throw, and the Catch then falls back
                    ' to a relative default page two folders up.
                    lstr_HostCust = System.Web.Configuration.WebConfigurationManager.AppSettings("HostAppURL").ToString()
                Catch ex As Exception
                    lstr_HostCust = "../../default.aspx"

                End Try
                ' The link sets the location of the window two frames up, so the whole host
                ' frameset moves to the host login URL rather than only the inner frame.
                gs_SessionExpireMessage = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:400px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""../imagescss/AlertIcons/info.png"");'>" & _
                                      "<center>Your login session has expired.<br/>Please log in again <a href='javascript: parent.parent.window.location.href=""" + lstr_HostCust + """'>here.</a></center></div>"


                ' Same markup as the message above. Only the icon path differs: it has no leading
                ' "../" because this variant is shown from pages at the site root.
                gs_SessionExpireMessageRoot = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:400px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""imagescss/AlertIcons/info.png"");'>" & _
                                      "<center>Your login session has expired.<br/>Please log in again <a href='javascript: parent.parent.window.location.href=""" + lstr_HostCust + """'>here.</a></center></div>"

            Else
                ' The host branch above leaves gb_SessionTimeOutFlag as it was. Both non-host
                ' branches set it to True.
                gs_SessionExpireMessage = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:400px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""../imagescss/AlertIcons/info.png"");'>" & _
                                    "<center>Your login session has expired.<br>Please log in again <a href='javascript: parent.parent.location.href=""../default.aspx""'>here.</a></center></div>"


                ' Outside host mode the root variant is not a message but a script that
                ' immediately sends the frame two levels up to the login page.
                gs_SessionExpireMessageRoot = "<script language='javascript'> { parent.parent.location.href='../default.aspx'}</script>"
                gb_SessionTimeOutFlag = True
            End If
        Else
            gs_SessionExpireMessage = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:400px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""../imagescss/AlertIcons/info.png"");'>" & _
                                    "<center>Your login session has expired.<br>Please log in again <a href='javascript: parent.parent.location.href=""../default.aspx""'>here.</a></center></div>"
            gs_SessionExpireMessageRoot = "<script language='javascript'> { parent.parent.location.href='../default.aspx'}</script>"
            gb_SessionTimeOutFlag = True
        End If
    End Sub

    '----Function to enable folder permissions to user
    Public Sub gp_ApplyFolderFilePermission(ByVal pstrFilePathAndName As String)
        ' Adds an Allow rule for each of four local service accounts to the file's access list.
        ' Each grant sits in its own Try, so an account that cannot be resolved on this machine
        ' does not stop the other grants.
        Try
            Dim FileACL As FileSecurity = IO.File.GetAccessControl(pstrFilePathAndName)
            Dim NSAccessRule As New FileSystemAccessRule("NETWORK SERVICE", FileSystemRights.FullControl, AccessControlType.Allow)
            FileACL.AddAccessRule(NSAccessRule)
            IO.File.SetAccessControl(pstrFilePathAndName, FileACL)
        Catch ex As Exception

        End Try
        Try
            ' The ACL is read again in each block, so a rule that failed in an earlier block is
            ' not carried into this SetAccessControl call.
            Dim FileACL As FileSecurity = IO.File.GetAccessControl(pstrFilePathAndName)
            Environment.MachineName.ToString()
            ' The account name is qualified with the machine name, which makes it the local
            ' account on this server.
            Dim ASPNET As New FileSystemAccessRule(Environment.MachineName.ToString() & "\ASPNET", FileSystemRights.FullControl, AccessControlType.Allow)
            FileACL.AddAccessRule(ASPNET)
            IO.File.SetAccessControl(pstrFilePathAndName, FileACL)
        Catch ex As Exception
        End Try
        Try
            Dim FileACL As FileSecurity = IO.File.GetAccessControl(pstrFilePathAndName)
            Environment.MachineName.ToString()
            ' IUSR receives only ReadAndExecute. The other three accounts in this method receive
            ' FullControl.
            Dim IUSR As New FileSystemAccessRule(Environment.MachineName.ToString() & "\IUSR", FileSystemRights.ReadAndExecute, AccessControlType.Allow)
            FileACL.AddAccessRule(IUSR)
            IO.File.SetAccessControl(pstrFilePathAndName, FileACL)
        Catch ex As Exception
        End Try

        Try
            Dim FileACL As FileSecurity = IO.File.GetAccessControl(pstrFilePathAndName)
            Environment.MachineName.ToString()
            Dim IUSRS As New FileSystemAccessRule(Environment.MachineName.ToString() & "\IIS_IUSRS", FileSystemRights.FullControl, AccessControlType.Allow)
            FileACL.AddAccessRule(IUSRS)
            IO.File.SetAccessControl(pstrFilePathAndName, FileACL)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Grants the same service accounts rights on a folder. Each account gets one rule for the
    ''' folder itself and one inheritable rule for its contents.
    ''' </summary>
    Public Sub gp_ApplyFolderPermission(ByVal pdInfo As IO.DirectoryInfo)
        ' If the folder's access list cannot be read, the method returns without changing
        ' anything.
        Dim dSecurity As DirectorySecurity : Try : dSecurity = pdInfo.GetAccessControl() : Catch : Exit Sub : End Try
        'Apply Access rule for Folder
        Try
            ' The first rule applies to the folder itself. The rule on the next line uses
            ' ContainerInherit and ObjectInherit with InheritOnly, so it reaches subfolders and
            ' files but not the folder. Together they cover the whole tree.
            Dim ASAccount As New FileSystemAccessRule(Environment.MachineName.ToString() & "\ASPNET", System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)
            dSecurity.AddAccessRule(ASAccount)
            dSecurity.AddAccessRule(New FileSystemAccessRule(Environment.MachineName.ToString() & "\ASPNET", FileSystemRights.FullControl, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.InheritOnly, AccessControlType.Allow))
            pdInfo.SetAccessControl(dSecurity)
        Catch ex As Exception
        End Try
        ' Unlike the file version, dSecurity is read once and reused. Rules added in earlier
        ' blocks are still present when this block calls SetAccessControl.
        Try
            Dim ASAccount As New FileSystemAccessRule("NETWORK SERVICE", System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)
            dSecurity.AddAccessRule(ASAccount)
            dSecurity.AddAccessRule(New FileSystemAccessRule("NETWORK SERVICE", FileSystemRights.FullControl, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.InheritOnly, AccessControlType.Allow))
            pdInfo.SetAccessControl(dSecurity)
        Catch ex As Exception
        End Try
        Try
            Dim ASAccount As New FileSystemAccessRule("IUSR", System.Security.AccessControl.FileSystemRights.ReadAndExecute, System.Security.AccessControl.AccessControlType.Allow)
            dSecurity.AddAccessRule(ASAccount)
            dSecurity.AddAccessRule(New FileSystemAccessRule("IUSR", FileSystemRights.ReadAndExecute, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.InheritOnly, AccessControlType.Allow))
            pdInfo.SetAccessControl(dSecurity)
        Catch ex As Exception
        End Try


        Try
            Dim ASAccount As New FileSystemAccessRule("IIS_IUSRS", System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)
            dSecurity.AddAccessRule(ASAccount)
            dSecurity.AddAccessRule(New FileSystemAccessRule("IIS_IUSRS", FileSystemRights.FullControl, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.InheritOnly, AccessControlType.Allow))
            pdInfo.SetAccessControl(dSecurity)
        Catch ex As Exception
        End Try


    End Sub

#Region "gp_selStaticDate"
    '----------------------------------------------------------------------------------------------------
    ' Procedure    : gp_selStaticDate
    ' Purpose      : Select a static date
    ' Scope        : Public
    ' Return       : gd_StaticStartDate, gd_StaticEndDate
    ' Created      : April-20-05
    ' Modification :
    'Select Static Date     Parameter Values
    'This Week To Date      ls_thisweek,gd_StaticStartDate,gd_StaticEndDate
    'This Month To Date     ls_thismonth,gd_StaticStartDate,gd_StaticEndDate
    'This Quarter To Date       quarter,gd_StaticStartDate,gd_StaticEndDate
    'This Year To Date      year,gd_StaticStartDate,gd_StaticEndDate
    'This Year          ls_thisyear,gd_StaticStartDate,gd_StaticEndDate
    'This Fiscal Year To Date       ls_thisfiscalyeartodate,gd_StaticStartDate,gd_StaticEndDate
    ' This Fiscal Year ls_thisfiscalyear,gd_StaticStartDate,gd_StaticEndDate
    ' Last Week        ls_lastweek,gd_StaticStartDate,gd_StaticEndDate
    ' Last Month       ls_lastmonth,gd_StaticStartDate,gd_StaticEndDate
    ' Last Quarter     ls_lastquarter,gd_StaticStartDate,gd_StaticEndDate
    ' Last Year        ls_lastyear,gd_StaticStartDate,gd_StaticEndDate
    '  Today Date      ls_todaydate,gd_StaticStartDate,gd_StaticEndDate
    '  As Of           gd_FromDate,Date.Today,gd_StaticEndDate
    '  As Of Last Month    gd_FromDate,Date.Today Less one month,gd_StaticEndDate
    '  As Of Last Year gd_FromDate, Date.Today less one year,gd_StaticEndDate
    ''-------------------------------------------------------------------------------------------------------

    'Static dates
    Public Sub gp_selStaticDate(ByVal Ps_Freq As String, ByRef ld_StaticStartDate As DateTime, ByRef ld_StaticEndDate As DateTime)

        ' Turns a named period such as "LAST MONTH" into a start and end date, written back
        ' through the two ByRef parameters. Unless a case keeps the time of day, the dates have
        ' none.
        Dim li_WeekDay As Integer 'gets the day of the week
        Dim lsar_Date() As String
        Dim li_CurrentMonth As Short
        Dim ls_Year As String

        ' An empty period name is treated as "Today Date", so callers that pass nothing get today
        ' as both start and end.
        If Ps_Freq = "" Then
            Ps_Freq = "Today Date"
        End If
        ' Trimming and upper-casing make the match ignore case and surrounding spaces. Any name
        ' not listed falls to Case Else.
        Select Case Trim(UCase(Ps_Freq))
            Case "THIS WEEK TO DATE" 'Displays 1 week date range 
                ' Weekday with vbSunday numbers Sunday as 1 and Saturday as 7.
                li_WeekDay = Weekday(Now, vbSunday)
                ' Formatting Now as a short date and parsing it back with CDate drops the time of
                ' day. Both steps use the current culture.
                ld_StaticEndDate = CDate(FormatDateTime(Now, DateFormat.ShortDate))
                ' Going back weekday minus one days reaches Sunday. On a Wednesday (4) the start
                ' is three days earlier.
                ld_StaticStartDate = CDate(FormatDateTime(DateAdd(DateInterval.Day, -li_WeekDay + 1, ld_StaticEndDate), DateFormat.ShortDate))
            Case "THIS MONTH TO DATE" 'Display range of dates for the current month
                ' Going back Day minus one days reaches the first of the month. On the 17th that
                ' is 16 days back.
                ld_StaticStartDate = DateAdd(DateInterval.Day, -Today.Day + 1, Today)
                ld_StaticStartDate = CDate(FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate))
                ld_StaticEndDate = CDate(FormatDateTime(Now, DateFormat.ShortDate))
            Case "THIS QUARTER TO DATE" ' DATE Range of Present Quarter 
                ' Finds the month's position inside its calendar quarter, from 1 to 3. May gives 5
                ' Mod 3 = 2. June gives 0, which is changed to 3 below. January to March use the
                ' month number as it is.
                If (Today.Month > 3) Then
                    li_CurrentMonth = (Today.Month Mod 3)
                Else
                    li_CurrentMonth = Today.Month
                End If
                If (li_CurrentMonth = 0) Then
                    li_CurrentMonth = 3
                End If
                ' Going back position minus one months reaches the quarter's first month, and the
                ' next line moves to day 1. May becomes April, then April 1.
                ld_StaticStartDate = (DateAdd(DateInterval.Month, (-li_CurrentMonth) + 1, Today))
                ld_StaticStartDate = (DateAdd(DateInterval.Day, (-ld_StaticStartDate.Day) + 1, ld_StaticStartDate))
                ld_StaticStartDate = CDate(FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate))
                ld_StaticEndDate = CDate(FormatDateTime(Now, DateFormat.ShortDate))

            Case "THIS YEAR TO DATE" ' Date range start and end with current year

                ' Going back DayOfYear minus one days lands on January 1 of the current year.
                ld_StaticStartDate = DateAdd(DateInterval.Day, -Today.DayOfYear + 1, Today)
                ld_StaticStartDate = CDate(FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate))
                ld_StaticEndDate = CDate(FormatDateTime(Now, DateFormat.ShortDate))
            Case "THIS YEAR" ' Date range start and end with current year
                ld_StaticStartDate = DateAdd(DateInterval.Day, -Today.DayOfYear + 1, Today)
                ' January 1 plus twelve months minus one day gives December 31 of the same year.
                ld_StaticEndDate = DateAdd(DateInterval.Month, 12, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)
            Case "THIS FISCAL YEAR TO DATE" ' Date range start and end with this fiscal year-To-date
                ' The fiscal start comes from the session key gs_CoFYBeginDate, converted
                ' implicitly. A missing or non-date value throws here.
                ld_StaticStartDate = HttpContext.Current.Session("gs_CoFYBeginDate")
                ld_StaticEndDate = CDate(Now.ToShortDateString())
            Case "THIS FISCAL YEAR" ' Date range start and end with this fiscal year
                ld_StaticStartDate = HttpContext.Current.Session("gs_CoFYBeginDate")
                ' Fiscal year end is the begin date plus twelve months minus one day. A July 1
                ' start ends on June 30 of the following year.
                ld_StaticEndDate = DateAdd(DateInterval.Month, 12, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)
            Case "LAST WEEK" ' Date range start and end with last week
                li_WeekDay = Weekday(Now, vbSunday)
                ' Going back weekday days from today reaches the previous Saturday. The start is
                ' six days before it, the Sunday that opens that week.
                ld_StaticEndDate = CDate(FormatDateTime(DateAdd(DateInterval.Day, -li_WeekDay, Today), DateFormat.ShortDate))
                ld_StaticStartDate = CDate(FormatDateTime(DateAdd(DateInterval.Day, -6, ld_StaticEndDate), DateFormat.ShortDate))
            Case "LAST MONTH" ' Date range start and end with last month
                ' Starts from the first of this month and steps back one month. Because the day is
                ' already 1, the month arithmetic never clamps.
                ld_StaticStartDate = DateAdd(DateInterval.Day, -Today.Day + 1, Today)
                ld_StaticStartDate = DateAdd(DateInterval.Month, -1, ld_StaticStartDate)
                ' Adding one month and subtracting one day gives the last day of the previous
                ' month, correct for 28, 29, 30 and 31-day months.
                ld_StaticEndDate = DateAdd(DateInterval.Month, 1, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)
                ld_StaticStartDate = CDate(FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate))
            Case "LAST QUARTER" ' Date range start and end with last quarter
                ' Steps back three months and then applies the same quarter-start logic as above.
                ' For a February date this gives a November date, then October 1. The end becomes
                ' December 31 through one quarter minus one day.
                ld_StaticStartDate = DateAdd(DateInterval.Month, -3, Today)
                If (ld_StaticStartDate.Month > 3) Then
                    li_CurrentMonth = (ld_StaticStartDate.Month Mod 3)
                Else
                    li_CurrentMonth = ld_StaticStartDate.Month
                End If
                If (li_CurrentMonth = 0) Then
                    li_CurrentMonth = 3
                End If
                ld_StaticStartDate = (DateAdd(DateInterval.Month, (-li_CurrentMonth) + 1, ld_StaticStartDate))
                ld_StaticStartDate = (DateAdd(DateInterval.Day, (-ld_StaticStartDate.Day) + 1, ld_StaticStartDate))
                ld_StaticStartDate = CDate(FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate))
                ld_StaticEndDate = DateAdd(DateInterval.Quarter, 1, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)
            Case "LAST YEAR" ' Date range start and end with last year
                ld_StaticStartDate = DateAdd(DateInterval.Year, -1, Today)
                ls_Year = ld_StaticStartDate.Year
                ' CDate parses "1/1/" and the year with the current culture. Because day and month
                ' are both 1, the result is the same in day-first and month-first cultures.
                ld_StaticStartDate = CDate("1/1/" & ls_Year)
                ld_StaticStartDate = CDate(FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate))
                ld_StaticEndDate = CDate("December 31 " & ls_Year)
                ld_StaticEndDate = CDate(FormatDateTime(ld_StaticEndDate, DateFormat.ShortDate))
            Case "TODAY DATE" ' Date range start and end with today date
                ld_StaticStartDate = CDate(FormatDateTime(Now, DateFormat.ShortDate))
                ld_StaticEndDate = CDate(FormatDateTime(Now, DateFormat.ShortDate))
            ' The start comes from the session key gd_FromDate. The end is today.
            Case "AS OF" ' Date range start and end with todate otherwise this would use different start and end date than all other dates
                ld_StaticStartDate = CDate(HttpContext.Current.Session("gd_FromDate"))
                ld_StaticEndDate = Today
            Case "AS OF LAST MONTH" ' Date range start and end with todate otherwise this would use different start and end date than all other dates
                ld_StaticStartDate = CDate(HttpContext.Current.Session("gd_FromDate"))
                ' One month back, moved to day 1, plus one month, minus one day gives the last day
                ' of the previous month. Mid-March becomes mid-February, then February 1, March 1,
                ' and finally February 28 or 29.
                ld_StaticEndDate = DateAdd(DateInterval.Month, -1, Today)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -ld_StaticEndDate.Day + 1, ld_StaticEndDate)
                ld_StaticEndDate = DateAdd(DateInterval.Month, 1, ld_StaticEndDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)
            Case "AS OF LAST YEAR" ' Date range start and end with todate otherwise this would use different start and end date than all other dates
                ld_StaticStartDate = CDate(HttpContext.Current.Session("gd_FromDate"))
                ' The end is December 31 of the previous year, parsed from text with the current
                ' culture.
                ld_StaticEndDate = DateAdd(DateInterval.Year, -1, Today)
                ls_Year = ld_StaticEndDate.Year
                ld_StaticEndDate = CDate("December 31 " & ls_Year)
                ld_StaticEndDate = CDate(FormatDateTime(ld_StaticEndDate, DateFormat.ShortDate))
            Case "LAST FISCAL YEAR" ' Date range start and end with last fiscal year
                Dim FiscalDate As DateTime
                FiscalDate = CDate(HttpContext.Current.Session("gs_CoFYBeginDate"))
                ' The last fiscal year starts one year before the stored fiscal begin date and
                ' ends twelve months later minus one day, the day before the stored begin date.
                ld_StaticStartDate = DateAdd(DateInterval.Year, -1, FiscalDate)
                ld_StaticStartDate = CDate(FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate))
                ld_StaticEndDate = DateAdd(DateInterval.Month, 12, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)
            Case "LAST FISCAL QUARTER" ' Date range start and end with last fiscal quarter
                Dim ldt_FiscalDate As DateTime
                ldt_FiscalDate = CDate(HttpContext.Current.Session("gs_CoFYBeginDate"))
                ld_StaticStartDate = ldt_FiscalDate
                Dim li_IntervalMonth As Integer
                ' DateDiff in months counts calendar-month boundaries crossed, not whole months.
                ' The result picks a band: 0 to 2, 3 to 5, 6 to 8 or 9 to 11. With 12 or more
                ' months no branch matches, so the start stays at the fiscal begin date and the
                ' end keeps the caller's value.
                li_IntervalMonth = DateDiff(DateInterval.Month, ldt_FiscalDate, Today, vbSunday, FirstWeekOfYear.Jan1)
                If (li_IntervalMonth < 3) Then
                    ' In the fiscal year's first quarter, the previous quarter is the three months
                    ' just before the fiscal begin date.
                    ld_StaticStartDate = DateAdd(DateInterval.Month, -3, ldt_FiscalDate)
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ldt_FiscalDate)
                ElseIf (li_IntervalMonth >= 3 AndAlso li_IntervalMonth < 6) Then
                    ld_StaticStartDate = ldt_FiscalDate
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 3, ldt_FiscalDate))
                ElseIf (li_IntervalMonth >= 6 AndAlso li_IntervalMonth < 9) Then
                    ld_StaticStartDate = DateAdd(DateInterval.Month, 3, ldt_FiscalDate)
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 6, ldt_FiscalDate))
                ElseIf (li_IntervalMonth >= 9 AndAlso li_IntervalMonth < 12) Then
                    ld_StaticStartDate = DateAdd(DateInterval.Month, 6, ldt_FiscalDate)
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 9, ldt_FiscalDate))
                End If
            Case "THIS FISCAL QUARTER" ' Date range start and end with this fiscal quarter
                Dim ldt_FiscalDate As DateTime
                ldt_FiscalDate = CDate(HttpContext.Current.Session("gs_CoFYBeginDate"))
                ld_StaticStartDate = ldt_FiscalDate
                Dim li_IntervalMonth As Integer
                ' Same banding as above, but each band returns the quarter that contains today.
                ' With an April 1 begin and a mid-September today, the count is 5, giving July 1
                ' through September 30.
                li_IntervalMonth = DateDiff(DateInterval.Month, ldt_FiscalDate, Today, vbSunday, FirstWeekOfYear.Jan1)
                If (li_IntervalMonth < 3) Then
                    ld_StaticStartDate = ldt_FiscalDate
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 3, ldt_FiscalDate))
                ElseIf (li_IntervalMonth >= 3 AndAlso li_IntervalMonth < 6) Then
                    ld_StaticStartDate = DateAdd(DateInterval.Month, 3, ldt_FiscalDate)
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 6, ldt_FiscalDate))
                ElseIf (li_IntervalMonth >= 6 AndAlso li_IntervalMonth < 9) Then
                    ld_StaticStartDate = DateAdd(DateInterval.Month, 6, ldt_FiscalDate)
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 9, ldt_FiscalDate))
                ElseIf (li_IntervalMonth >= 9 AndAlso li_IntervalMonth < 12) Then
                    ld_StaticStartDate = DateAdd(DateInterval.Month, 9, ldt_FiscalDate)
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 12, ldt_FiscalDate))
                End If
            Case "LAST 12 MONTH" ' Date range start and end with last 12th month
                ' Runs from the same calendar day one year ago through today.
                ld_StaticStartDate = DateAdd(DateInterval.Year, -1, Today)
                ld_StaticEndDate = Today
            Case "THIS WEEK" 'Displays 1 week date range 
                li_WeekDay = Weekday(Now, vbSunday)
                ' Runs from the Sunday of this week through the Saturday six days later.
                ld_StaticStartDate = CDate(FormatDateTime(DateAdd(DateInterval.Day, -li_WeekDay + 1, Today), DateFormat.ShortDate))
                ld_StaticEndDate = CDate(FormatDateTime(ld_StaticStartDate.AddDays(6), DateFormat.ShortDate))
            Case "THIS MONTH" 'Date range start and end with this month
                ld_StaticStartDate = DateAdd(DateInterval.Day, -Today.Day + 1, Today)
                ld_StaticStartDate = CDate(FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate))
                ' The month end is the first of the month plus one month minus one day.
                ld_StaticEndDate = CDate(FormatDateTime(ld_StaticStartDate.AddMonths(1).AddDays(-1), DateFormat.ShortDate))
            Case "CUSTOM"
                ' Both dates are set to today.
                ld_StaticStartDate = Date.Today
                ld_StaticEndDate = Date.Today
            Case Else
                ' Any other name yields a wide range from January 1 ten years back to December 31
                ' ten years ahead. Because & binds more loosely than + and -, the year arithmetic
                ' is done before the text is joined.
                ld_StaticStartDate = AOCulture.gf_ConvertToSystemDate("01/01/" & Today.Year - 10)
                ' The end is parsed exactly as day/month/year with en-GB rules, so it does not
                ' depend on the current culture. TryParseExact writes straight into the ByRef end
                ' date.
                Date.TryParseExact("31/12/" & Today.Year + 10, "dd/MM/yyyy", CultureInfo.GetCultureInfo("en-GB"), DateTimeStyles.None, ld_StaticEndDate)
        End Select

    End Sub 'gp_selStaticDate
#End Region

#Region "gf_ReadTextStreams(ByVal pFilePath As String) As String"
    '----------------------------------------------------------------------------------------------------
    ' Procedure    : gf_ReadTextStreams
    ' Purpose      : Function to read html page
    ' Scope        : Public
    ' Return       : String
    ' Created      : 09/12/2007
    ' Modification :
    '----------------------------------------------------------------------------------------------------
    Public Function gf_ReadTextStreams(ByVal pFilePath As String) As String
        ' The FileStream is opened before the Try, so a missing or locked file throws to the
        ' caller instead of reaching the Catch below.
        Dim lFs As New System.IO.FileStream(pFilePath, IO.FileMode.Open, IO.FileAccess.Read)
        ' StreamReader with default settings reads UTF-8 and switches encoding if the file starts
        ' with a byte order mark.
        Dim lSr As New System.IO.StreamReader(lFs)

        Try
            'explicitly set position to beginning of stream
            lSr.BaseStream.Seek(0, IO.SeekOrigin.Begin)

            'return contents of file
            Return lSr.ReadToEnd()
        Catch ex As Exception
            'ensure that file is closed if exception is thrown. 
        Finally
            lSr.Close()
            lFs.Close()
        End Try

    End Function
#End Region

#Region "Auto increment function"
    '----------------------------------------------------------------------------------------------------
    ' function    : gf_AutoIncrement
    ' Purpose      : Function to assign auto increment number
    ' Scope        : Public
    ' Return       : String
    ' Created      : 09/22/2008
    ' Modification :
    '-----------------------------------------------------------------------------------------------------
    Public Function gf_AutoIncrement(ByVal Session As HttpSessionState, Optional ByVal moduleName As String = "DRAFT") As String
        ' On Error GoTo 0 turns off any active error handler, so errors from the conversions and
        ' queries below go to the caller.
        On Error GoTo 0
        ' Only the "DRAFT" module name is handled. For any other name the function returns
        ' Nothing.
        If moduleName = "DRAFT" Then
            Dim strRetNextInvNum As String
            Dim LastInvNum As String = "1000"
            Dim NextInvNum As String
            Dim strSql As String
            ' The last draft number is read from settings. If it is empty, 1000 is used, so the
            ' first draft number becomes 1001.
            LastInvNum = gf_GetSettings("", "LASTDRAFTINVNUM", "", "String")
            If LastInvNum = "" Then LastInvNum = "1000"
            ' If the stored value is "1005", the first candidate is "1006". A non-numeric setting
            ' makes CInt throw.
            LastInvNum = CStr(CInt(LastInvNum) + 1)
            Do
                ' The candidate is searched with angle brackets around it, so draft numbers are
                ' stored in the invoice table in that bracketed form.
                strSql = "SELECT Count(invoice_number) FROM invoice WHERE invoice_number = '<" & LastInvNum & ">';"
                NextInvNum = gf_ExecuteQueryScalar(strSql, Session("cnGlobal"))
                ' A non-empty count other than "0" means the number is taken. The candidate is
                ' raised by one and checked again, until a free number is found.
                If NextInvNum <> "" And NextInvNum <> "0" Then
                    LastInvNum = CStr(CInt(LastInvNum) + 1)
                Else
                    Exit Do
                End If
            Loop Until NextInvNum = "" Or NextInvNum = "0"
            ' The chosen number is saved as the new last number, so the next call starts its
            ' search after it.
            gf_WriteSettings("", "LASTDRAFTINVNUM", LastInvNum)

            gf_AutoIncrement = LastInvNum
        End If
    End Function
#End Region
#Region "Check password reset and expiration conditions"
    '----------------------------------------------------------------------------------------------------
    ' function    : gf_CheckPasswordExpiration
    ' Purpose      : Function to check password reset and expiration conditions
    ' Scope        : Public
    ' Returns       : String
    ' Created      : 04-14-2009
    ' Modification :
    '-----------------------------------------------------------------------------------------------------
    Public Function gf_CheckPasswordExpiration(ByRef pEmpLastPwdChangeDate As Object, ByRef pResetDays As Integer) As Boolean
        ' Stores the strong-password setting in the session as a Boolean every time this runs,
        ' whether or not the reset check below is enabled.
        HttpContext.Current.Session("SetStrongPassword") = CBool(gf_GetSettings("", "GENERAL_STRONG_PWD", "0", "String"))
        ' When the reset policy is off, the function ends without a Return and yields False, the
        ' Boolean default.
        If CBool(gf_GetSettings("", "GENERAL_PWD_RESET", "0", "String")) Then 'Password Reset logic is turned on
            ' pResetDays is ByRef, so the caller receives the configured limit, 30 by default.
            pResetDays = CInt(gf_GetSettings("", "GENERAL_PWD_RESET_DAYS", "30", "String"))
            Dim lobj_PasswordChangedDate As Object = gf_ExecuteQueryScalar("SELECT modify_date FROM user_table " & _
                                                                           "WHERE user_id='" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "'", HttpContext.Current.Session("cnGlobal"))
            ' With no recorded change date, now is written to the database and used as the last
            ' change, so the password is not reported as expired on this call.
            If lobj_PasswordChangedDate Is DBNull.Value OrElse CStr(lobj_PasswordChangedDate) = "" Then

                gf_ExecuteQueryScalar("UPDATE user_table SET modify_date='" & System.DateTime.Now & "' WHERE user_id = '" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "'", HttpContext.Current.Session("cnGlobal"))
                pEmpLastPwdChangeDate = System.DateTime.Now
            Else
                'set the formatted date
                pEmpLastPwdChangeDate = CDate(System.DateTime.Parse(lobj_PasswordChangedDate).ToShortDateString())
            End If
            'Check if the date time is earlier than today using the DateTime.Compare static method
            If DateTime.Compare(Microsoft.VisualBasic.DateAdd(DateInterval.Day, _
                                pResetDays, CDate(pEmpLastPwdChangeDate)), Today) <= 0 Then 'Next date to reset earlier or equal to today
                Return True
            Else
                Return False
            End If
        End If
    End Function
#End Region
    ''' <summary>
    ''' With Flag True, builds the host database connection string from web.config settings and
    ''' keeps a SqlConnection in the session. With Flag False, closes that connection if it is open.
    ''' </summary>
    Public Sub gp_cnGlobalHost(Optional ByVal Flag As Boolean = True)

        If Flag Then 'Back end is SQL server
            'Create a connection to the database
            HttpContext.Current.Session("gs_HostServerName") = System.Web.Configuration.WebConfigurationManager.AppSettings("HostServerName").ToString()
            HttpContext.Current.Session("gs_HostInitialCatalog") = System.Web.Configuration.WebConfigurationManager.AppSettings("HostInitialCatalog").ToString()
            HttpContext.Current.Session("gs_HostsaUID") = System.Web.Configuration.WebConfigurationManager.AppSettings("HostsaUID").ToString()
            HttpContext.Current.Session("gs_HostsaPWD") = System.Web.Configuration.WebConfigurationManager.AppSettings("HostsaPWD").ToString()

            ' HostServerName and HostInitialCatalog are read from the web.config file.

            HttpContext.Current.Session("gs_HostConnectString") = "Data Source=" & HttpContext.Current.Session("gs_HostServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_HostInitialCatalog") & ";User" & " ID=" & HttpContext.Current.Session("gs_HostsaUID") & ";Password=" & HttpContext.Current.Session("gs_HostsaPWD")
            HttpContext.Current.Session("gs_HostConnectStringWithoutPassword") = "Data Source=" & HttpContext.Current.Session("gs_HostServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_HostInitialCatalog") & ";User" & " ID=" & HttpContext.Current.Session("gs_HostsaUID") & ";"

            'This is to avoid the repetion of starting and stopping the cnGlobalHost connection object  
            'Check the ConnectionString in cnGlobalHost (Session object)
            If HttpContext.Current.Session("cnGlobalHost") IsNot Nothing Then
                'check the connectionstring in cnGlobalHost (Session object) is same with the Connection string
                If CType(HttpContext.Current.Session("cnGlobalHost"), SqlConnection).ConnectionString = HttpContext.Current.Session("gs_HostConnectStringWithoutPassword") Then
                    'No need to create a new connection object ..........
                    If CType(HttpContext.Current.Session("cnGlobalHost"), SqlConnection).State <> ConnectionState.Open Then
                    End If
                    Exit Sub
                End If
            End If

            ' The connection is only created and stored here. It is not opened, so opening it is
            ' left to the code that uses it.
            Dim cnGlobHost As New SqlConnection(HttpContext.Current.Session("gs_HostConnectString"))
            Try
                HttpContext.Current.Session("cnGlobalHost") = cnGlobHost
            Catch ex As Exception 'Bad url
                Dim ls_Message As String = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                ls_Message += "Database Connection String : " & HttpContext.Current.Session("gs_HostConnectStringWithoutPassword") & "<BR>" 'call procedure to display error message
                ls_Message += "Error Message:- " & " " & ex.Message & "<BR>"
                ls_Message += "Error Stack Trace :- " & " " & ex.StackTrace & "<BR>"
                ls_Message += "Error Source :- " & " " & ex.Source & "<BR><BR><BR>"
                Dim pMessageHowToFix As String = "Please contact BillQuick online administrator and refer to installation guide section - Security Permission.<BR>"
                HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_Message, pMessageHowToFix, ""))
                ' Response.End stops the request after the error page is written.
                HttpContext.Current.Response.End()
            End Try
        Else
            ' The connection object stays in the session after Close, so a later call with Flag
            ' True can find and reuse it.
            If HttpContext.Current.Session("cnGlobalHost") IsNot Nothing Then ' Close the cnGlobal connection to the database
                If CType(HttpContext.Current.Session("cnGlobalHost"), SqlConnection).State = ConnectionState.Open Then
                    CType(HttpContext.Current.Session("cnGlobalHost"), SqlConnection).Close()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets up the session for a user entering through the host: version text, settings, client
    ''' address, user identity, culture, and a database patch step. It then redirects to the
    ''' dashboard unless the session is marked as expired.
    ''' </summary>
    Public Sub gp_LaunchMainPageForHost()
        Dim strSql As String
        Dim versionInfo As FileVersionInfo
        Dim version As String
        Dim strUname As String
        Dim strPassword As String

        gs_InitializeGlobilization()
        'BillQuick2000 Code
        versionInfo = FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly.Location)
        version = versionInfo.FileVersion ' Return 'Version 1.0.0.0'
        version = "Version: " & version
        HttpContext.Current.Session("ls_Version") = version

        HttpContext.Current.Session("BQAppMode") = "Exists"
        ' When the setting is empty, 29 is used.
        HttpContext.Current.Session("NOOFAJAXRECORDS") = ff_GetSettings("APPSETTINGS", "NOOFAJAXRECORDS", HttpContext.Current.Session("gs_SettingPath"))
        If HttpContext.Current.Session("NOOFAJAXRECORDS") = "" Then
            HttpContext.Current.Session("NOOFAJAXRECORDS") = 29
        End If

        HttpContext.Current.Session("gs_ClientIPAddress") = gf_GetClientIPAddress()

        strSql = ""
        ' Look for the sample user only when called by the sample user's ActivID
        strSql = "SELECT user_id, user_password, user_logon FROM user_table "
        ' In sample-database evaluation mode the user is looked up by a fixed logon name.
        ' Otherwise it is looked up by the session's adID, with apostrophes doubled inside the SQL
        ' literal.
        If HttpContext.Current.Session("EvaluateBQOSampleDBView") = "True" Then
            strSql &= " WHERE user_logon='Howard Roark';"
        Else
            strSql += " WHERE OnlineActID='" & Replace(CStr(HttpContext.Current.Session("adID")), "'", "''") & "';"

        End If
        Dim lcn_Global As SqlConnection = CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)
        Dim lDT_Users As DataTable = gf_GetDataTable(lcn_Global, strSql, 1, 10, 100, True)

        ' Only the first matching user row is used. If no row is found, a message is written and
        ' Response.End stops the request.
        If Not lDT_Users Is Nothing AndAlso lDT_Users.Rows.Count > 0 Then
            HttpContext.Current.Session("gs_UserID") = lDT_Users.Rows(0)("user_id").ToString
            HttpContext.Current.Session("gs_user_id") = lDT_Users.Rows(0)("user_id").ToString
            HttpContext.Current.Session("UserPwd") = lDT_Users.Rows(0)("user_password").ToString
            HttpContext.Current.Session("user_logon") = lDT_Users.Rows(0)("user_logon").ToString

            HttpContext.Current.Session("UserTEPref") = Nothing

        Else
            HttpContext.Current.Response.Write("<div style='color:white;'> It seems your login account has not been created on this data file. Please inform your admin.<div>")
            HttpContext.Current.Response.End()
        End If
        Dim objSecurity As New Security(HttpContext.Current.Session("gs_user_id").ToString())

        'After the user logs in, check if the password is valid according to the BQ policy.
        Dim ls_User_Logon As String
        Dim ls_User_Pword As String
        ls_User_Logon = ""
        ls_User_Pword = ""
        ' The logon, stored password and user id come from the session values set just above, so
        ' the lookup must succeed before this call.
        gf_IsValidBQPassword(HttpContext.Current.Session("user_logon").ToString(), HttpContext.Current.Session("UserPwd").ToString(), ls_User_Logon, HttpContext.Current.Session("gs_user_id").ToString())

        'Pass GlobalConnection for database patching

        DeployDatabaseChanges.ApplySchemaPatches()

        ' The ASP.NET session id is copied into the session key ID.
        HttpContext.Current.Session("ID") = HttpContext.Current.Session.SessionID
        HttpContext.Current.Session("gs_DataProvider") = "SQL"

        HttpContext.Current.Session("gb_SecurityOn") = False
        HttpContext.Current.Session("ProdCode") = "ONLINE"
        TimeLockRegLic.gvi_NumOfPaidUsers = 2000

        ' Culture sessions and module variables are refreshed before the redirect, so the
        ' dashboard starts with current formats.
        gp_SetCultureSessions()
        gs_InitializeGlobilization()
        If (HttpContext.Current.Session("SessionExpired") Is Nothing) OrElse (HttpContext.Current.Session("SessionExpired") = "False") Then
            ' Redirect with True ends the response by throwing ThreadAbortException. The Close
            ' below therefore runs only when the session is marked as expired.
            HttpContext.Current.Response.Redirect("Main\Dashboard.aspx", True)
        End If
        Try
            ' The session connection is closed through late binding, and any failure is ignored.
            HttpContext.Current.Session("cnGlobal").Close()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Keeps a copy of key session values in the page's ViewState. If the session has lost the user
    ''' id, it rebuilds the session from that copy, or sends the user to a login page.
    ''' </summary>
    Public Sub gp_HandleSessionTimeout(ByVal ViewState As System.Web.UI.StateBag)
        Dim strUname As String
        Dim strPassword As String
        Dim li_UserLevel As Object

        ' The flag is reset on every call and is set to True only when the user id is missing.
        HttpContext.Current.Session("SessionExpired") = "False"

        ' In VB a missing session key is Nothing, and it compares equal to "", so it counts as
        ' expired.
        If HttpContext.Current.Session("gs_UserID") = "" Then
            HttpContext.Current.Session("SessionExpired") = "True"

            ' In host mode, every saved value is put back into the session, the settings are
            ' reloaded, and the login is validated again. gp_LaunchMainPageForHost then sets up
            ' the session and redirects.
            If ViewState("Mode") = "HOST" Then 'Set session variables again
                HttpContext.Current.Session("gs_UserID") = ViewState("UserID")
                HttpContext.Current.Session("gs_UserPassword") = ViewState("UserPwd")
                HttpContext.Current.Session("Mode") = ViewState("Mode")
                HttpContext.Current.Session("actID") = ViewState("actID")
                HttpContext.Current.Session("adID") = ViewState("adID")
                HttpContext.Current.Session("LicKey") = ViewState("LicKey")
                HttpContext.Current.Session("DBID") = ViewState("DBID")
                HttpContext.Current.Session("SID") = ViewState("SID")
                HttpContext.Current.Session("NumOfLicUser") = ViewState("NumOfLicUser")
                gp_LoadApplicationSettings()
                'Assign session variables based on portal. 
                Dim lstr_UserName As String = ViewState("UserID")
                Dim lstr_UserPwd As String = ViewState("UserPwd")
                Dim ls_User_Logon As String = ""
                Dim ls_User_Pword As String = ""
                gf_LoginValidateCode(lstr_UserName, lstr_UserPwd, ls_User_Logon, ls_User_Pword)
                gp_LaunchMainPageForHost()
                Exit Sub
            End If
            Dim lstr_UserName1 As String = ViewState("UserID")
            Dim lstr_UserPwd1 As String = ViewState("UserPwd")
            Dim ls_User_Pword_1 As String = ""
            Dim ls_User_Logon_1 As String = ""
            ' Outside host mode, a failed re-login sends the user to the login page with the
            ' current raw URL as returnurl when the request has an ID. Otherwise it goes to
            ' RedirectPage.aspx.
            If Not gf_LoginValidateCode(lstr_UserName1, lstr_UserPwd1, ls_User_Logon_1, ls_User_Pword_1) Then
                If HttpContext.Current.Request("ID") <> "" Then
                    Dim lstr_RawUrl As String = HttpContext.Current.Request.RawUrl
                    HttpContext.Current.Response.Redirect("../Default.aspx" & "?returnurl=" & HttpUtility.UrlEncode(lstr_RawUrl))
                Else
                    HttpContext.Current.Response.Redirect("../RedirectPage.aspx", True)
                End If

            End If

        Else
            ' Values are copied into ViewState only when ViewState does not hold them yet, so the
            ' first values seen for the page are kept across postbacks.
            If ViewState("UserID") = "" Then ViewState.Add("UserID", HttpContext.Current.Session("gs_UserID"))
            If ViewState("UserPwd") = "" Then ViewState.Add("UserPwd", HttpContext.Current.Session("gs_UserPassword"))
            If ViewState("Mode") = "" Then ViewState.Add("Mode", HttpContext.Current.Session("Mode"))
            If HttpContext.Current.Session("Mode") = "HOST" Then
                If ViewState("actID") = "" Then ViewState.Add("actID", HttpContext.Current.Session("actID"))
                If ViewState("adID") = "" Then ViewState.Add("adID", HttpContext.Current.Session("adID"))
                If ViewState("LicKey") = "" Then ViewState.Add("LicKey", HttpContext.Current.Session("LicKey"))
                If ViewState("DBID") = "" Then ViewState.Add("DBID", HttpContext.Current.Session("DBID"))
                If ViewState("SID") = "" Then ViewState.Add("SID", HttpContext.Current.Session("SID"))
                ' Appending "" turns a Nothing into an empty string before the comparison.
                If ViewState("NumOfLicUser") & "" = "" Then ViewState.Add("NumOfLicUser", HttpContext.Current.Session("NumOfLicUser"))

            End If
        End If
    End Sub
    Private Sub gp_Build_HostMode_SessionExpireMessage(Optional ByVal pCustomRedirectURL As String = "")
        Dim lstr_RedirectLocation As String
        'Check if the URL was specifed. If not, get the URL from config file.
        If pCustomRedirectURL = "" Then
            Dim lstr_HostCust As String
            Try
                lstr_HostCust = System.Web.Configuration.WebConfigurationManager.AppSettings("HostAppURL").ToString()
            Catch ex As Exception

            End Try
        Else 'Get the path to default.aspx
            'This could be a setting in install db or something
            'the post below is kind of a place holder
            lstr_RedirectLocation = pCustomRedirectURL.ToLower.Replace("default.aspx", "defaulthost.aspx")
            lstr_RedirectLocation = pCustomRedirectURL.ToLower.Replace("default.aspx", "defaulthost.aspx")
        End If
    End Sub

    Private Sub gp_Build_WebSuite_SessionExpireMessage(Optional ByVal pCustomRedirectLocation As String = "")
        Dim lstr_RedirectLocation As String
        'Check if the URL was specifed. If not, redirect to the home page
        If pCustomRedirectLocation = "" Then
            lstr_RedirectLocation = "default.aspx"
        Else 'Get the path to default.aspx
            'This could be a setting in install db or something
            'the post below is kind of a place holder
            lstr_RedirectLocation = pCustomRedirectLocation
        End If

    End Sub

    ''' <summary>
    ''' Returns the client's IP address. It prefers the last X-Forwarded-For entry, then
    ''' REMOTE_ADDR, and uses the server's own address for local or IPv6-form values. Any exception
    ''' yields an empty string.
    ''' </summary>
    Public Function gf_GetClientIPAddress() As String
        Try

            Dim strIPHost As String = ""
            Dim strIPHOSTIP As String = ""
            Dim ip As System.Net.IPHostEntry
            Try
                'Using IPHOST with HTTP_X_FORWARD_FOR
                strIPHost = System.Net.Dns.GetHostEntry(HttpContext.Current.Request.ServerVariables("REMOTE_HOST")).HostName.ToUpper()
            Catch
            End Try

            strIPHOSTIP = HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR")

            If Not String.IsNullOrEmpty(strIPHOSTIP) Then
                ' With several comma-separated forwarded addresses, the last one is kept, which is
                ' the one added by the nearest proxy. For a list "a, b" the result is " b" with
                ' its leading space, since nothing is trimmed.
                Dim addresses As String() = strIPHOSTIP.Split(","c)
                strIPHOSTIP = addresses(addresses.Length - 1)
            Else
                'To get a client IP address
                strIPHOSTIP = HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")
            End If
            ' The IPv4 loopback, an empty value or any value containing a colon (IPv6 form) is
            ' replaced by an address of this server.
            If strIPHOSTIP = "127.0.0.1" OrElse String.IsNullOrEmpty(strIPHOSTIP) OrElse strIPHOSTIP.Contains(":") Then
                Try
                    Dim address As String = System.Net.Dns.GetHostName()
                    ' Takes the first address registered for the server's host name.
                    Dim strLocalIP As String = System.Net.Dns.GetHostAddresses(address).GetValue(0).ToString()
                    strIPHOSTIP = strLocalIP
                    ip = System.Net.Dns.Resolve(address)
                    ' When that first address is IPv6, the first address from Dns.Resolve is used
                    ' instead.
                    If System.Net.IPAddress.Parse(strLocalIP).AddressFamily.ToString() = System.Net.Sockets.ProtocolFamily.InterNetworkV6.ToString() Then
                        strIPHOSTIP = ip.AddressList(0).ToString()
                    End If
                Catch
                End Try
            End If
            '---------------
            If String.IsNullOrEmpty(strIPHost) Then strIPHost = strIPHOSTIP
            ' strIPHost has just been filled from strIPHOSTIP when empty, so in practice the IP is
            ' returned whenever it is non-empty.
            If Not String.IsNullOrEmpty(strIPHost) AndAlso Not String.IsNullOrEmpty(strIPHOSTIP) Then
                Return strIPHOSTIP
            Else
                Return [String].Empty
            End If
        Catch
            Return String.Empty
        End Try
    End Function

End Module
