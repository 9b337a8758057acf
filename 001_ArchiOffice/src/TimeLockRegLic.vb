' Checks the product licence through a native licensing library and stores the outcome in
' module-wide fields and in the web session's ProdFlavorFullName entry. The fields hold the
' edition code and names, the paid-user count and the key. gf_CheckLicensing reads a stored key
' for each edition from the ol_client table, or takes one from the caller, and searches for the
' user count the library accepts for that key. gf_ValidateLicenseKey does the same search for one
' given product code. gf_IsInEvalMode feeds session values into gf_CheckLicensing to decide
' evaluation mode, and each check overwrites what the previous one stored.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Runtime.InteropServices


Public Module TimeLockRegLic

    ''' <summary>
    ''' These fields hold the results of the last licence check. gf_CheckLicensing and
    ''' gf_ValidateLicenseKey write them, gf_IsInEvalMode reads them, and as module fields they are
    ''' shared by every caller in the process.
    ''' </summary>
    Public gs_ProdCode As String = ""
    Public gs_ProdFlavor As String = ""
    Public gs_ProdFlavorFullName As String = ""
    Public gs_ProdName As String = ""
    Public gs_ProdAppendChars As String = ""
    ''' <summary>
    ''' Holds the user count the library accepted the key for; gf_CheckLicensing leaves it at 0 when
    ''' no key matched.
    ''' </summary>
    Public gvi_NumOfPaidUsers As Int16
    Public gs_Lickey As String = ""

#Region "IMPORT DLL's"
    '-----------------IMPORT DLL's-------------------------------------
    Private Declare Function CheckTimeLockInternal Lib "BQTimeLock2016Netx64.dll" (ByVal strCoName As String, ByVal strProdCode As String, ByVal strAppendChars As String, ByVal strAppName As String, ByVal lpszHelpFilePathName As String, ByVal lnHelpMapID As Integer, ByVal nFromUserManag As Integer) As Integer
    '===========================================================================
    Public Declare Function IsRegKeyOK Lib "BQTimeLock2016x64.dll" (ByVal strRegKey As String, ByVal strCoName As String, ByVal strProdCode As String, ByVal strAppendChars As String) As Integer

    '===========================================================================
    Public Declare Function IsLicKeyOk Lib "BQTimeLock2016x64.dll" (ByVal strLicKey As String, ByVal strNUsers As String, ByVal strCoName As String, ByVal strProdCode As String, ByVal strAppendChars As String) As Integer

    '===========================================================================
    Public Declare Function gf_WriteRegKey Lib "BQTimeLock2016x64.dll" (ByVal strRegKey As String, ByVal strAppCode As String, ByVal strAppendChars As String) As Integer

    ''===========================================================================
    ' Returns: >0 if Eval Key is OK
    '          if not OK (<=0), passes back desired help file map ID
    '===========================================================================
    Public Declare Function RegisterEval Lib "BQTimeLock2016x64.dll" _
        (ByVal strEvalKey As String, _
        ByVal strAppCode As String, _
        ByVal strAppChars As String) As Integer


    Public Declare Function GetDBConnectString Lib "BQConnection2016.dll" _
   (ByVal strAppTitle As String, ByVal strAppPath As String, _
   ByVal strConnectionString As String, ByVal strDBFilePath As String, _
   ByVal strErrMsg As String, ByVal strRegKeySearched As String) As Integer
#End Region

    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    Public Function gf_CheckTimeLock(ByVal pls_CoName As String, ByVal pls_ProdCode As String, _
                ByVal pls_ProdName As String, ByVal pls_ProdAppendChar As String) As Integer

        Try
            Dim lirtnvalue As Integer
            Dim lsHelpFilePathName As String = ""
            ' Passes an empty help-file path, a fixed help map ID and 0 for nFromUserManag, and
            ' returns the native result unchanged.
            lirtnvalue = CheckTimeLockInternal(pls_CoName, pls_ProdCode, pls_ProdAppendChar, pls_ProdName, lsHelpFilePathName, 45, 0)
            Return lirtnvalue
        Catch ex As Exception
            ' When the call throws, the message is only kept locally and the function ends without
            ' a Return, so it yields the Integer default of 0.
            Dim lsmsg As String = ex.Message
        End Try

    End Function
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    '======================================================
    Public Function gf_CheckLicensing(ByVal pls_Connection As SqlConnection, _
                    ByVal pls_CoName As String, _
                    ByVal pls_PrimaryProdCode As String, _
                    ByVal pls_PrimaryProdName As String, _
                    ByVal pls_ProdAppendChar As String, Optional ByVal pLicKey As String = "") As Integer

        ' Int16 is wide enough, because user counts stop at 5001.
        Dim li_Result As Int16
        Dim ls_ProdCode As String
        Dim ls_ProfessionalProdCode As String
        Dim ls_BasicProdCode As String
        Dim li_NumUsers As Int16

        Try
            ' Cleared first, so a failure before any key is read leaves no key from an earlier
            ' call.
            gs_Lickey = ""

            ' Stored in the module field because every IsLicKeyOk call below reads
            ' gs_ProdAppendChars, and gf_ValidateLicenseKey reads it later too.
            gs_ProdAppendChars = pls_ProdAppendChar
            '----------------------------------------------------------------------------------------
            ls_ProdCode = pls_PrimaryProdCode & "E"
            ' Editions are tried in the order Enterprise, Professional, Basic. Each edition's code
            ' is the primary code plus a suffix letter, so a prefix X gives XE, XP and XB, and the
            ' first edition whose key passes wins.
            ls_ProfessionalProdCode = pls_PrimaryProdCode & "P"
            ls_BasicProdCode = pls_PrimaryProdCode & "B"
            Dim ls_LiteProdCode As String = pls_PrimaryProdCode & "L"
            ' The value 999 means no key was tried. It reaches the final check unchanged only when
            ' no edition had a stored or supplied key; otherwise the last IsLicKeyOk result
            ' replaces it.
            li_Result = 999
            li_NumUsers = 0

            ' Check to see if Enterprise module is registered.
            '----------------------------------------------------------------------------------------
            If pLicKey <> "" Then
                gs_Lickey = pLicKey
            Else
                gs_Lickey = gf_ExecuteQueryScalar("SELECT [license] FROM " _
                                                  & "[ol_client] WHERE ProductCode = '" & ls_ProdCode.Replace("'", "''") & "';", pls_Connection)
            End If

            ' An empty key skips this edition's user-count search.
            If gs_Lickey <> "" Then
                ' Loop thru the possible users until you hit the one that matches the LicKey or max of 5000 users.
                '----------------------------------------------------------------------------------------
                li_NumUsers = 1

                ' The user count is one of the inputs the library checks the key against, so
                ' counts 1 through 5000 are tried until it returns 0. A key issued for 12 users
                ' succeeds on the twelfth call, and an unmatched key costs 5000 calls per edition.
                Do
                    li_Result = IsLicKeyOk(gs_Lickey, li_NumUsers.ToString(), pls_CoName, ls_ProdCode, gs_ProdAppendChars)
                    If li_Result = 0 Then
                        gvi_NumOfPaidUsers = li_NumUsers
                        gs_ProdFlavor = "ENT"
                        gs_ProdFlavorFullName = "Enterprise"
                        gs_ProdCode = ls_ProdCode
                        gs_ProdName = pls_PrimaryProdName & " Enterprise"

                        ' Besides the module fields, the edition name goes into the current HTTP
                        ' session, so this needs a live request context.
                        HttpContext.Current.Session("ProdFlavorFullName") = gs_ProdFlavorFullName

                        'Set result, exit Do loop
                        Return 0
                    End If

                    li_NumUsers = li_NumUsers + 1

                Loop Until li_NumUsers > 5000

            End If

            ' Check to see if Professional module is registered.
            '----------------------------------------------------------------------------------------
            If pLicKey <> "" Then
                gs_Lickey = pLicKey
            Else
                gs_Lickey = gf_ExecuteQueryScalar("SELECT [license] FROM " _
                                                 & "[ol_client] WHERE ProductCode = '" & ls_ProfessionalProdCode.Replace("'", "''") & "';", pls_Connection)
            End If

            If gs_Lickey <> "" Then

                ' Loop thru the possible users until you hit the one that matches the LicKey or max of 5000 users.
                '----------------------------------------------------------------------------------------
                li_NumUsers = 1
                Do
                    li_Result = IsLicKeyOk(gs_Lickey, li_NumUsers.ToString(), pls_CoName, ls_ProfessionalProdCode, gs_ProdAppendChars)
                    If li_Result = 0 Then
                        gvi_NumOfPaidUsers = li_NumUsers
                        gs_ProdFlavor = "PRO"
                        gs_ProdFlavorFullName = "Professional"
                        gs_ProdCode = ls_ProfessionalProdCode
                        gs_ProdName = pls_PrimaryProdName & " Pro"

                        HttpContext.Current.Session("ProdFlavorFullName") = gs_ProdFlavorFullName

                        'Set result, exit Do loop
                        Return 0
                    End If

                    li_NumUsers = li_NumUsers + 1

                Loop Until li_NumUsers > 5000

            End If

            ' Check to see if Basic module is registered.
            '----------------------------------------------------------------------------------------
            If pLicKey <> "" Then
                gs_Lickey = pLicKey
            Else
                gs_Lickey = gf_ExecuteQueryScalar("SELECT [license] FROM " _
                                                 & "[ol_client] WHERE ProductCode = '" & ls_BasicProdCode.Replace("'", "''") & "';", pls_Connection)
            End If

            If gs_Lickey <> "" Then

                ' Loop thru the possible users until you hit the one that matches the LicKey or max of 5000 users.
                '----------------------------------------------------------------------------------------
                li_NumUsers = 1
                Do
                    li_Result = IsLicKeyOk(gs_Lickey, li_NumUsers.ToString(), pls_CoName, ls_BasicProdCode, gs_ProdAppendChars)
                    If li_Result = 0 Then
                        gvi_NumOfPaidUsers = li_NumUsers
                        gs_ProdFlavor = "BAS"
                        gs_ProdFlavorFullName = "Basic"
                        gs_ProdCode = ls_BasicProdCode
                        gs_ProdName = pls_PrimaryProdName & " Basic"

                        HttpContext.Current.Session("ProdFlavorFullName") = gs_ProdFlavorFullName

                        'Set result, exit Do loop
                        Return 0
                    End If

                    li_NumUsers = li_NumUsers + 1

                Loop Until li_NumUsers > 5000

            End If

            'If no license key matched, the result is not 0
            If li_Result <> 0 Then
                gvi_NumOfPaidUsers = 0
                gs_ProdFlavor = "ENT"
                gs_ProdFlavorFullName = "Enterprise"
                gs_ProdCode = pls_PrimaryProdCode & "E"
                gs_ProdName = pls_PrimaryProdName & " Enterprise"

                HttpContext.Current.Session("ProdFlavorFullName") = gs_ProdFlavorFullName

                Return 1

            End If

            Return 0

        Catch ex As Exception

        End Try

    End Function

    '----------------------------------------------------------------------------------------
    '============================================================================================================
    '-----------------------------------------------------------------------------------------------------------------
    Public Function gf_ValidateLicenseKey(ByVal pls_Connection As SqlConnection, _
                 ByVal pls_CoName As String, _
                 ByVal pls_ProdCode As String, _
                 ByVal pls_ProdName As String, _
                 ByVal pls_ProdAppendChar As String, _
                 ByVal pls_LicenseKey As String) As Integer

        '----------------------------------------------------------------------------------------
        Try
            ' Counts 0 through 500 are tried here, which is 501 calls, so unlike gf_CheckLicensing
            ' a count of 0 can match.
            Dim li_LockRecordNo As Int16
            Dim ls_ProdFlavor As String

            ' Get the test license key record.
            '----------------------------------------------------------------------------------------
            If pls_LicenseKey = "" Then
                ' Without a key argument, the license value comes from the ol_client query with no
                ' product filter, whatever product code that row has.
                gs_Lickey = gf_ExecuteQueryScalar("SELECT [license] FROM " _
                                                  & "[ol_client];", pls_Connection)
            Else
                gs_Lickey = pls_LicenseKey
            End If

            ' A match returns -1, which VB treats as True. No match returns 0, and so does an
            ' exception, because the catch falls through to the Integer default.
            If gs_Lickey <> "" Then
                ' Loop thru the possible users until you hit the one that matches the LicKey or max of 500 users.
                '----------------------------------------------------------------------------------------
                For li_LockRecordNo = 0 To 500

                    ' The append characters come from gs_ProdAppendChars, not from
                    ' pls_ProdAppendChar, so they are whatever an earlier gf_CheckLicensing call
                    ' or assignment stored.
                    If IsLicKeyOk(gs_Lickey, li_LockRecordNo.ToString, pls_CoName, pls_ProdCode, gs_ProdAppendChars) = 0 Then
                        gvi_NumOfPaidUsers = li_LockRecordNo
                        gs_ProdCode = pls_ProdCode
                        gs_ProdName = pls_ProdName

                        ' The edition comes from the last character of the product code, compared
                        ' without regard to case, so XP gives PRO. A code ending in any other
                        ' letter still counts as valid but keeps the flavor fields from the
                        ' previous check. An empty code throws in Substring, and the function then
                        ' returns 0.
                        ls_ProdFlavor = gs_ProdCode.Substring(gs_ProdCode.Length - 1, 1).ToUpper()
                        Select Case ls_ProdFlavor
                            Case "E"
                                ' Enterprise flavor
                                gs_ProdFlavor = "ENT"
                                gs_ProdFlavorFullName = "Enterprise"
                                HttpContext.Current.Session("ProdFlavorFullName") = gs_ProdFlavorFullName
                            Case "P"
                                ' Professional flavor
                                gs_ProdFlavor = "PRO"
                                gs_ProdFlavorFullName = "Professional"
                                HttpContext.Current.Session("ProdFlavorFullName") = gs_ProdFlavorFullName
                            Case "B"
                                ' Basic flavor
                                gs_ProdFlavor = "BAS"
                                gs_ProdFlavorFullName = "Basic"
                                HttpContext.Current.Session("ProdFlavorFullName") = gs_ProdFlavorFullName

                                '----------------------------------------------------------------------------------------
                            Case "L"
                                ' Lite flavor
                                gs_ProdFlavor = "LITE"
                                gs_ProdFlavorFullName = "Lite"
                                HttpContext.Current.Session("ProdFlavorFullName") = gs_ProdFlavorFullName

                                '----------------------------------------------------------------------------------------
                        End Select

                        'Set result, exit loop
                        Return -1

                    End If

                Next
            End If

            ' Set zero [false]
            '----------------------------------------------------------------------------------------
            Return 0
        Catch ex As Exception

        End Try

    End Function
    ''----------------------------------------------------------------------------------------
    ''=======================================================================
    Public Function MyTrim(ByVal inString As String) As String
        'Description: This function strips both leading and trailing
        '             white space from a string.
        '  Arguments: instring  - String expression.
        '   Returns : a string.

        MyTrim = MyRTrim(MyLTrim(inString))

    End Function
    '=======================================================================
    Public Function MyRTrim(ByVal inString As String) As String
        'Description: This function strips trailing white space from
        '             a string.
        'Arguments  : instring  - String expression.
        'Returns    : a string.

        Dim lenstr, i As Integer

        ' Len of Nothing is 0, so both Nothing and an empty string return String.Empty.
        lenstr = Len(inString)
        If lenstr > 0 Then
            'find way to last non-blank character
            i = lenstr
            ' Walks back from the last character while its code is 32 or less, so tabs, line
            ' breaks and other control characters are removed along with spaces. For example, ab
            ' followed by a space and a tab becomes ab.
            While Asc(Mid(inString, i, 1)) <= 32
                'not blank
                i = i - 1
                ' An all-blank string reaches position 0 and returns empty here, before Mid could
                ' be called with a start of 0.
                If i = 0 Then
                    MyRTrim = String.Empty
                    Exit Function
                End If
            End While
            MyRTrim = Left(inString, i)
        Else
            'length of string is Zero 0
            MyRTrim = String.Empty
        End If

    End Function
    '=======================================================================
    Public Function MyLTrim(ByVal inString As String) As String
        'Description: This function strips leading white space from
        '             a string.
        'Arguments  : instring  - String expression.
        'Returns    : a string.

        Dim lenstr, i As Integer

        lenstr = Len(inString)
        If lenstr > 0 Then
            i = 1
            ' Mirrors MyRTrim from the front: i stops on the first character above code 32, which
            ' is 3 when there are two leading spaces, and Mid returns everything from there to the
            ' end.
            While Asc(Mid(inString, i, 1)) <= 32
                'not blank
                i = i + 1
                If i > lenstr Then
                    MyLTrim = String.Empty
                    Exit Function
                End If
            End While
            MyLTrim = Mid(inString, i)
            Exit Function
        Else
            'strlen = 0
            MyLTrim = String.Empty
        End If

    End Function
    '=========================================================================
    ''' <summary>
    ''' True unless gf_CheckLicensing finds a stored key that the licence library accepts for
    ''' this company and product (a key only counts when it set a number of paid users, so an
    ''' error caught inside the check is no licence). pStatus returns the edition or "EVAL".
    ''' </summary>
    Public Function gf_IsInEvalMode(ByRef pMessage As String, ByRef pStatus As String) As Boolean
        Dim lo_Session As SessionState.HttpSessionState = HttpContext.Current.Session
        ' Cleared first, so a count left by an earlier check cannot pass the > 0 test below.
        gvi_NumOfPaidUsers = 0
        ' Concatenating with an empty string turns missing session entries into empty strings.
        ' ProdCode is the primary code, and the edition letters are appended inside the check. The
        ' append characters are the module's current value, passed back in unchanged.
        If gf_CheckLicensing(CType(lo_Session("cnGlobal"), SqlConnection), lo_Session("gs_Coname") & "", lo_Session("ProdCode") & "", lo_Session("gs_MyProductName") & "", gs_ProdAppendChars) = 0 AndAlso gvi_NumOfPaidUsers > 0 Then
            pStatus = gs_ProdFlavor
            Return False
        End If
        pStatus = "EVAL"
        ' pMessage is set only on this path; when a licence is found it keeps whatever the caller
        ' passed in.
        pMessage = lo_Session("gs_MyProductName") & " is running in evaluation mode: no valid license key was found."
        Return True
    End Function

    '=========================================================================
    Public Sub fp_LoadWSSettings()
    End Sub

    '=========================================================================
    Private Sub fp_SetDisplayVars()
    End Sub

End Module
