' Drives a pop-up page for changing invoices. It lets the user tick which invoice fields to change
' (date, template, memo, second memo, posted status) and enter the new values. It enables only the
' fields the session's permission flags allow. On OK, it packs the choices into one session string
' and closes itself. It calls the opener's RefreshOpener to pick them up. Session checks run on
' every request, while the permission and script setup runs only on the first load.
Imports System.Globalization
Partial Public Class InvoiceChange
    Inherits System.Web.UI.Page

#Region "Form events"

    ''' <summary>
    ''' This event fires when the page is being loaded
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Runs on every request, postbacks included; a mismatched session ID means the session has
        ' expired.
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            ' Response.End stops the page here, so no permission setup or event handler runs for
            ' an expired session.
            Response.End()
        End If

        ' Permissions and client attributes are set only on the first load; lnkOk_Click reapplies
        ' the permissions itself on postback.
        If Me.Page.IsPostBack = False Then
            fp_ImplementSecurityInvoiceChange()
            fp_AttachAttributes()
        End If
    End Sub
#End Region

#Region "Form functions"

    ''' <summary>
    ''' This function checks and implements user security settings
    ''' </summary>
    Protected Sub fp_ImplementSecurityInvoiceChange()
        'CHANGING 'TO' FIELD
        If Session("AllowEditMemo_IR") = False Then ' Allow to edit memo
            chkChang2ndMemo.Enabled = False
            txtChange2ndMemoTo.Enabled = False
            chkChangMemo.Enabled = False
            txtChangeMemoTo.Enabled = False
        Else
            chkChang2ndMemo.Enabled = True
            txtChange2ndMemoTo.Enabled = True
            chkChangMemo.Enabled = True
            txtChangeMemoTo.Enabled = True
        End If

        If Session("AllowEditingOfPostedInvoice") = False Then ' Allow to edit posted funds/gl
            rbtnPostSatus.Enabled = False
            chkPostSatus.Enabled = False
        Else
            rbtnPostSatus.Enabled = True
            chkPostSatus.Enabled = True
        End If

        If Session("AllowChangeInvoiceDate_IR") = False Then ' Allow to change date
            chkChangeDateTo.Enabled = False
            txt_DateTo.Enabled = False
        Else
            chkChangeDateTo.Enabled = True
            txt_DateTo.Enabled = True
        End If

        ' This block runs last and sets every field again, so its result replaces the three checks
        ' above; the memo, posted-invoice and date rules are reapplied inside it.
        If Session("AllowUpdate_IR") = False Then ' Allow to update
            rbtnPostSatus.Enabled = False
            chkPostSatus.Enabled = False
            chkChangeDateTo.Enabled = False
            txt_DateTo.Enabled = False
            chkChang2ndMemo.Enabled = False
            txtChange2ndMemoTo.Enabled = False
            chkChangMemo.Enabled = False
            txtChangeMemoTo.Enabled = False
        Else
            rbtnPostSatus.Enabled = True
            chkPostSatus.Enabled = True
            chkChangeDateTo.Enabled = True
            txt_DateTo.Enabled = True
            chkChang2ndMemo.Enabled = True
            txtChange2ndMemoTo.Enabled = True
            chkChangMemo.Enabled = True
            txtChangeMemoTo.Enabled = True
            If Session("AllowEditMemo_IR") = False Then ' Allow to edit memo
                chkChang2ndMemo.Enabled = False
                txtChange2ndMemoTo.Enabled = False
                chkChangMemo.Enabled = False
                txtChangeMemoTo.Enabled = False
            End If
            If Session("AllowEditingOfPostedInvoice") = False Then ' Allow to edit posted funds/gl
                rbtnPostSatus.Enabled = False
                chkPostSatus.Enabled = False
            End If
            If Session("AllowChangeInvoiceDate_IR") = False Then ' Allow to change date
                chkChangeDateTo.Enabled = False
                txt_DateTo.Enabled = False
            End If
        End If
    End Sub
#End Region

#Region "Setting attributes and events at runtime"


    ''' <summary>
    ''' This function attaches attributes and events at runtime
    ''' </summary>
    Protected Sub fp_AttachAttributes()
        Dim l_strCurrentDateFormat As String

        ' The culture's short date pattern is lowercased and shortened to a two-digit year, e.g.
        ' "M/d/yyyy" becomes "m/d/yy", and is stored in a hidden field for client script.
        l_strCurrentDateFormat = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
        l_strCurrentDateFormat = l_strCurrentDateFormat.Replace("yyyy", "yy")
        currentDateString.Value = l_strCurrentDateFormat

        ' Template browse
        ImgBtnBrowseTemplate.Attributes.Add("onclick", "javascript:window.open('InvoiceTemplate.aspx?pTextBox=" & txt_Template.ClientID & "', 'InvoiceTempalte1','width=1000px,height=795px,status=0,top=0,left=0,toolbar=0,scrollbars=1,resizable=1');return false;")

        ' The memo box IDs are passed as literal strings, and the session's short date-time
        ' pattern is embedded as a script argument.
        memoTimeStamp.Attributes.Add("onclick", "javascript:insertTimeStamp('txtChangeMemoTo','" & Session("ShortDateTimePattern") & "')")
        memoTimeStamp2.Attributes.Add("onclick", "javascript:insertTimeStamp('txtChange2ndMemoTo','" & Session("ShortDateTimePattern") & "')")

    End Sub
