Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


Public Class Alert
    ''' <summary>
    ''' This function provides a uniform way to display an alert message on the screen
    ''' If string contains single quotes, Java will truncate the alert message.
    ''' Encoding the values as JavaScript string literals fixes this problem.
    ''' </summary>
    ''' <param name="DisplayMsginDiv">Set T/F to  display the message in a message containing Div button</param>
    ''' <param name="DisplayMsgDivPosition">TOP/MID/BOT</param>
    Public Shared Sub Show(ByVal pMessage As String, Optional ByVal AlterBlockName As String = "alert", Optional ByVal DisplayMsginDiv As Boolean = False, Optional ByVal DisplayMsgDivPosition As String = "MID", Optional ByVal AlertTitle As String = "Alert Panel")

        ' Encoding keeps quotes, backslashes and line breaks in the inputs from closing the
        ' single-quoted JavaScript literals built below. AlertTitle is used only by the modal
        ' branch and DisplayMsgDivPosition only by the Div branch.
        pMessage = HttpUtility.JavaScriptStringEncode(pMessage)
        AlertTitle = HttpUtility.JavaScriptStringEncode(AlertTitle)
        DisplayMsgDivPosition = HttpUtility.JavaScriptStringEncode(DisplayMsgDivPosition)

        Dim lPage As Page
        Dim lScript As String = ""
        Dim lScriptManager As ScriptManager

        ' The default path emits a call to BRINOMEXShowModalAlert with the title and message. With
        ' DisplayMsginDiv set, it calls gf_DisplayUpdateAddMessage with the message and position
        ' instead. The page must define the chosen function for anything to appear.
        If DisplayMsginDiv = False Then
            lScript = " <script language=javascript type=text/javascript> BRINOMEXShowModalAlert('" & AlertTitle & "','" & pMessage & "');</script> "
        Else
            lScript = " <script language=javascript> gf_DisplayUpdateAddMessage('" & pMessage & "','" & DisplayMsgDivPosition & "'); </script>"
        End If

        ' Outside a Page request, such as a generic handler, the cast yields Nothing and the
        ' method returns without emitting anything.
        lPage = TryCast(HttpContext.Current.Handler, Page)
        If lPage IsNot Nothing Then
            lScriptManager = ScriptManager.GetCurrent(lPage)
            If Not lPage.ClientScript.IsClientScriptBlockRegistered(AlterBlockName) Then
                ' Without a ScriptManager the block goes through ClientScript. With one,
                ' ScriptManager registration is used so the script also runs after partial-page
                ' postbacks. Both calls pass False because lScript already carries its own script
                ' tags.
                If lScriptManager Is Nothing Then
                    lPage.ClientScript.RegisterClientScriptBlock(lPage.GetType(), AlterBlockName, lScript, False)
                Else
                    ScriptManager.RegisterClientScriptBlock(lPage, lPage.GetType(), AlterBlockName, lScript, False)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' This function is used to add a single backward slash before a single quote is found the input string
    ''' </summary>
    Public Shared Function RemoveSingleQuotes(ByVal pStringWithQuotes As String) As String
        Dim lRegEx As Regex

        ' Matches a single quote plus the next non-quote character or the string end. The quote
        ' must sit at the string start or follow a word character, whitespace, one of the listed
        ' punctuation marks or another quote. For "it's" the match is "t's".
        lRegEx = New Regex("(^'|\w'|\s'|!'|@'|#'|\$'|%'|\^'|&'|\*'|\('|\)'|\-'|\+'|='|:'|;'|""'|,'|<'|\.'|>'|/'|\?'|\['|\]'|\{'|\}'|'')([^\']|$)")

        Dim lMatches As MatchCollection = lRegEx.Matches(pStringWithQuotes)

        ' Each match has its quotes prefixed with a backslash, and String.Replace then rewrites
        ' every occurrence of that matched text in the whole string. For "it's", "t's" becomes
        ' "t\'s" and the result is "it\'s".
        For i As Integer = 0 To lMatches.Count - 1
            pStringWithQuotes = pStringWithQuotes.Replace(lMatches(i).Value, lMatches(i).Value.Replace("'", "\'"))
        Next

        Return pStringWithQuotes
    End Function
    Public Shared Sub ShowDialog(ByVal pMessage As String, Optional ByVal AlterBlockName As String = "alertDialog")
        Dim lAlertJS As New Text.StringBuilder()
        Dim lAlertJSCall As Text.StringBuilder
        Dim lPage As Page

        lAlertJSCall = New Text.StringBuilder()
        pMessage = HttpUtility.JavaScriptStringEncode(pMessage)

        ' ShowMessage opens a modal jQuery UI dialog of 350 by 200 pixels. The message is added
        ' with createTextNode, so it shows as plain text rather than being parsed as HTML.
        lAlertJS.Append("function ShowMessage(pMessage){ ")
        lAlertJS.Append(" $(""<div> <br/></div>"").append(document.createTextNode(pMessage)).dialog({" & vbCrLf)
        lAlertJS.Append(" title: ""Alert""," & vbCrLf)
        lAlertJS.Append(" modal: true," & vbCrLf)
        lAlertJS.Append(" width: 350," & vbCrLf)
        lAlertJS.Append(" height: 200," & vbCrLf)
        lAlertJS.Append(" position: [""top"",""top""]," & vbCrLf)
        lAlertJS.Append(" buttons: { OK: function () { $(this).dialog(""close""); } }" & vbCrLf)
        lAlertJS.Append("});" & vbCrLf)
        lAlertJS.Append("}" & vbCrLf)

        lAlertJSCall.Append("function ShowMessage(pMessage){ ")
        lAlertJSCall.Append("}")

        lPage = TryCast(HttpContext.Current.Handler, Page)
        If lPage IsNot Nothing Then
            ' Both keys include a new GUID, so every call registers a fresh definition block and a
            ' fresh call block.
            Dim lScriptName As String = "Alert_Definition_" & System.Guid.NewGuid().ToString()
            Dim lScriptName2 As String = "Alert_Call_" & System.Guid.NewGuid().ToString()
            Dim lScriptManager As ScriptManager = ScriptManager.GetCurrent(lPage)

            ' The definition is a client script block and the call is a startup script, so on a
            ' normal postback the function is emitted before the call that uses it. True makes
            ' ASP.NET add the script tags.
            If Not lPage.ClientScript.IsClientScriptBlockRegistered(lScriptName) Then
                If lScriptManager Is Nothing Then
                    lPage.ClientScript.RegisterClientScriptBlock(lPage.GetType(), lScriptName, lAlertJS.ToString, True)
                Else
                    ScriptManager.RegisterClientScriptBlock(lPage, lPage.GetType(), lScriptName, lAlertJS.ToString, True)
                End If
            End If

            If Not lPage.ClientScript.IsStartupScriptRegistered(lScriptName2) Then
                If lScriptManager Is Nothing Then
                    lPage.ClientScript.RegisterStartupScript(lPage.GetType(), lScriptName2, "ShowMessage('" & pMessage & "');", True)
                Else
                    ' With a ScriptManager present, the call is also registered as a client script
                    ' block through ScriptManager, so it reaches the client on partial postbacks.
                    ScriptManager.RegisterClientScriptBlock(lPage, lPage.GetType(), lScriptName2, "ShowMessage('" & pMessage & "');", True)
                End If
            End If
        End If


    End Sub

End Class
