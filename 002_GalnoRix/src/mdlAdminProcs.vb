''' <summary>
''' The settings and message helpers that 002 calls and only 005 (ArchiOfficeAdmin) holds. 001's
''' modules share several of 005's names, so 002 reaches these through this module.
''' </summary>
Public Module mdlAdminProcs
    Public Function gf_GetSettings(ByRef AppName As String, ByRef KeyName As String, Optional ByVal pDefault As String = "", Optional ByVal pType As String = "String") As String
        Return ArchiOfficeAdmin.mdlGProc.gf_GetSettings(AppName, KeyName, pDefault, pType)
    End Function

    Public Function gf_CleanString(ByVal sInput As String) As String
        Return ArchiOfficeAdmin.mdlGProc.gf_CleanString(sInput)
    End Function

    Public Function gf_BuildHTMLErrMsg(ByVal pErrMessage As String, Optional ByVal pErrSuggestion As String = "", Optional ByVal pReturnPage As String = "") As String
        Return ArchiOfficeAdmin.mdlGProc.gf_BuildHTMLErrMsg(pErrMessage, pErrSuggestion, pReturnPage)
    End Function

    Public Function ff_GetSettings(ByVal AppName As String, ByVal KeyName As String, ByVal filename As String) As String
        Return ArchiOfficeAdmin.TimeLockRegLic.ff_GetSettings(AppName, KeyName, filename)
    End Function
End Module
