Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.AccessControl
Imports System.AppDomain
Imports System.Text
Imports System.Web

Public Module mdlGProc
  'Start Variable Declaration

  Public Const gc_PatchUpdateURL As String = "http://updates.example/UserService/AO2016Updates.txt"

  Public gs_LastProjectID As String = ""
  Public gi_AutoProjectID As Int16 = 0

  Public gs_LastInvNum As String
  Public gs_lastDraftInvNum As String
  Public gb_CheckEmpty As Boolean = False

  Public AutoProjectID As Boolean = False
  Public gs_ProductMode As String = "ArchiOffice"


#Region "Encryption"


  ''' <summary>
  ''' Returns the plain text for a string that DoEncrypt produced. A Nothing input is treated as an
  ''' empty string, and Chr(0) characters are stripped from every intermediate result.
  ''' </summary>
  Public Function DoDecrypt(ByVal StringPassed As String) As String
    'Ensure string passed is not null
    'Try reversing the string twice which should yield the original string
    If StringPassed Is Nothing Then StringPassed = ""
    Dim iCount As Integer
    Dim out As String = ""
    Dim tmp = ""
    ' Decryption uses no randomness, so tmp is the same on every pass. The loop only repeats the
    ' check that re-encrypting tmp and decrypting that again gives tmp back. It stops at the first
    ' match and gives up after 101 passes.
    For iCount = 0 To 100
      tmp = gf_crypt("D", "BRINOMEX", StringPassed)
      tmp = tmp.Replace(Chr(0), "")
      out = gf_crypt("E", "BRINOMEX", tmp)
      out = out.Replace(Chr(0), "")
      If tmp = gf_crypt("D", "BRINOMEX", out) Then
        Exit For
      End If
    Next
    ' tmp is returned whether or not the round-trip check ever matched.
    DoDecrypt = tmp

  End Function

  ''' <summary>
  ''' Encrypts through gf_crypt. The result is a hex string whose first two characters carry a
  ''' random seed, so the same input gives different output on each call.
  ''' </summary>
  Public Function DoEncrypt(ByVal StringPassed As String) As String
    'reverse the string , should give original string.
    If StringPassed Is Nothing Then StringPassed = ""
    Dim iCount As Integer
    Dim out As String = ""
    Dim sTmp As String = ""
    ' Each call to gf_crypt "E" picks a new random seed. Because Hex gives a single digit for byte
    ' values below 16, an encoding can fail to decrypt back to the input. The loop re-encrypts
    ' until a decrypt round-trip equals StringPassed, for at most 101 attempts, and otherwise
    ' returns the last attempt.
    For iCount = 0 To 100
      out = gf_crypt("E", "BRINOMEX", StringPassed)
      out = out.Replace(Chr(0), "")
      sTmp = gf_crypt("D", "BRINOMEX", out)
      sTmp = sTmp.Replace(Chr(0), "")
      If sTmp = StringPassed Then
        Exit For
      End If
    Next

    DoEncrypt = out
  End Function

  ''' <summary>
  ''' Any Action other than "E" decrypts. Encryption writes a seed in hex and then one hex value per
  ''' source character. Each value is the character code plus the previous output value, taken Mod
  ''' 255, then XORed with the next key character. Decryption reverses this in two-character hex
  ''' steps. A worked case, with seed 16 and a key character code of 3: "A" (65) gives (65+16) Mod
  ''' 255 = 81, and 81 Xor 3 = 82, so the output is "1052".
  ''' </summary>
  Public Function gf_crypt(ByVal Action As String, ByVal Key As String, ByVal Src As String, _
                           Optional ByVal doReverseCheck As Boolean = True) As Object
    Dim X As Short
    Dim CharX As Short
    Dim Char2 As Short
    Dim CharLen As Short
    Dim KeyLoc As Short
    Dim KeyLen As Short
    Dim TmpChar2 As Short
    Dim Dest As String = ""
    KeyLen = Key.Length

    If Action = "E" Then
      Randomize()
      ' Mod binds tighter than +, so this is (Rnd*10000 Mod 255) + 1, which gives a non-zero
      ' starting value near the 1 to 255 range. It becomes the hex prefix that decryption reads
      ' back as its first two characters.
      CharX = Rnd() * 10000 Mod 255 + 1
      Dest = Hex(CharX)
      CharLen = Len(Src)
      For X = 1 To CharLen
        ' The character code is shifted by the previous value and wrapped with Mod 255. Codes
        ' therefore stay in 0 to 254, and decryption relies on this when it undoes the shift.
        Char2 = (Asc(Mid$(Src, X, 1)) + CharX) Mod 255
        ' KeyLoc cycles 1, 2, … KeyLen, 1, … so the key is reused from the start once each of its
        ' characters has been used. A longer source simply wraps around the key.
        If KeyLoc < KeyLen Then
          KeyLoc = KeyLoc + 1
        Else
          KeyLoc = 1
        End If
        Char2 = Char2 Xor Asc(Mid$(Key, KeyLoc, 1))
        Dest = Dest & Hex(Char2)
        ' Chaining: the next character is offset by this ciphertext value rather than by the seed.
        ' Changing one character therefore changes every later output value.
        CharX = Char2

      Next X
    Else
      ' Reads the first two hex characters as the seed. Continuing the earlier example, "1052"
      ' gives CharX = 16.
      CharX = Val("&H" & Left$(Src, 2))
      CharLen = Len(Src)
      ' The loop walks the ciphertext two hex characters at a time, starting after the seed. It
      ' assumes every value was written as exactly two digits.
      For X = 3 To CharLen Step 2
        Char2 = Val("&H" & Trim(Mid$(Src, X, 2)))
        If KeyLoc < KeyLen Then
          KeyLoc = KeyLoc + 1
        Else
          KeyLoc = 1
        End If
        TmpChar2 = Char2 Xor Asc(Mid$(Key, KeyLoc, 1))
        ' This undoes the Mod 255 wrap. In the example, 0x52 = 82, and 82 Xor 3 = 81. Since 81 >
        ' 16, the result is 81 - 16 = 65, which is "A". When the XOR result is not above CharX,
        ' 255 is added back first.
        If TmpChar2 <= CharX Then
          TmpChar2 = 255 + TmpChar2 - CharX
        Else
          TmpChar2 = TmpChar2 - CharX
        End If
        Dest = Dest & Chr(TmpChar2)
        ' CharX takes the raw ciphertext value, not the decoded character, which mirrors the
        ' chaining on the encrypt side.
        CharX = Char2
      Next X
    End If
    Return Dest

  End Function

  ''' <summary>
  ''' Trims the input and doubles every single quote so the text can sit inside a SQL string
  ''' literal. For example, " O'Neil " becomes "O''Neil". An empty or all-blank input returns an
  ''' empty string.
  ''' </summary>
  Public Function gf_CleanString(ByVal sInput As String) As String
    Dim iCount As Integer
    ' Clean the string.
    gf_CleanString = String.Empty
    sInput = Trim(sInput)
    For iCount = 1 To Len(Trim(sInput))
      If Mid$(sInput, iCount, 1) = "'" Then
        gf_CleanString = gf_CleanString & "''"
      Else
        gf_CleanString = gf_CleanString & Mid$(sInput, iCount, 1)
      End If
    Next iCount
  End Function

#End Region

