' Fills the manual invoice page's lookup lists from the company database: accounts, budgets,
' projects, billable activity and expense items, and earlier manual invoices. It also holds the
' open invoice's working state. Line data lives in view-state ArrayLists, so it travels with the
' page. Query results are cached in Session under "MInv…" keys, and fp_CreateDataStructure empties
' the project, budget and estimate caches so the next populate calls query again. Saved per-user
' filter lists pass through fp_QuoteIDList before they go into IN clauses, and each query picks
' SQL Server or Jet syntax from Session("gs_DataProvider").
#Region " Imports "

Imports System.Data
Imports System.Data.OleDb

#End Region

Partial Public Class ManualInvoice
    Inherits BasePage
#Region " Variable Declaration "

    ''' <summary>
    ''' Kept in the page's view state, so each user's open invoice has its own lines and retainer
    ''' split, and they keep their value between postbacks. A list is created empty on first use and
    ''' the changes made to it in place are saved with the page.
    ''' </summary>
    Private Function ff_ViewStateList(ByVal psKey As String) As ArrayList
        ' ViewState returns Nothing for a key never written, so the list is created and stored
        ' first; callers always get a live list, never Nothing.
        If ViewState(psKey) Is Nothing Then ViewState(psKey) = New ArrayList()
        Return CType(ViewState(psKey), ArrayList)
    End Function
    ''' <summary>
    ''' Each list property below uses its own name as its view-state key, so renaming a key loses
    ''' the values posted back under the old one.
    ''' </summary>
    Private ReadOnly Property fs_MIDescription As ArrayList
        Get
            Return ff_ViewStateList("fs_MIDescription")
        End Get
    End Property
    Private ReadOnly Property fs_MIAmt As ArrayList
        Get
            Return ff_ViewStateList("fs_MIAmt")
        End Get
    End Property
    Private ReadOnly Property fs_MITotalAmt As ArrayList
        Get
            Return ff_ViewStateList("fs_MITotalAmt")
        End Get
    End Property
    Private ReadOnly Property fd_MITax As ArrayList
        Get
            Return ff_ViewStateList("fd_MITax")
        End Get
    End Property
    Private ReadOnly Property fs_PercentComplete As ArrayList
        Get
            Return ff_ViewStateList("fs_PercentComplete")
        End Get
    End Property
    Private ReadOnly Property fd_MITaxAmt As ArrayList
        Get
            Return ff_ViewStateList("fd_MITaxAmt")
        End Get
    End Property
    Private ReadOnly Property fd_MITot As ArrayList
        Get
            Return ff_ViewStateList("fd_MITot")
        End Get
    End Property
    Private ReadOnly Property fd_MIPercentCompleteToTal As ArrayList
        Get
            Return ff_ViewStateList("fd_MIPercentCompleteToTal")
        End Get
    End Property
    Private ReadOnly Property fs_ItemID As ArrayList
        Get
            Return ff_ViewStateList("fs_ItemID")
        End Get
    End Property
    Private ReadOnly Property fs_ItemType As ArrayList
        Get
            Return ff_ViewStateList("fs_ItemType")
        End Get
    End Property
    Private ReadOnly Property fd_Units As ArrayList
        Get
            Return ff_ViewStateList("fd_Units")
        End Get
    End Property
    Private ReadOnly Property fd_Rate As ArrayList
        Get
            Return ff_ViewStateList("fd_Rate")
        End Get
    End Property
    Private ReadOnly Property f_AL_IncomeAccountID As ArrayList
        Get
            Return ff_ViewStateList("f_AL_IncomeAccountID")
        End Get
    End Property
    Private ReadOnly Property f_AL_ExpenseAccountID As ArrayList
        Get
            Return ff_ViewStateList("f_AL_ExpenseAccountID")
        End Get
    End Property
    Private ReadOnly Property f_AL_ClassID As ArrayList
        Get
            Return ff_ViewStateList("f_AL_ClassID")
        End Get
    End Property
    Private ReadOnly Property fb_ExpFlag As ArrayList
        Get
            Return ff_ViewStateList("fb_ExpFlag")
        End Get
    End Property
    Private ReadOnly Property fb_Memo As ArrayList
        Get
            Return ff_ViewStateList("fb_Memo")
        End Get
    End Property
    ''' <summary>
    ''' CDbl(Nothing) is 0 in Visual Basic, so this reads 0 until a value has been set.
    ''' </summary>
    Private Property fi_CurrentPRA As Double
        Get
            Return CDbl(ViewState("fi_CurrentPRA"))
        End Get
        Set(ByVal value As Double)
            ViewState("fi_CurrentPRA") = value
        End Set
    End Property
    ''' <summary>
    ''' Like fi_CurrentPRA, this reads 0 before the first set because the missing view-state entry
    ''' converts to 0.
    ''' </summary>
    Private Property fi_CurrentCRA As Double
        Get
            Return CDbl(ViewState("fi_CurrentCRA"))
        End Get
        Set(ByVal value As Double)
            ViewState("fi_CurrentCRA") = value
        End Set
    End Property
    ''' <summary>
    ''' Kept in the page's view state, so each user's open invoice has its own flag.
    ''' </summary>
    Private Property fb_IsTEELEdited As Boolean
        Get
            ' CBool(Nothing) is False, so the flag starts as not edited on a fresh page.
            Return CBool(ViewState("fb_IsTEELEdited"))
        End Get
        Set(ByVal value As Boolean)
            ViewState("fb_IsTEELEdited") = value
        End Set
    End Property

#End Region

#Region " General Subs/Functions"

    ''' <summary>
    ''' Loads the chart of accounts with each account's type into view state under "AccountIDs", so
    ''' it travels with the page rather than the session.
    ''' </summary>
    Public Sub fp_FillAccountCombos()
        Dim lsSQL As String = ""

        Try
            lsSQL = ("SELECT AccountList.AccountID as ID, AccountList.AccountID +  '  -  ' + AccountList.AccountName  + ' |. ' + AccountTypeList.AccountTypeName AS ActName ")
            ' The inner join drops accounts whose type has no row in AccountTypeList, and accounts
            ' flagged IsInActive = -1 are left out.
            lsSQL = lsSQL & "FROM AccountTypeList INNER JOIN AccountList ON (AccountTypeList.AccountTypeID = AccountList.AccountTypeID AND AccountList.IsInActive <>-1)"
            lsSQL = lsSQL & "ORDER BY AccountTypeList.AccountTypeName, AccountList.AccountName;"
            ' Rows carry ID and ActName ("ID  -  Name |. Type"), sorted by type then name. Errors
            ' are reported.
            Me.ViewState("AccountIDs") = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSQL, 0, 10, CInt(Session("MaximumRecords")), True)

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")

        End Try


    End Sub

    ''' <summary>
    ''' Saves the two build-date boxes as the user's "MI_DisplaySettings" value, in the form
    ''' "start,end", keyed by the upper-cased user ID.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Dim lsCurrentUser As String
        Dim lsSettings As String
        Dim ldStartDate As String
        Dim ldEndDate As String

        Try
            lsCurrentUser = Session("gs_UserID").ToUpper
            ' CDate parses the box text with the server's culture; if either box fails to parse,
            ' the empty Catch below ends the call silently and nothing is written.
            ldStartDate = gf_ConvertDateToString(CDate(txtBuildDateFrom.Text.ToString).Day, CDate(txtBuildDateFrom.Text.ToString).Month, CDate(txtBuildDateFrom.Text.ToString).Year)
            ldEndDate = gf_ConvertDateToString(CDate(txtBuildDateTo.Text.ToString).Day, CDate(txtBuildDateTo.Text.ToString).Month, CDate(txtBuildDateTo.Text.ToString).Year)

            lsSettings = ldStartDate
            lsSettings = lsSettings & "," & ldEndDate

            'Save Settings
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "MI_DisplaySettings", lsSettings, True, lsCurrentUser)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Sets up the table that holds the invoice's lines and clears the cached lookup tables; call
    ''' it before the populate methods so they query again.
    ''' </summary>
    Private Sub fp_CreateDataStructure()

        If Session("MInvmyTable") Is Nothing Then

            Me.f_dtManInv = New DataTable

            ' Fifteen columns are added, in order. Code that reads rows by column name depends on
            ' these exact names and types, such as ClassID as a Guid and ExpFlag as a Boolean.
            Me.f_dtManInv.Columns.Add("Description", Type.GetType("System.String"))
            Me.f_dtManInv.Columns.Add("Amount", Type.GetType("System.Decimal"))
            Me.f_dtManInv.Columns.Add("PercentComplete", Type.GetType("System.Double"))
            Me.f_dtManInv.Columns.Add("Taxpercent", Type.GetType("System.Double"))
            Me.f_dtManInv.Columns.Add("TaxAmt", Type.GetType("System.Decimal"))
            Me.f_dtManInv.Columns.Add("TotalAmt", Type.GetType("System.Decimal"))
            Me.f_dtManInv.Columns.Add("ArrayNum", Type.GetType("System.String"))
            Me.f_dtManInv.Columns.Add("ExpFlag", Type.GetType("System.Boolean"))
            Me.f_dtManInv.Columns.Add("ManInvItemID", Type.GetType("System.String"))
            Me.f_dtManInv.Columns.Add("ManInvItemType", Type.GetType("System.String"))
            Me.f_dtManInv.Columns.Add("ItemUnits", Type.GetType("System.Decimal"))
            Me.f_dtManInv.Columns.Add("ItemRate", Type.GetType("System.Decimal"))
            Me.f_dtManInv.Columns.Add("IncomeAccountID", Type.GetType("System.String"))
            Me.f_dtManInv.Columns.Add("ExpenseAccountID", Type.GetType("System.String"))
            Me.f_dtManInv.Columns.Add("ClassID", Type.GetType("System.Guid"))

            ' The first call stores the new table in Session, so later calls in the same session
            ' find it under "MInvmyTable".
            Session("MInvmyTable") = Me.f_dtManInv
        Else
            Me.f_dtManInv = CType(Session("MInvmyTable"), DataTable)
            ' Clear removes the rows but keeps the columns, so a reused table keeps the schema
            ' built above.
            Me.f_dtManInv.Clear()
        End If


        ' Setting these to Nothing makes fp_PopulateComboProject and fp_PopulateComboBudget take
        ' their query branch on the next call instead of reusing cached rows.
        Session("MInvdtProject") = Nothing
        Session("MInvdtBudget") = Nothing
        Session("MInvdtEstimate") = Nothing


    End Sub

    ''' <summary>
    ''' Binds ddBudget to the open non-estimate budgets. The first call queries and caches the table
    ''' in Session; later calls bind the cached table.
    ''' </summary>
    Private Sub fp_PopulateComboBudget()
        Dim lsSQL As String
        Dim dtRead As IDataReader = Nothing
        Dim lrowSelect As System.Data.DataRow

        If Session("MInvdtBudget") Is Nothing Then
            Try

                ' Budgets (isEstimate = 0) whose status is NULL or Active.
                lsSQL = "SELECT BudgetID FROM Budget WHERE ((status IS NULL OR status = 'Active') and isEstimate = 0) ORDER BY BudgetID;"
                dtRead = gf_ExecuteReader(lsSQL, Session("cnGlobal"))


                Me.dtBudget.Clear()
                Me.dtBudget.Load(dtRead)

                ' A blank row is inserted at index 0 so the drop-down starts with an empty choice;
                ' its text and value are both "".
                lrowSelect = Me.dtBudget.NewRow()
                lrowSelect.Item("BudgetID") = ""
                Me.dtBudget.Rows.InsertAt(lrowSelect, 0)

                With Me.ddBudget
                    .DataSource = Me.dtBudget
                    .DataTextField = "BudgetID"
                    .DataValueField = "BudgetID"
                    .DataBind()
                End With

                ' The cached table already contains the blank first row, so the Else branch shows
                ' the same list without adding another one.
                Session("MInvdtBudget") = dtBudget
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")

            End Try

        Else
            With ddBudget
                .DataSource = CType(Session("MInvdtBudget"), DataTable)
                .DataTextField = "BudgetID"
                .DataValueField = "BudgetID"
                .DataBind()
            End With


        End If

    End Sub

    ''' <summary>
    ''' Loads the selectable projects into dtProject and caches them in Session. It binds no control
    ''' itself. A cached table is reused until fp_CreateDataStructure clears it.
    ''' </summary>
    Private Sub fp_PopulateComboProject()
        Dim lsSQL As String
        Dim lsFilterIDs As String
        Dim dtRead As IDataReader = Nothing
        If Session("MInvdtProject") Is Nothing Then
            Try
                ' Under SQL Server, coalesce keeps a NULL ProjectName from turning the whole ID
                ' into NULL. The Jet branch uses &, which treats Null as an empty string.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    lsSQL = "SELECT   ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID, "
                Else
                    lsSQL = "SELECT  ProjectID & "" |. "" & ProjectName  as ID, "
                End If

                lsSQL = lsSQL + "ProjectID, ProjectCode, ProjectPhase, ProjectName, ClientID, EmployeeID, CliConID, TermID, CurrencyID,ProjectConAmt, "
                lsSQL = lsSQL + "RetainagePercent, MaxRetainageAmt, ProjectConRetainer, NoTax FROM Project "

                ' The EmployeeControl join applies only when employee control is not skipped,
                ' security is on, and the user is not SUPERVISOR. It limits the list to projects
                ' granted to the user with ControlType 1.
                If Session("giBR_SkipEmployeeControl") = False And _
                       Session("gb_SecurityOn") = True And _
                       Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                    lsSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl " & _
                                                   "WHERE  ControlType = 1 " & _
                                                           "AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID").ToString, "'", "''") & "') EC "
                    lsSQL += " ON Project.ProjectID = EC.ControlID "

                End If

                ' Projects on Hold, Canceled or Inactive are excluded. The filter and manager
                ' clauses below begin with AND, so this WHERE must come first.
                lsSQL = lsSQL + "WHERE ((ProjectStatus <> 'Hold') AND (ProjectStatus <> 'Canceled') AND (ProjectStatus <> 'Inactive') )"
                ' The saved "PROJ_FILTERS" setting is a comma-separated ID list. After the
                ' trailing comma is trimmed, a value such as "P1, P2," becomes "'P1','P2'" for the
                ' IN clause.
                lsFilterIDs = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
                If lsFilterIDs.EndsWith(",") Then
                    lsFilterIDs = lsFilterIDs.Substring(0, lsFilterIDs.Length - 1)
                End If
                lsFilterIDs = fp_QuoteIDList(lsFilterIDs)
                ' The saved filter is used only while chkFilters is ticked and the list has at
                ' least one ID; otherwise all matching projects are shown.
                If chkFilters.Checked Then
                    If lsFilterIDs <> "" Then
                        lsSQL = lsSQL + "AND ProjectID IN(" & lsFilterIDs & ") "
                    End If
                End If
                ' When billing other managers' projects is not allowed, only projects whose
                ' EmployeeID is the current user remain.
                If Session("AllowBillOtherMgrs_BR") = False Then
                    lsSQL += " AND (EmployeeID='" & Replace(HttpContext.Current.Session("gs_UserID").ToString, "'", "''") & "') "
                End If
                lsSQL = lsSQL + "ORDER BY ProjectID;"


                dtRead = gf_ExecuteReader(lsSQL, Session("cnGlobal"))
                Me.dtProject.Clear()
                Me.dtProject.Load(dtRead)


                ' With no rows, an alert is shown and the method exits before caching, so the next
                ' call runs the query again.
                If dtProject.Rows.Count = 0 Then
                    Dim strMessage As String = "It seems there are no " & Session("gs_Project_CusLabels_0") & " in your company file. Please add at least one " & Session("gs_Project_CusLabels_0") & " prior to using Manual " & Session("Invoice_CustomLabel") & "."
                    ' JavaScriptStringEncode escapes the message, including its custom labels, so
                    ' it can sit inside the single-quoted script argument.
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Manual Invoice','" & System.Web.HttpUtility.JavaScriptStringEncode(strMessage) & "'); </script>")
                    Exit Sub
                End If

                Session("MInvdtProject") = dtProject
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")

            End Try

        End If


    End Sub

    ''' <summary>
    ''' Builds the item list for the current project: active activities UNION active expenses. It
    ''' caches the list in Session("MIItemsTableAJAX") and then binds ddInvNum to the earlier manual
    ''' invoices.
    ''' </summary>
    Public Sub fp_PopulateComboitems()
        Dim row As DataRow
        Dim lsSQL As String
        Dim lsItems As String = String.Empty

        ' The cache is cleared first. If the query below throws, the exception leaves this method
        ' and the session holds Nothing rather than the previous project's items.
        Session("MIItemsTableAJAX") = Nothing

        ' Items come from one of three places. With employee control on, they are the items
        ' granted to the user in EmployeeControl. Otherwise they are the items tied to
        ' txtProjectID in ProjectControl, if it has any. If not, all active items are used.
        If Session("giBR_SkipEmployeeControl") = False Then
            If Session("gs_DataProvider") = "JET" Then
                ' Activity ID text has eight fields split by " |. ": ID, description, '1', bill
                ' rate, the three tax rates and minimum hours. The '1' in the third field marks an
                ' activity row.
                lsSQL = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' &  '1' & ' |. ' & AC_BillRate & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate &  ' |. ' &  AC_MinHours AS  ID "
                lsSQL = lsSQL & " FROM Activity INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Activity].[ActivityID]"
                lsSQL = lsSQL & " WHERE [EmployeeControl].[ControlType]=2 And [EmployeeControl].[EmployeeID]='" + Replace(Session("gs_UserID").ToString, "'", "''") + "' AND (isInActive=0 OR isInActive Is Null)"
            Else
                ' SQL Server needs the numeric columns CAST to nvarchar, because + between a
                ' string and a number tries numeric addition rather than concatenation. Jet's &
                ' concatenates any type.
                lsSQL = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' +  '1' + ' |. ' + CAST(AC_BillRate AS nvarchar) + ' |. ' + CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(AC_MinHours AS nvarchar) AS ID "
                lsSQL = lsSQL & " FROM Activity INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Activity].[ActivityID]"
                lsSQL = lsSQL & " WHERE [EmployeeControl].[ControlType]=2 And [EmployeeControl].[EmployeeID]='" + Replace(Session("gs_UserID").ToString, "'", "''") + "' AND (isInActive=0 OR isInActive Is Null)"
            End If
        Else
            ' ControlType 2 selects activities. A non-blank result means the project has its own
            ' activity list, and that list replaces the full catalogue.
            If gf_GetProjectCtrlItems(CShort(2), Me.txtProjectID.Text.Trim, CType(Session("cnGlobal"), OleDbConnection)).Trim <> "" Then
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    lsSQL = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' &  '1' & ' |. ' & AC_BillRate & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate &  ' |. ' &  AC_MinHours  AS ID "
                    lsSQL = lsSQL & " FROM Activity INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Activity].[ActivityID]"
                    lsSQL = lsSQL & " WHERE [ProjectControl].[ControlType]=2 And [ProjectControl].[ProjectID]='" + Replace(Me.txtProjectID.Text.Trim, "'", "''") + "' AND (isInActive=0 OR isInActive Is Null)"
                Else
                    lsSQL = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' +  '1' + ' |. ' + CAST(AC_BillRate AS nvarchar) + ' |. ' + CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(AC_MinHours AS nvarchar) AS ID "
                    lsSQL = lsSQL & " FROM Activity INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Activity].[ActivityID]"
                    lsSQL = lsSQL & " WHERE [ProjectControl].[ControlType]=2 And [ProjectControl].[ProjectID]='" + Replace(Me.txtProjectID.Text.Trim, "'", "''") + "' AND (isInActive=0 OR isInActive Is Null)"
                End If
            Else
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    lsSQL = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' &  '1' & ' |. ' & AC_BillRate & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate  &  ' |. ' &  AC_MinHours AS ID "
                    lsSQL = lsSQL & " FROM Activity WHERE (IsInActive = 0 OR IsInActive IS NULL) "
                Else
                    lsSQL = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' +  '1' + ' |. ' + CAST(AC_BillRate AS nvarchar) + ' |. ' + CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(AC_MinHours AS nvarchar) AS ID "
                    lsSQL = lsSQL & " FROM Activity WHERE (IsInActive = 0 OR IsInActive IS NULL) "
                End If

                ' The saved "ACTIVITY_FILTERS" list applies only in this unrestricted branch, and
                ' only when chkFilters is ticked and the list is not empty.
                If chkFilters.Checked Then
                    lsItems = fp_QuoteIDList(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_FILTERS", "", True, Session("gs_UserID").ToString))

                    If lsItems.Length <> 0 Then
                        lsSQL = lsSQL & " AND (ActivityID IN(" & lsItems & ")) "
                    End If
                End If

            End If
        End If

        ' UNION joins the two halves and removes duplicate rows. Both halves return two columns,
        ' so the result keeps the first half's column names: ActivityID and ID.
        lsSQL = lsSQL & " UNION "
        If Session("giBR_SkipEmployeeControl") = False Then
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                ' Expense ID text has nine fields: ID, description, '0', cost, the three tax
                ' rates, markup and a trailing '1'. The '0' in the third field tells expense rows
                ' apart from activity rows.
                lsSQL = lsSQL & "SELECT ExpID,ExpID & ' |. ' & ExpDescription & ' |. ' &  '0' & ' |. ' & ExpCost & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate &  ' |. ' &  ExpMarkup  &  ' |. ' &  '1' AS ID "
                lsSQL = lsSQL & " FROM Expense INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Expense].[ExpID]"
                lsSQL = lsSQL & " WHERE [EmployeeControl].[ControlType]=3 And [EmployeeControl].[EmployeeID]='" + Replace(Session("gs_UserID").ToString, "'", "''") + "' AND (isInActive=0 OR isInActive Is Null) "
            Else
                lsSQL = lsSQL & "SELECT ExpID,ExpID + ' |. ' + ExpDescription + ' |. ' +  '0' + ' |. ' + CAST(ExpCost AS nvarchar) + ' |. ' +  CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(ExpMarkup AS nvarchar) + ' |. ' +  '1' AS ID "
                lsSQL = lsSQL & " FROM Expense INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Expense].[ExpID]"
                lsSQL = lsSQL & " WHERE [EmployeeControl].[ControlType]=3 And [EmployeeControl].[EmployeeID]='" + Replace(Session("gs_UserID").ToString, "'", "''") + "' AND (isInActive=0 OR isInActive Is Null) "
            End If
        Else
            ' ControlType 3 selects expenses and follows the same project-list-or-all logic as the
            ' activity half.
            If gf_GetProjectCtrlItems(CShort(3), Me.txtProjectID.Text.Trim, CType(Session("cnGlobal"), OleDbConnection)).Trim <> "" Then
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    lsSQL = lsSQL & "SELECT ExpID,ExpID & ' |. ' & ExpDescription & ' |. ' &  '0' & ' |. ' & ExpCost & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate &  ' |. ' &  ExpMarkup &  ' |. ' &  '1' AS ID "
                    lsSQL = lsSQL & " FROM Expense INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Expense].[ExpID]"
                    lsSQL = lsSQL & " WHERE [ProjectControl].[ControlType]=3 And [ProjectControl].[ProjectID]='" + Replace(Me.txtProjectID.Text.Trim, "'", "''") + "' AND (isInActive=0 OR isInActive Is Null) "
                Else
                    lsSQL = lsSQL & "SELECT ExpID,ExpID + ' |. ' + ExpDescription + ' |. ' +  '0' + ' |. ' + CAST(ExpCost AS nvarchar) + ' |. ' +  CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(ExpMarkup AS nvarchar) + ' |. ' +  '1' AS ID "
                    lsSQL = lsSQL & " FROM Expense INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Expense].[ExpID]"
                    lsSQL = lsSQL & " WHERE [ProjectControl].[ControlType]=3 And [ProjectControl].[ProjectID]='" + Replace(Me.txtProjectID.Text.Trim, "'", "''") + "' AND (isInActive=0 OR isInActive Is Null) "
                End If
            Else
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    lsSQL = lsSQL & "SELECT ExpID,ExpID & ' |. ' & ExpDescription & ' |. ' &  '0' & ' |. ' & ExpCost & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate &  ' |. ' &  ExpMarkup &  ' |. ' &  '1' AS ID "
                    lsSQL = lsSQL & " FROM Expense WHERE (IsInActive = 0 OR IsInActive IS NULL) "
                Else
                    lsSQL = lsSQL & "SELECT ExpID,ExpID + ' |. ' + ExpDescription + ' |. ' +  '0' + ' |. ' + CAST(ExpCost AS nvarchar) + ' |. ' +  CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(ExpMarkup AS nvarchar) + ' |. ' +  '1' AS ID "
                    lsSQL = lsSQL & " FROM Expense WHERE (IsInActive = 0 OR IsInActive IS NULL) "
                End If
                ' "EXPENSE_FILTERS" narrows only the unrestricted expense half. It is independent
                ' of the activity filter applied above.
                If chkFilters.Checked Then
                    lsItems = fp_QuoteIDList(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EXPENSE_FILTERS", "", True, Session("gs_UserID").ToString))

                    If lsItems.Length <> 0 Then
                        lsSQL = lsSQL & " AND (ExpID IN(" & lsItems & ")) "
                    End If
                End If
            End If

        End If

        If lsSQL <> "" Then
            ' ORDER BY ID sorts the whole union by the composite text, so activities and expenses
            ' are mixed in ID order rather than grouped by kind.
            lsSQL = lsSQL & " ORDER BY ID ASC "
        End If

        lsSQL = lsSQL & ";"

        ' The table is cached for later lookups and is not bound to a control here.
        Session("MIItemsTableAJAX") = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSQL, 0, 10, CInt(Session("MaximumRecords")), True)

        ' Get the Transaction ID from Transactiontable
        lsSQL = "SELECT TransactionID, TransactionInvNum, InvoiceDate, ProjectID, TransactionInvBillAmt "
        ' Earlier manual invoices: TransactionManInv is -1 or 1, the send/bill flag is not 'B',
        ' and late-fee invoices are excluded.
        lsSQL = lsSQL + "FROM TransactionTable WHERE (TransactionManInv = -1 or TransactionManInv = 1) AND TransactionInvSendBillFlag <> 'B' " & _
                 " AND (IsLateFeeInvoice IS NULL Or IsLateFeeInvoice=0)"
        lsSQL = lsSQL + " ORDER BY TransactionInvNum;"

        Me.ddInvNum.DataSource = Nothing
        Me.ddInvNum.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSQL, 0, 0, 0, True)

        ' A leading row with empty number text and a null TransactionID gives ddInvNum an empty
        ' first choice.
        row = DirectCast(ddInvNum.DataSource, DataTable).NewRow()
        row.Item("TransactionInvNum") = ""
        row.Item("TransactionID") = DBNull.Value
        DirectCast(ddInvNum.DataSource, DataTable).Rows.InsertAt(row, 0)

        Me.ddInvNum.DataTextField = "TransactionInvNum"
        Me.ddInvNum.DataValueField = "TransactionID"
        Me.ddInvNum.DataBind()

    End Sub

    ''' <summary>
    ''' Turns a comma-separated ID list into a SQL IN list in which each item is single-quoted with
    ''' inner quotes doubled. Nothing returns "". An input with no items returns an empty string,
    ''' which callers check before adding an IN clause.
    ''' </summary>
    Private Shared Function fp_QuoteIDList(ByVal asList As String) As String
        Dim lsbResult As New System.Text.StringBuilder
        Dim lsbItem As New System.Text.StringBuilder
        Dim lbInQuote As Boolean = False
        Dim lcQuote As Char = "'"c
        Dim lbHasItem As Boolean = False
        Dim i As Integer = 0

        If asList Is Nothing Then Return ""

        ' The scan reads one character at a time. Commas outside quotes end an item, and
        ' whitespace outside quotes is dropped even inside a bare item, so "A B" becomes AB.
        While i < asList.Length
            Dim c As Char = asList(i)
            If lbInQuote Then
                If c = lcQuote Then
                    ' Inside a quoted item, a doubled quote character stands for one literal quote
                    ' and the second one is skipped. For example, 'O''Neil' gives the item O'Neil.
                    If i + 1 < asList.Length AndAlso asList(i + 1) = lcQuote Then
                        lsbItem.Append(c)
                        i += 1
                    Else
                        lbInQuote = False
                    End If
                Else
                    lsbItem.Append(c)
                End If
            ElseIf c = "'"c OrElse c = """"c Then
                lbInQuote = True
                lcQuote = c
                ' Setting the flag here keeps an empty quoted item as an item, while an empty bare
                ' item between two commas is dropped.
                lbHasItem = True
            ElseIf c = ","c Then
                ' Each finished item is wrapped in single quotes with its own quotes doubled. For
                ' example, input P1, 'O''Neil', "x,y" gives 'P1','O''Neil','x,y'.
                If lbHasItem Then
                    If lsbResult.Length > 0 Then lsbResult.Append(",")
                    lsbResult.Append("'").Append(lsbItem.ToString.Replace("'", "''")).Append("'")
                End If
                lsbItem.Length = 0
                lbHasItem = False
            ElseIf Not Char.IsWhiteSpace(c) Then
                lsbItem.Append(c)
                lbHasItem = True
            End If
            i += 1
        End While

        ' Emits the last item, since no comma follows it. An unclosed quote runs to the end of the
        ' string and is emitted here as well.
        If lbHasItem Then
            If lsbResult.Length > 0 Then lsbResult.Append(",")
            lsbResult.Append("'").Append(lsbItem.ToString.Replace("'", "''")).Append("'")
        End If

        Return lsbResult.ToString
    End Function

#End Region
End Class
