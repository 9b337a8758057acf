Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Text

Public Class Alert

    ''' --- Alert by JavaScript


    Public Shared Sub Show(ByVal pMessage As String)


        Dim sb As New System.Text.StringBuilder()
        Dim cleanMessage As String = String.Empty
        Dim key As String = String.Empty

        cleanMessage = HttpUtility.JavaScriptStringEncode(pMessage) ' Encode single quote through 'JavaScriptStringEncode'
        ' The GUID makes the key unique on every call, so two alerts raised in the same request
        ' are both registered instead of the second being dropped as a duplicate key.
        key = "Javascript_Alert_" & System.Guid.NewGuid.ToString

        sb.Append("alert('" & cleanMessage & "');")

        ' The page comes from the handler of the current request, so this only works while a Page
        ' is processing the request.
        Dim page As Page = CType(HttpContext.Current.Handler, Page)

        If page IsNot Nothing AndAlso Not page.ClientScript.IsStartupScriptRegistered(key) Then
            Dim _cSM As ScriptManager = ScriptManager.GetCurrent(page)

            ' With a ScriptManager on the page, registering through it also sends the script in
            ' partial (async) postback responses; ClientScript output only appears on a full page
            ' render.
            If _cSM Is Nothing Then
                page.ClientScript.RegisterStartupScript(page.[GetType](), key, sb.ToString(), True)
            Else
                ScriptManager.RegisterClientScriptBlock(page, page.[GetType](), key, sb.ToString(), True)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Escapes rather than removes quotes: a quote preceded by a word character, whitespace, one of
    ''' the listed symbols or another quote, and followed by a non-quote character, gets a
    ''' backslash. "it's" becomes "it\'s". A quote at the very start or end of the string is left
    ''' alone, because the pattern needs a character on each side.
    ''' </summary>
    Public Shared Function RemoveSingleQuotes(ByVal pStringWithQuotes As String) As String

        Dim sQuoteReg As New Text.RegularExpressions.Regex("(\w'|\s'|!'|@'|#'|\$'|%'|\^'|&'|\*'|\('|\)'|\-'|\+'|='|:'|;'|""'|,'|<'|\.'|>'|/'|\?'|\['|\]'|\{'|\}'|'')[^\']")
        Dim sQuoteMatches As Text.RegularExpressions.MatchCollection = sQuoteReg.Matches(pStringWithQuotes)
        Dim i As Integer
        For i = 0 To sQuoteMatches.Count - 1
            ' String.Replace rewrites every occurrence of the matched text in the whole string,
            ' not just the matched position. When a later match repeats an earlier one's text, it
            ' is already escaped and the replace finds nothing.
            pStringWithQuotes = pStringWithQuotes.Replace(sQuoteMatches(i).Value, sQuoteMatches(i).Value.Replace("'", "\'"))
        Next
        Return pStringWithQuotes

    End Function


    ''' --- Alert by jQueryUI (jquery-ui.js)

    Public Shared Sub ShowDialog(ByVal pMessage As String,
                                 Optional ByVal AlterBlockName As String = "alertDialog")

        ' sb holds a ShowMessage function definition that builds a jQuery UI dialog; the call that
        ' passes the message is registered separately below.
        Dim sb As New System.Text.StringBuilder()
        Dim sbScript As New System.Text.StringBuilder()
        Dim cleanMessage As String = String.Empty
        Dim key As String = String.Empty

        cleanMessage = HttpUtility.JavaScriptStringEncode(pMessage)
        cleanMessage = cleanMessage.Replace("\\n".ToCharArray(), "<br>")

        sb.Append("function ShowMessage(pMessage){ ")
        ' The message is concatenated into the markup of a div and handed to jQuery, so it is
        ' parsed as HTML rather than shown as plain text.
        sb.Append(" $(""<div> <br/>"" + pMessage + ""</div>"").dialog({" & vbCrLf)
        sb.Append(" title: ""Alert""," & vbCrLf)
        sb.Append(" modal: true," & vbCrLf)
        sb.Append(" width: 450," & vbCrLf)
        sb.Append(" height: 300," & vbCrLf)
        sb.Append(" position: [""top"",""top""]," & vbCrLf)
        ' The single OK button only closes the dialog; no value is sent back to the server.
        sb.Append(" buttons: { OK: function () { $(this).dialog(""close""); } }" & vbCrLf)
        sb.Append("});" & vbCrLf)
        sb.Append("}" & vbCrLf)

        sbScript.Append("function ShowMessage(pMessage){ ")
        sbScript.Append("}")

        ' TryCast gives Nothing when the handler is not a Page, and then nothing is registered.
        Dim page As Page = TryCast(HttpContext.Current.Handler, Page)
        If page IsNot Nothing Then
            ' Both keys get a new GUID, so every call adds its own copy of the same ShowMessage
            ' definition plus its own call; the identical copies simply redefine the function.
            Dim blockKey As String = "Alert_Definition_" & System.Guid.NewGuid.ToString
            Dim callKey As String = "Alert_Call_" & System.Guid.NewGuid.ToString
            Dim scriptManager As ScriptManager = ScriptManager.GetCurrent(page)

            ' The definition goes in as a client script block, which ASP.NET renders near the
            ' start of the form, ahead of startup scripts, so ShowMessage exists before the call
            ' runs.
            If Not page.ClientScript.IsClientScriptBlockRegistered(blockKey) Then

                If scriptManager Is Nothing Then
                    page.ClientScript.RegisterClientScriptBlock(page.[GetType](), blockKey, sb.ToString(), True)
                Else
                    ScriptManager.RegisterClientScriptBlock(page, page.[GetType](), blockKey, sb.ToString(), True)
                End If
            End If

            If Not page.ClientScript.IsStartupScriptRegistered(callKey) Then
                If scriptManager Is Nothing Then
                    page.ClientScript.RegisterStartupScript(page.[GetType](), callKey, "ShowMessage('" & cleanMessage & "');", True)
                Else
                    ScriptManager.RegisterClientScriptBlock(page, page.[GetType](), callKey, "ShowMessage('" & cleanMessage & "');", True)
                End If
            End If
        End If
    End Sub


