''' <summary>
''' Holds process-wide shared state: the ANSI Win32 calls that read and write INI-style profile
''' files, the regional number and date format settings, and ready-made HTML notice blocks for
''' pages. Every field is Public and module-level, so any code in the program can read or reassign
''' them, and each value lives for the whole process. The message strings are built once, when the
''' module first initializes.
''' </summary>
Module mdlGlobalDeclarations


    '*********************************************************************************************************************
    'Purpose  :  Globle variable declaration(GetPrivateProfileString).
    '*********************************************************************************************************************

    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' The Integer key parameter lets a caller pass 0 where the API takes a null pointer.
    ''' lpReturnedString must be a pre-filled buffer of nSize characters, and the return value is
    ''' the number of characters copied into it.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As Integer, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Both the key and the value are Integer here, so 0 can be passed where the API takes a null
    ''' pointer. The String overload above cannot do this.
    ''' </summary>
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As Integer, ByVal lpString As Integer, ByVal lpFileName As String) As Integer

    Public gs_DecimalPlaces As Integer
    ''' <summary>
    ''' Starts False and stays so until some code sets it.
    ''' </summary>
    Public gb_SessionTimeOutFlag As Boolean = False
    Public gs_SessionExpireMessageRoot As String
    Public gs_SessionExpireMessage As String
      ''' <summary>
      ''' Uses an image path relative to the site root.
      ''' </summary>
      Public gs_SecurityPermissionMessageRoot As String = "<div style='font-family:" & Chr(34) & "Trebuchet MS" & Chr(34) _
        & ", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:420px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(" & Chr(34) & "imagescss/AlertIcons/info.png" & Chr(34) & ");'><center>You do not have permission to access this page<br>Please contact your System Administrator.<br></center></div>"
        ''' <summary>
        ''' Same markup as the root variant, but the image path climbs one folder, for pages in a
        ''' subfolder.
        ''' </summary>
        Public gs_SecurityPermissionMessage As String = "<div style='font-family:" & Chr(34) & "Trebuchet MS" & Chr(34) _
        & ", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:420px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(" & Chr(34) & "../imagescss/AlertIcons/info.png" & Chr(34) & ");'><center>You do not have permission to access this page<br>Please contact your System Administrator.<br></center></div>"
        Public gs_NoRecordMessage As String = "<div style='font-family:" & Chr(34) & "Trebuchet MS" & Chr(34) _
        & ", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:420px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(" & Chr(34) & "../imagescss/AlertIcons/info.png" & Chr(34) & ");'><center>There are no records for this module.<br></center></div>"
        ''' <summary>
        ''' TimeLockRegLic.gs_ProdFlavorFullName is read only once, when this module initializes. A
        ''' later change to it does not alter this message.
        ''' </summary>
        Public gs_ProdFlavorPermissionMessage As String = "<div style='font-family:" & Chr(34) & "Trebuchet MS" & Chr(34) _
        & ", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:420px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(" & Chr(34) & "../imagescss/AlertIcons/info.png" & Chr(34) & ");'><center>This feature is not available in ArchiOffice" & TimeLockRegLic.gs_ProdFlavorFullName & "<br></center></div>"

    ''' <summary>
    ''' These start empty and stay empty until assigned, so readers must cope with "" before then.
    ''' </summary>
    Public gs_NumberFormat As String = ""
    Public gs_CurrencyFormat As String = ""
    Public gs_decChar As String = ""
    Public gs_decGroupSep As String = ""
    Public gs_decCurrSym As String = ""
    Public gs_DecimalSeperator As String = ""
    Public gs_DateSeparator As String = ""
    Public gs_dateFormat As String = ""
    Public gs_TimeSeparator As String = ""
    ''' <summary>
    ''' Nothing until assigned, so using it before then raises NullReferenceException.
    ''' </summary>
    Public gs_BQNumberFormatInfo As System.Globalization.NumberFormatInfo
    Public gs_ProductMode As String = "ArchiOffice"
    ''' <summary>
    ''' Holds the HTTP address of a plain-text file for the patch or update check.
    ''' </summary>
    Public gs_PatchUpdateURL As String = "http://www.updates.example/UserService/AO2016Updates.txt"
    Public gc_NewsURL As String = "http://www.updates.example/userservice/ao2016_news.txt"

End Module