#Region "SQL Server Extension"
  ''' <summary>
  ''' Runs a query and returns its first column of the first row as text. An empty query, a NULL or
  ''' missing result, and any SqlException all yield String.Empty. Other exceptions, such as those
  ''' from a closed connection, reach the caller.
  ''' </summary>
  Public Function gf_ExecuteQueryScalar(ByVal pString As String, ByVal pCN As SqlConnection) As String
    Dim pCmd As SqlCommand
    Dim pobjScalar As Object
    If pString.Trim = String.Empty Then Return String.Empty
    pCmd = New SqlCommand(pString, pCN)
    Try
      pobjScalar = pCmd.ExecuteScalar()
      ' DBNull and Nothing are mapped to "" so that CStr never sees them. Callers cannot tell a
      ' NULL value from no row.
      If (IsDBNull(pobjScalar) Or (pobjScalar Is Nothing)) Then pobjScalar = ""
      Return CStr(pobjScalar)
    Catch ex As SqlException
      Return String.Empty
    Finally
      pCmd = Nothing
    End Try
  End Function

  ''' <summary>
  ''' Fills a table named "WS" with either one page of rows or all rows, optionally capped. Any
  ''' exception returns Nothing, so callers must check for Nothing before reading Rows.
  ''' </summary>
  Public Function gf_GetDataTable(ByRef pcnGlobal As SqlConnection, ByVal SQL As String, _
                           ByVal pCurrentPage As Int16, ByVal pPageSize As Int16, _
                           ByVal maxRecords As Integer, Optional ByVal GetAllRows As Boolean = False) As DataTable
    Dim sqlDA As New SqlDataAdapter(SQL, pcnGlobal)
    Dim dataSet_AO As New DataSet
    Dim dTable As New DataTable
    ' The page is zero-based and the start row is page times size. The first factor is widened to
    ' Integer so that, for example, page 500 of size 100 gives 50000 without overflowing Int16
    ' (maximum 32767).
    Dim pstart_at_rec_no As Integer = CInt(pCurrentPage) * pPageSize
    Try
      dataSet_AO.EnforceConstraints = False

      ' GetAllRows ignores both paging arguments. A positive maxRecords limits the fill to that
      ' many rows from the start, while zero or less loads every row.
      If GetAllRows Then
        If maxRecords > 0 Then
          sqlDA.Fill(dataSet_AO, 0, maxRecords, "WS")  'Have a maxRecords to avoid memory overload from large projects
        Else
          sqlDA.Fill(dataSet_AO, "WS")  'Get all records
        End If
        dTable = dataSet_AO.Tables("WS")
        Return dTable
      Else
        ' For example, page 2 with size 20 skips the first 40 rows of the result and keeps the
        ' next 20. The SQL still runs in full on the server.
        sqlDA.Fill(dataSet_AO, pstart_at_rec_no, pPageSize, "WS")
        dTable = dataSet_AO.Tables("WS")
        Return dTable
      End If
    Catch ex As Exception
      Return Nothing
    Finally
      dTable.Dispose()
      dataSet_AO.Dispose()
      sqlDA.Dispose()
    End Try
  End Function

  ''' <summary>
  ''' Reads one value from AOSTable over the session connection "cnGlobal". The name looked up is
  ''' KeyName alone when AppName is empty, otherwise AppName_KeyName. Any error yields "" and then
  ''' the default. The result is always trimmed.
  ''' </summary>
  Public Function gf_GetSettings(ByRef AppName As String, ByRef KeyName As String, Optional ByVal pDefault As String = "", Optional ByVal pType As String = "String") As String
    'This function will read the setting from the settings table

    Dim sSQL As String
    Dim lKeyName As String = ""
    Dim RS As SqlCommand = Nothing

    gf_GetSettings = ""
    ' With Resume Next, a failing query or a missing session connection leaves the return value as
    ' "", which then falls through to the default check.
    On Error Resume Next
    If AppName = "" Then
      sSQL = "SELECT ParamValue FROM AOSTable " & _
             "WHERE ParamName = @ParamName;"
      lKeyName = KeyName
    Else
      sSQL = "SELECT ParamValue FROM AOSTable " & _
             "WHERE ParamName = @ParamName;"
      ' For example, AppName "Billing" with KeyName "Rate" looks up "Billing_Rate".
      ' gf_WriteSettings builds the name the same way, so both must be given the same pair.
      lKeyName = AppName & "_" & KeyName
    End If

    RS = New SqlCommand(sSQL, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
    RS.Parameters.AddWithValue("@ParamName", lKeyName)

    ' Appending "" turns a NULL or missing row into an empty string instead of an error.
    gf_GetSettings = RS.ExecuteScalar() & ""

    ' The default is used only when the stored value is empty and a non-empty default was
    ' supplied. A stored blank value therefore also falls back to the default.
    If gf_GetSettings = "" And pDefault <> "" Then
      gf_GetSettings = pDefault
    End If

    RS.Dispose()
    gf_GetSettings = gf_GetSettings.Trim

  End Function

  ''' <summary>
  ''' Upserts a setting in AOSTable. It counts rows with the composed name, then updates if any
  ''' exist, otherwise inserts. An empty value is stored as NULL. The key name is built as in
  ''' gf_GetSettings.
  ''' </summary>
  Public Function gf_WriteSettings(ByVal AppName As String, ByVal KeyName As String, ByVal value As String)
    'This function will update the settings table
    Dim lsSQL As String = ""
    Dim RS As SqlCommand = Nothing
    Dim lCount As Long = 0
    Dim lKeyName As String = ""

    If AppName = "" Then
      lKeyName = KeyName
    Else
      lKeyName = AppName & "_" & KeyName
    End If

    lsSQL = "SELECT Count(ParamName) FROM AOSTable " & _
           "WHERE ParamName = @ParamName;"
    RS = New SqlCommand(lsSQL, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
    RS.Parameters.AddWithValue("@ParamName", lKeyName)
    ' Errors from the count are suppressed, leaving lCount at 0, so a failed lookup leads to an
    ' INSERT. After On Error GoTo 0, errors from the write itself reach the caller.
    On Error Resume Next
    lCount = RS.ExecuteScalar
    RS.Cancel()
    Err.Clear()
    On Error GoTo 0

    ' If duplicate names already exist, the UPDATE changes every row with that name.
    If lCount > 0 Then
      If value <> "" Then
        lsSQL = "UPDATE AOSTable SET ParamValue = @ParamValue " & _
                "WHERE ParamName = @ParamName"

      Else
        lsSQL = "UPDATE AOSTable SET ParamValue = NULL " & _
                "WHERE ParamName = @ParamName"
      End If
    Else
      If value <> "" Then
        lsSQL = "INSERT INTO AOSTable (ParamValue ,ParamName) " & _
                "VALUES (@ParamValue, @ParamName)"

      Else
        lsSQL = "INSERT INTO AOSTable (ParamValue ,ParamName) " & _
                "VALUES ( NULL , @ParamName)"
      End If
    End If
    RS.Cancel()
    RS.CommandText = lsSQL
    ' The command object is reused, so @ParamName is already bound from the count query.
    ' @ParamValue is added only when the chosen SQL refers to it, which is only when value is
    ' non-empty.
    If value <> "" Then RS.Parameters.AddWithValue("@ParamValue", value)
    RS.ExecuteNonQuery()
    RS = Nothing
  End Function

  ''' <summary>
  ''' Runs a non-query with a 60-second timeout and returns the affected-row count. An empty
  ''' statement or any error returns -1. Statements that report no row count also return -1, so -1
  ''' alone does not mean failure.
  ''' </summary>
  Public Function gf_ExecuteQuery(ByRef pcnGlobal As SqlConnection, ByVal pString As String) As Integer

    Dim pCmd As SqlCommand
    gf_ExecuteQuery = -1
    If pString.Trim = "" Then Return gf_ExecuteQuery

    ' Resume Next means a failed ExecuteNonQuery leaves the preset -1 as the result instead of
    ' throwing.
    On Error Resume Next
    pCmd = New SqlCommand(pString, pcnGlobal)
    pCmd.CommandTimeout = 60
    gf_ExecuteQuery = pCmd.ExecuteNonQuery

    pCmd = Nothing
  End Function
  ''' <summary>
  ''' Formats as month/day/year with no zero padding; month 3, day 5 gives "3/5/" followed by the
  ''' four-digit year.
  ''' </summary>
  Public Function MakeUSDATE(ByVal inDate As DateTime) As String
    On Error Resume Next
    MakeUSDATE = inDate.Month & "/" & inDate.Day & "/" & inDate.Year
    If Err.Number <> 0 Then MakeUSDATE = "01/01/100"
  End Function

  ''' <summary>
  ''' Returns the DateTime as an OLE Automation number, with whole days plus the time as a fraction,
  ''' so noon adds .5. The comma is replaced so cultures that use a decimal comma still give a dot,
  ''' for example "45000,5" becomes "45000.5".
  ''' </summary>
  Public Function gf_GetDecimalDate(ByVal pDate As DateTime) As String
    Dim pstr_Date As String
    gf_GetDecimalDate = ""
    On Error Resume Next
    pstr_Date = CStr(pDate.ToOADate)
    pstr_Date = pstr_Date.Replace(",", ".")
    gf_GetDecimalDate = pstr_Date
  End Function

  ''' <summary>
  ''' Deletes the rows whose key column equals the given value. It returns 1 without touching the
  ''' database when the value is empty, and 0 after the delete runs. Table and key column names go
  ''' into the SQL text as given and must be valid identifiers. Only the key value is passed as a
  ''' parameter.
  ''' </summary>
  Public Function gf_DeleteRecord(ByVal ls_KeyValue As String, ByVal ls_KeyName As String, ByVal ls_TableName As String, ByVal ls_DataProvider As String, ByRef pCN As SqlConnection) As Int16

    Dim ls_SQL As String
    Dim lCMD As SqlCommand

    If ls_KeyValue = "" Then
      gf_DeleteRecord = 1
      Exit Function
    End If

    ' Database errors from ExecuteNonQuery are not caught here and propagate to the caller.
    ls_SQL = "DELETE FROM " & ls_TableName & " "
    ls_SQL = ls_SQL & "WHERE " & ls_KeyName & " = @KeyValue;"

    lCMD = New SqlCommand(ls_SQL, pCN)
    lCMD.Parameters.AddWithValue("@KeyValue", ls_KeyValue)
    lCMD.ExecuteNonQuery()
    gf_DeleteRecord = 0
  End Function

  Public Function gf_DeleteRecord(ByVal ls_KeyValue As String, ByVal ls_KeyType As String, ByVal ls_KeyName As String, ByVal ls_TableName As String, ByVal ls_DataProvider As String, ByRef pCN As SqlConnection) As Int16

    Dim ls_SQL As String
    Dim lCMD As SqlCommand
    Dim lKeyValue As String = ls_KeyValue

    If ls_KeyValue = "" Then
      gf_DeleteRecord = 1
      Exit Function
    End If

    ls_SQL = "DELETE FROM " & ls_TableName & " "


    Select Case ls_KeyType
      Case "GUID"
        ls_SQL = ls_SQL & "WHERE " & ls_KeyName & " = @KeyValue;"
        ' A GUID key is wrapped in braces, so "abc" is bound as "{abc}". The caller must pass the
        ' value without braces.
        lKeyValue = "{" & ls_KeyValue & "}"
      Case "Integer"
        ls_SQL = ls_SQL & "WHERE " & ls_KeyName & " = @KeyValue;"
      Case Else
        ls_SQL = ls_SQL & "WHERE " & ls_KeyName & " = @KeyValue;"
    End Select

    lCMD = New SqlCommand(ls_SQL, pCN)
    lCMD.Parameters.AddWithValue("@KeyValue", lKeyValue)
    lCMD.ExecuteNonQuery()
    gf_DeleteRecord = 0
  End Function

  ''' <summary>
  ''' Builds an HTML error panel showing the client address, user agent, URL, port, query string,
  ''' time and server software, followed by the message and suggestion. It requires a current
  ''' HttpContext.
  ''' </summary>
  Public Function gf_BuildHTMLErrMsg(ByVal pErrMessage As String, Optional ByVal pErrSuggestion As String = "", Optional ByVal pReturnPage As String = "") As String
    Dim sb As StringBuilder
    sb = New StringBuilder

    ' An empty suggestion is replaced by a generic pointer to the documentation.
    If pErrSuggestion = "" Then
      pErrSuggestion = "Please refer to installation documentation or help file<BR>"
      pErrSuggestion = pErrSuggestion & "You can also visit Knowledge Base for more details."
    End If

    sb.Append("<style type=""text/css"">")
    sb.Append("<!--")
    sb.Append(".basix {")
    sb.Append("font-family: Verdana, Arial, Helvetica, sans-serif;")
    sb.Append("font-size: 12px;")
    sb.Append("}")
    sb.Append(".header1 {")
    sb.Append("font-family: Verdana, Arial, Helvetica, sans-serif;")
    sb.Append("font-size: 12px;")
    sb.Append("font-weight: bold;")
    sb.Append("color: #000099;")
    sb.Append("}")
    sb.Append(".tlbbkground1 {")
    sb.Append("background-color: #000099;") 'e.g., #D5FFD5
    sb.Append("}")
    sb.Append("-->")
    sb.Append("</style>")

    sb.Append("<table width=""85%"" border=""0"" align=""center"" cellpadding=""5"" cellspacing=""1"" class=""tlbbkground1"">")
    sb.Append("<tr bgcolor=""#eeeeee"">")
    sb.Append("<td colspan=""2"" class=""header1"">Page Error</td>")
    sb.Append("</tr>")
    sb.Append("<tr>")
    sb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>IP Address</td>")
    ' Request-derived values are HTML-encoded before insertion. The server software string,
    ' message, suggestion and return page are inserted as given, which lets callers pass markup
    ' such as <BR>.
    sb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpUtility.HtmlEncode(System.Web.HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")) & "</td>")
    sb.Append("</tr>")
    sb.Append("<tr>")
    sb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>User Agent</td>")
    sb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpUtility.HtmlEncode(System.Web.HttpContext.Current.Request.ServerVariables("HTTP_USER_AGENT")) & "</td>")
    sb.Append("</tr>")
    sb.Append("<tr>")
    sb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Page</td>")
    sb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpUtility.HtmlEncode(System.Web.HttpContext.Current.Request.Url.AbsoluteUri) & "</td>")
    sb.Append("</tr>")
    sb.Append("<tr>")
    sb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Port</td>")
    sb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpUtility.HtmlEncode(System.Web.HttpContext.Current.Request.ServerVariables("SERVER_PORT")) & "</td>")
    sb.Append("</tr>")
    sb.Append("<tr>")
    sb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Query String</td>")
    sb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpUtility.HtmlEncode(System.Web.HttpContext.Current.Request.ServerVariables("QUERY_STRING")) & "</td>")
    sb.Append("</tr>")
    sb.Append("<tr>")
    sb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Time</td>")
    sb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & System.DateTime.Now & " </td>")
    sb.Append("</tr>")

    sb.Append("<tr>")
    sb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Server OS</td>")
    sb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & System.Web.HttpContext.Current.Request.ServerVariables("SERVER_SOFTWARE") & " </td>")
    sb.Append("</tr>")
    sb.Append("<tr>")
    sb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Details</td>")
    sb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & pErrMessage & "</td>")
    sb.Append("</tr>")
    sb.Append("<tr>")
    sb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Suggestions</td>")
    sb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & pErrSuggestion & "</td>")
    sb.Append("</tr>")

    ' The return link row appears only when a return page is supplied.
    If pReturnPage <> "" Then
      sb.Append("<tr>")
      sb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Return Page</td>")
      sb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & "<a href=""" & pReturnPage & """>Go to Company File Options</a>" & "</td>")
      sb.Append("</tr>")
    End If


    sb.Append("</table>")
    Return sb.ToString
  End Function

  Public Sub gp_GetWebiSettings()

    Dim ls_UserID As String = UCase(System.Web.HttpContext.Current.Session("gs_UserID"))

  End Sub


  ''' <summary>
  ''' Loads database settings into Session, builds gs_ConnectString, and then manages the session
  ''' connection "cnGlobal". If the string or product code is empty, or the connection fails to
  ''' open, it writes an error page and ends the response. Flag = False only closes the stored
  ''' connection.
  ''' </summary>
  Public Sub gp_cnGlobal(Optional ByVal Flag As Boolean = True)
    Dim pstr_SQLDB_DataSource As String = ""

    System.Web.HttpContext.Current.Session("gs_DataProvider") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DataProvider", System.Web.HttpContext.Current.Session("gs_SettingPath"))
    ' The product code and the SQL password are stored encrypted and are passed through DoDecrypt.
    ' The other values are used as read.
    System.Web.HttpContext.Current.Session("ProdCode") = DoDecrypt(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ProdCode", System.Web.HttpContext.Current.Session("gs_SettingPath")))
    System.Web.HttpContext.Current.Session("gs_ServerName") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ServerName", System.Web.HttpContext.Current.Session("gs_SettingPath"))
    System.Web.HttpContext.Current.Session("gs_InitialCatalog") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "InitialCatalog", System.Web.HttpContext.Current.Session("gs_SettingPath"))
    System.Web.HttpContext.Current.Session("gs_saUID") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "UID", System.Web.HttpContext.Current.Session("gs_SettingPath"))
    System.Web.HttpContext.Current.Session("gs_saPWD") = DoDecrypt(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "PWD", System.Web.HttpContext.Current.Session("gs_SettingPath")))


    ' A blank or "0" setting selects SQL authentication, stored as "0". Any other value selects
    ' integrated security, stored as "-1".
    Dim pAuthMode As String = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "UseWinAuth", System.Web.HttpContext.Current.Session("gs_SettingPath")).Trim

    ' AO Windows Auth - 20130103
    ' Check if system is using Windows Authentication or not. If it is using Windows authentication then it is using SQL INTEGRATED Security.
    If pAuthMode = "0" OrElse pAuthMode = "" Then
      System.Web.HttpContext.Current.Session("UseWinAuth") = "0"
    Else
      System.Web.HttpContext.Current.Session("UseWinAuth") = "-1" ' if it is not equal to 0, then use windows integrated Security.
    End If


    ' For the JET provider no connection string is built here, so gs_ConnectString keeps whatever
    ' the session already holds.
    Select Case UCase(System.Web.HttpContext.Current.Session("gs_DataProvider"))
      Case Is = "JET"
        ' no connect string
      Case Else
        If pAuthMode = "0" OrElse pAuthMode = "" Then
          ' The SQL login and password are embedded in the string, with a 120-second connect
          ' timeout. The integrated branch uses SSPI and no credentials.
          System.Web.HttpContext.Current.Session("gs_ConnectString") = "Persist Security Info=True;Data Source=" & System.Web.HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & System.Web.HttpContext.Current.Session("gs_InitialCatalog") & ";User ID=" & System.Web.HttpContext.Current.Session("gs_saUID") & ";Password=" & System.Web.HttpContext.Current.Session("gs_saPWD") & ";Connection Timeout=120;"
        Else
          System.Web.HttpContext.Current.Session("gs_ConnectString") = "Persist Security Info=False;Data Source=" & System.Web.HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & System.Web.HttpContext.Current.Session("gs_InitialCatalog") & ";Integrated Security = SSPI;Connection Timeout=120;"
        End If
    End Select

    ' A missing session value compares equal to "" here, so an unset connection string or product
    ' code also triggers the error page. Response.End stops the request, so nothing after this
    ' runs for that request.
    If System.Web.HttpContext.Current.Session("gs_ConnectString") = "" Or System.Web.HttpContext.Current.Session("ProdCode") = "" Then
      Dim ls_msg As String
      ls_msg = System.Web.HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
      If System.Web.HttpContext.Current.Session("gs_ConnectString") <> "" Then
        If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper <> "JET" Then
          ' The password is masked by replacing its text with "*****" before the connection string
          ' is shown. When no password is set, the string is not shown at all.
          If System.Web.HttpContext.Current.Session("gs_saPWD") <> "" Then '' Mask out the password
            pstr_SQLDB_DataSource = System.Web.HttpContext.Current.Session("gs_ConnectString").ToString.Replace(System.Web.HttpContext.Current.Session("gs_saPWD").ToString, "*****")
          End If
        End If
      Else
        pstr_SQLDB_DataSource = ""
      End If
      ls_msg += "Database Connection String : " & pstr_SQLDB_DataSource & "<BR>"
      ls_msg += "Product Code :  " & System.Web.HttpContext.Current.Session("ProdCode") & "<BR>"
      Dim ls_Suggestion As String = "Please contact " + System.Web.HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
      HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_msg, ls_Suggestion))
      HttpContext.Current.Response.End()
    End If

    ' The settings checks above still run when Flag is False. Only then is the stored connection
    ' closed, and it is left in Session.
    If Flag = False Then
      If Not System.Web.HttpContext.Current.Session("cnGlobal") Is Nothing Then
        If CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection).State = ConnectionState.Open Then
          CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection).Close()
        End If
      End If
      Exit Sub
    End If

    ' An existing connection is reused, and reopened if closed, only when its connection string
    ' matches the one just built. A changed setting makes a new connection replace it in Session.
    If Not System.Web.HttpContext.Current.Session("cnGlobal") Is Nothing Then
      If CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection).ConnectionString = System.Web.HttpContext.Current.Session("gs_ConnectString") Then
        If CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection).State = ConnectionState.Closed Then
          CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection).Open()
        End If
        Exit Sub
      Else
        Dim pcnGlobal As New SqlClient.SqlConnection(System.Web.HttpContext.Current.Session("gs_ConnectString"))
        Try
          pcnGlobal.Open()
          System.Web.HttpContext.Current.Session("cnGlobal") = pcnGlobal
        Catch ex As Exception
          Dim ls_msg As String
          ls_msg = System.Web.HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
          pstr_SQLDB_DataSource = ""
          If System.Web.HttpContext.Current.Session("gs_ConnectString") <> "" Then
            If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
              ' For JET the password mask uses Session("Password") instead of gs_saPWD.
              If System.Web.HttpContext.Current.Session("Password") <> "" Then '' Mask out the password
                pstr_SQLDB_DataSource = System.Web.HttpContext.Current.Session("gs_ConnectString").ToString.Replace(System.Web.HttpContext.Current.Session("Password").ToString, "*****")
              End If
            Else
              If System.Web.HttpContext.Current.Session("gs_saPWD") <> "" Then '' Mask out the password
                pstr_SQLDB_DataSource = System.Web.HttpContext.Current.Session("gs_ConnectString").ToString.Replace(System.Web.HttpContext.Current.Session("gs_saPWD").ToString, "*****")
              End If
            End If
          Else
            pstr_SQLDB_DataSource = ""
          End If
          ls_msg += "Database Connection String : " & pstr_SQLDB_DataSource & "<BR>"
          ls_msg += "Error Message:-  " & ex.Message & "<BR>"
          ls_msg += "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
          ls_msg += "Error Source :-  " & ex.Source & "<BR><BR><BR>"
          Dim ls_Suggestion As String = "Please contact " + System.Web.HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
          HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_msg, ls_Suggestion))
          HttpContext.Current.Response.End()
        End Try
      End If
    Else
      ' On the first call in a session a new connection is opened and stored. On failure the
      ' exception message, stack trace and source are added to the error page.
      Dim pcnGlobal As New SqlClient.SqlConnection(System.Web.HttpContext.Current.Session("gs_ConnectString"))
      Try
        pcnGlobal.Open()
        System.Web.HttpContext.Current.Session("cnGlobal") = pcnGlobal
      Catch ex As Exception
        Dim ls_msg As String
        ls_msg = System.Web.HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
        pstr_SQLDB_DataSource = ""
        If System.Web.HttpContext.Current.Session("gs_ConnectString") <> "" Then
          If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper <> "JET" Then
            If System.Web.HttpContext.Current.Session("gs_saPWD") <> "" Then '' Mask out the password
              pstr_SQLDB_DataSource = System.Web.HttpContext.Current.Session("gs_ConnectString").ToString.Replace(System.Web.HttpContext.Current.Session("gs_saPWD").ToString, "*****")
            End If
          End If
        Else
          pstr_SQLDB_DataSource = ""
        End If
        ls_msg += "Database Connection String : " & pstr_SQLDB_DataSource & "<BR>"
        ls_msg += "Error Message:-  " & ex.Message & "<BR>"
        ls_msg += "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
        ls_msg += "Error Source :-  " & ex.Source & "<BR><BR><BR>"
        Dim ls_Suggestion As String = "Please contact " + System.Web.HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
        HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_msg, ls_Suggestion))
        HttpContext.Current.Response.End()
      End Try
    End If


  End Sub

  ''' <summary>
  ''' Creates two SQL logins and matching database users in the connection's current database, and
  ''' adds each to db_owner.
  ''' </summary>
  Public Sub gf_CreateSQLAccounts(ByRef cn As SqlConnection)
    On Error Resume Next

    Dim lSQLCmd As String

    lSQLCmd = "CREATE LOGIN [AOEOSQL] WITH PASSWORD=N'<AOEOSQL_PASSWORD>', "
    lSQLCmd = lSQLCmd & "DEFAULT_DATABASE=[master], CHECK_EXPIRATION=OFF, CHECK_POLICY=OFF "
    ' Each statement goes through gf_ExecuteQuery, which returns -1 instead of throwing. A login
    ' or user that already exists therefore does not stop the later steps.
    gf_ExecuteQuery(cn, lSQLCmd)

    'create User
    lSQLCmd = "CREATE USER [AOEOSQL] FOR LOGIN [AOEOSQL] "
    gf_ExecuteQuery(cn, lSQLCmd)

    'Add the user to the db_owner role
    lSQLCmd = "EXEC sp_addrolemember N'db_owner', N'AOEOSQL'"
    gf_ExecuteQuery(cn, lSQLCmd)

    'REM Create Database related users
    'REM Create SQL Server Login
    lSQLCmd = "CREATE LOGIN [AOEOGuest] WITH PASSWORD=N'<AOEOGUEST_PASSWORD>', "
    lSQLCmd = lSQLCmd & "DEFAULT_DATABASE=[master], CHECK_EXPIRATION=OFF, CHECK_POLICY=OFF "
    gf_ExecuteQuery(cn, lSQLCmd)

    'REM create User
    lSQLCmd = "CREATE USER [AOEOGuest] FOR LOGIN [AOEOGuest] "
    gf_ExecuteQuery(cn, lSQLCmd)

    'REM Add the user to the db_owner role
    lSQLCmd = "EXEC sp_addrolemember N'db_owner', N'AOEOGuest'"
    gf_ExecuteQuery(cn, lSQLCmd)

    'REM Create Windows User in Sql Server for current logged on user
    Dim ls_win_user As String
    ls_win_user = System.Security.Principal.WindowsIdentity.GetCurrent.Name

    lSQLCmd = "CREATE LOGIN [" & ls_win_user & "] FROM WINDOWS WITH DEFAULT_DATABASE=[master], DEFAULT_LANGUAGE=[us_english]"
    lSQLCmd = ";"
    gf_ExecuteQuery(cn, lSQLCmd)
  End Sub

  ''' <summary>
  ''' Adds Allow rules for NETWORK SERVICE, ASPNET, IUSR and IIS_IUSRS to one file. IUSR gets read
  ''' and execute, the others full control. Each grant has its own Try, so an account missing on
  ''' this machine or a denied change skips only that grant.
  ''' </summary>
  Public Sub gp_ApplyFolderFilePermission(ByVal pstrFilePathAndName As String)
    'Get a FileSecurity object that represents the 
    'current security settings.
    Try
      ' The ACL is re-read before each grant, so every block commits only its own new rule on top
      ' of the file's current settings.
      Dim fSecurity As System.Security.AccessControl.FileSecurity = System.IO.File.GetAccessControl(pstrFilePathAndName)

      '// Add the FileSystemAccessRule to the security settings. 

      Dim accessRule1 As New System.Security.AccessControl.FileSystemAccessRule("NETWORK SERVICE", _
              System.Security.AccessControl.FileSystemRights.FullControl, _
              System.Security.AccessControl.AccessControlType.Allow)


      fSecurity.AddAccessRule(accessRule1)

      ' Set the new access settings.
      System.IO.File.SetAccessControl(pstrFilePathAndName, fSecurity)
    Catch ex As Exception

    End Try

    Try
      Dim fSecurity2 As System.Security.AccessControl.FileSecurity = System.IO.File.GetAccessControl(pstrFilePathAndName)

      System.Environment.MachineName.ToString()

      Dim accessRule2 As New System.Security.AccessControl.FileSystemAccessRule(System.Environment.MachineName.ToString() + "\ASPNET", _
              System.Security.AccessControl.FileSystemRights.FullControl, _
              System.Security.AccessControl.AccessControlType.Allow)


      fSecurity2.AddAccessRule(accessRule2)

      '// Set the new access settings.
      System.IO.File.SetAccessControl(pstrFilePathAndName, fSecurity2)
    Catch ex As Exception

    End Try


    Try
      Dim fSecurity3 As System.Security.AccessControl.FileSecurity = System.IO.File.GetAccessControl(pstrFilePathAndName)

      System.Environment.MachineName.ToString()

      Dim accessRule3 As New System.Security.AccessControl.FileSystemAccessRule(System.Environment.MachineName.ToString() + "\IUSR", _
              System.Security.AccessControl.FileSystemRights.ReadAndExecute, _
              System.Security.AccessControl.AccessControlType.Allow)


      fSecurity3.AddAccessRule(accessRule3)

      '// Set the new access settings.
      System.IO.File.SetAccessControl(pstrFilePathAndName, fSecurity3)

    Catch ex As Exception

    End Try

    Try
      Dim fSecurity4 As System.Security.AccessControl.FileSecurity = System.IO.File.GetAccessControl(pstrFilePathAndName)

      System.Environment.MachineName.ToString()

      Dim accessRule4 As New System.Security.AccessControl.FileSystemAccessRule(System.Environment.MachineName.ToString() + "\IIS_IUSRS", _
              System.Security.AccessControl.FileSystemRights.FullControl, _
              System.Security.AccessControl.AccessControlType.Allow)


      fSecurity4.AddAccessRule(accessRule4)

      '// Set the new access settings.
      System.IO.File.SetAccessControl(pstrFilePathAndName, fSecurity4)

    Catch ex As Exception

    End Try

  End Sub
  ''' <summary>
  ''' Grants the same four accounts access to a folder. Each account gets one rule for the folder
  ''' itself and one inherit-only rule that applies to its subfolders and files.
  ''' </summary>
  Public Sub gp_ApplyFolderPermission(ByVal pdInfo As System.IO.DirectoryInfo)

    ' This runs outside any Try, so an unreadable folder throws to the caller. dSecurity is then
    ' shared by every block, and each SetAccessControl writes all rules added so far, including
    ' those from earlier blocks.
    Dim dSecurity As DirectorySecurity = pdInfo.GetAccessControl()


    Try
      ' The machine-qualified name is needed for the local ASPNET account. The later blocks use
      ' bare well-known names.
      dSecurity.AddAccessRule(New FileSystemAccessRule( _
              System.Environment.MachineName.ToString() + "\ASPNET", _
              FileSystemRights.FullControl, _
              AccessControlType.Allow))

      '// Add to all subdirectories.
      dSecurity.AddAccessRule(New FileSystemAccessRule( _
              System.Environment.MachineName.ToString() + "\ASPNET", _
              FileSystemRights.FullControl, _
              InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, _
              PropagationFlags.InheritOnly, _
              AccessControlType.Allow))

      '// Commit your changes to directory.
      pdInfo.SetAccessControl(dSecurity)
    Catch ex As Exception

    End Try

    Try
      dSecurity.AddAccessRule(New FileSystemAccessRule( _
             "NETWORK SERVICE", _
             FileSystemRights.FullControl, _
             AccessControlType.Allow))

      '// Add to all subdirectories.
      dSecurity.AddAccessRule(New FileSystemAccessRule( _
              "NETWORK SERVICE", _
              FileSystemRights.FullControl, _
              InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, _
              PropagationFlags.InheritOnly, _
              AccessControlType.Allow))

      '// Commit your changes to directory.
      pdInfo.SetAccessControl(dSecurity)
    Catch ex As Exception

    End Try

    Try
      dSecurity.AddAccessRule(New FileSystemAccessRule( _
               "IUSR", _
               FileSystemRights.ReadAndExecute, _
               AccessControlType.Allow))

      '// Add to all subdirectories.
      dSecurity.AddAccessRule(New FileSystemAccessRule( _
              "IUSR", _
              FileSystemRights.ReadAndExecute, _
              InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, _
              PropagationFlags.InheritOnly, _
              AccessControlType.Allow))

      '// Commit your changes to directory.
      pdInfo.SetAccessControl(dSecurity)
    Catch ex As Exception

    End Try

    Try
      dSecurity.AddAccessRule(New FileSystemAccessRule( _
               "IIS_IUSRS", _
               FileSystemRights.FullControl, _
               AccessControlType.Allow))

      '// Add to all subdirectories.
      dSecurity.AddAccessRule(New FileSystemAccessRule( _
              "IIS_IUSRS", _
              FileSystemRights.FullControl, _
              InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, _
              PropagationFlags.InheritOnly, _
              AccessControlType.Allow))

      '// Commit your changes to directory.
      pdInfo.SetAccessControl(dSecurity)
    Catch ex As Exception

    End Try

  End Sub

#End Region

  ''' <summary>
  ''' Runs a query on the session connection "cnGlobal" and returns its rows. Nothing is returned
  ''' both on error and when there are zero rows, so callers must test for Nothing rather than
  ''' Count.
  ''' </summary>
  Public Function gf_GetDataRows(ByVal SQL As String) As System.Data.DataRowCollection

    Dim dtbl As DataTable

    dtbl = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), SQL)

    If Not (dtbl Is Nothing) Then
      If dtbl.Rows.Count > 0 Then
        ' return the Rows collection of the datatable
        Return dtbl.Rows
      Else
        Return Nothing
      End If
    Else
      Return Nothing
    End If

  End Function

  ''' <summary>
  ''' Unpaged form of gf_GetDataTable. It fills the whole result into a table named "AO" and returns
  ''' Nothing on any exception.
  ''' </summary>
  Public Function gf_GetDataTable2(ByRef pcnGlobal As SqlConnection, ByVal SQL As String) As DataTable

    Dim sqlDA As New SqlDataAdapter(SQL, pcnGlobal)
    Dim dataSet_AO As New DataSet
    Dim dTable As New DataTable

    Try
      dataSet_AO.EnforceConstraints = False
      sqlDA.Fill(dataSet_AO, "AO")

      dTable = dataSet_AO.Tables("AO")
      Return dTable

    Catch ex As Exception
      Return Nothing
    Finally
      dTable.Dispose()
      dataSet_AO.Dispose()
      sqlDA.Dispose()

    End Try

  End Function

  ''' <summary>
  ''' Returns "" when the data file's version is acceptable, and otherwise a message to show.
  ''' Callers treat any non-empty result as a reason not to open the file.
  ''' </summary>
  Public Function fp_checkValidDB(ByRef pCon As SqlConnection) As String

    Dim pCmd As SqlCommand
    Dim lsj_dbversion As String = String.Empty
    Try

      pCmd = New SqlCommand("SELECT major_version FROM ol_client;", pCon)
      ' The scalar is executed twice, once for the NULL check and once for the value. A query that
      ' finds no row yields Nothing, which counts as "" and passes.
      If Not IsDBNull(pCmd.ExecuteScalar) Then
        lsj_dbversion = pCmd.ExecuteScalar()
        ' Only "2016" or an empty version is accepted. Any exception, for example from a missing
        ' ol_client table, returns its message as the result.
        If lsj_dbversion <> "2016" AndAlso lsj_dbversion <> "" Then
          pCmd = Nothing
          Return "The system has detected that your data file needs " + "to be updated to the current version." +
                                 "System cannot open this file unless the file is updated.<BR>" +
                                 "Please contact your system administrator.<BR>"
        End If
      End If

      Return ""

    Catch ex As Exception
      Return ex.Message

    End Try

  End Function

  ''' <summary>
  ''' Copies every row of sTableName, optionally filtered, from the Access master file
  ''' Database_SQLScripts/MasterDB.cdb into the same table in SQL Server. It uses a separate
  ''' connection built from gs_ConnectString, not cnGlobal.
  ''' </summary>
  Public Sub LoadMasterDBSettings(ByRef sTableName As String, Optional ByVal whereClause As String = "")

    Dim pCmd_SQL As SqlCommand = Nothing
    Dim pCN_SQL As SqlConnection = Nothing

    'Step 1. Connect to master DB
    Dim lMasterDBPath As String = HttpContext.Current.Server.MapPath("Database_SQLScripts/MasterDB.cdb")
    Dim lOC As OleDb.OleDbConnection = Nothing
    Dim ds As System.Data.DataSet = Nothing
    Dim da As SqlClient.SqlDataAdapter = Nothing
    Dim dcmd As SqlClient.SqlCommandBuilder = Nothing
    Dim pConString As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & lMasterDBPath & ""

    Try
      'Step 2.0. Connect to Front-End DB
      pCmd_SQL = New SqlCommand
      pCN_SQL = New SqlConnection(System.Web.HttpContext.Current.Session("gs_ConnectString"))
      pCN_SQL.Open()
      pCmd_SQL.Connection = pCN_SQL
      If Not System.Web.HttpContext.Current.Session("AOCommandTimeOut") Is Nothing Then
        pCmd_SQL.CommandTimeout = CInt(System.Web.HttpContext.Current.Session("AOCommandTimeOut"))
      End If


      lOC = New System.Data.OleDb.OleDbConnection(pConString)
      lOC.Open()

      Dim sql As String = ""
      ' whereClause is appended as given, so it must include the WHERE keyword. An empty clause
      ' copies the whole table.
      sql = "SELECT * FROM " & sTableName & " " & whereClause & ";"
      Dim dtbl As DataTable = gf_GetDataTableOLEDB(sql, lOC)

      'Create a empty dataset and adapter for our front end db
      sql = "SELECT * FROM " & sTableName & " WHERE 1=2;"
      ds = New System.Data.DataSet
      ' "WHERE 1=2" returns no rows but gives the adapter the target schema. The command builder
      ' uses that schema to generate the INSERT statements.
      da = New SqlClient.SqlDataAdapter(sql, pCN_SQL)
      dcmd = New SqlClient.SqlCommandBuilder(da)
      da.Fill(ds, sTableName)

      Dim itm As Integer
      For itm = 0 To dtbl.Rows.Count - 1
        ' Rows are added by position through ItemArray, so the master table's column order and
        ' count must match the SQL table.
        Dim x As Object() = dtbl.Rows(itm).ItemArray
        ds.Tables(sTableName).Rows.Add(x)
        x = Nothing
      Next

      Try
        ' Insert failures, such as duplicate keys, are swallowed, so a partial or repeated load is
        ' not reported. Earlier failures are rethrown.
        da.Update(ds, sTableName)
      Catch ex As Exception
      End Try
    Catch ex As Exception
      Throw ex
    Finally
      If Not ds Is Nothing Then ds.Dispose()

      If Not pCmd_SQL Is Nothing Then pCmd_SQL.Dispose()
      If Not lOC Is Nothing Then lOC.Close()
      If Not da Is Nothing Then da.Dispose()
      If Not dcmd Is Nothing Then dcmd.Dispose()
      If Not pCN_SQL Is Nothing Then
        pCN_SQL.Close()
        pCN_SQL.Dispose()
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Fills a table named "AO" from an OLE DB connection. If the first fill fails, it waits 2
  ''' seconds and tries once more, and returns Nothing if the retry also fails.
  ''' </summary>
  Public Function gf_GetDataTableOLEDB(ByVal SQL As String, ByRef pcnGlobal As OleDb.OleDbConnection) As DataTable

    Dim da As New OleDb.OleDbDataAdapter(SQL, pcnGlobal)
    Dim ds As New DataSet
    Dim dtbl As New DataTable

    ds.EnforceConstraints = False

    Try
      Try
        da.Fill(ds, "AO")
      Catch ex As Exception
        Threading.Thread.Sleep(2000)
        da.Fill(ds, "AO")
      End Try

      dtbl = ds.Tables("AO")
      Return dtbl
    Catch ex As Exception
      Return Nothing

    Finally
      Call dtbl.Dispose()
      Call ds.Dispose()
      Call da.Dispose()
    End Try

  End Function

  ''' <summary>
  ''' Overwrites one column of a SQL Server table with the same column from the master Access file.
  ''' If the SQL table is empty, the whole table is first loaded from the master through
  ''' LoadMasterDBSettings.
  ''' </summary>
  Public Sub GetColumnDataFromMasterDB(ByRef sTableName As String, ByVal pColumnName As String)

    Dim pSQLString As String = String.Empty
    Dim lMasterDBPath As String = String.Empty
    Dim pConString As String = String.Empty
    Dim pOC As OleDb.OleDbConnection = Nothing
    Dim lODT As DataTable = Nothing
    Dim pdcmd As SqlClient.SqlCommandBuilder = Nothing
    Dim pCmd_SQL As SqlCommand = Nothing
    Dim pCN_SQL As SqlConnection = Nothing
    Dim pDS As DataSet = Nothing
    Dim pDA As SqlClient.SqlDataAdapter = Nothing
    Try
      pCmd_SQL = New SqlCommand
      pCN_SQL = New SqlConnection(System.Web.HttpContext.Current.Session("gs_ConnectString"))
      pCN_SQL.Open()
      pCmd_SQL.Connection = pCN_SQL
      If Not System.Web.HttpContext.Current.Session("AOCommandTimeOut") Is Nothing Then
        pCmd_SQL.CommandTimeout = CInt(System.Web.HttpContext.Current.Session("AOCommandTimeOut"))
      End If

      'Step 1. Connect to master DB
      lMasterDBPath = HttpContext.Current.Server.MapPath("Database_SQLScripts/MasterDB.cdb")
      pConString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & lMasterDBPath & ""
      pOC = New System.Data.OleDb.OleDbConnection(pConString)
      pOC.Open()

      Dim pTableName, pFieldName As String
      pTableName = sTableName
      pFieldName = pColumnName
      'Step 2.0. Connect to Front-End DB

      'Step 2.1 Create a SQL String
      pSQLString = "SELECT COUNT(*) FROM " & pTableName & ";"
      Dim strCheck As String = gf_ExecuteQueryScalar(pSQLString, pCN_SQL)
      ' A failed count query returns "", which skips the initial load rather than failing.
      If strCheck.Trim <> "" AndAlso Int32.Parse(strCheck.Trim) = 0 Then
        LoadMasterDBSettings(sTableName)
      End If


      'Step 2.1 Create a SQL String
      pSQLString = "SELECT " & pFieldName & " FROM " & pTableName & ";"

      'Step 2.2 Create a DataTable
      lODT = gf_GetDataTableOLEDB(pSQLString, pOC)


      'Step 2.3 Create a DataSet and DataAdapter
      pDS = New DataSet
      pSQLString = "SELECT * FROM " & pTableName & ";"
      pDA = New SqlClient.SqlDataAdapter(pSQLString, pCN_SQL)
      pdcmd = New SqlClient.SqlCommandBuilder(pDA)
      pDA.Fill(pDS, pTableName)

      Dim lTotalRows As Integer = 0
      If Not pDS.Tables(pTableName) Is Nothing Then
        If pDS.Tables(pTableName).Rows.Count > 0 Then
          lTotalRows = pDS.Tables(pTableName).Rows.Count
        End If
      End If


      Dim objValue As Object, inc As Integer
      For inc = 0 To lODT.Rows.Count - 1
        ' Rows are paired by index only. SQL row 0 gets master row 0, and so on. With 10 master
        ' rows and 8 SQL rows the loop stops at index 8, and with 12 SQL rows only the first 10
        ' are updated.
        If lTotalRows = inc Then
          Exit For
        End If
        objValue = lODT.Rows(inc).Item(pFieldName)
        ' The update needs a primary key on the SQL table for the command builder to generate it.
        ' Errors from Update are swallowed.
        pDS.Tables(pTableName).Rows(inc).Item(pFieldName) = objValue
        objValue = Nothing
      Next

      'Step 3.1 Update the table
      Try
        pDA.Update(pDS, pTableName)
      Catch ex As Exception
      End Try

    Catch ex As Exception
      Throw ex
    Finally
      If Not pOC Is Nothing Then
        pOC.Close()
        pOC.Dispose()
      End If
      If Not lODT Is Nothing Then lODT.Dispose()
      If Not pdcmd Is Nothing Then pdcmd.Dispose()
      If Not pCmd_SQL Is Nothing Then pCmd_SQL.Dispose()
      If Not pCN_SQL Is Nothing Then
        pCN_SQL.Close()
        pCN_SQL.Dispose()
      End If
      If Not pDS Is Nothing Then
        pDS.Dispose()
        pDA.Dispose()
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Reports whether a file cannot currently be opened for read and write. A missing file returns
  ''' False. A null or empty path is caught by the outer handler and also returns False. pReturnMsg
  ''' is set only on some of the True paths.
  ''' </summary>
  Public Function FileIsBusy(ByVal FilePath As String, ByRef pReturnMsg As String) As Boolean
    Try

      If FilePath Is Nothing Then Throw New ApplicationException("File path is nothing")
      If FilePath.Length = 0 Then Throw New ApplicationException("File path is empty")

      Try
        If Not System.IO.File.Exists(FilePath) Then Return False

        Dim lFI As New System.IO.FileInfo(FilePath)

        ' Clearing the read-only attribute is a lasting change to the file, made before the open
        ' test.
        If lFI.IsReadOnly Then lFI.IsReadOnly = False

        Try

          ' Opening for ReadWrite while allowing others only to read fails with an IOException if
          ' another process holds the file for writing. That failure is reported as busy, with the
          ' exception text in pReturnMsg.
          Dim fs As New System.IO.FileStream(FilePath, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.Read, 1024)

          Try

            If Not fs.CanRead Then
              pReturnMsg = "The file does not seem to have proper Read permissions." & vbCrLf & " Please logout from the current session and try again."
              Return True
            End If

            If Not fs.CanWrite Then
              pReturnMsg = "The file does not seem to have proper Write permissions." & vbCrLf & " Please logout from the current session and try again."
              Return True
            End If
          Catch ex As IO.IOException
            Return True
          Catch ex As Exception
            Throw ex
          Finally
            If Not fs Is Nothing Then
              fs.Close()
              fs.Dispose()
            End If
          End Try

        Catch ex As IO.IOException
          pReturnMsg = ex.Message.ToString
          Return True
        Catch ex As Exception
          pReturnMsg = ex.Message.ToString
          Return True
        End Try

        Return False

      Catch ex As Exception
        ' Failures in File.Exists, FileInfo or clearing the attribute land here and report the
        ' file as not busy.
        Return False
      End Try

    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Connects to the server's default database and returns True only when SERVERPROPERTY('edition')
  ''' contains "EXPRESS EDITION" in any case, for example "Express Edition (64-bit)". An empty
  ''' result gives False.
  ''' </summary>
  Public Function gf_IsSQLServerEditionExpress(ByVal pServerName As String, ByVal pAuthMode As Integer, ByVal pUserid As String, ByVal pPassword As String) As Boolean

    Dim pstr_Result As String = ""
    Dim pstr_Edition As String = ""

    ' An auth mode of 1 selects integrated security. Any other value uses the given SQL login.
    If pAuthMode = 1 Then
      pstr_Edition = "Persist Security Info=False;Data Source=" & pServerName & ";Initial Catalog=" & ";Integrated Security = SSPI;"
    Else
      pstr_Edition = "Persist Security Info=True;Data Source=" & pServerName & ";Initial Catalog=" & ";User ID=" & pUserid & ";Password=" & pPassword
    End If

    Dim pCN As SqlConnection
    pCN = New SqlConnection(pstr_Edition)

    Try
      pCN.Open()
    Catch ex As Exception

    End Try

    pstr_Result = gf_ExecuteQueryScalar("SELECT SERVERPROPERTY('edition');", pCN)
    pCN.Close()
    pCN = Nothing

    If (pstr_Result <> "") Then
      If (pstr_Result.ToUpper.Contains("EXPRESS EDITION")) Then
        gf_IsSQLServerEditionExpress = True
      Else
        gf_IsSQLServerEditionExpress = False
      End If
    Else
      gf_IsSQLServerEditionExpress = False
    End If

  End Function

#Region "SQL Server Helper functions"
  ''' <summary>
  ''' Returns True when a connection to the server's default database opens, and False on any error.
  ''' pDatabaseName is not used in the connection string.
  ''' </summary>
  Private Function gf_TestSQLConnection(ByVal pServerName As String, ByVal pAuthMode As Integer, ByVal pUserid As String, ByVal pPassword As String, ByVal pDatabaseName As String) As Boolean

    Dim str_ConnectionString As String = ""

    If pAuthMode = 1 Then
      str_ConnectionString = "Persist Security Info=False;Data Source=" & pServerName & ";Initial Catalog=" & ";Integrated Security = SSPI;"
    Else
      str_ConnectionString = "Persist Security Info=True;Data Source=" & pServerName & ";Initial Catalog=" & ";User ID=" & pUserid & ";Password=" & pPassword
    End If

    Dim pSQLCN As SqlConnection = New SqlConnection(str_ConnectionString)

    Try
      pSQLCN.Open()
      Return True
    Catch ex As Exception
      Return False
    Finally
      pSQLCN.Close()
      pSQLCN = Nothing
    End Try

  End Function



#End Region

  ''' <summary>
  ''' Builds a script URL from the stored request URL. The whole URL is lower-cased and
  ''' "default.aspx" is replaced with pSourcePath, so "/App/Default.aspx" with "js/main.js" gives
  ''' "/app/js/main.js". A missing session value returns "".
  ''' </summary>
  Public Function fp_GetMainCodeJavascriptFileURL(ByVal pSourcePath As String) As String
    If (System.Web.HttpContext.Current.Session("strRequestReturnURL") IsNot Nothing) Then
      ' If the URL does not contain "default.aspx", it comes back only lower-cased.
      Return System.Web.HttpContext.Current.Session("strRequestReturnURL").ToString.ToLower.Replace("default.aspx", pSourcePath)
    End If
    Return String.Empty
  End Function

End Module
