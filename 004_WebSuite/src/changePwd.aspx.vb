#Region "Imports statements"

Imports System.Web
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.OleDb
Imports System.Drawing

Imports System.Web.UI

#End Region

''' <summary>
''' Lets a signed-in user change their own password. Page_Load stops the response unless the session
''' matches and the user has read-only access to the Security module; on the first request it also
''' stores the strong-password setting in ViewState and shows the login ID. Both save handlers run
''' fp_validatePassword, then fp_ValidateNewPassword, then lp_ChangePassword, and the chain stops at
''' the first step that returns False after writing a red message to lblStatus. lp_ChangePassword
''' writes the encrypted password into the stored security settings, stamps the tables and updates
''' the session. The PasswordExpired query value decides which script the parent page runs after a
''' save or a close.
''' </summary>
Public Class changePwd
    Inherits System.Web.UI.Page


#Region " Page Load Event "

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A missing or different stored ID counts as a timed-out session, and Response.End stops
        ' the request before any other step on the page runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Read-only access to the Security module is the minimum this page needs, so any lower
        ' level ends the response after the permission message.
        If Not gf_GetSingleSecuritySetting(SecurityModuleID.Security, SecurityLevel.ReadOnly) Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' This runs only on the first request, because ViewState and the text box keep these
        ' values across postbacks.
        If Not Page.IsPostBack Then
            'whether password is strong or nor
            'GENERAL_STRONG_PWD
            ViewState("SetStrongPassword") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_STRONG_PWD", "0", False, ""))


            ' CBool accepts values such as "True" or "1", but query text it cannot convert raises
            ' an exception.
            If Request.QueryString("PasswordExpired") IsNot Nothing AndAlso CBool(Request.QueryString("PasswordExpired")) = True Then
                ViewState("PasswordExpired") = True
            End If

            ' Single quotes in the user ID are doubled so the ID stays inside the SQL string
            ' literal, and an empty result falls back to showing the raw user ID.
            txtID.Text = gf_ExecuteQueryScalar("SELECT LoginID FROM Employee WHERE EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
            If txtID.Text = "" Then txtID.Text = Session("gs_UserID")
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Password.htm',false)")
        End If

    End Sub


#End Region

#Region " Function to Validate Old Password "

    ''' <summary>
    ''' The old-password check ignores case when GENERAL_MPCS is "0", so "abc" matches a stored
    ''' "ABC"; any other setting value needs an exact match.
    ''' </summary>
    Private Function fp_validatePassword() As Boolean

        If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_MPCS", "0", False, "") = "0" Then
            If txtPW.Text.ToUpper <> Session("gs_UserPassword").ToString.ToUpper Then
                lblStatus.Text = "You have entered incorrect 'Old Password'. Please try again."
                lblStatus.ForeColor = Color.Red
                txtPW.Focus()
                Return False
            End If
        Else
            If txtPW.Text <> Session("gs_UserPassword").ToString Then
                lblStatus.Text = "You have entered incorrect 'Old Password'. Please try again."
                lblStatus.ForeColor = Color.Red
                txtPW.Focus()
                Return False
            End If
        End If


        ' The strength result is read from the hidden field, and only the text "STRONG" in any
        ' letter case passes, so an empty field fails the check.
        If ViewState("SetStrongPassword") IsNot Nothing Then

            If ViewState("SetStrongPassword") = True Then
                If hdnPasswordStrengthResult.Value.ToUpper <> "STRONG" Then
                    txtNewPwd.Text = ""
                    txtConfirmPwd.Text = ""

                    lblStatus.Text = "Your have entered a password that does not follow the strong password guidelines. Please try again."

                    lblStatus.ForeColor = Color.Red
                    Return False
                End If
            End If

        End If

        Return True

    End Function

#End Region

#Region " Function to Validate New Password Values "

    ''' <summary>
    ''' The blank check trims the text, so "   " is rejected, but the match check does not trim, so
    ''' "abc " and "abc" count as different.
    ''' </summary>
    Private Function fp_ValidateNewPassword() As Boolean

        If txtNewPwd.Text.Trim = "" Then
            lblStatus.Text = "Password cannot be blank. Please enter a valid password."
            lblStatus.ForeColor = Color.Red
            txtNewPwd.Focus()
            Return False
        End If

        If txtNewPwd.Text <> txtConfirmPwd.Text Then
            lblStatus.Text = "The 'New Password' and 'Confirm New Password' values are not matching."
            lblStatus.ForeColor = Color.Red
            txtNewPwd.Text = ""
            txtConfirmPwd.Text = ""
            txtNewPwd.Focus()
            Return False
        End If

        Return True

    End Function

#End Region

#Region " Procedure to Change Password "

    ''' <summary>
    ''' The module-0 settings string holds the password before the first "|" and other settings from
    ''' that "|" onward. For example, "X|1|0" gives an index of 1 and a length of 5 - 1 = 4, so
    ''' "|1|0" is kept and then added after the new encrypted password. If the string is empty or
    ''' has no "|", only the encrypted password is stored.
    ''' </summary>
    Private Sub lp_ChangePassword()
        Dim newPassword As String
        Dim existingSettings As String = ""
        Dim strNewSettings As String
        Dim strSecuritySetting As String
        Dim intIndexOfPid As Integer
        Dim intLengthOfString As Integer
        Dim strEmployeeID As String = CStr(Session("gs_UserID"))
        Dim strLastUpdated As String
        Dim strSQLQuery As String
        Try

            existingSettings = gf_GetSecuritySettings(0, strEmployeeID, CType(Session("cnGlobal"), OleDbConnection), False, False)

            If existingSettings.Trim <> "" Then
                intIndexOfPid = existingSettings.IndexOf("|")
                If intIndexOfPid <> -1 Then
                    intLengthOfString = existingSettings.Length - intIndexOfPid
                    strSecuritySetting = existingSettings.Substring(intIndexOfPid, intLengthOfString)

                Else
                    strSecuritySetting = ""

                End If
            Else
                strSecuritySetting = ""

            End If


            newPassword = DoEncrypt(txtNewPwd.Text)
            strNewSettings = newPassword + strSecuritySetting
            strLastUpdated = ""
            ' The SQL provider needs quoted date literals, and every other provider gets
            ' #-delimited dates.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strLastUpdated = "'" & MakeUSDATE(Date.UtcNow, True) & "'"

            Else
                strLastUpdated = " #" & MakeUSDATE(Date.UtcNow, True) & "# "

            End If
            strSQLQuery = "UPDATE SecurityTable SET Settings='" & Replace(strNewSettings, "'", "''") & "',LastUpdated=" & strLastUpdated & " WHERE ModuleID=0 AND EmployeeID='" & Replace(strEmployeeID, "'", "''") & "';"

            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQLQuery)

            ' Today's date is saved under GENERAL_SP_PWD_CHANGE as the date of the last password
            ' change.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_SP_PWD_CHANGE", CStr(Today), False, "")
            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                strSQLQuery = "UPDATE Employee SET LastModifiedOn='" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' WHERE EmployeeID='" & Replace(strEmployeeID, "'", "''") & "'"
            Else
                strSQLQuery = "UPDATE Employee SET LastModifiedOn=#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# WHERE EmployeeID='" & Replace(strEmployeeID, "'", "''") & "'"
            End If
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQLQuery)

            lblStatus.Text = "Password changed successfully."
            lblStatus.ForeColor = Color.Blue

            WriteToEventLogFile(Session("gs_UserID").ToString, "Settings", "Modify", "Password Change")
            ' The session password is replaced only after the database writes succeed, so later
            ' old-password checks compare against the new value.
            Session("EnforcePasswordChange") = False
            Session("gs_UserPassword") = txtNewPwd.Text

            ' When the page was opened for an expired password, the parent frame is sent to the
            ' main page with a success flag instead of staying on this dialog.
            If Request.QueryString("PasswordExpired") IsNot Nothing AndAlso CBool(Request.QueryString("PasswordExpired")) = True Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(changePwd), "Redirect", "<script language=Javascript>parent.location.href = '../wbFrmMain.aspx?PasswordResetSuccessfull=True'; </script>")
            End If

        Catch ex As Exception
            ' A failure in any step goes to gp_ExceptionHandler. Writes that already ran stay in
            ' place, so SecurityTable may hold the new password even if the Employee update never
            ' ran.
            gp_ExceptionHandler(ex, False, "")
        End Try


    End Sub

#End Region

#Region " Save Button- Click Event "

    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs)

        If fp_validatePassword() Then
            If fp_ValidateNewPassword() Then
                lp_ChangePassword()
            End If
        End If

    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSave.Click

        If fp_validatePassword() Then
            If fp_ValidateNewPassword() Then
                lp_ChangePassword()
            End If
        End If

    End Sub

#End Region

#Region " Close Button - Click Event "

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkClose.Click

        fp_Close()

    End Sub

    ''' <summary>
    ''' When opened for an expired password, the parent's password dialog is closed; otherwise
    ''' LogoutNavigator(false) is called.
    ''' </summary>
    Private Sub fp_Close()

        If Request.QueryString("PasswordExpired") IsNot Nothing AndAlso CBool(Request.QueryString("PasswordExpired")) = True Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(changePwd), "Close Dialog", "<script language=Javascript>  parent.ClosePasswordDialog(); </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(changePwd), "Alert Message", "<script language=Javascript>  LogoutNavigator(false); </script>")
        End If

    End Sub

#End Region

End Class
