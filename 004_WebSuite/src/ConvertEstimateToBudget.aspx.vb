' Converts an estimate, named by the Estimateid query-string value, into a new budget with the ID
' and description the user types. Page_Load ends the response for an expired session and, on first
' load, sets up client handlers and runs fp_BudgetSecurity, which can end the response or disable
' the OK link. Clicking OK runs fp_saveBudget, which checks the new ID and then copies the
' estimate's Budget row, BudgetActivity rows and BudgetExpense rows. It also makes sure the 'ALL'
' employee group and the GEN:MISC activity exist. Each helper rethrows its errors, so
' fp_saveBudget shows one error alert for any failed step.
Imports System.Data.OleDb
Imports System.Web

Public Class Estimate_ConvertEstimateToBudget
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlBottom As System.Web.UI.WebControls.Panel
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNewOk As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkCancel As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Panel1 As System.Web.UI.WebControls.Panel
    Protected WithEvents txtBudgetDesc As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtBudgetID As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEstimateDesc As System.Web.UI.WebControls.Label
    Protected WithEvents lblEstimateID As System.Web.UI.WebControls.Label


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the stored session ID differs from the current one, the session counts as expired:
        ' the timeout message is written and Response.End stops the page before any security check
        ' runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)

            Response.End()
        End If

        ' Client attributes and the security result are only set on first load and rely on view
        ' state across postbacks.
        If Not IsPostBack Then
            fp_MacSettings()
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/convert_estimate_to_budget.htm',false)")
            txtBudgetID.Attributes.Add("onblur", "javascript:CleanString(this)")
            txtBudgetID.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
            lnkCancel.Attributes.Add("onclick", "javascript:window.close()")
            txtBudgetID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
            txtBudgetDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
            'chk ther is enough security setting to create a new budget
            fp_BudgetSecurity(Session("gs_UserID").ToString)
            lnkNewOk.Attributes.Add("onclick", "javascript:ShowBudgetScreenOnSave()")
        End If
    End Sub
    Private Sub fp_MacSettings()
        txtBudgetID.Style.Add("width", "240")
        txtBudgetDesc.Style.Add("width", "240")
    End Sub
    Private Sub fp_BudgetSecurity(ByVal UID As String)
        'Checking Security Setting from Database
        'If value = 1 then yes the User AllowToUse or AllowAddNew or AllowModify or AllowDelete
        ' if 0 then NO User cannot use 
        'If the No.of Security Codes increases the Array Dimension also must increase
        'Else It After 10 Fields of Security Code Settings redirect to First Field Setting.
        'Check the gf_GetSecuritySetings Function in gprocedure Module for default setting and Customer setting.
        Dim SecurityCodeArr(9) As Byte, SecurityResult As String
        Dim iSecurityArrIndex, iCtr As Int16
        Session("AllowToUse_Budget") = True
        Session("AllowAddNew_Budget") = True

        ' Every code starts at 1, meaning allowed, so positions the settings string doesn't reach
        ' are granted, and all are granted when security is off.
        For iCtr = 0 To 9
            SecurityCodeArr(iCtr) = CType("1", Byte)
        Next

        If Session("gb_SecurityOn") = True Then

            SecurityResult = gf_GetSecuritySettings(5, UID, Session("cnGlobal"), True, False)
            ' A leading pipe marks the delimited form; Mid drops the first and last characters,
            ' e.g. "|1|0|1|1|" becomes "1|0|1|1".
            If Left(SecurityResult, 1) = "|" Then
                SecurityResult = Mid(SecurityResult, 2, SecurityResult.Length - 2)
            End If

            ' Digits sit at every second position, so step 2 skips the separators: for "1|0|1|1",
            ' iCtr takes 0, 2, 4 and 6 and fills codes 0 to 3 with 1, 0, 1, 1.
            For iCtr = 0 To CType(Len(Trim(SecurityResult)) - 1, Int16) Step 2
                Try
                    ' The code is reset to 1 first, so a character that won't convert to Byte
                    ' leaves it allowed; past index 9 both assignments throw and the empty Catch
                    ' blocks drop the extra codes.
                    SecurityCodeArr(iSecurityArrIndex) = CType("1", Byte)
                Catch
                End Try
                Try
                    SecurityCodeArr(iSecurityArrIndex) = CType(SecurityResult.Substring(iCtr, 1), Byte)
                Catch
                End Try
                iSecurityArrIndex += 1
            Next

            ' To de activate the button from the screen.
            If SecurityCodeArr(0) = 0 Then
                Session("AllowToUse_Budget") = False
            End If


            ' A denied use code (index 0) or a false MainSecurity_BUDGET flag writes the
            ' permission message and ends the response.
            If Session("AllowToUse_Budget") = False Or Session("MainSecurity_BUDGET") = False Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If


            ' Code 3 governs adding: the page still shows, but the OK link is disabled below.
            If SecurityCodeArr(3) = 0 Then
                Session("AllowAddNew_Budget") = False
            End If

        End If

        ' Runs whether or not security is on; with security off the link keeps the True set at the
        ' start.
        lnkNewOk.Enabled = Session("AllowAddNew_Budget")
    End Sub
    Private Sub fp_saveBudget()
        Try
            ' A blank or already used ID shows an alert and returns before anything is written.
            If txtBudgetID.Text.Trim = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate_ConvertEstimateToBudget), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Budget_CustomLabel") & "','" & Session("Budget_CustomLabel") & " ID is missing'); </script>")
                Exit Sub
            End If
            If ff_checkDupBudgetID() = True Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate_ConvertEstimateToBudget), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Budget_CustomLabel") & "','" & Session("Budget_CustomLabel") & " ID  already exists'); </script>")
                Exit Sub
            End If

            ' The header row goes first, and the 'ALL' group is ensured before activities and
            ' expenses are copied with EGID 'ALL'. No shared transaction spans these steps, so
            ' rows written before a failing step remain.
            Call fp_addBudget()
            Call fp_checkforGroup_ALL()
            Call fp_addBudetServices()
            Call fp_addExpenses()
            Call fp_addMiscActExp()
            ' When the hidden field is 1, the popup closes, asks its opener to refresh and leaves
            ' the new ID in session; otherwise it stays open with a success alert.
            If Request.Form("HiddenShowBudget") = 1 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate_ConvertEstimateToBudget), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
                Session("NewlyCreatdBudgetIDFrmEstimate") = txtBudgetID.Text.Trim
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate_ConvertEstimateToBudget), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Budget_CustomLabel") & "','Data saved successfully'); </script>")
            End If

        Catch ex As Exception
            ' Any exception rethrown by a helper ends up here as one generic error alert.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate_ConvertEstimateToBudget), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Budget_CustomLabel") & "','Error Saving Data!'); </script>")
        End Try
    End Sub 'fp_saveBudget
    Private Sub fp_addMiscActExp()

        Try
            Dim dt As New DataTable
            Dim dr As DataRow
            Dim da As OleDbDataAdapter
            Dim cb As OleDbCommandBuilder
            Dim SSql As String

            ' GEN:MISC is inserted only when no row with that ID exists, so repeated conversions
            ' don't duplicate it.
            SSql = "SELECT COUNT(*) FROM Activity WHERE ActivityID='GEN:MISC';"
            If gf_ExecuteQueryScalar(SSql, Session("cnGlobal"), "Double") > 0 Then
                Exit Sub
            End If

            ' WHERE 1=2 returns no rows but supplies the schema the command builder needs to
            ' generate the INSERT for the one added row.
            da = New OleDbDataAdapter("SELECT * FROM Activity WHERE 1=2;", CStr(Session("gs_ConnectString")))
            cb = New OleDbCommandBuilder(da)
            da.Fill(dt)
            dr = dt.NewRow
            dr("ActivityID") = "GEN:MISC"
            dr("ActivityCode") = "GEN"
            dr("ActivitySub") = "MISC"
            dr("ActivityDescription") = "MISCELLANEOUS"
            dt.Rows.Add(dr)
            da.Update(dt)


        Catch ex As Exception
            Throw ex
        End Try
    End Sub 'fp_addMiscActExp
    Private Sub fp_checkforGroup_ALL()
        Try
            Dim iCount As Integer
            Dim strSQL As String = ""

            strSQL = "SELECT COUNT(*) FROM EmployeeGroup WHERE EGID='ALL';"

            ' The 'ALL' group is inserted with IncludesAll -1 only when the count is below 1.
            iCount = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), "Number")
            If iCount < 1 Then
                strSQL = "INSERT INTO EmployeeGroup (EGID,EGName,IsVendorGroup,IncludesAll) " & _
                        "VALUES ('ALL','All Employees',0,-1);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub 'fp_checkforGroup_ALL
    Private Sub fp_addBudetServices()
        Dim dt As New DataTable
        Dim cb As OleDbCommandBuilder
        Dim da As OleDbDataAdapter
        Dim dr As DataRow

        Try
            ' Quotes in the query-string ID are doubled so it stays inside the SQL literal.
            da = New OleDbDataAdapter("Select * from BudgetActivity where BudgetID='" & Replace(Request.QueryString("Estimateid"), "'", "''") & "'", CStr(Session("gs_ConnectString")))
            cb = New OleDbCommandBuilder(da)
            da.Fill(dt)

            ' The bound is read once when the For starts, so clones added inside the loop are not
            ' visited. Each clone takes every value of its source, then a new BAID, the new
            ' BudgetID, the current UTC time and EGID 'ALL', whatever its original group.
            For i As Integer = 0 To dt.Rows.Count - 1
                dr = dt.NewRow
                dr.ItemArray = dt.Rows(i).ItemArray
                dr("BAID") = Guid.NewGuid
                dr("BudgetID") = txtBudgetID.Text.Trim
                dr("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                dr("EGID") = "ALL"
                dt.Rows.Add(dr)
            Next
            ' Only the clones are in the Added state, so Update inserts them and leaves the
            ' estimate's rows as they are; an estimate with no activities inserts nothing.
            da.Update(dt)
            da.Dispose()
            cb.Dispose()
            dt.Dispose()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub 'fp_addBudetServices
    Private Sub fp_addExpenses()
        Dim dt As New DataTable
        Dim cb As OleDbCommandBuilder
        Dim da As OleDbDataAdapter
        Dim dr As DataRow

        Try
            ' Same copy as fp_addBudetServices, applied to BudgetExpense rows, with a new BEID for
            ' each clone.
            da = New OleDbDataAdapter("Select * from BudgetExpense where BudgetID='" & Replace(Request.QueryString("Estimateid"), "'", "''") & "'", CStr(Session("gs_ConnectString")))
            cb = New OleDbCommandBuilder(da)
            da.Fill(dt)

            For i As Integer = 0 To dt.Rows.Count - 1
                dr = dt.NewRow
                dr.ItemArray = dt.Rows(i).ItemArray
                dr("BEID") = Guid.NewGuid
                dr("BudgetID") = txtBudgetID.Text.Trim
                dr("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                dr("EGID") = "ALL"
                dt.Rows.Add(dr)
            Next
            da.Update(dt)
            da.Dispose()
            cb.Dispose()
            dt.Dispose()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub 'fp_addExpenses
    Private Sub fp_addBudget()
        Dim dt As New DataTable

        Try
            Dim dr As DataRow
            Dim da As OleDbDataAdapter
            Dim cb As OleDbCommandBuilder

            da = New OleDbDataAdapter("Select * from Budget where BudgetID='" & Replace(Request.QueryString("Estimateid"), "'", "''") & "'", CStr(Session("gs_ConnectString")))
            cb = New OleDbCommandBuilder(da)
            da.Fill(dt)
            ' Only BudgetMiscAmt and EmployeeID come from the estimate's row. The ID and
            ' description come from the text boxes, and the new row is marked Active, unlocked and
            ' not an estimate.
            dr = dt.NewRow
            dr("BudgetID") = txtBudgetID.Text.Trim
            dr("BudgetGroupDesc") = txtBudgetDesc.Text.Trim
            ' Rows(0) throws when no Budget row matches the estimate ID; fp_saveBudget turns that
            ' into its error alert before any other row is written.
            dr("BudgetMiscAmt") = dt.Rows(0).Item("BudgetMiscAmt")
            dr("Status") = "Active"
            dr("IsLocked") = 0
            dr("IsEstimate") = 0
            dr("EmployeeID") = dt.Rows(0).Item("EmployeeID")
            dt.Rows.Add(dr)
            da.Update(dt)

            da.Dispose()
            dt.Dispose()
            cb.Dispose()

        Catch ex As Exception
            Throw ex
        End Try
    End Sub 'fp_addBudget
    Private Function ff_checkDupBudgetID() As Boolean
        ' Counts Budget rows with the trimmed, quote-doubled ID; any count above 0 means the ID is
        ' taken.
        Dim iCount As Integer = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM Budget WHERE BudgetID='" & Replace(txtBudgetID.Text.Trim, "'", "''") & "'", Session("cnGlobal"), "Double")
        If iCount > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    Protected Sub lnkNewOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNewOk.Click
        fp_saveBudget()
    End Sub
End Class