#End Region


#Region "Button Events"
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(InvoiceChange), "MyWin", "<script language=Javascript>window.close();</script>")
    End Sub

    Protected Sub lnkOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkOk.Click
        Dim l_bolChangeDate As Boolean = False
        Dim l_bolChangeTemplate As Boolean = False
        Dim l_bolChangePostStatus As Boolean = False
        Dim l_bolChangeMemo As Boolean = False
        Dim l_bolChangeSecondMemo As Boolean = False

        l_bolChangePostStatus = False
        l_bolChangeMemo = False
        l_bolChangeSecondMemo = False

        ' Reapplied because Page_Load skips it on postback, so the Enabled checks below reflect
        ' the current permissions rather than posted state.
        fp_ImplementSecurityInvoiceChange()

        ' A change counts only when its box is ticked and both its controls are enabled, so ticks
        ' on disabled fields are ignored. The template change has no enabled check.
        If chkChangeDateTo.Checked AndAlso chkChangeDateTo.Enabled AndAlso txt_DateTo.Enabled Then l_bolChangeDate = True
        If chkTemplateTo.Checked Then l_bolChangeTemplate = True
        If chkPostSatus.Checked AndAlso chkPostSatus.Enabled AndAlso rbtnPostSatus.Enabled Then l_bolChangePostStatus = True
        If chkChangMemo.Checked AndAlso chkChangMemo.Enabled AndAlso txtChangeMemoTo.Enabled Then l_bolChangeMemo = True
        If chkChang2ndMemo.Checked AndAlso chkChang2ndMemo.Enabled AndAlso txtChange2ndMemoTo.Enabled Then l_bolChangeSecondMemo = True

        ' Builds ten fields separated by Chr(254). First come five "True"/"False" flags, in the
        ' order date, template, memo, second memo, posted status. Then come the five matching
        ' values in the same order, with no separator after the last. Values are written even when
        ' their flag is False.
        Session("InvChangeParameters") = l_bolChangeDate & "" & Chr(254) & ""
        Session("InvChangeParameters") += l_bolChangeTemplate & "" & Chr(254) & ""
        Session("InvChangeParameters") += l_bolChangeMemo & "" & Chr(254) & ""
        Session("InvChangeParameters") += l_bolChangeSecondMemo & "" & Chr(254) & ""
        Session("InvChangeParameters") += l_bolChangePostStatus & "" & Chr(254) & ""

        Session("InvChangeParameters") += txt_DateTo.Text & "" & Chr(254) & ""
        Session("InvChangeParameters") += txt_Template.Text & "" & Chr(254) & ""
        Session("InvChangeParameters") += txtChangeMemoTo.Text & "" & Chr(254) & ""
        Session("InvChangeParameters") += txtChange2ndMemoTo.Text & "" & Chr(254) & ""
        Session("InvChangeParameters") += rbtnPostSatus.SelectedValue

        ' Closes the pop-up and asks the opener to refresh, if it exposes RefreshOpener; the
        ' try/catch keeps a missing opener function from raising a script error.
        Page.ClientScript.RegisterClientScriptBlock(GetType(Pastespecial), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")

    End Sub
#End Region

End Class
