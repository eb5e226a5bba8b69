' Shows and saves per-screen on/off settings for the ID held in Session("ProjIdSelecte"). Each
' setting is a checkbox directly inside pnlMiddle, and its SkinID carries two comma-separated
' numeric ids. On first load the page checks the session, turns the user's security settings into
' session flags, loads each checkbox's state from the data layer and puts custom screen labels
' into the checkbox texts. Saving checks those flags again, writes every checkbox back and shows
' one overall result. Closing refreshes the opener window.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Mail
Imports System.Data.OleDb
Imports BQTimeLock2015Netx64
Imports WebSuite.BQWebSuite_ProjectControl
Imports MeldaZa.GlobalVariables
Imports MeldaZa.clsWebMapPath


Partial Class Project_frmSkipEmployeeControlFor
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Data-layer object used for the per-checkbox reads and writes; a new one is made on each read
    ''' and each save.
    ''' </summary>
    Private obj As BQWebSuite_ProjectControl.DL_ProjectControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A stored session ID that does not match the current session is treated as expired, and
        ' Response.End stops all further processing of the page.
        IF Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Permissions, checkbox states and labels are set only on the first request, so postbacks
        ' keep what the user has changed.
        If Page.IsPostBack = False Then

            ' Fills the AllowRead_Sec, AllowUpdate_Sec and AllowForSelfOnly_Sec flags that this
            ' check and fp_SaveClick read.
            fp_GetSecurity(Session("gs_UserID").ToString)

            If Session("AllowRead_Sec") = False Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            fp_ReadForSecurityTab()

            fp_AssignCustomLabels()

        End If

    End Sub

    ''' <summary>
    ''' Sets each checkbox from the stored setting for the selected ID, so it must run before the
    ''' user edits anything.
    ''' </summary>
    Public Sub fp_ReadForSecurityTab()

        Try


            Dim mycntrl As Control = FindControl("pnlMiddle")
            Dim subitem As Control
            Dim TempId As String()

            obj = New BQWebSuite_ProjectControl.DL_ProjectControl

            ' Only direct children of pnlMiddle are visited; a checkbox nested deeper is never
            ' loaded or saved.
            For Each subitem In mycntrl.Controls

                If TypeOf (subitem) Is WebControls.CheckBox Then
                    If subitem IsNot Nothing Then
                        ' SkinID holds the two ids, e.g. "3,7" gives 3 and 7; a missing or
                        ' non-numeric part throws at CShort and the catch ends the loop for all
                        ' remaining boxes.
                        TempId = DirectCast(DirectCast(subitem, WebControls.CheckBox).SkinID.ToString(), String).Split(",")
                        If Session("ProjIdSelecte") <> "" Or Session("ProjIdSelecte") IsNot Nothing Then

                            If obj.fp_GetSpecificSecurity(CType(Session.Item("cnGlobal"), OleDbConnection), CShort(TempId(0)), CShort(TempId(1)), 1, Session("ProjIdSelecte").ToString) Then
                                DirectCast(subitem, WebControls.CheckBox).Checked = True
                            Else
                                DirectCast(subitem, WebControls.CheckBox).Checked = False
                            End If

                        End If
                    End If  'subitem 
                End If  'not type of 
            Next

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' Empty or missing session labels leave the default text, because &amp; "" turns Nothing into
    ''' an empty string.
    ''' </summary>
    Private Sub fp_AssignCustomLabels()

        If Session("gs_Project_CusLabels_0") & "" <> "" Then
            chkProjectScreen.Text = chkProjectScreen.Text.Replace("Project", Session("gs_Project_CusLabels_0"))
        End If

        If Session("Activity_CustomLabel") & "" <> "" Then
            chkActivityScreen.Text = chkActivityScreen.Text.Replace("Activity", Session("Activity_CustomLabel"))
        End If

        If Session("EC_CustomLabel") & "" <> "" Then
            chkExpenseScreen.Text = chkExpenseScreen.Text.Replace("Expense", Session("EC_CustomLabel"))
        End If

        If Session("ELCustomLabel") & "" <> "" Then
            ' Runs after the "Expense" replacement, so a custom expense label may already have
            ' changed "Expense Log" and then this Replace finds no match.
            chkExpenseLogScreen.Text = chkExpenseLogScreen.Text.Replace("Expense Log", Session("ELCustomLabel"))
        End If

        If Session("Client_CustomLabel") & "" <> "" Then
            chkClientScreen.Text = chkClientScreen.Text.Replace("Client", Session("Client_CustomLabel"))
        End If

        If Session("Budget_CustomLabel") & "" <> "" Then
            chkBudgetScreen.Text = chkBudgetScreen.Text.Replace("Budget", Session("Budget_CustomLabel"))
        End If

        If Session("PurchaseOrder_CustomLabel") & "" <> "" Then
            chkPurchaseOrder.Text = chkPurchaseOrder.Text.Replace("Purchase Order", Session("PurchaseOrder_CustomLabel"))
        End If

        If Session("TECustomLabel") & "" <> "" Then
            chkTimeEntryScreen.Text = chkTimeEntryScreen.Text.Replace("Time Entry", Session("TECustomLabel"))
        End If

    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        ' Opens the help page in a new browser window when the help link is clicked.
        lnkHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../WebSuiteHelp/enable_employee_control_for_screens.htm');")

    End Sub

    Private Sub fp_GetSecurity(ByVal UID As String)

        Const SecurityCode As Short = 28

        ' Six flags at indexes 0 to 5, all defaulting to 1, which means allowed.
        Dim SecurArr(5) As Byte
        Dim i As Short
        Dim j As Short
        Dim SecurResult As String

        For i = 0 To SecurArr.Length - 1
            SecurArr(i) = "1"
        Next

        Session("AllowRead_Sec") = True
        Session("AllowUpdate_Sec") = True
        Session("AllowForSelfOnly_Sec") = True

        Try

            ' The SUPERVISOR account, matched case-insensitively, and the security-off setting
            ' both keep the all-allowed defaults.
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then      'check global setting for security

                SecurResult = gf_GetSecuritySettings(SecurityCode, UID, CType(Session("cnGlobal"), OleDbConnection), True, False)
                ' Empty fields become 1. A single Replace skips overlapping matches, so it runs
                ' again: "|0|||" becomes "|0|1||" and then "|0|1|1|".
                SecurResult = SecurResult.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

                If Left(SecurResult, 1) = "|" Then
                    ' Removes the first and last characters, assuming a trailing bar as well, e.g.
                    ' "|0|1|1|" (length 7) gives "0|1|1".
                    SecurResult = Mid(SecurResult, 2, SecurResult.Length - 2)
                End If

                ' Reads one character every two positions, so each field must be a single digit. A
                ' value that does not parse keeps 1, and a field past index 5 is dropped by the
                ' empty Catch.
                For i = 0 To Len(Trim(SecurResult)) - 1 Step 2
                    Try
                        SecurArr(j) = "1"
                    Catch
                    End Try
                    Try
                        SecurArr(j) = CByte(SecurResult.Substring(i, 1))
                    Catch
                    End Try
                    j += 1
                Next i

                ' Flag 0 controls read access and flag 1 controls update access; on a denied read
                ' the response ends here.
                If SecurArr(0) = 0 Then
                    Session("AllowRead_Sec") = False
                End If

                If Session("AllowRead_Sec") = False Then
                    Me.MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If

                If SecurArr(1) = 0 Then
                    Session("AllowUpdate_Sec") = False
                End If

                ' A 0 in flag 4 lifts the self-only limit, so a non-supervisor may then save
                ' settings for other IDs.
                If SecurArr(4) = 0 Then
                    Session("AllowForSelfOnly_Sec") = False
                End If

            End If

        Catch ex As Exception
            ' Any failure denies read and update and forces self-only. Unlike the flag path, this
            ' does not end the response; Page_Load does.
            Session("AllowRead_Sec") = False
            Session("AllowUpdate_Sec") = False
            Session("AllowForSelfOnly_Sec") = True
            Exit Sub
        End Try

    End Sub

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_CloseClick()
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_CloseClick()
    End Sub

    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_SaveClick()
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveClick()
    End Sub

    ''' <summary>
    ''' Checks run in order: update rights, then the self-only limit, then the save. Each failure
    ''' shows an alert and stops.
    ''' </summary>
    Private Sub fp_SaveClick()

        Dim saveError As Boolean = False

        If Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" And Session("AllowUpdate_Sec") = False Then
            Page.ClientScript.RegisterStartupScript(Page.GetType(), "Alert1Message", "<script language=Javascript>BQEShowModalAlert('" & Page.Title & "','You don\'t have permissions to Update setting.'); </script>")
            Exit Sub
        End If

        If Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" And Session("AllowForSelfOnly_Sec") = True Then

            If Session("ProjIdSelecte") IsNot Nothing Then
                ' With the self-only limit on, the selected ID must equal the user's own ID,
                ' compared case-insensitively.
                If Session("gs_UserID").ToString.ToUpper <> Session("ProjIdSelecte").ToString.ToUpper Then
                    Page.ClientScript.RegisterStartupScript(Page.GetType(), "Alert1Message", "<script language=Javascript>BQEShowModalAlert('" & Page.Title & "','You don\'t have permissions to Update setting for other Employees.'); </script>")
                    Exit Sub
                End If
            Else
                Page.ClientScript.RegisterStartupScript(Page.GetType(), "Alert1Message", "<script language=Javascript>BQEShowModalAlert('" & Page.Title & "','Please select an employee first.'); </script>")
                Exit Sub
            End If

        End If


        Try

            Dim mycntrl As Control = FindControl("pnlMiddle")
            Dim subitem As Control
            Dim TempId As String()

            obj = New BQWebSuite_ProjectControl.DL_ProjectControl

            For Each subitem In mycntrl.Controls

                If TypeOf (subitem) Is WebControls.CheckBox Then
                    If subitem IsNot Nothing Then
                        TempId = DirectCast(DirectCast(subitem, WebControls.CheckBox).SkinID.ToString(), String).Split(",")
                        If Session("ProjIdSelecte") <> "" Or Session("ProjIdSelecte") IsNot Nothing Then

                            ' A checked box is saved as 0 and an unchecked box as 1, so the stored
                            ' value is the inverse of what the box shows. A box that is not saved
                            ' (no row for its module) is an error only where it does not read back
                            ' as shown.
                            If Not obj.fp_SetSpecificSecurity(CType(Session.Item("cnGlobal"), OleDbConnection), CShort(TempId(0)), CShort(TempId(1)), CShort(If(DirectCast(subitem, WebControls.CheckBox).Checked, 0, 1)), Session("ProjIdSelecte").ToString) _
                            AndAlso obj.fp_GetSpecificSecurity(CType(Session.Item("cnGlobal"), OleDbConnection), CShort(TempId(0)), CShort(TempId(1)), 1, Session("ProjIdSelecte").ToString) <> DirectCast(subitem, WebControls.CheckBox).Checked Then
                                saveError = True
                            End If

                        End If
                    End If  'subitem 
                End If  'not type of 
            Next

            ' One message covers all checkboxes; saving does not stop at the first failed box.
            If saveError Then
                Alert.Show("Data could not be saved.", "", False, "", Me.Page.Title)
            Else
                Alert.Show("Data saved successfully.", "", False, "", Me.Page.Title)
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
        End Try
    End Sub

    Private Sub fp_CloseClick()
        Me.MaintainScrollPositionOnPostBack = False
        ' Submits the opener's first form so it reloads, then closes this window; the JavaScript
        ' try/catch hides errors such as when there is no opener.
        Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmSkipEmployeeControlFor), "Close Window", "<script language=Javascript> try{ window.opener.document.forms[0].submit(); window.close(); }catch(e){} </script>")
    End Sub

End Class
