#Region " Imports "
Imports Bobout_Upload
Imports bobouts_Upload
Imports BQTimeLock2015Netx64.NX
Imports System.Data
Imports System.Data.OleDb
Imports System.Text
#End Region

Partial Class ClassList
    Inherits System.Web.UI.Page

    Private fs_MaxRecords As Integer

#Region " Subs "

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The login code presumably stores the session's ID under "ID"; if the stored value is
        ' missing or differs, the session is treated as expired and Response.End stops the
        ' request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Or does not short-circuit, so gf_GetSingleSecuritySetting is called even when the
        ' session flag is already False; failing either check ends the request with the permission
        ' message.
        If Session("MainSecurity_Class") = False Or gf_GetSingleSecuritySetting(SecurityModuleID.Classes, 0) = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' DataPaging
        fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, "")

        ' Security flags, caller mode and the first data bind happen only on the initial GET; on
        ' postbacks the grid is rebuilt from view state and the event handlers rebind it
        ' themselves.
        If Me.Page.IsPostBack = False Then

            ' Getting the Security State of User
            Call GetClassSecurity()

            ' When the page is opened with FromProject=true, it is narrowed and shows a close
            ' link; hdnFromProject keeps that mode across postbacks so that save, update and
            ' delete can set Session("RefillClass") for the caller.
            If Request.QueryString("FromProject") IsNot Nothing AndAlso Request.QueryString("FromProject").ToString() = "true" Then
                hdnFromProject.Value = "True"
                gridClassList.Width = 600
                lnkCloseClassList.Style.Add("visibility", "visible")
            Else
                hdnFromProject.Value = "False"
                lnkCloseClassList.Style.Add("visibility", "hidden")
            End If

            Call FillClassListGrid()

        End If


    End Sub

    ''' <summary>
    ''' The default sortfield value acts as a marker meaning "no explicit sort", so callers that
    ''' pass nothing get whatever sort the user last chose, read from view state.
    ''' </summary>
    Private Sub FillClassListGrid(Optional ByVal sortfield As String = "ORDER BY ClassName;", Optional ByVal pageIndex As Integer = 0)
        Dim dtClassList As DataTable
        Dim strSQLQueryClass As String

        ' Any exception here is swallowed with no message, and the grid keeps whatever it was last
        ' bound to.
        Try
            ' For example, after the user sorts by ClassName descending, Cancel, Edit and Save
            ' call this with the default and still get "ORDER BY ClassName DESC".
            If sortfield = "ORDER BY ClassName;" AndAlso Me.ViewState("SortField") IsNot Nothing Then
                sortfield = CStr(Me.ViewState("SortField"))
            End If
            strSQLQueryClass = "SELECT * FROM ClassList " & sortfield
            dtClassList = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQLQueryClass, pageIndex, 15, fs_MaxRecords, True)
            If Not dtClassList Is Nothing Then
                gridClassList.DataSource = dtClassList
                gridClassList.DataBind()
            End If

        Catch ex As Exception

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Leaving edit mode shows the footer again, which EditCommand hides while a row is being
    ''' edited.
    ''' </summary>
    Private Sub gridClassList_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridClassList.CancelCommand
        gridClassList.EditItemIndex = -1
        gridClassList.ShowFooter = True
        Call FillClassListGrid()
    End Sub

    ''' <summary>
    ''' ClassID and ClassName are passed to fp_deleteClass through the session rather than as
    ''' arguments, and ClassName is also used there for the event log entry.
    ''' </summary>
    Private Sub gridClassList_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridClassList.DeleteCommand

        Session("ClassID") = CType(e.Item.FindControl("lblClassID"), Label).Text.Trim()
        If Not (CType(e.Item.FindControl("lblClassName"), Label) Is Nothing) Then
            Session("ClassName") = CType(e.Item.FindControl("lblClassName"), Label).Text.Trim()
        End If

        ' A class still referenced elsewhere is not deleted; the user is told to mark it inactive
        ' instead.
        If gf_ClassIDInUse(Session("ClassID")) = True Then

            Alert.Show("Class cannot be deleted because it is used by other transactions. You can however make it inactive.", "", False, "", Me.Page.Title)
            Exit Sub
        End If

        Call fp_deleteClass()
    End Sub
    ''' <summary>
    ''' Hides the footer and puts the clicked row into edit mode, then rebinds so that the row
    ''' renders its edit template.
    ''' </summary>
    Private Sub gridClassList_EditCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridClassList.EditCommand
        gridClassList.ShowFooter = False
        gridClassList.EditItemIndex = e.Item.ItemIndex
        Dim i As Integer = gridClassList.EditItemIndex + 2

        Call FillClassListGrid()
    End Sub
    ''' <summary>
    ''' Only the custom "INSERT" command, compared case-insensitively, is handled here; the standard
    ''' Edit, Update, Delete, Cancel and Sort commands have their own handlers.
    ''' </summary>
    Private Sub gridClassList_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridClassList.ItemCommand

        If e.CommandName.ToUpper() = "INSERT" Then
            Call fp_saveClass(source, e)
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Header, footer and other item types are skipped; for data and edit rows, the delete link
    ''' gets a browser confirm only when the user may delete, and a row without that link is ignored
    ''' by the catch.
    ''' </summary>
    Private Sub gridClassList_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridClassList.ItemDataBound
        Try
            If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
                If Session("AllowDelete_Class") = False Then
                    Exit Sub
                End If
                CType(e.Item.FindControl("imgClassDeleteButton"), LinkButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this Class?');")
            End If
        Catch ex As Exception
            ' No need of handling in the event if imgButton not found
        End Try
    End Sub
    ''' <summary>
    ''' The requested expression must exactly match one of the grid's own column SortExpressions
    ''' before it is used in the ORDER BY text; otherwise the click is ignored.
    ''' </summary>
    Private Sub gridClassList_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridClassList.SortCommand
        If Not IsGridSortExpression(e.SortExpression) Then
            Exit Sub
        End If
        ' The direction is a single value shared by all columns and is flipped on every click, so
        ' the first sort is DESC. For example, clicking ClassName twice gives DESC and then ASC,
        ' and clicking another column next gives DESC again.
        If Me.ViewState("LastSort") Is Nothing Then
            Me.ViewState("LastSort") = "ASC"
        End If
        If Me.ViewState("LastSort") = "ASC" Then
            Me.ViewState("LastSort") = "DESC"
        Else
            Me.ViewState("LastSort") = "ASC"
        End If
        Dim strSort As String = "ORDER BY " & e.SortExpression & " " & Me.ViewState("LastSort")
        Me.ViewState("SortField") = strSort
        Call FillClassListGrid(strSort)
    End Sub
    ''' <summary>
    ''' Matching is ordinal and case-sensitive, so "classname" does not match a column whose
    ''' expression is "ClassName"; an empty or Nothing expression always fails.
    ''' </summary>
    Private Function IsGridSortExpression(ByVal expression As String) As Boolean
        If String.IsNullOrEmpty(expression) Then
            Return False
        End If
        For Each col As DataGridColumn In gridClassList.Columns
            If String.Equals(col.SortExpression, expression, StringComparison.Ordinal) Then
                Return True
            End If
        Next
        Return False
    End Function
    Private Sub gridClassList_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridClassList.UpdateCommand
        Call fp_updateClass(source, e)
    End Sub

    ''' <summary>
    ''' The script closes the popup and resubmits the opener's first form so that it can reload its
    ''' class list; if the opener is unreachable, the catch still closes the window.
    ''' </summary>
    Private Sub lnkCloseClassList_Click(sender As Object, e As EventArgs) Handles lnkCloseClassList.Click
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ClassList), "ClassListClose", "<script language=Javascript> try{  window.close(); parent.window.opener.document.forms[0].submit(); }catch(e){window.close();};</script>")
    End Sub

#End Region

#Region " Functions "
    ''' <summary>
    ''' Builds the INSERT as literal SQL text and uses syntax that depends on the session's data
    ''' provider: "SQL" gets a quoted braced GUID and a quoted date, while any other provider gets
    ''' {guid {...}} and a #date# literal.
    ''' </summary>
    Private Sub fp_saveClass(ByVal sender As Object, ByVal e As DataGridCommandEventArgs)
        Dim strClassID As String
        Dim strClassName As String
        Dim sbSQl As StringBuilder
        Dim iInActive As Short

        Try
            sbSQl = New StringBuilder
            strClassID = String.Empty
            strClassName = DirectCast(e.Item.FindControl("txtNewClassName"), TextBox).Text
            ' Converting a VB Boolean to Short gives -1 for True and 0 for False, so a checked box
            ' stores InActive = -1.
            iInActive = CType(CType(e.Item.FindControl("chkNewInActive"), CheckBox).Checked, Short)


            ' A name made only of spaces counts as empty; the modal alert is shown and nothing is
            ' written.
            If strClassName.Trim() = "" Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ClassList), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter all the required fields.') ; </script>")
                Exit Sub
            End If


            ' Generating New ClassID
            strClassID = Guid.NewGuid().ToString()

            'Insert Class
            sbSQl.Append("INSERT INTO ClassList(ClassID, ClassName, InActive, LastUpdated) VALUES(")
            If Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
                sbSQl.Append(" '{" + strClassID + "}',")
            Else
                sbSQl.Append(" {guid {" + strClassID + "}},")
            End If
            ' Single quotes are doubled so that a name such as O'Neil is written as 'O''Neil'
            ' inside the literal.
            sbSQl.Append("'" + strClassName.Replace("'", "''") + "',")
            sbSQl.Append(iInActive & ",")
            If Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
                ' LastUpdated is the server's current time converted to UTC and formatted by
                ' MakeUSDATE.
                sbSQl.Append("'" + MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) + "')")
            Else
                sbSQl.Append("#" + MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) + "#)")
            End If

            If hdnFromProject.Value = "True" Then
                Session("RefillClass") = True
            End If

            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sbSQl.ToString())


            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ClassList), "Alert Message", "<script language=Javascript> window.status='Data Updated Successfully.' ; </script>")

            ' Inserts are logged with the action "Modify", the same action used by updates.
            WriteToEventLogFile(Session("gs_UserID").ToString(), "Class", "Modify", strClassName)
            ' Leaving edit mode and showing the footer before rebinding returns the grid to its
            ' normal list view.
            gridClassList.EditItemIndex = -1
            gridClassList.ShowFooter = True
            Call FillClassListGrid()

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' Builds the UPDATE the same way as fp_saveClass, with provider-specific GUID and date
    ''' literals, keyed on the row's hidden ClassID label.
    ''' </summary>
    Private Sub fp_updateClass(ByVal sender As Object, ByVal e As DataGridCommandEventArgs)
        Dim strClassID As String
        Dim strClassName As String
        Dim sbSQl As StringBuilder
        Dim iInActive As Short

        Try
            sbSQl = New StringBuilder
            strClassID = CType(e.Item.FindControl("lblClassID"), Label).Text.Trim()
            Dim gClassID As Guid
            ' A label that does not parse as a GUID ends the update silently; parsing also turns
            ' the ID into the standard hyphenated form before it is placed in the WHERE clause.
            If Not Guid.TryParse(strClassID, gClassID) Then
                Exit Sub
            End If
            strClassID = gClassID.ToString()
            strClassName = DirectCast(e.Item.FindControl("txtEditClassName"), TextBox).Text
            iInActive = CType(CType(e.Item.FindControl("chkEditInActive"), CheckBox).Checked, Short)


            If strClassName.Trim() = "" Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ClassList), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter all the required fields.') ; </script>")
                Exit Sub
            End If

            sbSQl.Append("UPDATE ClassList SET ")
            sbSQl.Append("ClassName='" + strClassName.Replace("'", "''") + "',")
            sbSQl.Append("InActive=" & iInActive & ",")
            If Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
                sbSQl.Append("LastUpdated='" + MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) + "'")
                sbSQl.Append(" WHERE (ClassID = '{" + strClassID.Trim() + "}')")
            Else
                sbSQl.Append("LastUpdated=#" + MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) + "#")
                sbSQl.Append(" WHERE (ClassID = {guid {" + strClassID.Trim() + "}})")
            End If

            ' Any failure from here on goes to gp_ExceptionHandler, and then the refill flag,
            ' status message, log entry and rebind are all skipped.
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sbSQl.ToString())

            If hdnFromProject.Value = "True" Then
                Session("RefillClass") = True
            End If

            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ClassList), "Alert Message", "<script language=Javascript> window.status='Data Updated Successfully.' ; </script>")

            WriteToEventLogFile(Session("gs_UserID").ToString(), "Class", "Modify", strClassName)
            gridClassList.EditItemIndex = -1
            gridClassList.ShowFooter = True
            Call FillClassListGrid()

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' Reads the ClassID that gridClassList_DeleteCommand stored in the session, and deletes only
    ''' when it parses as a GUID.
    ''' </summary>
    Private Sub fp_deleteClass()
        Dim strSQL As String

        Try
            Dim gClassID As Guid
            If Not Guid.TryParse(CStr(Session("ClassID")), gClassID) Then
                Exit Sub
            End If
            If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                strSQL = "DELETE FROM ClassList WHERE ClassID ='{" & gClassID.ToString() & "}'"
            Else
                strSQL = "DELETE FROM ClassList WHERE ClassID ={guid {" & gClassID.ToString() & "}}"
            End If

            ' The refill flag, status message, rebind and log entry happen only when at least one
            ' row was actually deleted; zero affected rows leaves the page unchanged.
            If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQL) > 0 Then
                If hdnFromProject.Value = "True" Then
                    Session("RefillClass") = True
                End If

                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ClassList), "Alert Message", "<script language=Javascript> window.status='Data Deleted Successfully.' ; </script>")
                gridClassList.EditItemIndex = -1
                gridClassList.ShowFooter = True
                Call FillClassListGrid()
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Class", "Delete", CType(Session("ClassName"), String))

            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' Sets the four session flags, read, update, delete and add, that gridClassList_ItemDataBound
    ''' and other pages consult; all start as True and are only ever turned off.
    ''' </summary>
    Private Sub GetClassSecurity()

        ' The array has five slots (0 to 4), but only the first four are mapped to flags.
        Dim bytPermission(4) As Byte

        Dim i As Short
        For i = 0 To bytPermission.Length - 1
            bytPermission(i) = CType("1", Byte)
        Next i

        ' Default Class Permissions
        Session("AllowRead_Class") = True
        Session("AllowUpdate_Class") = True
        Session("AllowDelete_Class") = True
        Session("AllowAdd_Class") = True


        Try
            ' Checks apply only when security is on and the user is not SUPERVISOR; otherwise
            ' every flag stays True.
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString().ToUpper() <> "SUPERVISOR" Then

                Dim strSetting As String
                Dim idx, prmidx As Short
                ' The setting is expected to be single-digit values separated by "|", with empty
                ' slots standing for permission sets that have no value yet.
                strSetting = gf_GetSecuritySettings(74, Session("gs_UserID").ToString(), CType(Session("cnGlobal"), OleDbConnection), True, False)

                ' Replace New mPermission Sets with Value 1, Which has All Permissions
                strSetting = strSetting.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

                ' Strip the leading and trailing separator
                If Left(strSetting, 1) = "|" Then
                    ' This removes both the first and the last character, but only when the string
                    ' starts with "|"; "|0|1|1|1|" becomes "0|1|1|1".
                    strSetting = (Mid(strSetting, 2, strSetting.Length - 2))
                End If

                ' Loop to Check The Assignment of Permissions to integer Variable
                idx = 0

                ' Reads every second character, so each value is assumed to be one digit. For
                ' example, "0|1|1|1" gives the values 0, 1, 1 and 1.
                For prmidx = 0 To Len(Trim(strSetting)) - 1 Step 2
                    ' Each slot is first reset to 1, so a character that cannot convert to a Byte
                    ' leaves that permission granted; indexes beyond the array are also swallowed
                    ' by these catches.
                    Try
                        bytPermission(idx) = CType("1", Byte)
                    Catch
                    End Try

                    Try
                        bytPermission(idx) = CType(strSetting.Substring(prmidx, 1), Byte)
                    Catch
                    End Try

                    idx = idx + 1
                Next

                ' Only an exact 0 removes a permission; any other digit keeps it.
                If bytPermission(0) = CType(0, Byte) Then
                    Session("AllowRead_Class") = False
                End If
                If bytPermission(1) = CType(0, Byte) Then
                    Session("AllowUpdate_Class") = False
                End If
                If bytPermission(2) = CType(0, Byte) Then
                    Session("AllowDelete_Class") = False
                End If
                If bytPermission(3) = CType(0, Byte) Then
                    Session("AllowAdd_Class") = False
                End If
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

#End Region

End Class
