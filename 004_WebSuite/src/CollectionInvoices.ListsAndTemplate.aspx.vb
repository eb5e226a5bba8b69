' Supplies the From/To range pickers on the collection invoices page and chooses the report
' template file for a project invoice. ff_Build_ddTables runs a per-list-type query that yields
' one "ID" column of "key |. name" strings and caches the table in Session("CollectionListTable");
' the page's PreRender handler passes that same name to the client-side GetItems script on txtFrom
' and txtTo. fp_setListAttributes points the two list images at GetFullList with arguments chosen
' by the text selected in cmbViewBy. ff_GetInvoiceTemplate resolves a template by checking joint,
' then manual, then custom project settings, then contract type, and falls back to the hourly file
' on any error.
Imports WebSuite.BQTime

Partial Public Class CollectionInvoices
    Inherits BasePage

#Region "PDF Invoices"


    ''' <summary>
    ''' Returns a one-column table named ID for the requested list type, or Nothing for an unknown
    ''' type, and stores any table it builds in Session("CollectionListTable"). Each row
    ''' concatenates key and name with " |. ", so client "C01" with a null ClientCompany becomes
    ''' "C01 |. ". FiltersOn only affects the Client, Project and manager lists.
    ''' </summary>
    Private Function ff_Build_ddTables(ByVal pTableName As String, ByVal FiltersOn As Boolean, ByVal pUserID As String, ByVal MaxRecords As Integer, ByVal pDataProvider As String, ByRef CN As OleDbConnection) As DataTable
        Dim lsSQL As String = String.Empty
        Dim lsFilterList As String
        ' Each known case overwrites this empty table, and the Else case returns Nothing instead,
        ' so callers must handle Nothing.
        ff_Build_ddTables = New DataTable
        Select Case pTableName
            Case "Client"
                ' Access's ISNULL takes one argument, so the JET query wraps it in IIF. The
                ' two-argument form is used for other providers. Either way a null company becomes
                ' '' and does not blank out the whole concatenated ID.
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lsSQL = "SELECT Client.ClientID + ' |. ' + IIF(ISNULL(ClientCompany),'',ClientCompany) AS ID FROM Client  "
                Else
                    lsSQL = "SELECT Client.ClientID + ' |. ' + ISNULL(ClientCompany,'') AS ID FROM Client  "
                End If
                ' The employee restriction applies only when the skip flag is False, security is
                ' on, and the user is not SUPERVISOR (compared case-insensitively). Clients are
                ' then limited to those owning at least one project listed for the user in
                ' EmployeeControl with ControlType 1. DISTINCT keeps a client with several such
                ' projects from appearing more than once.
                If Session("giCollection_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
                    And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                    lsSQL &= "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                    lsSQL &= "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                    lsSQL += "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                    lsSQL &= "ON Project.ProjectID = EC2.ControlID) EC "
                    lsSQL &= "ON Client.ClientID = EC.ClientID "
                End If
                If FiltersOn = True Then
                    ' The saved filter list is kept in session and inserted verbatim inside
                    ' IN(...). An empty setting adds no WHERE clause at all.
                    Session("Collection_ClientFilterList") = mdlGProc.gf_GetSettings(CN, "CLIENT_FILTERS", "", True, pUserID)
                    If Session("Collection_ClientFilterList") <> "" Then
                        lsSQL += " WHERE (Client.ClientID IN(" & Session("Collection_ClientFilterList") & ")) "
                    End If
                End If
                ' The sort field is appended after "Client.", so any stored value must be a column
                ' of the Client table. ClientID is the default when nothing is set.
                If Session("Collection_ClientListSortField") = "" Then Session("Collection_ClientListSortField") = "ClientID"
                lsSQL += " ORDER BY Client." & Session("Collection_ClientListSortField") & ";"
                ff_Build_ddTables = mdlGDataAccess.gf_GetDataTable(CN, lsSQL, 0, 10, MaxRecords, True)
                ' This cached table is what the autocomplete handlers wired in PreRender refer to
                ' by name.
                Session("CollectionListTable") = ff_Build_ddTables

                Return ff_Build_ddTables

            Case "Project"
                ' Unlike the client and group queries, ProjectName is concatenated without a null
                ' guard.
                lsSQL = "SELECT ProjectID + ' |. ' + ProjectName as ID FROM Project  "
                If Session("giCollection_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
                    And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                    ' Projects are restricted directly to the ControlIDs listed for the user with
                    ' ControlType 1, under the same three conditions as the client list.
                    lsSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE " _
                        & " ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                    lsSQL += " ON Project.ProjectID = EC.ControlID "
                End If
                If FiltersOn = True Then
                    Session("Collection_ProjectFilterList") = mdlGProc.gf_GetSettings(CN, "PROJ_FILTERS", "", True, pUserID)
                    lsFilterList = Session("Collection_ProjectFilterList")
                    ' A stored list such as "'P1','P2'," is trimmed to "'P1','P2'" before it goes
                    ' into IN(). Only the project list gets this trimming.
                    If lsFilterList.EndsWith(",") = True Then lsFilterList = lsFilterList.Substring(0, (lsFilterList.Length - 1))
                    Session("Collection_ProjectFilterList") = lsFilterList
                    If Session("Collection_ProjectFilterList") <> "" Then
                        lsSQL += " WHERE (ProjectID IN(" & Session("Collection_ProjectFilterList") & ")) "
                    End If
                End If
                If Session("Collection_ProjectListSortField") = "" Then Session("Collection_ProjectListSortField") = "ProjectID"
                lsSQL += " ORDER BY " & Session("Collection_ProjectListSortField") & ";"
                ff_Build_ddTables = mdlGDataAccess.gf_GetDataTable(CN, lsSQL, 0, 10, MaxRecords, True)
                Session("CollectionListTable") = ff_Build_ddTables
                Return ff_Build_ddTables

            ' Both manager views share the same employee list. It is limited to rows where IsSub
            ' is 0.
            Case "Project Manager", "Client Manager"
                lsSQL = "SELECT EmployeeID + ' |. ' + EmpFName + ' ' + EmpLName as ID FROM Employee "
                lsSQL += "WHERE IsSub=0 "
                ' gs_EmpFilter is appended directly after "WHERE IsSub=0 ", so it must supply its
                ' own leading AND and a trailing space for the fragments that follow.
                If Session("gs_EmpFilter") <> "" Then
                    lsSQL += Session("gs_EmpFilter")
                End If
                If FiltersOn = True Then
                    Session("Collection_EmployeeFilterList") = mdlGProc.gf_GetSettings(CN, "EMP_FILTERS", "", True, pUserID)
                    If Session("Collection_EmployeeFilterList") <> "" Then
                        ' The filter is joined with AND because the query already has a WHERE
                        ' clause. It relies on the preceding text ending in a space.
                        lsSQL += "AND (EmployeeID IN(" & Session("Collection_EmployeeFilterList") & ")) "
                    End If
                End If
                If Session("Collection_EmployeeListSortField") = "" Then Session("Collection_EmployeeListSortField") = "EmployeeID"
                ' There is no table prefix here, so the stored sort field must be an Employee
                ' column name. EmployeeID is the default.
                lsSQL += "ORDER BY " & Session("Collection_EmployeeListSortField") & ";"
                ff_Build_ddTables = mdlGDataAccess.gf_GetDataTable(CN, lsSQL, 0, 10, MaxRecords, True)
                Session("CollectionListTable") = ff_Build_ddTables
                Return ff_Build_ddTables

            ' The group lists have no employee restriction and no saved filters, so FiltersOn and
            ' pUserID are ignored for them.
            Case "Client Group"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lsSQL = "SELECT CGID + ' |. ' + IIF(ISNULL(CGName),'',CGName) AS ID FROM ClientGroup  "
                Else
                    lsSQL = "SELECT CGID + ' |. ' + ISNULL(CGName,'') AS ID FROM ClientGroup  "
                End If
                If Session("Collection_CGListSortField") = "" Then Session("Collection_CGListSortField") = "CGID"
                lsSQL += "ORDER BY " & Session("Collection_CGListSortField") & ";"
                ff_Build_ddTables = mdlGDataAccess.gf_GetDataTable(CN, lsSQL, 0, 10, MaxRecords, True)
                Session("CollectionListTable") = ff_Build_ddTables
                Return ff_Build_ddTables

            Case "Project Group"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lsSQL = "SELECT PGID + ' |. ' + IIF(ISNULL(PGName),'',PGName) AS ID FROM ProjectGroup  "
                Else
                    lsSQL = "SELECT PGID + ' |. ' + ISNULL(PGName,'') AS ID FROM ProjectGroup  "
                End If
                If Session("Collection_PGListSortField") = "" Then Session("Collection_PGListSortField") = "PGID"
                lsSQL += "ORDER BY " & Session("Collection_PGListSortField") & ";"
                ff_Build_ddTables = mdlGDataAccess.gf_GetDataTable(CN, lsSQL, 0, 10, MaxRecords, True)
                Session("CollectionListTable") = ff_Build_ddTables
                Return ff_Build_ddTables

            ' Unrecognised list names produce Nothing and leave the session cache unchanged.
            Case Else
                Return Nothing
        End Select
    End Function

    '**************************************************************************
    ' Description:  Set list button attributes
    '**************************************************************************
    Private Sub fp_setListAttributes()
        ' Chooses the GetFullList arguments for both list images by matching the selected view-by
        ' text against the session custom labels. For a project label "Job", the texts "Job", "Job
        ' Manager" and "Job Group" each reach a different branch. If no branch matches, the
        ' OnClick attributes are left as they were.
        Dim lsViewBy As String
        ' This flag is never set to True, so it concatenates as the text "False" in every branch
        ' that uses it.
        Dim lsFilters As Boolean = False

        lsViewBy = cmbViewBy.SelectedItem.Text
        If lsViewBy = Session("Client_CustomLabel") Then
            ' Only the client branch sends flts=True and the employee-control skip flag, which
            ' keeps the popup consistent with the restriction in ff_Build_ddTables.
            imgListFrom.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=5&ReqObj=0&reqtextbxName=txtFrom" _
                & "&flts=True&SkipEmployeeControl=" & Session("giCollection_SkipEmployeeControl") & "','divFullList','txtFrom');swapDivFullList('#txtFrom');")
            imgListTo.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=5&ReqObj=0&reqtextbxName=txtTo" _
                & "&flts=True&SkipEmployeeControl=" & Session("giCollection_SkipEmployeeControl") & "','divFullList','txtTo');swapDivFullList('#txtTo');")
        ElseIf lsViewBy = Session("gs_Project_CusLabels_0") Then
            ' The project branch adds two ViewState permission flags to the query string. These
            ' are empty text when they are not set.
            imgListFrom.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=1&reqtextbxName=txtFrom" _
                & "&flts=" & lsFilters & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "&pAllowViewTEExpOfProjsIManage=" & ViewState("giViewTEndExpForProjsImanage") & "','divFullList','txtFrom');swapDivFullList('#txtFrom');")
            imgListTo.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=1&reqtextbxName=txtTo" _
                & "&flts=" & lsFilters & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "&pAllowViewTEExpOfProjsIManage=" & ViewState("giViewTEndExpForProjsImanage") & "','divFullList','txtTo');swapDivFullList('#txtTo');")
        ElseIf (lsViewBy = Session("gs_Project_CusLabels_0") & " Manager") _
            OrElse (lsViewBy = Session("Client_CustomLabel") & " Manager") Then
            ' Project and client managers share one employee popup, so the two label checks are
            ' combined with OrElse.
            imgListFrom.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=0&CRul=True&reqtextbxName=txtFrom&flts=" & lsFilters & "','divFullList','txtFrom');swapDivFullList('#txtFrom');")
            imgListTo.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=0&CRul=True&reqtextbxName=txtTo&flts=" & lsFilters & "','divFullList','txtTo');swapDivFullList('#txtTo');")
        ElseIf lsViewBy = Session("Client_CustomLabel") & " Group" Then
            ' The two group branches differ only in the txtBx value passed to GetFullList.
            imgListFrom.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=10&ReqObj=0&CRul=True&reqtextbxName=txtFrom&flts=" & lsFilters & "','divFullList','txtFrom');swapDivFullList('#txtFrom');")
            imgListTo.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=10&ReqObj=0&CRul=True&reqtextbxName=txtTo&flts=" & lsFilters & "','divFullList','txtTo');swapDivFullList('#txtTo');")
        ElseIf lsViewBy = Session("gs_Project_CusLabels_0") & " Group" Then
            imgListFrom.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=9&ReqObj=0&CRul=True&reqtextbxName=txtFrom&flts=" & lsFilters & "','divFullList','txtFrom');swapDivFullList('#txtFrom');")
            imgListTo.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=9&ReqObj=0&CRul=True&reqtextbxName=txtTo&flts=" & lsFilters & "','divFullList','txtTo');swapDivFullList('#txtTo');")
        End If
    End Sub
    '**************************************************************************
    ' Description:  Get the invoice template file for a project invoice
    ' Parameters: project ID and invoice number
    ' Returns:    invoice template file name
    '**************************************************************************
    Private Function ff_GetInvoiceTemplate(ByVal pProjectID As String, ByVal pInvNum As String) As String
        ' Resolves the template in priority order: joint invoice, manual invoice, custom project
        ' file, then contract type. For a transaction that is neither joint nor manual, on a
        ' non-custom project with contract type "Retainer", the result is the REPORTS_RNTEINV
        ' setting with the fixed invoice file as fallback.
        Dim lsInvFile As String = ""
        ' This initial value is not returned directly. Every path returns its own value, and the
        ' Catch returns the same hourly file.
        lsInvFile = "Hourly Invoices\Hourly Invoice.rpc"
        Dim lsSql As String = ""
        Dim lsSProviderType As String = ""
        Dim lsTransJointInv As String = ""
        Dim lsTransManualInv As String = ""
        Dim lsTransCustomInv As String = ""

        'Comment: If a transaction (HR or MI) is being invoiced under a Joint or Manual invoice
        'plan, the print out would show the file under JointInvoiceRpt property/ManualInvoiceRpt
        'property can be customized and a different file other than the ones located below.
        'it should look for the file name in the JointInvoiceRpt (in case of Joint Invoice),/ManualInvoiceRpt (in case of Manual Invoice), if filename is not empty, it would launch that file, 
        'if the file is empty, it use one of the standard files below, depending on JointInvoiceType (if its joint)/Manual Inv Typel. 
        'If its not a joint Invoice or not a Manual Invoice, 
        'it should launch sConType or CustomInvFile depending
        'on the type of Invoice either a customized invoice document or a standard invoice based on Contract type.

        Try
            ' Looks only at unpaid transactions (PayID IS NULL) for this project and invoice
            ' number. The scalar call yields a single value, which is compared to "-1" as the
            ' flag's true value.
            lsSql = "SELECT TransactionJointInv FROM TransactionTable WHERE (PayID IS NULL) AND (ProjectID = '" & Replace(pProjectID, "'", "''") & "') "
            lsSql = lsSql & "AND (TransactionInvNum = '" & Replace(pInvNum, "'", "''") & "');"
            lsTransJointInv = mdlGDataAccess.gf_ExecuteQueryScalar(lsSql, CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection))

            If lsTransJointInv = "-1" Then 'Joint Invoice Selected
                ' The custom joint file is read only when the project's joint type is 'Custom'.
                ' Any other type gives an empty result and falls through to the standard joint
                ' template.
                lsSql = "SELECT ProjectJointInvFile FROM Project WHERE (ProjectJointInvType = 'Custom') AND "
                lsSql = lsSql & "(ProjectID = '" & Replace(pProjectID, "'", "''") & "');"
                lsInvFile = mdlGDataAccess.gf_ExecuteQueryScalar(lsSql, CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                If lsInvFile <> "" Then
                    Return lsInvFile
                Else
                    Return "Joint Invoices\Joint Invoice.rpc"
                End If
            End If

            ' This is reached only when the transaction is not joint, so a joint flag takes
            ' precedence over a manual flag.
            lsSql = "SELECT TransactionManInv FROM TransactionTable WHERE (PayID IS NULL) AND (ProjectID = '" & Replace(pProjectID, "'", "''") & "') "
            lsSql = lsSql & "AND (TransactionInvNum = '" & Replace(pInvNum, "'", "''") & "');"
            lsTransManualInv = mdlGDataAccess.gf_ExecuteQueryScalar(lsSql, CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection))

            If lsTransManualInv = "-1" Then 'Manual Invoice Selected on PreInvoice Screen
                ' Mirrors the joint lookup: a custom manual file is used only for a 'Custom'
                ' manual type, otherwise the standard manual template is returned.
                lsSql = "SELECT ProjectMIFile FROM Project WHERE (ProjectMIType = 'Custom') AND "
                lsSql = lsSql & "(ProjectID = '" & Replace(pProjectID, "'", "''") & "');"
                lsInvFile = mdlGDataAccess.gf_ExecuteQueryScalar(lsSql, CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                If lsInvFile <> "" Then
                    Return lsInvFile
                Else
                    Return "Manual Invoices\Manual Invoice.rpc"
                End If
            End If

            ' The custom invoice file applies only when ProjectInvoiceType is 'Custom' and only
            ' after both joint and manual checks have failed.
            lsSql = "SELECT ProjectInvoiceFile FROM Project WHERE (ProjectInvoiceType = 'Custom') AND "
            lsSql = lsSql & "(ProjectID = '" & Replace(pProjectID, "'", "''") & "');"
            lsTransCustomInv = mdlGDataAccess.gf_ExecuteQueryScalar(lsSql, CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            If lsTransCustomInv <> "" Then
                Return lsTransCustomInv
            End If

            ' A project with no contract type, or no matching row, gets the plain hourly template
            ' without consulting settings.
            lsSql = "SELECT ProjectConType FROM Project WHERE ProjectID = '" & Replace(pProjectID, "'", "''") & "';"
            lsSProviderType = mdlGDataAccess.gf_ExecuteQueryScalar(lsSql, CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            If lsSProviderType = "" Then
                Return "Hourly Invoices\Hourly Invoice.rpc"
            End If

            ' Each contract type maps to a settings key plus a fallback file. The match is
            ' case-insensitive through ToUpper, so "Retainer" and "RETAINER" behave the same. The
            ' three recurring variants share the FIXED key.
            Select Case lsSProviderType.ToUpper
                Case "FIXED"
                    Return mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_FIXEDINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
                Case "HOURLY"
                    Return mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HOURLYINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")
                Case "HOURLY NOT TO EXCEED"
                    Return mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HNTEINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")
                Case "MARKETING"
                    Return mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MARKETINGINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")
                Case "OVERHEAD"
                    Return mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_OVERHEADINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")
                Case "PERCENTAGE"
                    Return mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_PERCENTAGEINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
                Case "RECURRING", "RECURRING WITH CAP", "RECURRING + EXPENSE"
                    Return mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_FIXEDINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
                Case "RETAINER"
                    Return mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RNTEINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
                Case "COST + FIXED FEE", "COST + PERCENTAGE"
                    Return mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_COSTPLUSINV", "Cost Plus Invoices\Cost Plus(by emp title).rpc", False, "")
                ' An unrecognised contract type returns the account-summary hourly variant, which
                ' differs from the file used when the type is empty.
                Case Else
                    Return "Hourly Invoices\Hourly Invoice(acc sum).rpc"
            End Select
        Catch ex As Exception
            ' Any failure in the lookups, including a missing session connection, yields the
            ' standard hourly template instead of an error.
            Return "Hourly Invoices\Hourly Invoice.rpc"
        End Try

    End Function
    '**************************************************************************
    ' Description:  Set page elements and attributes
    '**************************************************************************
    Private Sub CollectionInvoices_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        'define attributes for controls
        txtTo.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'CollectionListTable',false);")
        ' Browser autocomplete is turned off so its suggestions do not compete with the lstMatch
        ' list that GetItems fills from the cached table.
        txtTo.Attributes.Add("autocomplete", "off")
        ' Leaving the textbox hides the match list tied to that box. txtFrom gets the same three
        ' attributes with its own id.
        txtTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtTo');")
        txtFrom.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'CollectionListTable',false);")
        txtFrom.Attributes.Add("autocomplete", "off")
        txtFrom.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtFrom');")
    End Sub

#End Region

End Class
