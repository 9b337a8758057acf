Imports System.Data.SqlClient
Imports System.Web.HttpContext

Public Module mdlGlobalFunctions

    ''' <summary>
    ''' A date (or a date string) as "yyyy-MM-dd", with " HH:mm:ss" when it has a time of day: a
    ''' form that both CDate and SQL read. Anything that is not a date gives "".
    ''' </summary>
    Public Function gf_GetMeDate(ByVal pDate As Object) As String
        If pDate Is Nothing OrElse IsDBNull(pDate) OrElse Not IsDate(pDate) Then Return ""
        Dim ld_Date As Date = CDate(pDate)
        If ld_Date.TimeOfDay = TimeSpan.Zero Then Return ld_Date.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
        Return ld_Date.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The highest pField of pTable under pWhere (a " WHERE ..." clause or ""); pDefault (0 when
    ''' empty) when there is no row. Callers add 1 for the next sort order.
    ''' </summary>
    Public Function gf_GetSortOrder(ByVal pTable As String, ByVal pWhere As String, ByVal pDefault As String, ByVal pField As String) As Integer
        Dim ls_Max As String = gf_ExecuteQueryScalar("SELECT MAX(" & pField & ") FROM " & pTable & " " & pWhere, CType(Current.Session("cnGlobal"), SqlConnection))
        If IsNumeric(ls_Max) Then Return CInt(ls_Max)
        Return CInt(Val(pDefault))
    End Function

    ''' <summary>
    ''' Runs pSQL (a SELECT ... FROM ... JOIN text without WHERE) for the rows where any of
    ''' pFields contains pFindText.
    ''' </summary>
    Public Function gf_QuickSearchTable(ByVal pSQL As String, ByVal pTable As String, ByVal pFields() As String, ByVal pFindText As String) As DataTable
        Dim lsb_Where As New System.Text.StringBuilder
        For Each ls_Field As String In pFields
            If lsb_Where.Length > 0 Then lsb_Where.Append(" OR ")
            lsb_Where.Append(ls_Field & " LIKE @find")
        Next
        Dim lcmd As New SqlCommand(pSQL & " WHERE (" & lsb_Where.ToString & ")")
        lcmd.Parameters.AddWithValue("@find", "%" & pFindText & "%")
        Dim ldt As DataTable = TypeHelper.gf_GetDataTable(lcmd)
        ldt.TableName = pTable.Trim
        Return ldt
    End Function

    ''' <summary>A number written with "." as decimal sign, in this culture's notation.</summary>
    Public Function gf_ConvertUSNumToGlobalDecimal(ByVal pValue As String) As String
        Dim ld_Value As Decimal
        If Decimal.TryParse(pValue, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, ld_Value) Then Return ld_Value.ToString()
        Return pValue
    End Function

    ''' <summary>A number in this culture's notation, written with "." as decimal sign (for SQL).</summary>
    Public Function gf_ConvertNumToUSDecimal(ByVal pValue As Object) As String
        Return CDec(pValue).ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' 005's MakeUSDATE (month/day/year) takes no second argument; pWithTime adds the time of day
    ''' (" HH:mm:ss"), as a last-updated stamp needs.
    ''' </summary>
    Public Function MakeUSDATE(ByVal inDate As DateTime, ByVal pWithTime As Boolean) As String
        MakeUSDATE = mdlGProc.MakeUSDATE(inDate)
        If pWithTime Then MakeUSDATE &= " " & inDate.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>A generated password with letters and digits only: other characters become digits.</summary>
    Public Function gf_CleanPassword(ByVal pPassword As String) As String
        Dim lsb As New System.Text.StringBuilder
        For Each lc As Char In pPassword
            If Char.IsLetterOrDigit(lc) Then lsb.Append(lc) Else lsb.Append(ChrW(48 + AscW(lc) Mod 10))
        Next
        Return lsb.ToString
    End Function

    ''' <summary>
    ''' Checks a logon and password against user_table (plain text, as users.vb stores them) for
    ''' an active, licensed user that is not deleted. On success it sets the user's Session values
    ''' (gs_user_id, gs_UserID, gs_UserPassword, UserName) and returns True; otherwise pMessage
    ''' says why and pSubscriptionMsg the evaluation notice (gf_IsInEvalMode), if any. Callers
    ''' may pass values quoted for SQL (gf_CleanString): doubled quotes are undone, as the values
    ''' go in as parameters.
    ''' </summary>
    Public Function gf_LoginValidateCode(ByVal pUserLogon As String, ByVal pPassword As String, ByRef pSubscriptionMsg As String, ByRef pMessage As String) As Boolean
        Dim ls_Logon As String = (pUserLogon & "").Replace("''", "'").Trim
        Dim ls_Password As String = (pPassword & "").Replace("''", "'")
        pMessage = ""
        Dim ls_Status As String = ""
        gf_IsInEvalMode(pSubscriptionMsg, ls_Status)
        If ls_Logon = "" Then
            pMessage = "Please enter your user name."
            Return False
        End If

        Dim lcmd As New SqlCommand("SELECT user_id, user_logon, user_password, clc_user_name, status, is_licensed FROM [user_table] WHERE user_logon = @user_logon AND (is_deleted = 0 OR is_deleted IS NULL)")
        lcmd.Parameters.AddWithValue("@user_logon", ls_Logon)
        Dim ldt As DataTable = TypeHelper.gf_GetDataTable(lcmd)

        Dim ldr As DataRow = Nothing
        For Each lrow As DataRow In ldt.Rows
            If String.Equals(lrow("user_password") & "", ls_Password, StringComparison.Ordinal) Then ldr = lrow : Exit For
        Next
        If ldr Is Nothing Then
            pMessage = "Invalid user name or password."
            Return False
        End If
        If (ldr("status") & "") <> "Active" Then
            pMessage = "This user account is not active. Please contact your administrator."
            Return False
        End If
        If Val(ldr("is_licensed") & "") = 0 Then
            pMessage = "This user account is not licensed. Please contact your administrator."
            Return False
        End If

        Current.Session("ID") = Current.Session.SessionID
        Current.Session("gs_user_id") = ldr("user_id").ToString
        Current.Session("gs_UserID") = ldr("user_logon").ToString
        Current.Session("gs_UserPassword") = ls_Password
        Current.Session("UserName") = ldr("clc_user_name") & ""
        pSubscriptionMsg = ""
        Return True
    End Function

    ''' <summary>
    ''' The password rule checked after a login: a password that is not empty and not the logon
    ''' itself. pUserLogon returns the logon.
    ''' </summary>
    Public Function gf_IsValidBQPassword(ByVal pLogon As String, ByVal pPassword As String, ByRef pUserLogon As String, ByVal pUserID As String) As Boolean
        pUserLogon = pLogon
        Return pPassword <> "" AndAlso Not String.Equals(pPassword, pLogon, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Posts the company name and product to the address in appSettings "PingURL". Does nothing
    ''' when that setting is empty or missing.
    ''' </summary>
    Public Sub POSTArchiOfficePingToBRINOMEX()
        Dim ls_URL As String = System.Configuration.ConfigurationManager.AppSettings("PingURL") & ""
        If ls_URL.Trim = "" Then Exit Sub
        Dim lo_Values As New System.Collections.Specialized.NameValueCollection
        lo_Values.Add("company", Current.Session("gs_Coname") & "")
        lo_Values.Add("product", gs_ProductMode)
        Using lo_Client As New System.Net.WebClient
            lo_Client.UploadValues(ls_URL, "POST", lo_Values)
        End Using
    End Sub

End Module
