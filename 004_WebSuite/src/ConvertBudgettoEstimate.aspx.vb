Imports System.Data.OleDb
Imports System.Web

''' <summary>
''' The reverse of Estimate_ConvertEstimateToBudget: the budget named by the query string's Budgetid
''' is copied to a new estimate (a Budget row with IsEstimate -1) with its service and expense
''' lines. The new ID is left in Session("NewCreatdEstimateIDFrmBudget"), from which the Budget page
''' opens the estimate when this window refreshes it.
''' </summary>
Public Class Budget_ConvertBudgettoEstimate
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' If the stored session ID no longer matches this session, the timeout message is written and
    ''' Response.End stops the request, so nothing below it runs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        If Not IsPostBack Then
            lnkCancel.Attributes.Add("onclick", "javascript:window.close()")
        End If
    End Sub

    Private Sub fp_saveEstimate()
        If txtEstimateID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget_ConvertBudgettoEstimate), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Estimate_CustomLabel") & "','" & Session("Estimate_CustomLabel") & " ID is missing'); </script>")
            Exit Sub
        End If
        ' The lookup uses the new ID. Any row means the ID is taken in the Budget table, and an
        ' empty result also provides the column schema for the new row and for the insert later.
        Dim ldtBudget As DataTable = ff_Rows("Budget", txtEstimateID.Text.Trim)
        If ldtBudget.Rows.Count > 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget_ConvertBudgettoEstimate), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Estimate_CustomLabel") & "','" & Session("Estimate_CustomLabel") & " ID  already exists'); </script>")
            Exit Sub
        End If

        ' A missing source budget makes Rows(0) throw, and this Try turns that into the generic
        ' error alert.
        Try
            ' The header row first, then the budget's lines under the new ID, each with a new key.
            Dim ldrBudget As DataRow = ff_Rows("Budget", Request.QueryString("Budgetid")).Rows(0)
            Dim ldrEstimate As DataRow = ldtBudget.NewRow
            ldrEstimate("BudgetID") = txtEstimateID.Text.Trim
            ldrEstimate("BudgetGroupDesc") = txtEstimateDesc.Text.Trim
            ldrEstimate("BudgetMiscAmt") = ldrBudget("BudgetMiscAmt")
            ldrEstimate("Status") = "Active"
            ldrEstimate("IsLocked") = 0
            ldrEstimate("IsEstimate") = -1
            ldrEstimate("EmployeeID") = ldrBudget("EmployeeID")
            ' Local server time is converted to UTC, and LastUpdated copies the same value so the
            ' two stamps are identical.
            ldrEstimate("CreatedOn") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            ldrEstimate("LastUpdated") = ldrEstimate("CreatedOn")
            ldtBudget.Rows.Add(ldrEstimate)
            ' Each fp_Update call writes its table on its own, so a failure while copying lines
            ' leaves the tables already written in place.
            fp_Update("Budget", txtEstimateID.Text.Trim, ldtBudget)
            For Each lsTable As String In {"BudgetActivity", "BudgetExpense"}
                Dim ldtLines As DataTable = ff_Rows(lsTable, Request.QueryString("Budgetid"))
                ' The upper bound is fixed when the loop starts. With 3 source lines it stays 2
                ' while the table grows to 6 rows, so only the original rows are copied.
                For i As Integer = 0 To ldtLines.Rows.Count - 1
                    Dim ldrLine As DataRow = ldtLines.NewRow
                    ' ItemArray copies every column, including the old key, which the next line
                    ' overwrites: BAID for service lines, BEID for expense lines.
                    ldrLine.ItemArray = ldtLines.Rows(i).ItemArray
                    ldrLine(If(lsTable = "BudgetActivity", "BAID", "BEID")) = Guid.NewGuid
                    ldrLine("BudgetID") = txtEstimateID.Text.Trim
                    ldrLine("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    ldtLines.Rows.Add(ldrLine)
                Next
                ' Rows loaded by Fill are Unchanged and are left as they are. Only the copies
                ' added above are inserted, so passing the source Budgetid here affects only the
                ' SELECT the builder reads columns from.
                fp_Update(lsTable, Request.QueryString("Budgetid"), ldtLines)
            Next
            Session("NewCreatdEstimateIDFrmBudget") = txtEstimateID.Text.Trim
            ' The ID is stored before the script runs. If the opener has no RefreshOpener, the
            ' catch just closes the window.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget_ConvertBudgettoEstimate), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget_ConvertBudgettoEstimate), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Estimate_CustomLabel") & "','Error Saving Data!'); </script>")
        End Try
    End Sub

    ''' <summary>The rows of psTable (Budget or its line tables) whose BudgetID is psBudgetID.</summary>
    Private Function ff_Rows(ByVal psTable As String, ByVal psBudgetID As String) As DataTable
        Dim ldtRows As New DataTable
        ' The OLE DB provider binds the "?" placeholder by position, so the single parameter fills
        ' it whatever name it has.
        Using da As New OleDbDataAdapter("SELECT * FROM " & psTable & " WHERE BudgetID = ?", CStr(Session("gs_ConnectString")))
            da.SelectCommand.Parameters.AddWithValue("?", psBudgetID)
            da.Fill(ldtRows)
        End Using
        Return ldtRows
    End Function

    ''' <summary>Stores the rows added to pdtRows, read by ff_Rows(psTable, psBudgetID).</summary>
    Private Sub fp_Update(ByVal psTable As String, ByVal psBudgetID As String, ByVal pdtRows As DataTable)
        Using da As New OleDbDataAdapter("SELECT * FROM " & psTable & " WHERE BudgetID = ?", CStr(Session("gs_ConnectString")))
            da.SelectCommand.Parameters.AddWithValue("?", psBudgetID)
            ' The command builder writes the INSERT from the SELECT's columns and stays in scope
            ' until Update finishes.
            Using cb As New OleDbCommandBuilder(da)
                da.Update(pdtRows)
            End Using
        End Using
    End Sub

    Protected Sub lnkNewOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNewOk.Click
        fp_saveEstimate()
    End Sub
End Class
