Imports System.Web
Imports System.Web.UI

''' <summary>
''' Server-side wrappers that emit calls to jAlert, jConfirm and jPrompt, so those functions must be
''' loaded on the client page.
''' </summary>
Public Class jQuery
 
    ''' <summary> Shows an ordinary Alert Dialog Box </summary> 
    ''' <exceptions cref="System.Web.HttpException"> 
    ''' The web page that has called this function is nested inside another page.<br /> 
    ''' </exceptions> 
    ''' <param name="pMessage">Message that needs to be displayed inside the Alert Dialog</param> 
    ''' <param name="pTitle">Title of the Alert Dialog</param> 
    Public Shared Sub Alert(ByVal pMessage As String, Optional ByVal pTitle As String = "Alert")
        Dim csName As String = String.Empty
        Dim jQueryScript As String = String.Empty
        ' Encode the text for use inside a JavaScript string literal. 
        pMessage = HttpUtility.JavaScriptStringEncode(pMessage)
        ' A new Guid on every call makes each key unique. Repeated calls therefore each register
        ' their own script, and the registered check never blocks one.
        csName = "jQuery_CustomAlert_" & Guid.NewGuid.ToString

        jQueryScript += String.Format("jAlert('{0}','{1}');", pMessage, HttpUtility.JavaScriptStringEncode(pTitle))

        ' The current handler must be a Page; any other handler makes this conversion throw.
        Dim cp As Page = HttpContext.Current.Handler
        If cp IsNot Nothing AndAlso Not cp.ClientScript.IsStartupScriptRegistered(csName) Then
            ' When a ScriptManager is present the script goes through it, so it also runs after
            ' partial postbacks. Otherwise it is a plain startup script.
            If ScriptManager.GetCurrent(cp) IsNot Nothing Then
                ScriptManager.RegisterClientScriptBlock(cp, cp.GetType(), csName, jQueryScript, True)
            Else
                cp.ClientScript.RegisterStartupScript(cp.GetType, csName, jQueryScript, True)
            End If
        End If
    End Sub

    ''' <summary> Shows a Confirm Dialog Box </summary> 
    ''' <exceptions cref="System.Web.HttpException"> 
    ''' The web page that has called this function is nested inside another page.<br /> 
    ''' </exceptions> 
    ''' <param name="pMessage">Message that needs to be displayed inside the Confirm Dialog</param> 
    ''' <param name="pTitle">Title of the Confirm Dialog</param> 
    ''' <param name="pClientActionScript">Client-side action to do if user clicks on the "OK" button</param> 
    Public Shared Sub Confirm(ByVal pMessage As String,
                              Optional ByVal pTitle As String = "Confirm Dialog",
                              Optional ByVal pClientActionScript As String = "")
        Dim csName As String = String.Empty
        Dim jQueryScript As String = String.Empty
        'Encode the text for use inside a JavaScript string literal. 
        pMessage = HttpUtility.JavaScriptStringEncode(pMessage)
        csName = "jQuery_CustomConfirmDialog_" & Guid.NewGuid.ToString

        ' pClientActionScript is inserted without encoding as a JavaScript expression, usually a
        ' callback, so it must be valid script.
        jQueryScript += String.Format("jConfirm('{0}','{1}',{2});", pMessage, HttpUtility.JavaScriptStringEncode(pTitle), pClientActionScript)

        Dim cp As Page = HttpContext.Current.Handler
        If cp IsNot Nothing AndAlso Not cp.ClientScript.IsStartupScriptRegistered(csName) Then
            If ScriptManager.GetCurrent(cp) IsNot Nothing Then
                ScriptManager.RegisterClientScriptBlock(cp, cp.GetType(), csName, jQueryScript, True)
            Else
                cp.ClientScript.RegisterStartupScript(cp.GetType, csName, jQueryScript, True)
            End If
        End If
    End Sub

    ''' <summary> Shows a Prompt Dialog Box </summary> 
    ''' <exceptions cref="System.Web.HttpException"> 
    ''' The web page that has called this function is nested inside another page.<br /> 
    ''' </exceptions> 
    ''' <param name="pMessage">Message that needs to be displayed inside the Prompt Dialog</param> 
    ''' <param name="pPrefilledValue">Value to pre-fill the Textbox</param> 
    ''' <param name="pTitle">Title of the Prompt Dialog</param> 
    ''' <param name="pClientActionScript">Client-side action to do if user clicks on the "OK" button</param> 
    Public Shared Sub Prompt(ByVal pMessage As String, Optional ByVal pPrefilledValue As String = "",
                             Optional ByVal pTitle As String = "Prompt Dialog",
                             Optional ByVal pClientActionScript As String = "")
        Dim csName As String = String.Empty
        Dim jQueryScript As String = String.Empty
        'Encode the text for use inside a JavaScript string literal. 
        pMessage = HttpUtility.JavaScriptStringEncode(pMessage)
        csName = "jQuery_CustomPromptDialog_" & Guid.NewGuid.ToString

        ' The message, prefill and title are encoded; the action argument is inserted as is, the
        ' same as in Confirm.
        jQueryScript += String.Format("jPrompt('{0}','{1}','{2}',{3});", pMessage, HttpUtility.JavaScriptStringEncode(pPrefilledValue), HttpUtility.JavaScriptStringEncode(pTitle), pClientActionScript)

        Dim cp As Page = HttpContext.Current.Handler
        If cp IsNot Nothing AndAlso Not cp.ClientScript.IsStartupScriptRegistered(csName) Then
            If ScriptManager.GetCurrent(cp) IsNot Nothing Then
                ScriptManager.RegisterClientScriptBlock(cp, cp.GetType(), csName, jQueryScript, True)
            Else
                cp.ClientScript.RegisterStartupScript(cp.GetType, csName, jQueryScript, True)
            End If
        End If
    End Sub

    ''' <summary> Replaces ' characters with \' inside a string </summary> 
    ''' <param name="pStringWithQuotes">String that has single quotes</param> 
    ''' <remarks>This is a helper method to the main message functions. We use \' instead of ' in jQuery alerts</remarks> 
    Public Shared Function RemoveSingleQuotes(ByVal pStringWithQuotes As String) As String
        ' A quote is escaped only when it follows a word character, a space or a listed symbol and
        ' some character other than a quote comes after it. A quote at the very end stays
        ' unescaped.
        Dim exp As New System.Text.RegularExpressions.Regex("(\w'|\s'|!'|@'|#'|\$'|%'|\^'|&'|\*'|\('|\)'|\-'|\+'|='|:'|;'|""'|,'|<'|\.'|>'|/'|\?'|\['|\]'|\{'|\}'|'')[^\']")
        Dim matchList As System.Text.RegularExpressions.MatchCollection = exp.Matches(pStringWithQuotes)
        For i As Integer = 0 To matchList.Count - 1
            ' String.Replace changes every occurrence of the matched text, not just the match at
            ' its position.
            pStringWithQuotes = pStringWithQuotes.Replace(matchList(i).Value, matchList(i).Value.Replace("'", "\'"))
        Next
        Return pStringWithQuotes
    End Function
End Class
