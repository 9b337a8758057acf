' Wraps a native time-lock library and the Win32 INI-file functions to decide which licensed
' product tier the application runs as, to check registration keys and to read and write settings.
' gf_CheckLicensing reads stored license keys from the BQLicense table through the caller's
' SqlConnection and tries Enterprise, then Pro, then Basic. It records the outcome in the module's
' public gs_/gvi_ fields, which other code and gf_ValidateLicenseKey then read. Every DLL check
' here treats a return of 0 as a valid key. ff_GetSettings pairs GetPrivateProfileString with
' MyTrim to strip the NUL padding of its fixed-size buffer.
Imports System.Data.SqlClient
Public Module TimeLockRegLic

    'This file has all code required to deal with registration
    'and Licensing procedures.
    'Common Gs Dlls ( BQTimeLock2x and some others)
    'are also included. App specific variables are in App
    'mdlGProc
    Public gs_ProdCode As String
    ''' <summary>
    ''' Holds "ENT", "PRO", "BAS" or "LITE", taken from the tier whose key validated, or "ENT" when
    ''' gf_CheckLicensing finds no valid key.
    ''' </summary>
    Public gs_ProdFlavor As String
    Public gs_ProdName As String
    ''' <summary>
    ''' Set by gf_CheckLicensing and read by gf_ValidateLicenseKey instead of that function's own
    ''' append-chars parameter, so licensing must be checked first.
    ''' </summary>
    Public gs_ProdAppendChars As String
    ''' <summary>
    ''' The first user count the DLL accepted for the key, or 0 when gf_CheckLicensing finds no
    ''' valid key.
    ''' </summary>
    Public gvi_NumOfPaidUsers As Short
    ''' <summary>
    ''' Overwritten by each tier lookup, so after a failed gf_CheckLicensing it holds whatever the
    ''' Basic lookup returned.
    ''' </summary>
    Public gs_Lickey As String

    '----------------------------------------------------------------------------------------
    '               D L L   D E C L A R A T I O N S
    '----------------------------------------------------------------------------------------
    Private Declare Function CheckTimeLockInternal Lib "BQTimeLock2016.dll" Alias "CheckTimeLockInternal" (ByVal strCoName As String, ByVal strProdCode As String, ByVal strAppendChars As String, ByVal strAppName As String, ByVal lpszHelpFilePathName As String, ByVal lnHelpMapID As Integer, ByVal nFromUserManag As Integer) As Integer
    Declare Function IsRegKeyOK Lib "BQTimeLock2016.dll" Alias "IsRegKeyOK" (ByVal strRegKey As String, ByVal strCoName As String, ByVal strProdCode As String, ByVal strAppendChars As String) As Integer
    ''' <summary>
    ''' The user count is passed as text, and the callers below find the licensed count by trying
    ''' one count after another until this returns 0.
    ''' </summary>
    Declare Function IsLicKeyOk Lib "BQTimeLock2016.dll" Alias "IsLicKeyOk" (ByVal strLicKey As String, ByVal strNUsers As String, ByVal strCoName As String, ByVal strProdCode As String, ByVal strAppendChars As String) As Integer
    Declare Function gf_WriteRegKey Lib "BQTimeLock2016.dll" Alias "gf_WriteRegKey" (ByVal strRegKey As String, ByVal strAppCode As String, ByVal strAppendChars As String) As Integer
    Declare Function RegisterEval Lib "BQTimeLock2016.dll" Alias "RegisterEval" (ByVal strEvalKey As String, ByVal strAppCode As String, ByVal strAppChars As String) As Integer

    '----------------------------------------------------------------------------------------
    '               I N I   D L L   D E C L A R A T I O N S
    '----------------------------------------------------------------------------------------
    Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' The Integer key overload lets callers pass 0 as a null key name, which Win32 treats as a
    ''' request for the names of every key in the section.
    ''' </summary>
    Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As Integer, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' With Integer arguments, a 0 key name deletes the whole section and a 0 value deletes the
    ''' key, both following Win32 null-pointer rules.
    ''' </summary>
    Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As Integer, ByVal lpString As Integer, ByVal lpFileName As String) As Integer

    '----------------------------------------------------------------------------------------
    '               C O D E  
    '----------------------------------------------------------------------------------------
    Function gf_CheckTimeLock(ByVal pls_CoName As String, _
                          ByVal pls_ProdCode As String, _
                          ByVal pls_ProdName As String, _
                          ByVal pls_ProdAppendChar As String) As Integer
        Try

            Dim ls_Dummy As String
            ls_Dummy = ""
            ' The DLL takes the append chars before the app name, the reverse of this wrapper's
            ' parameter order, so keep the two aligned if either signature changes.
            gf_CheckTimeLock = CheckTimeLockInternal(pls_CoName, pls_ProdCode, pls_ProdAppendChar, pls_ProdName, ls_Dummy, 45, 0)
        Catch ex As Exception
            Dim s As String
            s = ex.Message
        End Try


    End Function

    Function gf_CheckLicensing(ByVal pls_Connection As SqlConnection, _
                          ByVal pls_CoName As String, _
                          ByVal pls_PrimaryProdCode As String, _
                          ByVal pls_PrimaryProdName As String, _
                          ByVal pls_ProdAppendChar As String) As Integer
        Try

            Dim ll_Status As Short
            Dim ls_EntProdCode As String
            Dim ls_ProProdCode As String
            Dim ls_BasProdCode As String
            Dim ls_LiteProdCode As String
            Dim ls_NoOfUsers As String
            Dim li_NoOfUsers As Short

            gs_Lickey = ""
            gs_ProdAppendChars = pls_ProdAppendChar
            ' Tier codes are the primary code plus one letter; for a primary code "XY" the lookups
            ' use "XYE", "XYP" and "XYB".
            ls_EntProdCode = pls_PrimaryProdCode & "E"
            ls_ProProdCode = pls_PrimaryProdCode & "P"
            ls_BasProdCode = pls_PrimaryProdCode & "B"
            ls_LiteProdCode = pls_PrimaryProdCode & "L"

            ' 999 is kept when no tier has a stored key, so the test below treats "no key at all"
            ' the same as "key never accepted".
            ll_Status = 999
            li_NoOfUsers = 0

            'Check enterprise license first
            gs_Lickey = gf_ExecuteQueryScalar("SELECT LicKey FROM BQLicense WHERE ProductCode = '" & Replace(ls_EntProdCode, "'", "''") & "';", pls_Connection)

            If gs_Lickey <> "" Then
                ' If the DLL accepts this key only at 25 users, calls 1 to 24 fail and the 25th
                ' sets gvi_NumOfPaidUsers to 25. If no count up to 5000 passes, the next tier is
                ' tried.
                For li_NoOfUsers = 1 To 5000
                    ll_Status = IsLicKeyOk(gs_Lickey, CStr(li_NoOfUsers), pls_CoName, ls_EntProdCode, gs_ProdAppendChars)
                    If ll_Status = 0 Then
                        gvi_NumOfPaidUsers = li_NoOfUsers
                        gs_ProdFlavor = "ENT"
                        gs_ProdCode = ls_EntProdCode
                        gs_ProdName = pls_PrimaryProdName & " Enterprise"
                        gs_ProdName = "ArchiOffice2016"
                        gf_CheckLicensing = 0
                        Exit Function
                    End If
                Next li_NoOfUsers
            End If

            'No enterprise license so check for professional
            gs_Lickey = gf_ExecuteQueryScalar("SELECT LicKey FROM BQLicense WHERE ProductCode = '" & Replace(ls_ProProdCode, "'", "''") & "';", pls_Connection)
            If gs_Lickey <> "" Then
                For li_NoOfUsers = 1 To 5000
                    ll_Status = IsLicKeyOk(gs_Lickey, CStr(li_NoOfUsers), pls_CoName, ls_ProProdCode, gs_ProdAppendChars)
                    If ll_Status = 0 Then
                        gvi_NumOfPaidUsers = li_NoOfUsers
                        gs_ProdFlavor = "PRO"
                        gs_ProdCode = ls_ProProdCode
                        gs_ProdName = pls_PrimaryProdName & " Pro"
                        gs_ProdName = "ArchiOffice2016"
                        gf_CheckLicensing = 0
                        Exit Function
                    End If
                Next li_NoOfUsers
            End If

            'No Pro/Ent license so check for basic
            gs_Lickey = gf_ExecuteQueryScalar("SELECT LicKey FROM BQLicense WHERE ProductCode = '" & Replace(ls_BasProdCode, "'", "''") & "';", pls_Connection)

            If gs_Lickey <> "" Then
                For li_NoOfUsers = 1 To 5000
                    ll_Status = IsLicKeyOk(gs_Lickey, CStr(li_NoOfUsers), pls_CoName, ls_BasProdCode, gs_ProdAppendChars)
                    If ll_Status = 0 Then
                        gvi_NumOfPaidUsers = li_NoOfUsers
                        gs_ProdFlavor = "BAS"
                        gs_ProdCode = ls_BasProdCode
                        gs_ProdName = pls_PrimaryProdName & " Basic"
                        gs_ProdName = "ArchiOffice2016"
                        gf_CheckLicensing = 0
                        Exit Function
                    End If
                Next li_NoOfUsers
            End If

            ' The fallback reports Enterprise names with 0 paid users and returns 1, while a
            ' validated tier returns 0, so callers must test the return value and not
            ' gs_ProdFlavor.
            If ll_Status <> 0 Then

                gvi_NumOfPaidUsers = 0
                gs_ProdFlavor = "ENT"
                gs_ProdCode = pls_PrimaryProdCode & "E"
                gs_ProdName = pls_PrimaryProdName & " Enterprise"
                gs_ProdName = "ArchiOffice2016"
                gf_CheckLicensing = 1
                Exit Function
            End If

            gf_CheckLicensing = 0
            Exit Function
        Catch ex As Exception

        End Try


    End Function


    Function gf_ValidateAndSaveRegKey(ByVal pls_RegistrationKeys As String, _
                                      ByVal pls_CoName As String, _
                                      ByVal pls_ProdCode As String, _
                                      ByVal pls_ProdAppendChar As String) As Integer

        Dim ll_Status As Integer

        'Check the validity of the registration key and if it is
        'valid, then save it to the registry using the product code
        'as the key name and also return a valid result code
        ll_Status = IsRegKeyOK _
                    (pls_RegistrationKeys, _
                     pls_CoName, _
                     pls_ProdCode, _
                     pls_ProdAppendChar)

        ' Returns 0 when the key is valid and was written, 1 when it is valid but gf_WriteRegKey
        ' returned nonzero, and -1 when the DLL rejected it.
        If ll_Status = 0 Then

            If gf_WriteRegKey(pls_RegistrationKeys, _
                     pls_ProdCode, _
                     pls_ProdAppendChar) = 0 Then
                gf_ValidateAndSaveRegKey = 0
            Else
                gf_ValidateAndSaveRegKey = 1

            End If


        Else

            gf_ValidateAndSaveRegKey = -1

        End If

    End Function

    Function gf_ValidateLicenseKey(ByVal pls_Connection As SqlConnection, _
                                      ByVal pls_CoName As String, _
                                      ByVal pls_ProdCode As String, _
                                      ByVal pls_ProdName As String, _
                                      ByVal pls_ProdAppendChar As String, _
                                      ByVal pls_LicenseKey As String) As Integer


        Dim ll_Status As Integer
        Dim li_NoOfUsers As Short
        Dim ls_ProdSuffix As String

        Try


            ' An empty argument means "validate the stored key for this product code". Any other
            ' value is checked directly, without reading the database.
            If pls_LicenseKey = "" Then
                gs_Lickey = gf_ExecuteQueryScalar("SELECT LicKey FROM BQLicense WHERE ProductCode = '" & Replace(pls_ProdCode, "'", "''") & "';", pls_Connection)
            Else
                gs_Lickey = pls_LicenseKey
            End If


            If gs_Lickey <> "" Then

                ' Counts run from 0 to 500 here, compared with 1 to 5000 in gf_CheckLicensing.
                For li_NoOfUsers = 0 To 500
                    ll_Status = IsLicKeyOk(gs_Lickey, CStr(li_NoOfUsers), pls_CoName, pls_ProdCode, gs_ProdAppendChars)
                    If ll_Status = 0 Then
                        gvi_NumOfPaidUsers = li_NoOfUsers
                        gs_ProdCode = pls_ProdCode
                        gs_ProdName = pls_ProdName
                        gs_ProdName = "ArchiOffice2016"
                        ' The tier comes from the last character of the code, upper-cased, so
                        ' "XYp" gives "P" and "PRO". Any other letter leaves gs_ProdFlavor as it
                        ' was.
                        ls_ProdSuffix = CStr(gs_ProdCode.Substring(gs_ProdCode.Length - 1, 1)).ToUpper
                        Select Case ls_ProdSuffix
                            Case Is = "E"
                                gs_ProdFlavor = "ENT"
                            Case Is = "P"
                                gs_ProdFlavor = "PRO"
                            Case Is = "B"
                                gs_ProdFlavor = "BAS"
                            Case Is = "L"
                                gs_ProdFlavor = "LITE"
                        End Select
                        ' Returns -1 on success and 0 when there is no key or no count from 0 to
                        ' 500 is accepted, the opposite convention to gf_CheckLicensing.
                        gf_ValidateLicenseKey = -1
                        Exit Function
                    End If
                Next li_NoOfUsers

            End If

            gf_ValidateLicenseKey = 0
        Catch ex As Exception

        End Try


    End Function

    Function gf_IsRegKeyOK(ByVal pls_RegKey As String, _
                           ByVal pls_CoName As String, _
                           ByVal pls_ProdCode As String, _
                           ByVal pls_ProdAppendChar As String) As Boolean

        ' Boolean form of the same DLL check used by gf_ValidateAndSaveRegKey, without saving the
        ' key.
        If IsRegKeyOK(pls_RegKey, _
                            pls_CoName, _
                            pls_ProdCode, _
                            pls_ProdAppendChar) = 0 Then
            gf_IsRegKeyOK = True
        Else
            gf_IsRegKeyOK = False
        End If

    End Function

    ''' <summary>
    ''' Returns the raw Win32 result, where nonzero means the value was written.
    ''' </summary>
    Public Function ff_WriteSettings(ByRef Form_Renamed As String, _
                      ByRef item As String, _
                      ByRef value As String, _
                      ByRef path As String) As Integer
        Dim i As Integer
        i = WritePrivateProfileString(Form_Renamed, item, value, path)
        Return i
    End Function

    Public Function ff_GetSettings(ByVal AppName As String, ByVal KeyName As String, ByVal filename As String) As String
        ff_GetSettings = ""
        Dim s As String
        ' A 255-character buffer of NULs. The DLL fills it with the value and leaves the rest as
        ' NULs, and an absent key yields the empty default.
        s = New String(Chr(0), 255)
        Dim i As Integer
        i = GetPrivateProfileString(AppName, KeyName, "", s, Len(s), filename)
        ' MyTrim strips codes 32 and below, NUL included, so "abc" followed by 252 NULs becomes
        ' "abc".
        s = MyTrim(s)

        Return s
    End Function

    Public Function MyTrim(ByVal inString As String) As String

        Dim s As String

        ' Left trimming runs first, so an all-blank string becomes empty before MyRTrim sees it.
        s = MyRTrim(MyLTrim(inString))

        Return s

    End Function

    Public Function MyRTrim(ByVal inString As String) As String

        Dim i As Integer

        i = Len(inString)

        If i > 0 Then
            ' Walks back from the end while the character code is 32 or below; for "ab  ", i goes
            ' 4 then 3 and stops at "b", giving Left(…, 2) = "ab".
            While Asc(Mid(inString, i, 1)) <= 32
                i = i - 1
                If i = 0 Then
                    MyRTrim = String.Empty
                    Exit Function
                End If
            End While

            MyRTrim = Left(inString, i)
        Else
            MyRTrim = String.Empty
        End If

    End Function

    Public Function MyLTrim(ByVal inString As String) As String

        Dim i As Integer
        Dim j As Integer

        i = Len(inString)

        If i > 0 Then
            j = 1
            ' Walks forward from position 1; for "  ab", j stops at 3 and Mid gives "ab". Running
            ' past the end means the whole string was blank.
            While Asc(Mid(inString, j, 1)) <= 32
                j = j + 1
                If j > i Then
                    MyLTrim = String.Empty
                    Exit Function
                End If
            End While

            MyLTrim = Mid(inString, j)
        Else
            MyLTrim = String.Empty
        End If

    End Function

    Public Sub fp_LoadWSSettings()

    End Sub

    Private Sub fp_SetDisplayVars()

    End Sub


End Module
