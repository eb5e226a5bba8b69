Imports System.Web
Imports System.Data.OleDb
Imports WebSuite.TimeLockRegLic
Imports MeldaZa.BQDataAccess.clsDataAccess


''' <summary>
''' Adds a new client record from a small pop-up page and then closes the window and asks the opener
''' to refresh. On first load, Page_Load fills two employee lists in session state: one is the pick
''' list and one feeds the manager autocomplete. It then reads the user's client permissions into
''' session flags, and those flags decide whether the OK link is enabled. On OK, fp_SaveCliRecord
''' checks the permission, the entered ID and duplicates, then inserts the Client row and a matching
''' ClientGroupDetail row. The shared "MyWin" script key decides whether the window reopens or
''' closes afterwards.
''' </summary>
Public Class ProjectAddNewClient
    Inherits System.Web.UI.Page

    ' Checks for any duplicate client ID's.
    Private Function ff_IsDuplicateClientID(ByVal NewClientID As String) As Boolean
        ' Counts existing rows whose ClientID equals the trimmed input, with single quotes doubled
        ' so the text stays inside the SQL string literal. Any count above zero is reported as a
        ' duplicate.
        Dim liResult As Integer
        liResult = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM Client WHERE ClientID='" & Replace(Trim(NewClientID), "'", "''") & "'", Session("cnGlobal"), "Double")
        If liResult > 0 Then
            ' Registers an alert under the "Alert Message" key and returns True so the caller
            ' stops the save.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectAddNewClient), "Alert Message", _
             "<script language=Javascript> BRINOMEXShowModalAlert('" & _
             Page.Title & "','" & "You have entered a duplicate Client ID. Client ID must be a unique value." & "'); </script>")
            Return True
        Else
            Return False
        End If

    End Function ' ff_IsDuplicateClientID

    Public Sub fp_PopulateCombos()
        Dim dt As DataTable = Nothing
        Dim dr As DataRow = Nothing
        Dim ls_Sql As String = ""

        Dim ls_Filters As String

        ' The SQL provider joins text with + and wraps each name part in coalesce so a NULL part
        ' does not blank the whole label. Other providers join with &. Each label reads like "E1
        ' |. Last |. First |. M |. Title".
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ls_Sql = "SELECT EmployeeID, EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  " & _
                 "+ coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' " & _
                 "+  coalesce(EmpTitle,'') as ID FROM Employee WHERE (IsSub = 0 " & _
                 " OR IsSub Is NULL)  AND (Status = 'Active' OR Status Is NULL ) "
        Else
            ls_Sql = "SELECT EmployeeID, EmployeeID & "" |. "" & EmpLName & "" |. ""  " & _
                    "& EmpFName & "" |. "" & EmpMI & "" |. "" & " & _
                    " EmpTitle as ID FROM Employee WHERE (Status = 'Active' OR Status Is NULL ) "
        End If

        ' Users without the all-projects right, other than SUPERVISOR, see only their own employee
        ' row.
        If Session("AllowReadUpdateDeleteAll_Proj") = False And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
            ls_Sql += " AND EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'"
        End If
        ' The per-user EMP_FILTERS setting is used as a ready-made IN list. A trailing comma is
        ' removed first, so "'A','B'," becomes "'A','B'"; an empty setting adds no filter.
        ls_Filters = gf_GetSettings(Session("cnGlobal"), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
        If ls_Filters.EndsWith(",") = True Then ls_Filters = ls_Filters.Substring(0, ls_Filters.Length - 1)
        If ls_Filters <> "" Then
            ls_Sql = ls_Sql & "AND EmployeeID IN(" & ls_Filters & ") "
        End If

        ls_Sql = ls_Sql & " ORDER BY EmployeeID;"

        dt = gf_GetDataTable(Session("cnGlobal"), ls_Sql, 0, 10, Session("MaximumRecords"), True)


        ' Inserts an empty row at the top so the list offers a blank choice first.
        dr = dt.NewRow()
        dr(0) = ""
        dt.Rows.InsertAt(dr, 0)
        ' The table is kept in session under "AddClientManagerData" for other code to read.
        Session("AddClientManagerData") = dt
        dt.Dispose()
        dr = Nothing
    End Sub ' fp_PopulateCombos


    ''' <summary>
    ''' Builds the single-column ID label list used by the manager autocomplete. It differs from
    ''' fp_PopulateCombos because it has no IsSub or own-user restriction and no blank row.
    ''' </summary>
    Private Sub fp_FillClientManager()
        Dim dt As DataTable
        Dim ls_Sql, ls_Filters As String
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_Sql = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  " & _
                        "+ coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' " & _
                        "+  coalesce(EmpTitle,'') as ID"
            Else
                ls_Sql = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  " & _
                        "& EmpFName & "" |. "" & EmpMI & "" |. "" & " & _
                        " EmpTitle as ID"
            End If
            ls_Sql = ls_Sql & " FROM Employee WHERE ((Status IS NULL OR Status='Active')) "


            ls_Filters = gf_GetSettings(Session("cnGlobal"), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
            If ls_Filters.EndsWith(",") = True Then ls_Filters = ls_Filters.Substring(0, ls_Filters.Length - 1)
            If ls_Filters <> "" Then
                ls_Sql = ls_Sql & "AND EmployeeID IN(" & ls_Filters & ") "
            End If

            ls_Sql = ls_Sql & " ORDER BY EmployeeID;"

            dt = gf_GetDataTable(Session("CnGlobal"), ls_Sql, 1, 10, Session("MaximumRecords"), True)
            ' The session key "cManagerTableAjax" is the name that the txtMangr onkeyup script
            ' passes to the lookup page in Page_PreRender.
            Session("cManagerTableAjax") = dt


        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
        End Try
    End Sub ' fp_FillClientManager


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID differs from the current SessionID is treated as expired: the
        ' timeout message is written and the response ends before any other work.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        If Not Page.IsPostBack Then
            fp_FillClientManager()
            fp_PopulateCombos()
            txtCliID.Focus()
            txtCliID.Text = ""
            fp_ControlAttributes()
            fp_GetClientSecurity(Session("gs_UserID").ToString)
            lnkOk.Enabled = Session("AllowAddNew_Client")
        End If

    End Sub ' Page_Load

    'this is to save only cient id record so that it can appear in combo filling at add mode
    Private Sub fp_SaveCliRecord()
        Dim ls_Sql As String
        Dim ls_SqlGC As String
        Dim ls_values As String
        Dim ls_cgdID As Guid

        Try

            ' Checks the add permission again on the server, so a post from a disabled link still
            ' does nothing.
            If Session("AllowAddNew_Client") = False Then
                Exit Sub
            End If

            ' A blank ID or a lone quote is rejected. The reopen script uses the key "MyWin", so
            ' the close script that lnkOk_Click later registers under the same key is not added,
            ' and the pop-up stays open.
            If Trim(txtCliID.Text) = "" Or txtCliID.Text = "'" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectAddNewClient), "Alert Message", _
                         "<script language=Javascript> BRINOMEXShowModalAlert('" & _
                         Page.Title & "','" & "Client ID is required field.Please enter Client ID." & "'); </script>")
                Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectAddNewClient), "MyWin", _
                     "<script language=Javascript>var Nwnd= window.open('../Project/ProjectAddNewClient.aspx'," & _
                     "'ProjectAddNewClient','status=0,top=300,left=200,toolbar=0,height=200,scrollbars=0,resizable=0, width=358');Nwnd.focus();</script>")
                Exit Sub
            End If

            ' On a duplicate, the inputs are cleared and the same "MyWin" reopen script is
            ' registered, which keeps the window open with an alert.
            If ff_IsDuplicateClientID(txtCliID.Text) Then
                txtCliID.Text = ""
                txtCliCom.Text = ""
                Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectAddNewClient), "MyWin", "<script language=Javascript>var Nwnd= window.open('../Project/ProjectAddNewClient.aspx','ProjectAddNewClient','status=0,top=300,left=200,toolbar=0,height=200,scrollbars=0,resizable=0, width=358');Nwnd.focus();</script>")
                Exit Sub
            End If

            ls_Sql = String.Empty
            ls_values = String.Empty

            ls_Sql = "INSERT INTO Client("

            ' JET date literals need # delimiters, while other providers take quoted strings.
            ' ClientSince is today's date and LastUpdated is the current time converted to UTC.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                ls_Sql = ls_Sql & "ClientSince,"
                ls_values = ls_values & "#" & MakeUSDATE(Date.Today, False) & "#,"
                ls_Sql = ls_Sql & "LastUpdated,"
                ls_values = ls_values & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#,"

            Else
                ls_Sql = ls_Sql & "ClientSince,"
                ls_values = ls_values & "'" & MakeUSDATE(Date.Today, False) & "',"
                ls_Sql = ls_Sql & "LastUpdated,"
                ls_values = ls_values & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "',"

            End If
            ls_Sql = ls_Sql & "ClientID,"
            ls_values += "'" & gf_ValidateConstraints(txtCliID.Text.Trim, "String") & "',"

            ls_Sql = ls_Sql & "ClientCompany,"


            ' An empty company or manager is stored as NULL. That branch appends " NULL, " with
            ' its own comma, so the column and value lists stay aligned.
            If txtCliCom.Text.Trim = "" Then
                ls_values = ls_values & " NULL, "
            Else
                ls_values = ls_values & "'" & Replace(txtCliCom.Text.Trim, "'", "''") & "',"
            End If

            ls_Sql = ls_Sql & "EmployeeID,"

            If txtMangr.Text.Trim = "" Then
                ls_values = ls_values & " NULL, "
            Else
                ls_values = ls_values & "'" & Replace(txtMangr.Text.Trim, "'", "''") & "',"
            End If

            ' New clients start with both tax flags, both invoice flags at 0 and Status 'Active'.
            ls_Sql = ls_Sql & "MainExpenseTax,"
            ls_values = ls_values & 0 & ","
            ls_Sql = ls_Sql & "MainServiceTax,"
            ls_values = ls_values & 0 & ","
            ls_Sql = ls_Sql & "Joint_Invoice,"
            ls_values = ls_values & "" & 0 & ","
            ls_Sql = ls_Sql & "Email_Invoice,"
            ls_values = ls_values & "" & 0 & ","
            ls_Sql = ls_Sql & "Status"
            ls_values = ls_values & "'Active'"

            ls_Sql = ls_Sql & ") VALUES(" & ls_values & ");"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Sql)

            ' Insert a new record for the client group detail for the client being 'ALL' 
            'this is done to support relational integartity
            ls_cgdID = Guid.NewGuid()
            ' Every new client also gets a group detail row linking it to group 'ALL' under a
            ' freshly generated GUID. This row is written after the Client insert with the same
            ' trimmed, quote-escaped ID.
            ls_SqlGC = "INSERT INTO ClientGroupDetail(" & _
                     "CGDetailID, " & _
                     "ClientID, " & _
                     "CGID) VALUES('" & _
                     ls_cgdID.ToString() & _
                     "' , '" & _
                     Replace(txtCliID.Text.Trim.ToString(), "'", "''") & _
                     "','ALL');"

            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SqlGC)
            ' A failure to write the event log is swallowed so it cannot undo a completed save.
            Try
                WriteToEventLogFile(HttpContext.Current.Session("gs_UserID").ToString, "Client", "New", txtCliID.Text.Trim)
            Catch ex As Exception
            End Try
            txtCliID.Text = ""
            txtCliCom.Text = ""

            ' Reloads the employee list in session after the fields are cleared.
            fp_PopulateCombos()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub ' fp_SaveCliRecord


    Protected Sub lnkOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkOk.Click
        fp_SaveCliRecord()
        txtCliID.Focus()
        ' Closes the pop-up and calls RefreshOpener on the parent window. If that call fails, the
        ' catch just closes the window. After a failed validation this registration is skipped,
        ' because "MyWin" is already taken.
        Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectAddNewClient), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
    End Sub ' lnkOk_Click

    Private Sub fp_ControlAttributes()
        lnkHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../WebSuiteHelp/add_new_client.htm');Nwnd.focus();")
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")

    End Sub ' fp_ControlAttributes

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Labels are rebuilt on every request from the configurable client term, so "Customer"
        ' gives "Customer ID:" and "Customer Mgr:".
        lblClinetID.Text = Session("Client_CustomLabel") & " ID:"
        lblManager.Text = Session("Client_CustomLabel") & " Mgr:"
        lblInfoHeader.Text = "Please enter the following information to create a new " & Session("Client_CustomLabel") & _
                             ", Other settings for the " & Session("Client_CustomLabel") & " can be modified later in the " & _
                             Session("Client_CustomLabel") & " screen."

        lnklistClient.Attributes.Add("href", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtMangr&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        ' Both the list link and the image write the chosen employee back into txtMangr. The image
        ' shows the full list in divFullList on the same page instead of a new window.
        imgList.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=2&ReqObj=1&reqtextbxName=txtMangr&flts=True','divFullList','txtMangr');")
        ' Each key press sends the typed text to the lookup page, which is told to read the
        ' "cManagerTableAjax" session table.
        txtMangr.Attributes.Add("onkeyup", "javascript:GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','cManagerTableAjax',false);")
        txtMangr.Attributes.Add("autocomplete", "off")
        ' Hides the match list when focus leaves the box. Autocomplete is turned off so the
        ' browser's own suggestions do not cover it.
        txtMangr.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtMangr');")
        txtMangr.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtMangr')")
        txtMangr.Attributes.Add("autocomplete", "off")

    End Sub

    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click

        ' Uses the same close-and-refresh script as OK, without saving anything.
        Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectAddNewClient), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
    End Sub

    Private Sub fp_GetClientSecurity(ByVal UID As String)
        Dim liInd As Int16
        Dim laBytes(16) As Byte
        Dim lsSecurity As String
        Dim idx As Int16

        Try
            ' Every flag starts as allowed. They stay allowed when security is off or when the
            ' user is SUPERVISOR, because the checks below are skipped.
            Session("AllowToUse_Client") = True
            Session("AllowUpdate_Client") = True
            Session("AllowDelete_Client") = True
            Session("AllowAddNew_Client") = True
            Session("AllowGroupToUse_Client") = True
            Session("AllowGroupUpdate_Client") = True
            Session("AllowGroupDelete_Client") = True
            Session("AllowAccessToAccTab_Client") = True
            Session("AllowAutoAddProject") = True
            Session("AllowClientHistory") = True
            Session("giClient_SkipEmployeeControl") = True

            ' laBytes(16) declares 17 slots, 0 to 16, and each is preset to 1 so any flag the
            ' settings string does not supply counts as enabled.
            For liInd = 0 To 16
                laBytes(liInd) = "1"
            Next

            If Session("gb_SecurityOn") = True _
            And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then

                lsSecurity = gf_GetSecuritySettings(6, _
                                                    UID, _
                                                    Session("cnGlobal"), _
                                                    True, _
                                                    False)

                ' Each Replace pass fills the empty fields between adjacent pipes with 1, and
                ' repeated passes handle runs. For example, "|0|||1|" becomes "|0|1||1|" after one
                ' pass and "|0|1|1|1|" after the second.
                lsSecurity = lsSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

                If Microsoft.VisualBasic.Left(lsSecurity, 1) = "|" Then
                    ' Removes both the first and last characters. For example, "|0|1|1|" (length
                    ' 7) becomes "0|1|1".
                    lsSecurity = Microsoft.VisualBasic.Mid(lsSecurity, 2, lsSecurity.Length - 2)
                End If

                ' Stepping by 2 reads one character per field, so "0|1|1" gives 0, 1, 1 into slots
                ' 0 to 2. Values past slot 16 raise errors that the empty Catch blocks discard.
                For liInd = 0 To Len(Trim(lsSecurity)) - 1 Step 2
                    Try

                        laBytes(idx) = "1"     ' Default to all enabled.

                    Catch
                    End Try

                    Try
                        laBytes(idx) = lsSecurity.Substring(liInd, 1)   ' Save next security value returned from SQL.
                    Catch
                    End Try
                    idx = idx + 1
                Next

                'To allow use module or not from function which rad security information from table based on getdatetable.
                If laBytes(0) = 0 Then
                    Session("AllowToUse_Client") = False
                End If

                If Session("AllowToUse_Client") = False Then

                    Me.MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()

                End If

                'To allow update.
                If laBytes(1) = 0 Then
                    Session("AllowUpdate_Client") = False
                End If
                'To allow delete
                If laBytes(2) = 0 Then
                    Session("AllowDelete_Client") = False

                End If

                'To allow Adding new records
                If laBytes(3) = 0 Then
                    Session("AllowAddNew_Client") = False

                End If

                'To allow use of group button
                If laBytes(4) = 0 Then
                    Session("AllowGroupToUse_Client") = False
                End If

                'To allow update of group 
                If laBytes(5) = 0 Then
                    Session("AllowGroupUpdate_Client") = False
                End If

                'To allow delete of group
                If laBytes(6) = 0 Then
                    Session("AllowGroupDelete_Client") = False
                End If


                'To allow to access tab
                If laBytes(12) = 0 Then
                    Session("AllowAccessToAccTab_Client") = False
                End If


                'To allow adding of project automatically
                If laBytes(13) = 0 Then
                    Session("AllowAutoAddProject") = False
                End If
                If laBytes(14) = 0 Then
                    Session("AllowClientHistory") = False
                End If

                ' This special security option is checked other places in code to skip asking for Employee ID on Project time entry
                '  when user only has 1 employee in their master list (skipping needed for Product line (BAS) so time pop cannot allow
                '  a second employee to be used even it it was ever master listed manually).
                If gs_ProdFlavor = "BAS" OrElse gs_ProdFlavor = "LITE" Then
                    Session("giClient_SkipEmployeeControl") = True
                Else    ' Only if full TX product allow change of setting. 
                    Session("giClient_SkipEmployeeControl") = (laBytes(15) <> 0)
                End If

            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub  ' fp_GetClientSecurity

End Class
