' Holds application-wide state as public module fields that any code in the project can read or
' reassign directly, with no locking. It covers session and permission message text, number,
' currency and date formatting settings, a product mode string and two text-file addresses. It
' also declares Win32 calls for reading and writing INI-style profile files. The formatting
' strings start empty, and the NumberFormatInfo field starts as Nothing, until something assigns
' them.
Imports System.Runtime.InteropServices
Imports System.Globalization

Public Module mdlGlobalDeclarations

    Public gs_SessionExpireMessage As String
    Public gs_SessionExpireMessageRoot As String
    Public gs_DecimalPlaces As Integer
    Public gs_BQNumberFormatInfo As NumberFormatInfo

    ''' <summary>
    ''' Binds to the ANSI entry point. The caller must pass a preallocated String in
    ''' lpReturnedString with its length in nSize, and the return value is the number of characters
    ''' copied.
    ''' </summary>
    Declare Function GetPrivateProfileString Lib "kernel32" _
                        Alias "GetPrivateProfileStringA" _
(ByVal lpApplicationName As String, _
ByVal lpKeyName As String, _
ByVal lpDefault As String, _
ByVal lpReturnedString As String, _
ByVal nSize As Integer, _
ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' This overload takes an Integer key so callers can pass 0 as a null pointer. The API then
    ''' returns every key name in the section, separated by null characters.
    ''' </summary>
    Declare Function GetPrivateProfileString Lib "kernel32" _
                        Alias "GetPrivateProfileStringA" _
(ByVal lpApplicationName As String, _
ByVal lpKeyName As Integer, _
ByVal lpDefault As String, _
ByVal lpReturnedString As String, _
ByVal nSize As Integer, _
ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Returns nonzero when the write succeeds and zero when it fails.
    ''' </summary>
    Declare Function WritePrivateProfileString Lib "kernel32" _
                        Alias "WritePrivateProfileStringA" _
(ByVal lpApplicationName As String, _
ByVal lpKeyName As String, _
ByVal lpString As String, _
ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Integer parameters let callers pass 0 as null: a 0 key deletes the whole section, and a 0
    ''' value deletes just that key.
    ''' </summary>
    Declare Function WritePrivateProfileString Lib "kernel32" _
                        Alias "WritePrivateProfileStringA" _
(ByVal lpApplicationName As String, _
ByVal lpKeyName As Integer, _
ByVal lpString As Integer, _
ByVal lpFileName As String) As Integer


    Public gb_SessionTimeOutFlag As Boolean = False

    ''' <summary>
    ''' The Root variant resolves its icon relative to the current folder. The next string adds
    ''' "../" for pages one folder deeper.
    ''' </summary>
    Public gs_SecurityPermissionMessageRoot As String = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:420px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""imagescss/AlertIcons/info.png"");'><center>You do not have permission to access this page<br>Please contact your System Administrator.<br></center></div>"
    Public gs_SecurityPermissionMessage As String = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:420px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""../imagescss/AlertIcons/info.png"");'><center>You do not have permission to access this page<br>Please contact your System Administrator.<br></center></div>"
    Public gs_NoRecordMessage As String = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:420px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""../imagescss/AlertIcons/info.png"");'><center>There are no records for this module.<br></center></div>"
    ''' <summary>
    ''' The product name is joined in once, when the module's fields are initialised. Later changes
    ''' to gs_ProdFlavorFullName do not change this text.
    ''' </summary>
    Public gs_ProdFlavorPermissionMessage As String = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:420px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""../imagescss/AlertIcons/info.png"");'><center>This feature is not available in ArchiOffice" + TimeLockRegLic.gs_ProdFlavorFullName + "<br></center></div>"

    '----------------------------- NumberFormat/CurrencyFormat ---------------------------------
    Public gs_NumberFormat As String = "", gs_CurrencyFormat As String = "", gs_decChar As String = "", gs_decGroupSep As String = "", gs_decCurrSym As String = ""
    '----------------------------- Date ,DateTime & Decimal separator --------------------------------
    Public gs_DecimalSeperator As String = "", gs_DateSeparator As String = "", gs_dateFormat As String = "", gs_TimeSeparator As String = ""

    Public gs_ProductMode As String = "ArchiOffice"

    ''' <summary>
    ''' Both addresses point to plain text files, and callers can overwrite them at run time.
    ''' </summary>
    Public gs_PatchUpdateURL As String = "http://updates.example/UserService/AO2016Updates.txt"
    Public gc_NewsURL As String = "http://updates.example/userservice/ao2016_news.txt"

End Module
