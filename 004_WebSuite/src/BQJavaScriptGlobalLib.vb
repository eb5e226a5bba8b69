' Builds client-side JavaScript and HTML as strings on the server and sends them to the browser
' for the current request. Confirm, ConfirmWithactionScript and OpenModalWindow find the running
' Page through HttpContext.Current.CurrentHandler and register their script under a fixed key, so
' each one emits at most once per request. ScrollElementIntoView registers its script through a
' page that is passed in. ShowWaitPanel and HideWaitPanel instead write straight into the response
' stream and are used as a pair around a long-running step.
Option Strict On
Option Explicit On 

Imports System.Text
Imports System.Web
Imports System.Resources

Public Class BQJavaScriptGlobalLib


    ''' <summary>
    ''' Method to show confirm box and submit page 
    ''' </summary>
    ''' <param name="pMessage">string value for Alert message to show</param>
    ''' <param name="hiddenField_name">hidden field name of that page on which confirm(YES/NO) will set</param>
    Public Shared Function Confirm(ByVal pMessage As String, ByVal hiddenField_name As String) As Boolean
        Dim cleanMessage As String = RemoveSingleQuotes(pMessage)
        Dim sb As New StringBuilder
        ' The field name is encoded for two contexts: HTML-encoded in the input's name attribute,
        ' and JavaScript-encoded in the document.forms[0]['...'] lookup, so quotes in the name
        ' break neither.
        Dim fieldNameScript As String = HttpUtility.JavaScriptStringEncode(hiddenField_name)
        ' The hidden input starts at '0', so the server reads 0 if the script never runs.
        sb.Append("<INPUT type=hidden value='0' name='" + HttpUtility.HtmlEncode(hiddenField_name) + "'>")
        sb.Append("<script language=javascript>")
        ' JavaScriptStringEncode escapes double quotes and backslashes, so the message can be
        ' wrapped in double quotes as the literal passed to confirm().
        sb.Append(" if(confirm( """ + HttpUtility.JavaScriptStringEncode(pMessage) + """ ))")
        sb.Append(" { ")
        ' Only OK sets the field to '1' and posts the first form on the page. Cancel resets it to
        ' '0' and does not post, so the hidden field must belong to forms[0].
        sb.Append("document.forms[0]['" + fieldNameScript + "'].value='1';document.forms[0].submit(); }")
        sb.Append(" else { ")
        sb.Append("document.forms[0]['" + fieldNameScript + "'].value='0'; }")
        sb.Append("</script>")

        Dim cp As Web.UI.Page
        ' Must run while a Page handles the request: CType throws for a handler that is not a
        ' Page, and a missing handler gives Nothing, so nothing is registered.
        cp = CType(HttpContext.Current.CurrentHandler, Web.UI.Page)
        ' Because the key "Confirm" is fixed, only the first call in a request registers; a later
        ' call with another message is dropped.
        If Not cp Is Nothing AndAlso Not cp.ClientScript.IsClientScriptBlockRegistered("Confirm") Then
            cp.ClientScript.RegisterClientScriptBlock(GetType(BQJavaScriptGlobalLib), "Confirm", sb.ToString)
        End If
    End Function
    ''' <summary>
    ''' Method to show confirm box and submit page 
    ''' </summary>
    ''' <param name="pMessage">string value for Alert message to show</param>
    ''' <param name="actionScript">script to run in case of Yes</param>
    Public Shared Function ConfirmWithactionScript(ByVal pMessage As String, ByVal actionScript As String) As Boolean
        Dim cleanMessage As String = RemoveSingleQuotes(pMessage)
        Dim sb As New StringBuilder
        sb.Append("<script language=javascript>")
        sb.Append(" if(confirm( """ + HttpUtility.JavaScriptStringEncode(pMessage) + """ ))")
        sb.Append(" { ")
        ' actionScript is inserted as JavaScript text and runs only when OK is chosen; the else
        ' branch is empty, so Cancel does nothing.
        sb.Append(actionScript + "; }")
        sb.Append(" else { ")
        sb.Append(" }")
        sb.Append("</script>")

        Dim cp As Web.UI.Page
        cp = CType(HttpContext.Current.CurrentHandler, Web.UI.Page)
        ' This uses its own key, so it can appear on the same page as Confirm, but still only once
        ' per request.
        If Not cp Is Nothing AndAlso Not cp.ClientScript.IsClientScriptBlockRegistered("ConfirmWithActionScript") Then
            cp.ClientScript.RegisterClientScriptBlock(GetType(BQJavaScriptGlobalLib), "ConfirmWithActionScript", sb.ToString)
        End If
    End Function

    ''' <summary>
    ''' Method to remove the single quotes present in javascript message
    ''' </summary>
    ''' <param name="pStringWithQuotes">String containing single quotes</param>
    ''' <returns>Clean string, without single quotes</returns>
    ''' <remarks>
    ''' Modified Regular Expression so as to match MIS Report Title
    ''' </remarks>
    Public Shared Function RemoveSingleQuotes(ByVal pStringWithQuotes As String) As String
        ' This matches a quote that has a word character, whitespace, a listed symbol or
        ' another quote (or the start of the string) before it and a non-quote (or the end of
        ' the string) after it. For example, "it's ok" matches "t's", which becomes "t\'s".
        Dim theregExp As New System.Text.RegularExpressions.Regex("(^'|\w'|\s'|!'|@'|#'|\$'|%'|\^'|&'|\*'|\('|\)'|\-'|\+'|='|:'|;'|""'|,'|<'|\.'|>'|/'|\?'|\['|\]'|\{'|\}'|'')([^\']|$)")
        ' Matches are collected once from the original string, so the replacements made in the
        ' loop never create new matches.
        Dim themacths As System.Text.RegularExpressions.MatchCollection = theregExp.Matches(pStringWithQuotes)
        For index As Integer = 0 To themacths.Count - 1
            ' String.Replace changes every occurrence of the matched text, not only the matched
            ' position. For "it's o'k" the matches "t's" and "o'k" become "t\'s" and "o\'k". Null
            ' input makes Regex.Matches throw.
            pStringWithQuotes = pStringWithQuotes.Replace(themacths(index).Value, themacths(index).Value.Replace("'", "\'"))
        Next
        Return pStringWithQuotes
    End Function

    ''' <summary>
    ''' Emits a startup script that centres a pWidth by pHeight pixel window over the browser's
    ''' content area and opens pPage in it, preferring showModalDialog and falling back to
    ''' window.open. Both sizes are written into the script as number literals, and pWidth is also
    ''' parsed with CDbl, so both must be numeric strings.
    ''' </summary>
    Public Shared Sub OpenModalWindow(ByVal pPage As String, ByVal pWidth As String, ByVal pHeight As String)
        Dim _Dial As String
        Dim _Windows As String
        Dim _DialString As String
        Dim _Page As String = HttpUtility.JavaScriptStringEncode(pPage)
        Dim _JavaScript As New System.Text.StringBuilder
        'Start of html ,,<script>
        _JavaScript.Append("<script type=""text/javascript"" language=""javascript"">" & vbNewLine)
        'Assign Variable for height and width
        _JavaScript.Append("var pWidth  = " & pWidth & ";" & vbNewLine)
        _JavaScript.Append("var pHeight = " & pHeight & ";" & vbNewLine)

        '--------------------------Calculation of Center Scree------------------
        _JavaScript.Append("var theWidth;" & vbNewLine)
        _JavaScript.Append("var theHeight;" & vbNewLine)
        _JavaScript.Append("//Client Width" & vbNewLine)
        ' Viewport size comes from the first source the browser offers: window.innerWidth, then
        ' documentElement.clientWidth, then body.clientWidth.
        _JavaScript.Append("if (window.innerWidth) " & vbNewLine)
        _JavaScript.Append("theWidth = window.innerWidth;" & vbNewLine)
        _JavaScript.Append("else if (document.documentElement && document.documentElement.clientWidth)" & vbNewLine)
        _JavaScript.Append("theWidth = document.documentElement.clientWidth;" & vbNewLine)
        _JavaScript.Append("else if (document.body) " & vbNewLine)
        _JavaScript.Append("theWidth = document.body.clientWidth;" & vbNewLine)


        '//Client Hight
        _JavaScript.Append("//Client Height" & vbNewLine)
        _JavaScript.Append("if (window.innerHeight) " & vbNewLine)
        _JavaScript.Append("theHeight = window.innerHeight;" & vbNewLine)
        _JavaScript.Append("else if (document.documentElement && document.documentElement.clientHeight)" & vbNewLine)
        _JavaScript.Append("theHeight = document.documentElement.clientHeight;" & vbNewLine)
        _JavaScript.Append("else if (document.body) " & vbNewLine)
        _JavaScript.Append("theHeight = document.body.clientHeight;" & vbNewLine)

        _JavaScript.Append("var originX, originY;" & vbNewLine)
        ' Where innerHeight exists, the content area's screen origin is the window position plus
        ' the frame size (outer minus inner); otherwise screenLeft and screenTop are used.
        _JavaScript.Append("if (window.innerHeight) {" & vbNewLine)
        '    //new approach for both Chrome and FF
        _JavaScript.Append("originX = screenX + (window.outerWidth - window.innerWidth);" & vbNewLine)
        _JavaScript.Append("originY = screenY + (window.outerHeight - window.innerHeight);" & vbNewLine)
        _JavaScript.Append("}" & vbNewLine)
        _JavaScript.Append("else {" & vbNewLine)
        _JavaScript.Append("originX = screenLeft;" & vbNewLine)
        _JavaScript.Append("originY = screenTop;" & vbNewLine)
        _JavaScript.Append(" }" & vbNewLine)

        _JavaScript.Append("var X = theWidth / 2;" & vbNewLine)
        _JavaScript.Append("var Y = theHeight / 2;" & vbNewLine)

        ' Worked example: pWidth 400, pHeight 300, a 1000 by 800 viewport and origin (0, 0) give X
        ' 500 and Y 400, so calcTop = 400 - 150 = 250 and calcLeft = 500 - 200 = 300. parseInt
        ' drops fractions from odd sizes.
        _JavaScript.Append("var calcTop= parseInt(originY + (Y - (pHeight / 2)));" & vbNewLine)
        _JavaScript.Append("var calcLeft= parseInt(originX + (X - (pWidth / 2)));" & vbNewLine)
        '------------------------------------------------------------------------

        _Dial = ""
        _Dial = "dialogHeight:" & pHeight & "px;"
        _Dial += "dialogWidth:" & pWidth & "px;"
        ' The single quotes close and reopen the JavaScript string literal that this feature text
        ' is emitted into, so calcTop and calcLeft are joined in the browser at run time, not on
        ' the server.
        _Dial += "dialogTop:' + calcTop + 'px;"
        _Dial += "dialogLeft:' + calcLeft + 'px;"

        '------------------code by checkPowerPoint1 for Browser Specification
        _DialString = ""
        _DialString = "dialogHeight:" & pHeight & "px;"
        ' This variant adds 50 pixels to the width (400 becomes 450) and writes top and left
        ' without a px unit.
        _DialString += "dialogWidth:" & (CDbl(pWidth) + 50).ToString() & "px;"
        _DialString += "dialogTop:' + calcTop + ';"
        _DialString += "dialogLeft:' + calcLeft + ';"

        _Windows = ""
        _Windows = "height=" & pHeight & "px,"
        _Windows += "width=" & pWidth & "px,"
        _Windows += "top=' + calcTop + ',"
        _Windows += "left=' + calcLeft + ',"
        _Windows += "toolbar=no,"
        _Windows += "directories=no,"
        _Windows += "status=no,"
        _Windows += "menubar=no,"
        _Windows += "scrollbars=no,"
        _Windows += "modal=yes"


        ' When showModalDialog exists, MSIE gets _Dial, the firefox and chrome userAgent tests get
        ' _DialString, and other browsers use window.open; without showModalDialog, window.open is
        ' used.
        _JavaScript.Append("if (window.showModalDialog) " & vbNewLine)
        _JavaScript.Append("{" & vbNewLine)
        _JavaScript.Append("if (navigator.userAgent.indexOf('MSIE') != -1) " & vbNewLine)
        _JavaScript.Append("{" & vbNewLine)
        _JavaScript.Append("window.showModalDialog('" & _Page & "',"""", '" & _Dial & "')" & vbNewLine)
        _JavaScript.Append("}" & vbNewLine)
        _JavaScript.Append("else if (navigator.userAgent.indexOf('firefox') != -1) " & vbNewLine)
        _JavaScript.Append("{" & vbNewLine)
        _JavaScript.Append("window.showModalDialog('" & _Page & "',"""", '" & _DialString & "')" & vbNewLine)
        _JavaScript.Append("}" & vbNewLine)
        _JavaScript.Append("else if (navigator.userAgent.toLowerCase().indexOf('chrome') > -1) " & vbNewLine)
        _JavaScript.Append("{" & vbNewLine)
        _JavaScript.Append("window.showModalDialog('" & _Page & "',"""", '" & _DialString & "')" & vbNewLine)
        _JavaScript.Append("}" & vbNewLine)
        _JavaScript.Append("else" & vbNewLine)
        _JavaScript.Append("{" & vbNewLine)
        _JavaScript.Append("window.open('" & _Page & "',"""",'" & _Windows & "')" & vbNewLine)
        _JavaScript.Append("}" & vbNewLine)
        _JavaScript.Append("}" & vbNewLine)
        _JavaScript.Append("else" & vbNewLine)
        _JavaScript.Append("{" & vbNewLine)
        _JavaScript.Append("window.open('" & _Page & "',"""",'" & _Windows & "')" & vbNewLine)
        _JavaScript.Append("}" & vbNewLine)
        _JavaScript.Append("</script>" & vbNewLine)
        'End of html ,,<script>

        Dim cp As Web.UI.Page
        cp = CType(HttpContext.Current.CurrentHandler, Web.UI.Page)
        ' It is registered as a startup script, so it runs after the form markup is rendered. The
        ' fixed key "ModalWindow" lets only the first call per request open a window.
        If Not cp Is Nothing AndAlso Not cp.ClientScript.IsStartupScriptRegistered("ModalWindow") Then
            cp.ClientScript.RegisterStartupScript(GetType(BQJavaScriptGlobalLib), "ModalWindow", _JavaScript.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Method to Focus on a textbox on a particular webpage
    ''' </summary>
    ''' <param name="pClientID">
    ''' Unique Id of the Textbox
    ''' </param>
    Public Shared Sub ScrollElementIntoView(ByVal pClientID As String, ByVal pPage As System.Web.UI.Page)
        ' The key "CtrlFocus" allows one element per request. Assigning window.onload replaces any
        ' handler set earlier through that property, and an id with no matching element is skipped
        ' by the null check.
        pPage.RegisterClientScriptBlock("CtrlFocus", "<script> " & vbCrLf & vbCrLf & _
                                               " function ScrollView()" & vbCrLf & vbCrLf & _
                                               " {" & vbCrLf & _
                                               " var el = document.getElementById('" & HttpUtility.JavaScriptStringEncode(pClientID) & "')" & vbCrLf & _
                                               " if (el != null)" & vbCrLf & _
                                               " { " & vbCrLf & _
                                               " el.scrollIntoView();" & vbCrLf & _
                                               " el.focus();" & vbCrLf & _
                                               " }" & vbCrLf & _
                                               " }" & vbCrLf & vbCrLf & _
                                               " window.onload = ScrollView;" & vbCrLf & vbCrLf & _
                                               " </script>")
    End Sub

    ''' <summary>
    ''' Method to show the waiting panel as overlay on the current webpage
    ''' </summary>
    ''' <param name="pTextToDiaplay">String containing the Text to be displayed</param>
    Public Shared Sub ShowWaitPanel(ByVal pTextToDiaplay As String)
        ' Writes straight into the response at the current point of output, outside the page's
        ' control tree, so the panel appears wherever rendering has reached.
        HttpContext.Current.Response.Write(
        "<div id='divProcessing'  style='z-index: 5; left: 30%; visibility: visible; position: absolute;top: 5%; background-color: #666;'>")
        HttpContext.Current.Response.Write(
            "<table bordercolor='#999999' height='100' cellspacing='0' cellpadding='0' width='300' bgcolor='#FFFFFF' border='0'>")
        HttpContext.Current.Response.Write("<tr>")
        HttpContext.Current.Response.Write(
            "<td valign='middle' align='center' width='100%' bgcolor='#FFFFFF' height='100%'>")
        HttpContext.Current.Response.Write("<br>")
        HttpContext.Current.Response.Write("<br>")
        HttpContext.Current.Response.Write("<img src='../Theme/CustomImages/loding.gif' align='middle'>")
        HttpContext.Current.Response.Write("<br>")
        HttpContext.Current.Response.Write("<font face='Lucida Grande, Verdana, Arial, sans-serif' color='#999999' size='2'><b>" & HttpUtility.HtmlEncode(pTextToDiaplay) & "</b></font>")
        HttpContext.Current.Response.Write("<br>")
        HttpContext.Current.Response.Write("<br>")
        HttpContext.Current.Response.Write("</td>")
        HttpContext.Current.Response.Write("</tr>")
        HttpContext.Current.Response.Write("</table>")
        HttpContext.Current.Response.Write("</div>")
        HttpContext.Current.Response.Write("<script> ")
        HttpContext.Current.Response.Write(
            " var mydiv = document.getElementById('divProcessing'); ")
        HttpContext.Current.Response.Write("</script>")
        HttpContext.Current.Response.Write("<script language=javascript>")
        HttpContext.Current.Response.Write("function ShowProcessingDiv() ")
        HttpContext.Current.Response.Write("{ ")
        HttpContext.Current.Response.Write(" mydiv.style.visibility = 'visible'; ")
        HttpContext.Current.Response.Write("}")
        HttpContext.Current.Response.Write("ShowProcessingDiv(); ")
        HttpContext.Current.Response.Write("</script>")
        ' Flush sends the panel to the browser at once, so it shows while the server keeps working
        ' on the request.
        HttpContext.Current.Response.Flush()
    End Sub

    ''' <summary>
    ''' Method to hide the waiting panel overlay 
    ''' </summary>
    Public Shared Sub HideWaitPanel()
        ' Relies on ShowWaitPanel having written divProcessing earlier in this response; otherwise
        ' getElementById returns null and the script fails. There is no Flush, so this script goes
        ' out with the rest of the response.
        HttpContext.Current.Response.Write("<script language='javascript'>")
        HttpContext.Current.Response.Write(" document.getElementById('divProcessing').style.visibility = 'hidden';")
        HttpContext.Current.Response.Write("</script>")
    End Sub
End Class
