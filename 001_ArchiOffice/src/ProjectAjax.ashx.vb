Imports System.Web
Imports System.Web.Services
Imports System.Web.SessionState
Imports System.IO
Imports System.Web.HttpContext

''' <summary>
''' Answers AJAX calls chosen by query-string values, and implements IRequiresSessionState because
''' each branch reads the session ("pid" or "cnGlobl").
''' </summary>
Public Class ProjectAjax
    Implements Web.IHttpHandler, Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' The three checks are separate Ifs, not ElseIf, so a request that matches more than one runs
    ''' each of them and their outputs are written one after another into the same response.
    ''' </summary>
    Sub ProcessRequest(ByVal context As Web.HttpContext) Implements Web.IHttpHandler.ProcessRequest
        If (context.Request.QueryString("LaungFunction") = "CheckProjectDuplicate") Then
            CheckProjectDuplicate(context)
        End If
        If (context.Request.QueryString("PrefTypeFunction") = "ChangePrefTypeImage") Then
            ChangePrefTypeImage(context)
        End If
        If (context.Request.QueryString("LaungFunction") = "CheckDocIsAvailable") Then
            Dim file As String = context.Request.QueryString("FileLocation")
            ' Only a file inside the session project's document folder is looked for.
            Dim folder As String = Document.get_DocumentPath(context.Session("pid") & "", DocumentType.Project)
            ' GetFullPath resolves "..", so a path such as folder/../other.doc resolves outside
            ' the folder prefix and gives "false". An empty folder path also gives "false", as
            ' does a file that does not exist.
            If (folder = "" OrElse IO.File.Exists(file) = False OrElse
                Not IO.Path.GetFullPath(file.Replace("\", "/")).StartsWith(IO.Path.GetFullPath(folder.Replace("\", "/")), StringComparison.OrdinalIgnoreCase)) Then
                context.Response.Write("false")
                Return
            Else
                context.Response.Write("true")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes nothing when both values are valid and unused, so an empty response means both checks
    ''' passed.
    ''' </summary>
    Protected Sub CheckProjectDuplicate(ByVal context As Web.HttpContext)
        Dim projectNumber As String = context.Request.Form("pnum")
        Dim projectName As String = context.Request.Form("pname")
        Dim restricted() = {"\", "/", "?", "*", ":", "<", ">"}
        ' "undefined" is treated the same as an empty field, and that value's checks are skipped.
        If (projectNumber <> "" AndAlso projectNumber <> "undefined") Then
            For Each letter As Char In projectNumber.ToCharArray
                ' The period test does not depend on the letter, so "A12." is rejected on the
                ' first character, while "A/1" is rejected only when the loop reaches "/".
                If restricted.Contains(letter) OrElse projectNumber.EndsWith(".") Then
                    context.Response.write("The Project Number cannot contain restricted characters\n" _
                                            & " Such as '/?*:<>\' \n" _
                                            & " or end with a space or period")
                    Return
                End If
            Next
            ' The trimmed value has its quotes doubled (O'Brien becomes O''Brien) before the
            ' count; a count of 1 or more means the number is taken.
            If CInt(gf_ExecuteQueryScalar("SELECT COUNT(project_id) FROM project WHERE project_number='" _
                                     & projectNumber.Trim.Replace("'", "''") & "'", Web.HttpContext.Current.Session("cnGlobl"))) >= 1 Then
                context.Response.write("This Project Number already exists")
            End If
        End If
        ' The duplicate-number branch does not return, so the name checks still run and a second
        ' message can follow the first.
        If (projectName <> "" AndAlso projectName <> "undefined") Then
            For Each letter As Char In projectName.ToCharArray
                If restricted.Contains(letter) OrElse projectName.EndsWith(".") Then
                    context.Response.write("The Project Name cannot contain restricted characters\n" _
                                            & " Such as '/?*:<>\' \n" _
                                            & " or end with a space or period")
                    Return
                End If
            Next
            If CInt(gf_ExecuteQueryScalar("SELECT COUNT(project_id) FROM project WHERE project_name='" _
                                     & projectName.Trim.Replace("'", "''") & "'", context.Session("cnGlobl"))) >= 1 Then
                context.Response.write("This Project Name already exists")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The posted prefTypeId must be present, since Trim is called on it. The scalar result
    ''' replaces the SQL text in the same variable and is written only when it is non-empty.
    ''' </summary>
    Protected Sub ChangePrefTypeImage(ByVal context As Web.HttpContext)
        Dim prefTypeId As String = context.Request.Form("prefTypeId")
        Dim strSql As String = "SELECT clc_image_scaled FROM pref_document_type WHERE pref_document_Type_id='" & prefTypeId.Trim.Replace("'", "''") & "'"
        strSql = gf_ExecuteQueryScalar(strSql, Web.HttpContext.Current.Session("cnGlobl"))
        If (strSql <> "") Then
            context.Response.write(strSql)
        End If
    End Sub

    ''' <summary>
    ''' False means the handler instance is not reused for other requests.
    ''' </summary>
    ReadOnly Property IsReusable() As Boolean Implements Web.IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