End Class


Public Class JS

    ''' <summary>
    ''' Writes a hidden input holding 0 and a script that shows a confirm box. On OK it sets the
    ''' input to 1 and submits the first form, so the next postback carries the user's answer in
    ''' that field. On Cancel the field stays 0 and no postback happens.
    ''' </summary>
    Public Shared Function Confirm(ByVal pMessage As String, hiddenField_name As String) As Boolean

        Dim cleanMessage As String = EncodeConfirmMessage(pMessage)
        ' The same field name goes into two contexts. It is JavaScript-encoded for the form lookup
        ' in the script and HTML-attribute-encoded for the input's name.
        Dim fieldName As String = HttpUtility.JavaScriptStringEncode(hiddenField_name)
        Dim msg As New StringBuilder
        Dim cFound As Boolean

        msg.Append("<INPUT type=hidden value='0' name='" & HttpUtility.HtmlAttributeEncode(hiddenField_name) & "'/>")
        msg.Append("<script language=javascript>")
        ' The message sits inside double quotes here. The confirm runs from a 100 ms timer rather
        ' than inline while the markup is still being parsed.
        msg.Append("var delay=100; setTimeout(function(){ if(confirm( """ & cleanMessage & """ ))")
        msg.Append(" { ")
        ' document.forms[0] is used because a Web Forms page renders startup scripts and this
        ' hidden input inside its single server form.
        msg.Append("document.forms[0]['" & fieldName & "'].value='1';document.forms[0].submit(); }")
        msg.Append(" else { ")
        msg.Append("document.forms[0]['" & fieldName & "'].value='0'; }")
        msg.Append("},delay); </script>")

        Dim cPage As Page = CType(HttpContext.Current.CurrentHandler, Page)
        Dim strKEY As String = "Javascript_Confirm_" & System.Guid.NewGuid.ToString

        If (cPage IsNot Nothing) And Not cPage.ClientScript.IsStartupScriptRegistered(strKEY) Then
            ' This overload does not add script tags, which is why msg writes its own script
            ' element.
            cPage.ClientScript.RegisterStartupScript(cPage.[GetType](), strKEY, msg.ToString)
        End If

        Return cFound

    End Function


    ''' <summary>
    ''' Runs actionScript as written inside the OK branch; nothing happens on Cancel, and there is
    ''' no hidden field or delay.
    ''' </summary>
    Public Shared Function ConfirmWithActionScript(ByVal pMessage As String, actionScript As String) As Boolean

        Dim cleanMessage As String = EncodeConfirmMessage(pMessage)
        Dim msg As New StringBuilder
        Dim cFound As Boolean

        msg.Append("<script language=javascript>")

        msg.Append(" if(confirm( """ & cleanMessage & """ ))")
        msg.Append(" { ")
        msg.Append(actionScript & "; }")
        msg.Append(" else { ")
        msg.Append(" }")
        msg.Append("</script>")

        Dim cPage As Page = CType(HttpContext.Current.CurrentHandler, Page)
        Dim strKEY As String = "Javascript_Confirm_" & System.Guid.NewGuid.ToString

        If (cPage IsNot Nothing) And Not cPage.ClientScript.IsStartupScriptRegistered(strKEY) Then
            cPage.ClientScript.RegisterStartupScript(cPage.[GetType](), strKEY, msg.ToString)
        End If

        Return cFound

    End Function

    Public Shared Function RemoveSingleQuotes(ByVal pStringWithQuotes As String) As String

        Dim sQuoteReg As New Text.RegularExpressions.Regex("(\w'|\s'|!'|@'|#'|\$'|%'|\^'|&'|\*'|\('|\)'|\-'|\+'|='|:'|;'|""'|,'|<'|\.'|>'|/'|\?'|\['|\]'|\{'|\}'|'')[^\']")
        Dim sQuoteMatches As Text.RegularExpressions.MatchCollection = sQuoteReg.Matches(pStringWithQuotes)
        Dim i As Integer
        For i = 0 To sQuoteMatches.Count - 1
            pStringWithQuotes = pStringWithQuotes.Replace(sQuoteMatches(i).Value, sQuoteMatches(i).Value.Replace("'", "\'"))
        Next
        Return pStringWithQuotes

    End Function

    ''' <summary>
    ''' After encoding, a backslash-n typed as two literal characters has become \\n. Turning it
    ''' back into \n makes the confirm box show a line break. Example: a, \, n, b encodes to a\\nb,
    ''' is turned back into a\nb, and displays as two lines.
    ''' </summary>
    Private Shared Function EncodeConfirmMessage(ByVal pMessage As String) As String
        Dim encoded As String = HttpUtility.JavaScriptStringEncode(pMessage)
        Return encoded.Replace("\\n", "\n")
    End Function

    ''' <summary>
    ''' Builds a script that centres a pWidth by pHeight window over the browser viewport. Width and
    ''' height are inserted as unquoted JavaScript numbers, so they must be numeric text; CDbl below
    ''' throws if pWidth is not.
    ''' </summary>
    Public Shared Sub OpenModalWindow(ByVal pPage As String, ByVal pWidth As String, ByVal pHeight As String)

        Dim msg As New StringBuilder
        msg.Append("<script type=""text/javascript"" language=""javascript"">" & vbCrLf)
        msg.Append("var pWidth  = " & pWidth & ";" & vbCrLf)
        msg.Append("var pHeight = " & pHeight & ";" & vbCrLf)
        msg.Append("var theWidth;" & vbCrLf)
        msg.Append("var theHeight;" & vbCrLf)

        msg.Append("//Client Width" & vbCrLf)
        msg.Append("if (window.innerWidth) " & vbCrLf)
        msg.Append("theWidth = window.innerWidth;" & vbCrLf)
        msg.Append("else if (document.documentElement && document.documentElement.clientWidth)" & vbCrLf)
        msg.Append("theWidth = document.documentElement.clientWidth;" & vbCrLf)
        msg.Append("else if (document.body) " & vbCrLf)
        msg.Append("theWidth = document.body.clientWidth;" & vbCrLf)

        msg.Append("//Client Height" & vbCrLf)
        msg.Append("if (window.innerHeight) " & vbCrLf)
        msg.Append("theHeight = window.innerHeight;" & vbCrLf)
        msg.Append("else if (document.documentElement && document.documentElement.clientHeight)" & vbCrLf)
        msg.Append("theHeight = document.documentElement.clientHeight;" & vbCrLf)
        msg.Append("else if (document.body) " & vbCrLf)
        msg.Append("theHeight = document.body.clientHeight;" & vbCrLf)

        msg.Append("var originX, originY;" & vbCrLf)
        msg.Append("if (window.innerHeight) {" & vbCrLf)
        msg.Append("originX = screenX + (window.outerWidth - window.innerWidth);" & vbCrLf)
        msg.Append("originY = screenY + (window.outerHeight - window.innerHeight);" & vbCrLf)
        msg.Append("}" & vbCrLf)
        msg.Append("else {" & vbCrLf)
        msg.Append("originX = screenLeft;" & vbCrLf)
        msg.Append("originY = screenTop;" & vbCrLf)
        msg.Append(" }" & vbCrLf)

        ' Example: viewport 1000×800 at origin (0,0) with a 400×300 window gives calcLeft = 500 −
        ' 200 = 300 and calcTop = 400 − 150 = 250.
        msg.Append("var X = theWidth / 2;" & vbCrLf)
        msg.Append("var Y = theHeight / 2;" & vbCrLf)
        msg.Append("var calcTop= parseInt(originY + (Y - (pHeight / 2)));" & vbCrLf)
        msg.Append("var calcLeft= parseInt(originX + (X - (pWidth / 2)));" & vbCrLf)

        Dim DialogForIExplorer As String = ""
        DialogForIExplorer = "dialogHeight:" & pHeight & "px;"
        DialogForIExplorer &= "dialogWidth:" & pWidth & "px;"
        ' The ' + calcTop + ' pieces close the surrounding single-quoted literal, so the
        ' browser-computed position is concatenated into the option string at run time.
        DialogForIExplorer &= "dialogTop:' + calcTop + 'px;"
        DialogForIExplorer &= "dialogLeft:' + calcLeft + 'px;"

        Dim DialogForOtherBrowsers As String = ""
        DialogForOtherBrowsers = "dialogHeight:" & pHeight & "px;"
        ' The dialog for non-IE browsers is built 50 px wider than requested, and its top and left
        ' values carry no px unit.
        DialogForOtherBrowsers &= "dialogWidth:" & (CDbl(pWidth) + 50).ToString & "px;"
        DialogForOtherBrowsers &= "dialogTop:' + calcTop + ';"
        DialogForOtherBrowsers &= "dialogLeft:' + calcLeft + ';"

        Dim DialogWindowOtherBrowsers As String = ""
        DialogWindowOtherBrowsers = "height=" & pHeight & "px,"
        DialogWindowOtherBrowsers &= "width=" & pWidth & "px,"
        DialogWindowOtherBrowsers &= "top=' + calcTop + ',"
        DialogWindowOtherBrowsers &= "left=' + calcLeft + ',"
        DialogWindowOtherBrowsers &= "toolbar=no,"
        DialogWindowOtherBrowsers &= "directories=no,"
        DialogWindowOtherBrowsers &= "status=no,"
        DialogWindowOtherBrowsers &= "menubar=no,"
        DialogWindowOtherBrowsers &= "scrollbars=no,"
        DialogWindowOtherBrowsers &= "modal=yes"

        ' showModalDialog is used when the browser has it: IE gets its own options, while Firefox
        ' and Chrome share the other set. Any other browser, or one without showModalDialog, falls
        ' back to window.open with a feature string.
        msg.Append("if (window.showModalDialog) " & vbCrLf)
        msg.Append("{" & vbCrLf)
        msg.Append("if (navigator.userAgent.indexOf('MSIE') != -1) " & vbCrLf)
        msg.Append("{" & vbCrLf)
        msg.Append("window.showModalDialog('" & pPage & "',"""", '" & DialogForIExplorer & "')" & vbCrLf)
        msg.Append("}" & vbCrLf)
        msg.Append("else if (navigator.userAgent.indexOf('Firefox') != -1) " & vbCrLf)
        msg.Append("{" & vbCrLf)
        msg.Append("window.showModalDialog('" & pPage & "',"""", '" & DialogForOtherBrowsers & "')" & vbCrLf)
        msg.Append("}" & vbCrLf)
        msg.Append("else if (navigator.userAgent.toLowerCase().indexOf('chrome') > -1) " & vbCrLf)
        msg.Append("{" & vbCrLf)
        msg.Append("window.showModalDialog('" & pPage & "',"""", '" & DialogForOtherBrowsers & "')" & vbCrLf)
        msg.Append("}" & vbCrLf)
        msg.Append("else" & vbCrLf)
        msg.Append("{" & vbCrLf)
        msg.Append("window.open('" & pPage & "',"""",'" & DialogWindowOtherBrowsers & "')" & vbCrLf)
        msg.Append("}" & vbCrLf)
        msg.Append("}" & vbCrLf)
        msg.Append("else" & vbCrLf)
        msg.Append("{" & vbCrLf)
        msg.Append("window.open('" & pPage & "',"""",'" & DialogWindowOtherBrowsers & "')" & vbCrLf)
        msg.Append("}" & vbCrLf)
        msg.Append("</script>" & vbCrLf)


        Dim cPage As Page = CType(HttpContext.Current.CurrentHandler, Page)

        ' The key is fixed, so only the first call in a request registers a window; later calls in
        ' the same request are ignored.
        If (cPage IsNot Nothing) And Not cPage.ClientScript.IsStartupScriptRegistered("ModalWindow") Then
            cPage.ClientScript.RegisterStartupScript(GetType(JS), "ModalWindow", msg.ToString)
        End If

    End Sub


    ''' <summary>
    ''' The element is looked up by pClientID on the client, scrolled into view and focused. The
    ''' fixed key means only the first call in a request takes effect. Assigning window.onload
    ''' replaces any onload handler set before it.
    ''' </summary>
    Public Shared Sub ScrollElementIntoView(ByVal pClientID As String, ByVal pPage As Page)

        Dim cPage As Page = CType(HttpContext.Current.CurrentHandler, Page)

        If (cPage IsNot Nothing) And Not cPage.ClientScript.IsClientScriptBlockRegistered("ScrollElementIntoView") Then
            cPage.ClientScript.RegisterClientScriptBlock(GetType(JS), "ScrollElementIntoView",
                                                         "<script> " & vbCrLf &
                                                         vbCrLf &
                                                         " function ScrollView()" & vbCrLf &
                                                         vbCrLf &
                                                         " {" & vbCrLf &
                                                         " var el = document.getElementById('" & pClientID & "')" & vbCrLf &
                                                         " if (el != null)" & vbCrLf &
                                                         " { " & vbCrLf &
                                                         " el.scrollIntoView();" & vbCrLf &
                                                         " el.focus();" & vbCrLf &
                                                         " }" & vbCrLf &
                                                         " }" & vbCrLf &
                                                         "" & vbCrLf &
                                                         " window.onload = ScrollView;" & vbCrLf &
                                                         "" & vbCrLf &
                                                         " </script>")
        End If


    End Sub

    ''' <summary>
    ''' Going through ScriptManager when one exists keeps the hidden field in partial-postback
    ''' responses as well as full renders.
    ''' </summary>
    Public Shared Sub RegisterHiddenField(ByVal pHiddenName As String, pHiddenFieldValue As String)

        Dim cPage As Page = CType(HttpContext.Current.CurrentHandler, Page)

        If cPage IsNot Nothing Then
            If ScriptManager.GetCurrent(cPage) Is Nothing Then
                cPage.ClientScript.RegisterHiddenField(pHiddenName, pHiddenFieldValue)
            Else
                ScriptManager.RegisterHiddenField(cPage, pHiddenName, pHiddenFieldValue)
            End If
        End If

    End Sub

End Class
