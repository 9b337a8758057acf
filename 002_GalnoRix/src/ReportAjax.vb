' Saves a posted report description to the report whose id is held in session, answering in plain
' text "true" or "false" when the operation query value is SAVEREPORTDESCRIPTION in any letter
' case.
Imports System.Web
Imports System.Web.SessionState

Public Class ReportAjax
    Implements System.Web.IHttpHandler, IRequiresSessionState

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest

        If context.Request.QueryString("operation").ToUpper = "SAVEREPORTDESCRIPTION" Then
            saveReportDescription(context)
        End If


    End Sub

    Protected Sub saveReportDescription(ByVal context As HttpContext)
        Try
            context.Response.ContentType = "text/plain"

            Dim r As New report
            r.description = context.Request.Form("txtDescription")

            ' The session value must parse as a Guid; a missing or malformed id throws, and the
            ' Catch answers "false".
            If r.Update_report(Guid.Parse(context.Session("Reports_report_id"))) Then
                context.Response.Write("true")
            Else
                context.Response.Write("false")
            End If

        Catch ex As Exception
            context.Response.Write("false")
        End Try


    End Sub

    ''' <summary>
    ''' False makes ASP.NET create a fresh handler instance for each request.
    ''' </summary>
    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property


End Class
