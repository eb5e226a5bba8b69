Imports System.Web
Imports System.Web.Mail
Imports System.Data
Imports System.Data.OleDb
Partial Class frmLicense
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Setup runs only on the first request, so the values a user has typed survive postbacks. Any
    ''' pending validation message in session is shown first.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            If Not Session("ReturnedSubscriptionValidationMsg") Is Nothing Then
                If Session("ReturnedSubscriptionValidationMsg") <> "" Then
                    Alert.Show(Session("ReturnedSubscriptionValidationMsg"), "", False, "", Page.Title)
                    ' The message is cleared once shown, so it appears on only one visit.
                    Session("ReturnedSubscriptionValidationMsg") = Nothing
                End If

            End If
            ' This runs before fp_GetData, whose query uses the connection held in session.
            mdlGDataAccess.gp_cnGlobal(True)
            fp_ControlAttributes()
            fp_GetData()
        End If

    End Sub

    Protected Sub lnkValidate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkValidate.Click
        fp_ValidateClick()
    End Sub
    ''' <summary>
    ''' Checks the keys without saving anything. On success it shows the user count and product type
    ''' from TimeLockRegLic, read only after ff_ValidateKeys has returned "OK".
    ''' </summary>
    Protected Sub fp_ValidateClick()
        Dim lvr_str_return = ff_ValidateKeys(txtCompName.Text.Trim, txtLicKey.Text.Trim, txtRegKey.Text.Trim)
        If lvr_str_return <> "OK" Then
            lblMessage.ForeColor = Drawing.Color.Red
            lblMessage.Text = lvr_str_return
            Exit Sub
        End If
        lblMessage.ForeColor = Drawing.Color.Green
        lblMessage.Text = "License and Registration Keys are Valid." & "<BR>" & _
        "Total Licenses = " & gvi_NumOfPaidUsers & "<BR> Product Type = " & TimeLockRegLic.gs_ProdFlavorFullName
    End Sub

    ''' <summary>
    ''' Returns the literal "OK" on success or an error message otherwise, and callers test for that
    ''' exact text. Checks run in order (blank fields, license key, registration key) and the first
    ''' failure is returned, so a blank registration key gives the blank-fields message without any
    ''' licensing call.
    ''' </summary>
    Protected Function ff_ValidateKeys(ByVal pCompanyName As String, ByVal pLicKey As String, ByVal pRegKey As String) As String
        If pCompanyName.Trim = "" Or pLicKey.Trim = "" Or pRegKey.Trim = "" Then
            Return "Company Name, License and Registration Keys cannot be blank"
        Else
            ' ASP.NET session keys are not case sensitive, so "CnGlobal" names the same entry the
            ' other methods read as "cnGlobal".
            Dim lvi_ret_val = TimeLockRegLic.gf_CheckLicensing(CType(Session("CnGlobal"), OleDbConnection), pCompanyName, "WS2015", "BillQuick Web Suite 2015", "2015V160", pLicKey)
            ' Any nonzero result from the license check counts as failure.
            If lvi_ret_val <> 0 Then
                Return "Invalid License Key"
            End If
            Dim lvb_RegKeyCheck As Boolean = False
            lvb_RegKeyCheck = TimeLockRegLic.gf_IsRegKeyOK(pRegKey, pCompanyName, "WS2015E", "2015V160")
            If lvb_RegKeyCheck = False Then
                Return "Invalid Registration Key"
            End If

        End If
        Return "OK"
    End Function


    ''' <summary>
    ''' Saves in a fixed order: validate, copy license values into session, write the company name,
    ''' replace the license row, update WebUsers, replace the stored registration key, then
    ''' redirect. An invalid key stops it before any write.
    ''' </summary>
    Protected Sub fp_Save()
        Dim lvr_str_return = ff_ValidateKeys(txtCompName.Text.Trim, txtLicKey.Text.Trim, txtRegKey.Text.Trim)

        If lvr_str_return <> "OK" Then
            lblMessage.ForeColor = Drawing.Color.Red
            lblMessage.Text = lvr_str_return
            Exit Sub
        End If
        ' set the session variables gs_ProdCode, gvi_NumOfPaidUsers, gs_ProdName

        Session("gvi_NumOfPaidWebUsers") = TimeLockRegLic.gvi_NumOfPaidUsers
        Session("gs_ProdFlavor") = TimeLockRegLic.gs_ProdFlavor
        Session("ProdCode") = TimeLockRegLic.gs_ProdCode
        Session("gs_ProdName") = TimeLockRegLic.gs_ProdName
        Dim lvs_Sql As String
        Dim lvs_LastUpdated As String = String.Empty
        ' The date delimiter depends on the provider. "JET" (in any case, because of UCase) gets
        ' #date#, and all others get 'date'.
        If UCase(Session("gs_DataProvider")) = "JET" Then
            lvs_LastUpdated &= "#" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"
        Else
            lvs_LastUpdated &= "'" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
        End If

        'Update Company Name if there is one. 
        lvs_Sql = "SELECT COUNT(*) FROM Company;"
        ' If Company has rows, the UPDATE renames every row. An empty table gets one inserted row
        ' instead.
        If gf_ExecuteQueryScalar(lvs_Sql, CType(Session("cnGlobal"), OleDbConnection), "Double") > 0 Then
            lvs_Sql = "UPDATE Company "
            lvs_Sql &= "SET CoName = '" & gf_CleanString(txtCompName.Text.Trim) & "', LastUpdated=" & lvs_LastUpdated & ";"
        Else
            lvs_Sql = "INSERT INTO Company(CoName,LastUpdated) VALUES ('" & gf_CleanString(txtCompName.Text.Trim) & "'," & _
            lvs_LastUpdated & ");"
        End If
        ' Errors from the company write are ignored, so the license save still goes on.
        Try
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lvs_Sql)
        Catch ex As Exception
        End Try


        ' Deleting before inserting leaves one BQLicense row for this product code.
        lvs_Sql = "DELETE FROM BQLicense "
        lvs_Sql += "WHERE ProductCode = ?;"
        fp_ExecuteWithParams(lvs_Sql, Session("ProdCode") & "")

        lvs_Sql = "INSERT INTO BQLicense ("
        lvs_Sql += "ProductCode, LicKey, NumofUsers,LastUpdated) VALUES("
        lvs_Sql += "'" & TimeLockRegLic.gs_ProdCode & "'," & _
        "'" & txtLicKey.Text.Trim.Replace("'", "''") & "','" & _
        TimeLockRegLic.gvi_NumOfPaidUsers & "'," & _
        lvs_LastUpdated & ");"
        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lvs_Sql)

        If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
            lvs_Sql = "UPDATE WebUsers"
            lvs_Sql += " SET Misc1=?, Misc2= ?,"
            ' Only WebUsers rows whose ProductID begins with WS2015 are updated.
            lvs_Sql += " LastUpdated = '" & Date.UtcNow & "' , ProductID=?  WHERE ProductID LIKE 'WS2015%';"
        Else
            lvs_Sql = "UPDATE WebUsers"
            lvs_Sql += " SET Misc1=?, Misc2= ?, "
            lvs_Sql += " LastUpdated= #" & MakeUSDATE(Date.UtcNow, True) & "# , ProductID=?  WHERE ProductID LIKE 'WS2015%';"

        End If
        ' OleDb binds "?" placeholders by position. Misc1 and ProductID receive the product code
        ' and Misc2 receives the client IP, in that order.
        fp_ExecuteWithParams(lvs_Sql, Session("ProdCode") & "", HttpContext.Current.Session("gs_ClientIPAddress") & "", Session("ProdCode") & "")
        lvs_Sql = "DELETE FROM BQSTable "
        lvs_Sql += "WHERE ParamName = 'WS2015_REGKEY';"
        ' Old registration key rows are removed before gf_WriteSettings stores the new key.
        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lvs_Sql)

        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "WS2015_REGKEY", txtRegKey.Text.Trim, False, "")

        ' Session("ReturnURL") must be set before this page is used, because both Save and Close
        ' redirect to it.
        Response.Redirect(CStr(Session("ReturnURL")))

    End Sub

    ''' <summary>
    ''' Loads only the first Company row into the text box and session. With an empty table or a
    ''' failed query, both are left unchanged. Appending "" turns a DBNull name into an empty
    ''' string.
    ''' </summary>
    Protected Sub fp_GetData()
        Dim lvdr_Results As IDataReader = Nothing
        Dim lvs_sql As String = "SELECT * FROM Company;"
        Try

            lvdr_Results = gf_ExecuteReader(lvs_sql, CType(Session("cnGlobal"), OleDbConnection))


            If lvdr_Results.Read Then
                Session("CurrentDBCompanyName") = lvdr_Results("CoName") & ""
                txtCompName.Text = lvdr_Results("CoName") & ""
            End If
        Catch ex As Exception

        Finally

            ' Runs even when the query throws, in which case the reader is still Nothing.
            gp_CloseReader(lvdr_Results)

        End Try

    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSave.Click
        fp_Save()
    End Sub

    Protected Sub lnkClose_Click(sender As Object, e As EventArgs) Handles lnkClose.Click
        Response.Redirect(CType(Session("ReturnURL"), String), True)
    End Sub


    ''' <summary>
    ''' Each value is added as a parameter in argument order, matching the placeholders left to
    ''' right. The connection is opened only if it was closed, and closed only if opened here, so a
    ''' connection already open stays open.
    ''' </summary>
    Private Sub fp_ExecuteWithParams(ByVal pSql As String, ByVal ParamArray pValues() As String)
        Dim lvcn_Conn As OleDbConnection = CType(Session("cnGlobal"), OleDbConnection)
        Dim lvb_Opened As Boolean = False
        If lvcn_Conn.State <> ConnectionState.Open Then
            lvcn_Conn.Open()
            lvb_Opened = True
        End If
        Try
            Using lvcmd_Command As New OleDbCommand(pSql, lvcn_Conn)
                For Each lvs_Value As String In pValues
                    lvcmd_Command.Parameters.AddWithValue("?", lvs_Value)
                Next
                lvcmd_Command.ExecuteNonQuery()
            End Using
        Finally
            If lvb_Opened Then lvcn_Conn.Close()
        End Try
    End Sub

    Private Sub fp_ControlAttributes()
        ' The help link runs the page's DisplayHelp script instead of navigating.
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/licensing_and_registration.htm',false)")
        ' The label prefix comes from the session's custom company label.
        lblCompName.Text = Session("CompanyCustomLabel") & " Name:"
    End Sub

End Class
