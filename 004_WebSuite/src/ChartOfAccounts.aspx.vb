Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text
Imports System.TimeZone

Partial Class ChartOfAccounts_ChartOfAccounts
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Per-request DataSet that holds the "AccountTypes" and "SubAccount" tables behind the two
    ''' drop-downs. The page object is rebuilt on every request, so the tables start empty on each
    ''' postback. The Clear calls before each Fill matter only when a table is filled more than once
    ''' in the same request: without them, Fill would add a second set of rows.
    ''' </summary>
    Dim fds_AccList As New DataSet
    ''' <summary>
    ''' Holds a finished SQL date literal built in fp_update. It is already wrapped in single quotes
    ''' for the SQL provider or in # marks for the others, so it is joined into UPDATE text with no
    ''' further quoting.
    ''' </summary>
    Dim fs_LastUpdated As String = ""

    ''' <summary>
    ''' Guards every request before any other work. A session whose stored "ID" differs from the
    ''' current SessionID gets the expiry message. A user without the module flag gets the
    ''' permission message. Each case stops the response. Only the first GET loads per-user rights,
    ''' fills the form and tree, and reads the row cap. The hidden client values below are refreshed
    ''' on every request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Response.End stops the page here, so no handler or later step runs for a session that
        ' fails this check.
        If Session("ID") <> Session.SessionID Then
            mdlGProc.gp_DisplaySessionTimeOutMessage("")
            Response.Write(mdlGProc.gs_SessionExpireMessage)
            Response.End()
        End If
        'Security Code
        If Session("MainSecurity_CHARTOFACCOUNTS") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(mdlGProc.gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Not IsPostBack Then
            ' Must run before fp_ImplementSecurities, which only reads the giCOA_* session flags
            ' this call writes.
            fp_getUserSecurityChartOfAccounts(Session("gs_UserID"))
            fp_ImplementSecurities()
            ' Fills both drop-downs and resets the form into NEW mode before the tree is built.
            fp_NewAccount()
            PopulateRootLevel()
            FP_ControlAttributesCOA()
            ' The MAX_RECORDS setting, defaulting to "1000", is kept in session and passed as the
            ' row cap to every gf_GetDataTable call that builds the tree.
            Session("MaximumRecords") = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", "1000", False, "")
            ' Sets the opening-balance panel visibility from the account type selected after the
            ' combos were filled.
            fp_ShowHideOpeningBalance()
        End If
        ' Copied into a hidden field on every request, including postbacks, so client script
        ' always sees the current session value.
        txtDecPlaces.Value = Session("No_Decimals")
        mdlWebUI.gp_AddGlobalClientVar(Page)
        ' The Update confirm prompt is stored in the control's state. Removing it on each load
        ' means it survives only when DDAcctype_SelectedIndexChanged, which runs after Load, adds
        ' it again during this same postback.
        lnkUpdate.Attributes.Remove("onclick")
        ' The short date pattern is lower-cased and its four-digit year shortened. For example,
        ' "M/d/yyyy" becomes "m/d/yyyy" and then "m/d/yy". Client-side date handling reads this
        ' hidden value.
        currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
        currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

    End Sub

    ''' <summary>
    ''' Turns the user's stored rights string for module 45 into five session flags: read, update,
    ''' add, delete and print. All five start as allowed. A flag is cleared only when global
    ''' security is on and its slot holds 0. The Boolean result is never assigned, and Page_Load
    ''' ignores it.
    ''' </summary>
    Private Function fp_getUserSecurityChartOfAccounts(ByVal UID As String) As Boolean
        Dim lsFinal As String
        Dim lnCtr As Short
        Dim lnIdx As Short
        Dim lsAllowed(5) As Byte

        Session("giCOA_AllowRead") = True
        Session("giCOA_AllowUpdate") = True
        Session("giCOA_AllowAddNew") = True
        Session("giCOA_AllowDelete") = True
        Session("giCOA_AllowPrint") = True

        'gets the number of allowed access security rights
        For lnCtr = 0 To 5
            lsAllowed(lnCtr) = "1"
        Next

        'Chart Of Accounts
        lsFinal = gf_GetSecuritySettings(45, Session("gs_UserID"), Session("cnGlobal"), True, False)
        ' One Replace pass cannot fill neighbouring gaps, because matches do not overlap. "0|||1"
        ' becomes "0|1||1" after the first pass and "0|1|1|1" after the second. The three passes
        ' cover runs of up to three empty slots.
        lsFinal = lsFinal.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        lnIdx = 0
        ' Steps by 2 so that only the digit positions are read and the pipes are skipped. For
        ' example, "1|0|1|1|0" gives read 1, update 0, add 1, delete 1, print 0. An empty string
        ' gives no iterations, so every flag stays allowed.
        For lnCtr = 0 To CShort(Len(Trim(lsFinal)) - 1) Step 2
            ' Resets the slot to 1 first. If the next Substring-to-Byte conversion fails on a
            ' non-digit, the slot still holds "allowed". Once lnIdx passes 5, both assignments
            ' throw and are swallowed, so extra characters are ignored.
            Try
                lsAllowed(lnIdx) = "1"
            Catch
            End Try
            Try
                lsAllowed(lnIdx) = lsFinal.Substring(lnCtr, 1)
            Catch
            End Try
            lnIdx += 1
        Next

        ' When global security is off, the rights string is parsed but ignored, and every flag
        ' stays True.
        If Session("gb_SecurityOn") = True Then
            If lsAllowed(0) = 0 Then
                Session("giCOA_AllowRead") = False
            End If
            If lsAllowed(1) = 0 Then
                Session("giCOA_AllowUpdate") = False
            End If
            If lsAllowed(2) = 0 Then
                Session("giCOA_AllowAddNew") = False
            End If
            If lsAllowed(3) = 0 Then
                Session("giCOA_AllowDelete") = False
            End If
            If lsAllowed(4) = 0 Then
                Session("giCOA_AllowPrint") = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Applies the giCOA_* flags to the page. No read right ends the response with the permission
    ''' message. Each other missing right disables its button. Without the add right, both New and
    ''' Save are disabled, because Save only inserts new rows.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        If Session("giCOA_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(mdlGProc.gs_SecurityPermissionMessage)
            Response.End()
        End If
        If Session("giCOA_AllowUpdate") = False Then
            lnkUpdate.Enabled = False
        End If
        If Session("giCOA_AllowDelete") = False Then
            lnkDelete.Enabled = False
        End If
        If Session("giCOA_AllowAddNew") = False Then
            LnkNew.Enabled = False
            lnkSave.Enabled = False
        End If
        If Session("giCOA_AllowPrint") = False Then
            lnkPrint.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Attaches browser handlers by function name. Renaming a client script function means changing
    ''' these strings. The description box is capped at 95 characters on both key-up and blur.
    ''' </summary>
    Sub FP_ControlAttributesCOA()
        txtaccBlnc.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtaccBlnc.Attributes.Add("onblur", "javascript:RatesEdited('txtaccBlnc');")
        txtaccBlnc.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtaccname.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtaccno.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtaccDescrpsn.Attributes.Add("onkeyup", "javascript:textLimit(this, 95)")
        txtaccDescrpsn.Attributes.Add("onblur", "javascript:textLimit(this, 95)")
        LnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/chart_of_accounts.htm',false);")

    End Sub

    ''' <summary>
    ''' Binds the account-type list and an initial parent-account list. The parent list holds
    ''' accounts whose type id is 0, shown as "AccountID |. AccountName". Both tables share one
    ''' adapter, whose command text is swapped between fills. Any error is swallowed, so the lists
    ''' may stay unbound.
    ''' </summary>
    Private Sub fp_FillAccountTypesCombo()
        Dim sSQL As String
        Dim myDatAdp As OleDbDataAdapter
        Try
            sSQL = String.Empty
            sSQL = "SELECT AccountTypeID,AccountTypeName FROM AccountTypeList"
            myDatAdp = New OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDbConnection))
            If Not fds_AccList.Tables("AccountTypes") Is Nothing Then
                fds_AccList.Tables("AccountTypes").Clear()
            End If
            myDatAdp.Fill(fds_AccList, "AccountTypes")
            DDAcctype.DataSource = fds_AccList.Tables("AccountTypes")
            DDAcctype.DataBind()
            DDAcctype.DataValueField = "AccountTypeID"
            DDAcctype.DataTextField = "AccountTypeName"

            ' The display text is concatenated in SQL with '+'. The value column is the bare
            ' AccountID, which is what save and update store as ParentAccountID.
            sSQL = "SELECT AccountID,AccountID + ' |. ' + AccountName as NAME from accountlist where accounttypeid=0"

            myDatAdp.SelectCommand.CommandText = sSQL
            If Not fds_AccList.Tables("SubAccount") Is Nothing Then
                fds_AccList.Tables("SubAccount").Clear()
            End If
            myDatAdp.Fill(fds_AccList, "SubAccount")
            DDSubAcctOf.DataSource = fds_AccList.Tables("SubAccount")

            DDSubAcctOf.DataBind()
            DDSubAcctOf.DataValueField = "AccountID"
            DDSubAcctOf.DataTextField = "Name"
            ' The blank item is added after binding and then selected. An empty SelectedValue
            ' means "no parent": fp_saveRecord stores it as DBNull and fp_update as NULL, and the
            ' root query matches either.
            DDSubAcctOf.Items.Add("")
            DDSubAcctOf.SelectedValue = ""
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the whole tree from root accounts, meaning rows whose ParentAccountID is NULL or
    ''' empty. With no search text, every root is loaded. With text, roots are kept only if they
    ''' match it or are the top ancestor of a matching sub-account. Each node carries its child
    ''' count, so deeper levels load on demand. Every caller in this class passes an empty string.
    ''' </summary>
    Private Sub PopulateRootLevel(Optional ByVal pSearchText As String = "")
        Dim tbl As DataTable
        Dim dt As DataTable
        Dim subQuery As String
        Dim ParAcIDs As String = ""
        Dim MaxRecords As Integer = 0
        Dim strSql As String = ""

        tbl = New DataTable
        dt = New DataTable
        strSql = ""
        If pSearchText = "" Then
            Try
                'sl.no 16
                Select Case UCase(Session("gs_DataProvider"))
                    Case "JET"
                        strSql = "SELECT AccountID, AccountID + ' ( ' + AccountName " _
                            & " + ' ) '  as TText, IsInactive, (SELECT count(*) FROM AccountList " _
                            & " WHERE ParentAccountID=AL.AccountID) AS childnodecount FROM AccountList AL WHERE ParentAccountID IS NULL OR ParentAccountID='' "
                    Case Else
                        strSql = "SELECT AccountID, AccountID + ' ( ' + AccountName " _
                            & " + ' ) '  as TText, IsInactive, (SELECT count(*) FROM AccountList " _
                            & " WHERE ParentAccountID=AL.AccountID) AS childnodecount FROM AccountList AL WHERE ParentAccountID IS NULL OR ParentAccountID='' "
                End Select
                ' The table fills TreeView1 only through PopulateNodes. Nodes with children get
                ' PopulateOnDemand, so their sub-accounts are read only when the node is expanded.
                tbl = gf_GetDataTable(Session("CnGlobal"), strSql, 1, 50, Session("MaximumRecords"), True)
                If tbl.Rows.Count > 0 Then
                    ' The tree is cleared before refilling so a reload after save, update or
                    ' delete does not add a second copy of every root.
                    TreeView1.Nodes.Clear()
                    PopulateNodes(tbl, TreeView1.Nodes)
                    TreeView1.ExpandAll()
                    TreeView1.ExpandDepth = 10
                Else
                    TreeView1.Nodes.Clear()
                End If

            Catch ex As Exception
            End Try
        Else
            Try
                ' Doubling single quotes lets search text such as "Owner's" sit inside the quoted
                ' LIKE literal.
                pSearchText = pSearchText.Replace("'", "''")
                ' Matches against the same "ID ( Name )" text the tree displays. A term can
                ' therefore hit either the account number or the name.
                strSql = "SELECT AccountID FROM AccountList WHERE AccountID + ' ( ' + AccountName  + ' ) ' LIKE '%" & pSearchText & "%'"
                strSql += " AND (ParentAccountID IS NOT NULL OR ParentAccountID <> '')"
                dt = gf_GetDataTable(Session("CnGlobal"), strSql, 1, 50, Session("MaximumRecords"), True)
                For Each row As DataRow In dt.Rows
                    ' ff_GetParent climbs the parent chain to the root. For example, a match on
                    ' "1011" under "1010" under "1000" returns "1000". Several matches under one
                    ' root add that root more than once, which does not change the IN list result.
                    subQuery = ff_GetParent(row("AccountID").ToString)
                    ParAcIDs &= "'" & subQuery.Replace("'", "''") & "'" : ParAcIDs &= ","
                Next row
                If ParAcIDs <> "" Then
                    ' Drops the trailing comma: "'1000','2000'," becomes "'1000','2000'".
                    ParAcIDs = ParAcIDs.Substring(0, ParAcIDs.Length - 1)
                End If

                'sl.no 16
                Select Case UCase(Session("gs_DataProvider"))
                    Case "JET"
                        strSql = "SELECT AccountID, AccountID + ' ( ' + AccountName  + ' ) '  as TText, IsInactive, (SELECT COUNT(*) FROM AccountList " _
                            & " WHERE ParentAccountID=AL.AccountID) AS childnodecount FROM AccountList AL WHERE ((ParentAccountID IS NULL OR ParentAccountID='' ))"
                        ' AND binds tighter than OR. The final filter reads: (root AND text
                        ' matches) OR AccountID is one of the collected ancestors. A root
                        ' therefore appears when it matches itself or when any of its descendants
                        ' matches.
                        strSql = strSql & " AND  AccountID + ' ( ' + AccountName  + ' ) '  LIKE '%" & pSearchText & "%'"
                        If ParAcIDs <> "" Then
                            strSql = strSql & " OR AccountID IN (" & ParAcIDs & ")"
                        End If

                    Case Else
                        strSql = "SELECT AccountID, AccountID + ' ( ' + AccountName  + ' ) '  as TText, IsInactive, (SELECT COUNT(*) FROM AccountList " _
                            & " WHERE ParentAccountID=AL.AccountID) AS childnodecount FROM AccountList AL WHERE (ParentAccountID IS NULL OR ParentAccountID='') "
                        strSql = strSql & " AND  AccountID + ' ( ' + AccountName  + ' ) '  LIKE '%" & pSearchText & "%'"
                        If ParAcIDs <> "" Then
                            strSql = strSql & " OR AccountID IN (" & ParAcIDs & ")"
                        End If
                End Select
                tbl = gf_GetDataTable(Session("CnGlobal"), strSql, 1, 50, Session("MaximumRecords"), True)
                If tbl.Rows.Count > 0 Then
                    TreeView1.Nodes.Clear()
                    PopulateNodes(tbl, TreeView1.Nodes)
                    TreeView1.ExpandAll()
                    TreeView1.ExpandDepth = 10
                Else
                    TreeView1.Nodes.Clear()
                End If
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Looks up a type name by AccountTypeID. Despite the parameter name, the value is a type id.
    ''' It is joined into the SQL unquoted, so it must be numeric text.
    ''' </summary>
    Private Function Fp_GetAccoutTypeName(ByVal AccountID As String)
        Dim AccName As String = ""
        Dim strSql As String = ""
        strSql = "SELECT AccountTypeName FROM AccountTypeList WHERE AccountTypeID = " & AccountID.Trim & ";"
        AccName = gf_ExecuteQueryScalar(strSql, Session("cnGlobal"))
        Return AccName
    End Function

    ''' <summary>
    ''' Loads one level: the direct children of parentid, each with its own child count. They are
    ''' appended under parentNode, so each expansion costs one query and grandchildren wait for
    ''' their own expansion.
    ''' </summary>
    Private Sub PopulateSubLevel(ByVal parentid As String, ByVal parentNode As TreeNode)
        Dim dt As New DataTable
        Dim strSql As String = ""

        '28.Creating A TreeView Control Dynamically
        'sl.no 16
        Select Case UCase(Session("gs_DataProvider"))
            Case "JET"
                strSql = "SELECT AccountID, AccountID + ' ( ' + AccountName + ' ) '   " _
                    & "AS TText,IsInactive,(SELECT count(*) FROM AccountList "
                strSql += " WHERE ParentAccountID=AL.AccountID) as childnodecount FROM AccountList AL WHERE ParentAccountID='" & parentid.Replace("'", "''") & "'"
            Case Else
                strSql = "SELECT AccountID, AccountID + ' ( ' + AccountName  + ' ) '  " _
                    & "AS TText,IsInactive,(SELECT count(*) FROM AccountList "
                strSql += " WHERE ParentAccountID=AL.AccountID) as childnodecount FROM AccountList AL WHERE ParentAccountID='" & parentid.Replace("'", "''") & "'"
        End Select
        Try

            dt = gf_GetDataTable(Session("CnGlobal"), strSql, 1, 50, Session("MaximumRecords"), True)
            PopulateNodes(dt, parentNode.ChildNodes)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Creates one node per row. The display text comes from TText, and Value holds the AccountID,
    ''' which the selection, populate and delete code read back as the key. Child counts above 0
    ''' mark the node for on-demand loading. An error part-way leaves the rows added so far in
    ''' place.
    ''' </summary>
    Private Sub PopulateNodes(ByVal dt As DataTable, ByVal nodes As TreeNodeCollection)
        Dim tn As TreeNode
        Dim dr As DataRow
        Try
            For Each dr In dt.Rows
                tn = New TreeNode()
                tn.Text = dr("TText").ToString()
                tn.Value = dr("AccountID").ToString()
                nodes.Add(tn)
                'If node has child nodes, then enable on-demand populating
                tn.PopulateOnDemand = (CInt(dr("childnodecount")) > 0)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A node with Checked set gets "InActive Account" put in front of its existing tooltip. Any
    ''' other node's tooltip is replaced with "Active Account".
    ''' </summary>
    Protected Sub TreeView1_TreeNodeDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles TreeView1.TreeNodeDataBound
        If e.Node.Checked = True Then
            e.Node.ToolTip = e.Node.ToolTip.Insert(0, "InActive Account")
        Else
            e.Node.ToolTip = "Active Account"
        End If
    End Sub


    ''' <summary>
    ''' Raised when a node marked PopulateOnDemand is first expanded. Its Value is the AccountID
    ''' whose children are fetched.
    ''' </summary>
    Protected Sub TreeView1_TreeNodePopulate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles TreeView1.TreeNodePopulate
        Try
            PopulateSubLevel(e.Node.Value, e.Node)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Handles a type change in one of three ways, chosen by ACC_MODE. In EDIT with no tree
    ''' selection, the user is told to pick an account. In EDIT with a selection, the parent list is
    ''' rebuilt without the account and its subtree. If the account has children, Update gets a
    ''' confirm prompt, because fp_update cascades the new type to them. Otherwise, in NEW mode, the
    ''' list shows accounts of the chosen type.
    ''' </summary>
    Protected Sub DDAcctype_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DDAcctype.SelectedIndexChanged

        Dim sSQL As String = String.Empty
        Dim SSQL1 As String = ""
        Dim myDatAdp As OleDbDataAdapter
        ' Built with empty command text. The real SELECT is set just before Fill.
        myDatAdp = New OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDbConnection))
        ' Runs first in every path, so the opening-balance panel always follows the newly chosen
        ' type.
        fp_ShowHideOpeningBalance()
        'sl.no 28. Creating A TreeView Control Dynamically
        If Session("ACC_MODE") = "EDIT" AndAlso IsNothing(TreeView1.SelectedNode) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), _
                                    "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','To change the account type \nPlease! select your Account ID.' ); </script>")
        ElseIf Session("ACC_MODE") = "EDIT" Then

            fp_setSubAccoutnOfCombo()
            If Not IsNothing(TreeView1.SelectedNode) Then
                If TreeView1.SelectedNode.ChildNodes.Count > 0 Then
                    lnkUpdate.Attributes.Add("onclick", "javascript: return confirm('There are some sub Accounts under this Account \n Would you Like to Update the Record \n and change the Subaccounts too?');")
                End If
            End If

        Else
            Try
                ' CLng throws on a non-numeric selected value. The Catch below then leaves the
                ' parent list unchanged.
                sSQL = "SELECT AccountID,AccountID + ' |. ' + AccountName as NAME from accountlist where accounttypeid=" & CLng(DDAcctype.SelectedValue) & " "
                SSQL1 = "SELECT COUNT(AccountID) FROM accountlist WHERE accounttypeid=" & CLng(DDAcctype.SelectedValue) & " "

                ' Counts rows first, so a type with no accounts clears the list instead of binding
                ' it.
                If (gf_ExecuteQueryScalar(SSQL1, Session("cnGlobal"), "Double") > 0) Then

                    myDatAdp.SelectCommand.CommandText = sSQL
                    If Not fds_AccList.Tables("SubAccount") Is Nothing Then
                        fds_AccList.Tables("SubAccount").Clear()
                    End If
                    myDatAdp.Fill(fds_AccList, "SubAccount")
                    DDSubAcctOf.DataSource = Nothing
                    DDSubAcctOf.DataSource = fds_AccList.Tables("SubAccount")
                    DDSubAcctOf.DataBind()
                    DDSubAcctOf.DataValueField = "AccountID"
                    DDSubAcctOf.DataTextField = "Name"
                    DDSubAcctOf.Items.Add("")
                    DDSubAcctOf.SelectedValue = ""
                Else
                    ' With no candidates the list is left fully empty, with no blank item.
                    DDSubAcctOf.Items.Clear()
                    DDSubAcctOf.DataSource = Nothing
                    DDSubAcctOf.DataBind()
                End If
                txtaccname.Focus()
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Collects every descendant of an account, excluding the account itself, breadth-first.
    ''' ArrChildNodes works as a queue, and i points at the next id whose direct children are read
    ''' and appended. The loop ends when i passes the last id found. For example, 1000 with children
    ''' 1010 and 1020, where 1010 has child 1011, returns "'1010','1020','1011'". No children, or
    ''' any error, returns "".
    ''' </summary>
    Function ff_GetAllChildNodes(ByVal pSelectedAccID As String) As String
        Dim _dr As IDataReader = Nothing
        Dim strSql As String = String.Empty
        Dim _AllChildAccIDs As String
        Dim _SelectedAccID As String = pSelectedAccID.Trim
        Dim i As Integer
        Dim _AllChildNodesAccIDs As StringBuilder = New StringBuilder
        i = 1
        Dim ArrChildNodes As New ArrayList
        ArrChildNodes.Add(_SelectedAccID)
        Try
            While ArrChildNodes.Count >= i
                ' One query per account in the subtree. Each id is quoted and escaped so the
                ' finished list can go straight into an IN (...) clause.
                strSql = "SELECT AccountID from AccountList WHERE ParentAccountID = '" & CStr(ArrChildNodes(i - 1)).Replace("'", "''") & "';"
                _dr = gf_ExecuteReader(strSql, Session("cnGlobal"))
                With _dr
                    While .Read
                        ArrChildNodes.Add(_dr("AccountID"))
                        _AllChildNodesAccIDs.Append("'" & CStr(_dr("AccountID")).Replace("'", "''") & "',")
                    End While
                End With
                ' Each reader is closed before the next query runs on the same session connection.
                gp_CloseReader(_dr)
                i += 1
            End While
            ' Removes the trailing comma left by the last Append.
            If _AllChildNodesAccIDs.Length <> 0 Then
                _AllChildNodesAccIDs = _AllChildNodesAccIDs.Remove(_AllChildNodesAccIDs.Length - 1, 1)
            End If
            _AllChildAccIDs = _AllChildNodesAccIDs.ToString
            Return _AllChildAccIDs
        Catch ex As Exception
            Return ""
        Finally
            ' Also runs after an exception, so a reader left open by a failed query is closed too.
            gp_CloseReader(_dr)
        End Try
    End Function

    ''' <summary>
    ''' Image-button version of Save. It checks the same required fields, but focuses name before
    ''' number and does not refresh the opening-balance panel afterwards.
    ''' </summary>
    Protected Sub cmdSave_Click(sender As Object, e As ImageClickEventArgs)
        ' DDAcctype.Text returns the selected value, so an empty value counts as a missing account
        ' type.
        If txtaccno.Text.Trim() = "" Or txtaccname.Text.Trim() = "" Or DDAcctype.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), _
"Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Account Type, Account Number and Account Name are required fields. '); </script>")

            If DDAcctype.Text.Trim = "" Then
                DDAcctype.Focus()
                Exit Sub
            ElseIf txtaccname.Text.Trim = "" Then
                txtaccname.Focus()
                Exit Sub
            ElseIf txtaccno.Text.Trim = "" Then
                txtaccno.Focus()
                Exit Sub
            End If
        Else
            ' The first query returns no rows, since 1 = 2 is never true, but it gives the adapter
            ' the AccountList columns to build an INSERT from. The second counts existing rows
            ' with the entered number, to catch duplicates.
            fp_saveRecord("SELECT * FROM AccountList WHERE 1 = 2 ;", "SELECT COUNT(AccountID) FROM AccountList WHERE AccountID = '" & Me.txtaccno.Text.Trim.Replace("'", "''") & "';")
        End If
    End Sub

    ''' <summary>
    ''' Saves a new account after the required-field check. Focus goes to the first empty field in
    ''' type, number, name order. After a save attempt, the opening-balance panel visibility is
    ''' refreshed.
    ''' </summary>
    Protected Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        If txtaccno.Text.Trim() = "" Or txtaccname.Text.Trim() = "" Or DDAcctype.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), _
"Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Account Type, Account Number and Account Name are required fields. '); </script>")

            If DDAcctype.Text.Trim = "" Then
                DDAcctype.Focus()
                Exit Sub
            ElseIf txtaccno.Text.Trim = "" Then
                txtaccno.Focus()
                Exit Sub
            ElseIf txtaccname.Text.Trim = "" Then
                txtaccname.Focus()
                Exit Sub
            End If
        Else
            fp_saveRecord("SELECT * FROM AccountList WHERE 1 = 2 ;", "SELECT COUNT(AccountID) FROM AccountList WHERE AccountID = '" & Me.txtaccno.Text.Trim.Replace("'", "''") & "';")
            fp_ShowHideOpeningBalance()
        End If
    End Sub
    ''' <summary>
    ''' Writes the edited account back by its AccountID. Any new type is first cascaded to every
    ''' descendant. Then the row itself is updated. An opening balance is posted only if it is
    ''' non-zero, the account has no AP transaction detail rows yet, and it is a balance-sheet
    ''' account. Finally the change is logged and the full tree is reloaded.
    ''' </summary>
    Sub fp_update()
        Dim lsSQL As String = ""
        Dim lsSQL1 As String = ""
        Dim BalanceDate As Object
        Dim OpeningBalance As String
        Dim NewOpeningBalance As Double
        Dim sAcNo As String = ""
        Dim sChlAcNo As String = ""
        ' Only name and number are checked here. The alert text also mentions the account type.
        If txtaccname.Text = "" Or IsNothing(txtaccname.Text) Or txtaccno.Text = "" Or IsNothing(txtaccno.Text) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), _
           "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Account Type, Account Number and Account Name are required fields. ' ); </script>")
            txtaccname.Focus()
            Exit Sub
        End If

        ' Uses the entered balance date, or today's date if none was given. It is stored in
        ' session as well as in the local variable.
        If txtBalanceDate.Text.Length > 0 Then
            Session("AccountBlncDate") = gf_ConvertDateToString(CDate(txtBalanceDate.Text).Day, CDate(txtBalanceDate.Text).Month, CDate(txtBalanceDate.Text).Year)
            BalanceDate = Session("AccountBlncDate")
        Else
            Session("AccountBlncDate") = gf_ConvertDateToString(Date.Today.Day, Date.Today.Month, Date.Today.Year)
            BalanceDate = Session("AccountBlncDate")
        End If
        Try

            'sl.no 16
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    fs_LastUpdated = "'" & mdlGProc.MakeUSDATE(System.DateTime.UtcNow, True) & "'"
                Case Else
                    fs_LastUpdated = " #" & mdlGProc.MakeUSDATE(System.DateTime.UtcNow, True) & "# "
            End Select

            ' With no selected node this throws. The empty Catch below swallows it, so the cascade
            ' is skipped and the main update still runs.
            If TreeView1.SelectedNode.ChildNodes.Count > 0 Then
                ' The first statement retypes the direct children, whose ParentAccountID equals
                ' this account.
                lsSQL = "UPDATE AccountList SET AccountTypeID = " & CLng(DDAcctype.SelectedValue) & ",LastUpdated=" & fs_LastUpdated & ""
                lsSQL = lsSQL & " WHERE ParentAccountID='" & txtaccno.Text.Replace("'", "''") & "';"
                gf_ExecuteQuery(Session("cnGlobal"), lsSQL)

                ' The second statement retypes every row whose parent is any descendant, which
                ' reaches grandchildren and deeper. For example, 1000 → 1010 → 1011: the first
                ' update covers 1010, and "ParentAccountID IN ('1010','1011')" covers 1011.
                sChlAcNo = ff_GetAllChildNodes(txtaccno.Text)

                If sChlAcNo <> "" Or IsNothing(sChlAcNo) = False Then
                    lsSQL = "UPDATE AccountList SET AccountTypeID = " & CLng(DDAcctype.SelectedValue) & ",LastUpdated=" & fs_LastUpdated & ""
                    lsSQL = lsSQL & " WHERE ParentAccountID IN (" & sChlAcNo & ");"
                    gf_ExecuteQuery(Session("cnGlobal"), lsSQL)
                End If
            End If

        Catch ex As Exception

        End Try

        lsSQL = "UPDATE accountlist set "
        lsSQL = lsSQL & "AccountTypeID=" & CLng(DDAcctype.SelectedValue) & ","

        ' The currency symbol is removed and the number converted to US decimal form, so it can be
        ' embedded as a numeric literal. Name and description pass through gf_CleanString.
        lsSQL = lsSQL & "accountname='" & gf_CleanString(txtaccname.Text) & "',OpenBalance=" & gf_ConvertNumToUSDecimal(txtaccBlnc.Text.Replace(gs_decCurrSym, "")) & ", AccountDesc='" & gf_CleanString(txtaccDescrpsn.Text.Trim()) & "',"
        ' An empty parent is written as NULL, which puts the account back among the roots.
        If DDSubAcctOf.SelectedValue = "" Then
            lsSQL = lsSQL & "ParentAccountID=NULL,"
        Else
            lsSQL = lsSQL & "ParentAccountID='" & DDSubAcctOf.SelectedValue.Replace("'", "''") & "',"
        End If
        ' The balance date is written as a #-delimited literal for JET and a quoted string
        ' otherwise.
        Select Case UCase(Session("gs_DataProvider"))
            Case "JET"
                lsSQL = lsSQL & "OpenBalanceDate = #" & MakeUSDATE(CDate(BalanceDate), False) & "#, "
            Case Else
                lsSQL = lsSQL & "OpenBalanceDate = '" & MakeUSDATE(CDate(BalanceDate), False) & "',"
        End Select
        ' Inactive is stored as -1 and active as 0, the same values fp_saveRecord writes.
        If chkinactive.Checked = True Then
            lsSQL = lsSQL & " IsInactive=-1"
        Else
            lsSQL = lsSQL & " IsInactive=0"
        End If

        'LastUpdated
        lsSQL = lsSQL & "," & "LastUpdated = " & fs_LastUpdated & ""

        ' The account number text box is the key. It is locked in edit mode, so this is the number
        ' loaded from the selected node.
        lsSQL = lsSQL & " WHERE AccountID='" & txtaccno.Text.Replace("'", "''") & "';"
        Try
            ' A failure is passed to gp_ExceptionHandler, and the balance and logging steps below
            ' still run.
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
        End Try
        ' The amount is converted to US form and back to local decimal form. It is then compared
        ' numerically with 0.
        OpeningBalance = gf_ConvertNumToUSDecimal(txtaccBlnc.Text.Replace(gs_decCurrSym, ""))
        OpeningBalance = gf_ConvertUSNumToGlobalDecimal(OpeningBalance)

        Dim CheckExists As Boolean = False

        ' CheckExists set to True means "do not post". That happens when the balance is zero or
        ' when AP transaction details already use this account as debit or credit. For example, a
        ' balance of 500 with a detail count of "0" leads to posting.
        If OpeningBalance <> 0 Then
            If gf_ExecuteQueryScalar("SELECT COUNT(*) FROM APTransactionDetails WHERE CreditAccountID='" & txtaccno.Text.Trim().Replace("'", "''") & "' OR DebitAccountID='" & txtaccno.Text.Trim().Replace("'", "''") & "';", Session("cnGlobal")) = "0" Then
                CheckExists = False
            Else
                CheckExists = True
            End If
        Else
            CheckExists = True
        End If

        If Not CheckExists Then
            Dim AcType As String = ""
            If gf_IsBalanceSheetAccount(AcType, False, txtaccno.Text.Trim()) Then
                fp_SaveOpeningBalance(txtaccno.Text.Trim())
            End If
        End If

        mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString(), "Chart of Accounts", "Modify", gf_CleanString(txtaccno.Text.Trim()))

        ' Re-selects the node so it stays highlighted after the update.
        If Not TreeView1.SelectedValue = "" Then
            TreeView1.SelectedNode.Selected = True
        End If

        ' sAcNo is never assigned, so the whole tree reloads without a filter.
        PopulateRootLevel(sAcNo)

    End Sub

    ''' <summary>
    ''' Inserts a new AccountList row through a DataAdapter. SQLCount rejects an account number that
    ''' is already used. sSQL1 supplies the empty schema that the command builder turns into an
    ''' INSERT. After the insert, an opening balance is posted for balance-sheet accounts, the
    ''' action is logged, the tree is reloaded and the form is reset. Errors are shown in the page's
    ''' modal alert.
    ''' </summary>
    Private Sub fp_saveRecord(ByVal sSQL1 As String, ByVal SQLCount As String)
        Dim Sqlcnt As String = ""
        Dim myDatAdp As OleDbDataAdapter
        Dim myCmdBuilder As OleDbCommandBuilder
        Dim myDatset As DataTable
        Dim myDatrow As DataRow
        Dim StrMax As String
        Dim SaveBlnceDt As Object

        Try
            'sl.no 16
            If gf_ExecuteQueryScalar(SQLCount, Session("cnGlobal")) = 1 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), _
   "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Account No. already exists.' ); </script>")
                txtaccno.Focus()
                Exit Try
            End If

            myDatAdp = New OleDbDataAdapter(sSQL1, CType(Session("CnGlobal"), OleDbConnection))
            myDatset = New DataTable
            ' The builder has to be attached before Update. It creates the INSERT command from the
            ' columns returned by sSQL1.
            myCmdBuilder = New OleDbCommandBuilder(myDatAdp)
            myDatAdp.Fill(myDatset)
            myDatrow = myDatset.NewRow
            StrMax = String.Empty
            myDatrow("AccountID") = gf_CleanString(txtaccno.Text.Trim())
            ' Columns 1, 4, 5 and 6 are set by position, so this depends on the column order that
            ' SELECT * returns for AccountList (type, description, balance, balance date).
            myDatrow(1) = DDAcctype.SelectedValue.ToUpper
            myDatrow("AccountName") = gf_CleanString(txtaccname.Text.Trim())
            ' A blank parent is stored as DBNull, which the root query treats as a top-level
            ' account.
            myDatrow("ParentAccountID") = IIf(DDSubAcctOf.SelectedValue = "", DBNull.Value, DDSubAcctOf.SelectedValue)
            myDatrow(4) = gf_CleanString(txtaccDescrpsn.Text.Trim())
            myDatrow(5) = txtaccBlnc.Text.Replace(gs_decCurrSym, "")
            If txtBalanceDate.Text.Length > 0 Then
                Session("AccountBlncDate") = gf_ConvertDateToString(CDate(txtBalanceDate.Text).Day, CDate(txtBalanceDate.Text).Month, CDate(txtBalanceDate.Text).Year)
                SaveBlnceDt = Session("AccountBlncDate")
            Else
                Session("AccountBlncDate") = gf_ConvertDateToString(Date.Today.Day, Date.Today.Month, Date.Today.Year)
                SaveBlnceDt = Session("AccountBlncDate")
            End If
            Dim dtrReader As IDataReader
            ' Copies DisplayOrder and ExcludeFromBalanceSheet from the type whose name matches the
            ' selected item's text. Null source values leave those columns unset.
            dtrReader = gf_ExecuteReader("SELECT  DisplayOrder, ExcludeFromBalanceSheet FROM AccountTypeList WHERE AccountTypeName='" & DDAcctype.SelectedItem.Text.Trim().Replace("'", "''") & "'", HttpContext.Current.Session("cnGlobal"))
            While dtrReader.Read
                If Not IsDBNull(dtrReader(0)) Then
                    myDatrow("DisplayOrder") = dtrReader(0)
                End If
                If Not IsDBNull(dtrReader(1)) Then
                    myDatrow("ExcludeFromBalanceSheet") = dtrReader(1)
                End If
            End While
            If DDSubAcctOf.Text <> "" Then
                ' With a parent chosen, gf_GetAccountLevel computes the level from the type and
                ' parent. A root account is level 0.
                myDatrow("AccountLevel") = gf_GetAccountLevel(DDAcctype.Text.Trim(), DDSubAcctOf.Text, 0)
            Else
                myDatrow("AccountLevel") = 0
            End If

            myDatrow(6) = SaveBlnceDt
            If chkinactive.Checked = True Then
                myDatrow("IsInActive") = -1
            Else
                myDatrow("IsInActive") = 0
            End If
            ' New accounts are marked IsSystemType 0. fp_DeleteAccount refuses non-zero values,
            ' and fp_EditMode locks -1, so user-created accounts stay editable and deletable.
            myDatrow("IsSystemType") = 0
            ' LastUpdated is stored as the local time converted to UTC.
            myDatrow("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            myDatset.Rows.Add(myDatrow)
            ' Sends the single new row to the database through the generated INSERT.
            myDatAdp.Update(myDatset)

            '26.Chart of Account - Accepting Opening Balance
            'sl.no 14

            Dim AcType As String = ""
            ' The posting runs only after the account row exists, because the AP detail lines
            ' refer to its number.
            If gf_IsBalanceSheetAccount(AcType, False, txtaccno.Text.Trim()) Then
                fp_SaveOpeningBalance(txtaccno.Text.Trim())
            End If

            mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString(), "Chart of Accounts", "New", gf_CleanString(txtaccno.Text.Trim()))
            ' Sqlcnt is always empty here, so the whole tree reloads.
            PopulateRootLevel(Sqlcnt)
            ' Clears the form and returns to NEW mode so the next entry starts fresh.
            fp_NewAccount()
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), _
                        "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','" & ex.Message.ToString.Replace("'", "\'") & "'); </script>")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the clicked account into the form first. The panel check then uses the type that
    ''' fp_EditMode selected.
    ''' </summary>
    Protected Sub TreeView1_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.SelectedNodeChanged
        fp_EditMode()
        fp_ShowHideOpeningBalance()
    End Sub
    ''' <summary>
    ''' Rebuilds the parent list for the account being edited. It offers only accounts of the
    ''' currently selected type, excluding the account itself and all of its descendants. Choosing
    ''' one of those would create a loop in the parent chain. For example, editing 1000 with
    ''' descendants 1010 and 1011 leaves out all three. If nothing remains, the list is emptied.
    ''' </summary>
    Sub fp_setSubAccoutnOfCombo()
        Dim sSQL As String = String.Empty
        Dim SSQL1 As String = ""
        Dim iCtr As Integer
        Dim myDatAdp As OleDbDataAdapter
        myDatAdp = New OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDbConnection))
        Dim lsChildNodes As String

        Try

            ' Throws when no node is selected. The empty Catch then leaves the list unchanged.
            lsChildNodes = ff_GetAllChildNodes(TreeView1.SelectedNode.Value)

            ' The NOT IN clause is added only when there are descendants. An empty IN () list
            ' would not be valid SQL.
            If lsChildNodes.Trim().Length > 0 Then

                sSQL = "SELECT AccountID,AccountID + ' |. ' + AccountName as NAME from accountlist where accounttypeid=" & CLng(DDAcctype.SelectedValue) & " "
                sSQL = sSQL & " and AccountID <> '" & TreeView1.SelectedNode.Value.Replace("'", "''") & "' AND AccountID NOT IN(" & lsChildNodes & ")"

                SSQL1 = "SELECT COUNT(AccountID) from accountlist where accounttypeid=" & CLng(DDAcctype.SelectedValue) & " "
                SSQL1 = SSQL1 & "and AccountID <> '" & TreeView1.SelectedNode.Value.Replace("'", "''") & "' AND AccountID NOT IN(" & lsChildNodes & ")"
            Else

                sSQL = "SELECT AccountID,AccountID + ' |. ' + AccountName as NAME from accountlist where accounttypeid=" & CLng(DDAcctype.SelectedValue) & " "

                sSQL = sSQL & "and AccountID <> '" & TreeView1.SelectedNode.Value.Replace("'", "''") & "' "

                SSQL1 = "SELECT COUNT(AccountID) from accountlist where accounttypeid=" & CLng(DDAcctype.SelectedValue) & " "

                SSQL1 = SSQL1 & " and AccountID <> '" & TreeView1.SelectedNode.Value.Replace("'", "''") & "' "
            End If

            ' The row count is read first, so an empty result clears the list rather than binding
            ' nothing.
            iCtr = gf_ExecuteQueryScalar(SSQL1, Session("cnGlobal"), "Double")

            If iCtr > 0 Then

                myDatAdp.SelectCommand.CommandText = sSQL
                If Not fds_AccList.Tables("SubAccount") Is Nothing Then
                    fds_AccList.Tables("SubAccount").Clear()
                End If
                myDatAdp.Fill(fds_AccList, "SubAccount")
                DDSubAcctOf.Items.Clear()
                DDSubAcctOf.DataSource = Nothing
                DDSubAcctOf.DataSource = fds_AccList.Tables("SubAccount")
                DDSubAcctOf.DataBind()
                DDSubAcctOf.DataValueField = "AccountID"
                DDSubAcctOf.DataTextField = "Name"
                DDSubAcctOf.Items.Add("")
                DDSubAcctOf.SelectedValue = ""
            Else
                DDSubAcctOf.Items.Clear()
                DDSubAcctOf.DataSource = Nothing
                DDSubAcctOf.DataBind()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills the form from the selected node's AccountList row and switches to EDIT mode. Columns 0
    ''' to 5 are read by position (id, type, name, parent, description, balance). The type is set
    ''' before the parent list is rebuilt, because that list is filtered by type. The parent is
    ''' selected only after the rebuild, so the value exists in the list.
    ''' </summary>
    Sub fp_EditMode()
        Dim strSql As String = ""
        Dim ld_Date As Date
        ' Set before anything else, because DDAcctype_SelectedIndexChanged and the update path
        ' read this mode.
        Session("ACC_MODE") = "EDIT"
        strSql = "SELECT * FROM AccountList WHERE AccountID = '" & TreeView1.SelectedNode.Value.Replace("'", "''") & "';"
        Dim dtrReader As IDataReader = Nothing
        Dim _IsSystemType As String = ""
        Try
            dtrReader = gf_ExecuteReader(strSql, HttpContext.Current.Session("cnGlobal"))
            While dtrReader.Read
                DDAcctype.SelectedValue = dtrReader(1)
                fp_setSubAccoutnOfCombo()
                txtaccno.Text = dtrReader(0) & ""
                txtaccname.Text = dtrReader(2) & ""
                DDSubAcctOf.SelectedValue = IIf(IsDBNull(dtrReader(3)), "", dtrReader(3))
                txtaccDescrpsn.Text = dtrReader(4) & ""
                ' A null balance counts as 0.
                Dim lnBlnc As Double = If(dtrReader(5) IsNot DBNull.Value, dtrReader(5), 0)
                ' A digit count of -1 means the regional default number of decimals is used.
                txtaccBlnc.Text = FormatCurrency(lnBlnc, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                ' A non-zero stored balance makes the field read-only. Only a zero balance can be
                ' typed in during an edit.
                If lnBlnc <> 0 Then
                    txtaccBlnc.ReadOnly = True
                Else
                    txtaccBlnc.ReadOnly = False
                End If
                chkinactive.Checked = CBool(CBool(dtrReader("IsInActive")) & "")

                If Not IsDBNull(dtrReader("OpenBalanceDate")) Then
                    ld_Date = CDate(dtrReader("OpenBalanceDate"))
                    ' The date is assigned to Text, which formats it in the current culture.
                    txtBalanceDate.Text = ld_Date
                End If
                _IsSystemType = CStr(If(dtrReader("IsSystemType") IsNot DBNull.Value, dtrReader("IsSystemType"), 0))
                ' System accounts, marked -1, open with the edit panel disabled.
                If _IsSystemType <> "-1" Then
                    pnlAccountEdit.Enabled = True
                Else
                    pnlAccountEdit.Enabled = False
                End If
            End While
            gp_CloseReader(dtrReader)
            fp_SetControlAttributesWhileEdit()
            ' Edit mode allows Update, limited by the update right, and blocks Save. The number
            ' box is locked because fp_update uses it as the WHERE key.
            lnkSave.Enabled = False

            lnkUpdate.Enabled = Session("giCOA_AllowUpdate")
            txtaccno.Enabled = False
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), _
                       "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','" & ex.Message.ToString & "'); </script>")
        Finally
            gp_CloseReader(dtrReader)
        End Try
    End Sub

    Sub fp_SetControlAttributesWhileEdit()

    End Sub
    Protected Sub cmdNew_Click(sender As Object, e As ImageClickEventArgs)
        fp_NewAccount()
    End Sub

    Protected Sub LnkNew_Click(sender As Object, e As EventArgs) Handles LnkNew.Click
        fp_NewAccount()
        fp_ShowHideOpeningBalance()
    End Sub

    ''' <summary>
    ''' Resets the page to NEW mode. The combos are refilled, so the parent list returns to type-0
    ''' accounts. The tree selection is cleared, fields are emptied, the balance is set to "0", and
    ''' the buttons are set up for adding. Save follows the add right, and Update is disabled.
    ''' Errors are swallowed.
    ''' </summary>
    Sub fp_NewAccount()
        Try
            Session("ACC_MODE") = "NEW"
            fp_FillAccountTypesCombo()
            ' SelectedValue is empty when nothing is selected. Checking it first avoids using
            ' SelectedNode when it is Nothing.
            If Not TreeView1.SelectedValue = "" Then
                TreeView1.SelectedNode.Selected = False
            End If
            txtaccno.Text = ""
            txtaccname.Text = ""
            txtaccDescrpsn.Text = ""
            txtaccBlnc.Text = "0"
            DDSubAcctOf.SelectedValue = ""
            chkinactive.Checked = False
            txtaccname.Focus()
            lnkSave.Enabled = Session("giCOA_AllowAddNew")
            txtaccBlnc.ReadOnly = False
            pnlAccountEdit.Enabled = True
            lnkUpdate.Enabled = False
            txtaccno.Enabled = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected account after two checks. System accounts (IsSystemType other than 0)
    ''' are refused. Accounts that still have sub-accounts are refused, so children must be removed
    ''' first. On success it records the ID history, writes the log, reloads the whole tree and
    ''' resets the form.
    ''' </summary>
    Private Sub fp_DeleteAccount()
        Dim sSqlCnt As String = String.Empty
        Dim MessageCount As Short = 0
        Dim i As Integer = 0
        Dim SQL As String = ""
        Dim myDatAdp As OleDbDataAdapter
        Dim myCmdBuilder As OleDbCommandBuilder
        Dim myDatset As DataTable
        Dim myDatrow As DataRow
        Dim StrMax As String
        Dim value As String = ""
        Dim DeletedVal As String = ""
        Dim retval As String
        If TreeView1.SelectedValue = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), _
            "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Select a record to delete'); </script>")
            Exit Sub
        End If

        If Not (TreeView1) Is Nothing Then
            If Not (TreeView1.SelectedNode.Value) Is Nothing Then
                value = TreeView1.SelectedNode.Value
            End If
        End If


        If value <> "" Then
            '26.Chart of Account - Accepting Opening Balance
            'sl.no 14
            sSqlCnt = "SELECT IsSystemType FROM AccountList WHERE AccountID = '" & value.Trim.Replace("'", "''") & "';"
            retval = gf_ExecuteQueryScalar(sSqlCnt, Session("CnGlobal"))
            ' A null or missing value is read as 0, meaning "not a system account".
            If retval = "" Then
                retval = "0"
            End If
            ' Any non-zero flag blocks deletion, for example -1.
            If (retval <> "0") Then
                Alert.Show("You cannot delete a system type account.", "", False, "", Me.Page.Title)
                Exit Sub
            End If

            '28.Creating A TreeView Control Dynamically
            sSqlCnt = "SELECT COUNT(ParentAccountID) FROM AccountList WHERE ParentAccountID = '" & value.Trim.Replace("'", "''") & "';"
            retval = gf_ExecuteQueryScalar(sSqlCnt, Session("CnGlobal"))

            If (retval <> "0") Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), _
                "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Cannot delete account because of assocaited sub-accounts.\n Delete the sub account(s) first.'); </script>")

                Exit Sub
            End If

            Try

                ' The code treats a result of 0 as success and only then shows the status text and
                ' adds the history record.
                MessageCount = gf_DeleteRecord(value.Trim(), "AccountID", "AccountList", Session("gs_DataProvider"), Session("cnGlobal"))

                If MessageCount = 0 Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Alert Message", "<script language=Javascript>window.status='Data Deleted Successfully';</script>")
                    'sl.no 6
                    mdlGProc.gp_ChangeIDHistoryAddRecord(1, "AccountList", value.Trim, value.Trim, Session("gs_UserID").ToString)
                End If
                Try
                    ' Logs the number in the text box, which fp_EditMode filled when the node was
                    ' selected.
                    mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString(), "Chart of Accounts", "Delete", gf_CleanString(txtaccno.Text.Trim()))
                Catch ex As Exception
                End Try
                ' DeletedVal is always empty, so the tree reloads without a filter.
                PopulateRootLevel(DeletedVal)
                fp_NewAccount()

            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
                Exit Try
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Image-button version of Update. After fp_update it marks the still-selected node as selected
    ''' again.
    ''' </summary>
    Protected Sub cmdUpdate_Click(sender As Object, e As ImageClickEventArgs)
        fp_update()

        If Not TreeView1.SelectedValue = "" Then
            TreeView1.SelectedNode.Selected = True
        End If
    End Sub

    Protected Sub lnkUpdate_Click(sender As Object, e As EventArgs) Handles lnkUpdate.Click
        fp_update()
    End Sub

    Protected Sub cmdDelete_Click(sender As Object, e As ImageClickEventArgs)
        fp_DeleteAccount()
    End Sub

    Protected Sub lnkDelete_Click(sender As Object, e As EventArgs) Handles lnkDelete.Click
        fp_DeleteAccount()
    End Sub

    ''' <summary>
    ''' Registers the LogoutNavigator script, which runs when the page reloads in the browser.
    ''' </summary>
    Protected Sub CmdClose_Click(sender As Object, e As ImageClickEventArgs)
        Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), _
        "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub cmdPrint_Click(sender As Object, e As ImageClickEventArgs)
        fp_Print()
    End Sub
    Protected Sub lnkPrint_Click(sender As Object, e As EventArgs) Handles lnkPrint.Click
        fp_Print()
    End Sub
    ''' <summary>
    ''' Prints the chart through the report helper. The path is built from the session's ReportsPath
    ''' plus "\Accounting\Chart of Accounts.rpt". The filter formula is empty, so no record filter
    ''' is applied.
    ''' </summary>
    Private Sub fp_Print()
        Dim ReportPath As String
        Dim sFormula As String
        ReportPath = Session("ReportsPath") & "\Accounting" & "\" & "Chart of Accounts.rpt"
        sFormula = ""
        mdlReports.gp_PrintReportWithFilters(ReportPath, sFormula, Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Returns the top ancestor of an account by walking parent links, one query per level. The
    ''' query returns "id|parent" with nulls turned into empty text (IIF/ISNULL for JET, ISNULL for
    ''' others). For example, 1011 gives "1011|1010", then "1010|1000", then "1000|", which returns
    ''' "1000". An id with no row returns "".
    ''' </summary>
    Private Function ff_GetParent(ByVal pChild As String) As String
        Dim strSql As String = ""
        Dim strRes As String = ""
        Select Case UCase(Session("gs_DataProvider"))
            Case "JET"
                strSql = "SELECT IIF(ISNULL(AccountID),'',AccountID) +'|'+  IIF(ISNULL(ParentAccountID),'',ParentAccountID) FROM Accountlist WHERE AccountID='" & pChild.Replace("'", "''") & "';"
            Case Else
                strSql = "SELECT ISNULL(AccountID,'') +'|'+ ISNULL(ParentAccountID,'') FROM Accountlist WHERE AccountID='" & pChild.Replace("'", "''") & "';"
        End Select
        strRes = gf_ExecuteQueryScalar(strSql, Session("CnGlobal"))
        If strRes <> "" Then
            ' An empty parent part means this account is a root, so its own id is returned.
            If strRes.Split("|"c)(1) = "" Then
                Return (strRes.Split("|"c)(0))
            Else
                Return ff_GetParent(strRes.Split("|"c)(1))
            End If
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Posts an account's opening balance as one AP header plus two balancing detail lines. It runs
    ''' inside one transaction on the session connection. A "Opening Balance Equity" account of type
    ''' id 5 is found, or created if missing, as the other side. The account's debit or credit
    ''' nature and the sign of the amount decide which side each account takes. It returns True
    ''' after commit, False on failure, and False when there is nothing to post.
    ''' </summary>
    Private Function fp_SaveOpeningBalance(ByVal pAccountNo As String) As Boolean
        Dim lbResult As Boolean
        Dim pTransType As String = ""
        Dim lsAPId As String
        Dim lbDebit As Boolean
        Dim lnRetVal As Integer
        Dim pAmount As String
        Dim sChartAcNo As String = ""
        Dim OpenBAlAcNo As String = ""
        Dim Ref As String = ""

        'sl.no 14
        If Me.txtaccBlnc.Text <> 0 Then
            pAmount = gf_ConvertNumToUSDecimal(txtaccBlnc.Text.Replace(gs_decCurrSym, ""))

            If txtaccBlnc.Text = "" Then

            Else
                sChartAcNo = pAccountNo
                ' The account counts as a debit account only when the helper returns "DEBIT", in
                ' any letter case.
                lbDebit = IIf(gf_IsCreditOrDebitAccount("", False, sChartAcNo).ToUpper = "DEBIT", True, False)
                If lbDebit Then
                    ' The "1" goes into a different argument position for debit and credit
                    ' accounts. A return of -1 leaves pTransType empty.
                    lnRetVal = gf_GetTransactionType(sChartAcNo, "", "", "", CStr(1), False, True, False, False, "")
                Else
                    lnRetVal = gf_GetTransactionType(sChartAcNo, "", "", CStr(1), "", False, True, False, False, "")
                End If

                If lnRetVal <> -1 Then
                    pTransType = lnRetVal
                End If

                ' One id links the header, both detail lines and any deposit.
                lsAPId = Guid.NewGuid().ToString

                Dim myCon As OleDbConnection
                Dim myTrans As OleDbTransaction
                Dim StrMax As String
                Dim StrMax1 As String
                Dim sSql3 As String
                Dim sSql As String
                Dim lsGuid As String
                Dim SaveBlnceDt As Object
                Dim sAcNo As String


                myCon = HttpContext.Current.Session("cnGlobal")
                ' The save's own queries (gf_IsBalanceSheetAccount) leave the session's connection open.
                If myCon.State = ConnectionState.Closed Then myCon.Open()
                ' Until commit, every command on this connection has to carry myTrans. That is why
                ' each helper below takes the transaction.
                myTrans = myCon.BeginTransaction(IsolationLevel.ReadCommitted)
                Try
                    StrMax = ""
                    StrMax1 = ""

                    StrMax = "SELECT COUNT(AccountName)"
                    StrMax = StrMax & "  FROM AccountList "
                    ' The equity account is matched by both its exact name and type id 5.
                    StrMax = StrMax & "  WHERE ((AccountList.AccountName ='Opening Balance Equity') AND (AccountList.AccountTypeID =5));"

                    StrMax1 = mdlAP.gf_ExecuteQueryScalarTransaction(StrMax, HttpContext.Current.Session("cnGlobal"), myTrans, False)

                    If StrMax1.Trim() = "0" Then
                        If Int32.Parse(StrMax1.Trim()) > 0 Then

                        Else
                            If UCase(Session("gs_DataProvider")) = "SQL" Then
                                SaveBlnceDt = "'" & MakeUSDATE(Now, False).ToString() & "'"
                            Else
                                SaveBlnceDt = "#" & MakeUSDATE(Now, False).ToString() & "#"
                            End If

                            ' Creates the equity account with the literal id '30000'. Its opening
                            ' balance is set to the same amount, and its dates are set to today.
                            StrMax = "INSERT INTO AccountList(AccountID,AccountTypeID,AccountName,OpenBalance,IsInActive, OpenBalanceDate, LastUpdated ) VALUES ('30000',5,'Opening Balance Equity'," & CDbl(pAmount) & ",0," & SaveBlnceDt & ", " & SaveBlnceDt & ");"
                            ' A result of -1 means the insert failed. Returning here skips the
                            ' commit. The Finally block disposes the transaction, which rolls back
                            ' the pending work.
                            If ff_ExecuteQueryTransaction(StrMax, myTrans, HttpContext.Current.Session("cnGlobal")) = -1 Then
                                Alert.Show("Please make sure you have account 'Opening Balance Equity' of type 'Equity' in your Chart of Account listing.", "", False, "", Me.Page.Title)
                                Return False
                            End If

                            sSql3 = "SELECT AccountID FROM AccountList WHERE AccountName ='Opening Balance Equity';"
                            OpenBAlAcNo = mdlAP.gf_ExecuteQueryScalarTransaction(sSql3, HttpContext.Current.Session("cnGlobal"), myTrans, False)
                            If OpenBAlAcNo = "" Then
                                Alert.Show("Please make sure you have account Opening Balance Equity of type Equity in your Chart of Account listing.", "", False, "", Me.Page.Title)
                                Return False
                            End If
                        End If
                    Else
                        sSql3 = "SELECT AccountID FROM AccountList WHERE AccountName ='Opening Balance Equity';"
                        OpenBAlAcNo = mdlAP.gf_ExecuteQueryScalarTransaction(sSql3, HttpContext.Current.Session("cnGlobal"), myTrans, False)
                    End If

                    ' The header stores the absolute amount. Its sign is used only to choose the
                    ' sides below.
                    sSql = ff_GetAPInsertQuery(lsAPId, pTransType, Nothing, Math.Abs(CDec(pAmount)))
                    If ff_ExecuteQueryTransaction(sSql, myTrans, HttpContext.Current.Session("cnGlobal")) = -1 Then
                        Return False
                    End If

                    ' A debit account with a positive amount, or a credit account with a negative
                    ' one, takes the first layout. Every other case takes the second, where the
                    ' account number and amount slots are swapped, so the account and the equity
                    ' account sit on opposite sides. For example, a debit account with -200 takes
                    ' the second layout with 200.
                    If (lbDebit = True AndAlso CDbl(pAmount) > 0) OrElse (lbDebit = False AndAlso CDbl(pAmount) < 0) Then
                        'Open Balance Transaction 2
                        lsGuid = Guid.NewGuid().ToString()
                        fp_InsertIntoAPTransactionDetail(lsGuid, lsAPId, Now(), 20, String.Empty, String.Empty, String.Empty, -1, sChartAcNo, _
                                                     String.Empty, String.Empty, Nothing, Math.Abs(CDbl(pAmount)), Nothing, Now(), Session("gs_UserID"), myTrans)

                        'Open Balance Transaction 1
                        lsGuid = Guid.NewGuid().ToString()
                        fp_InsertIntoAPTransactionDetail(lsGuid, lsAPId, Now(), CInt(pTransType), String.Empty, String.Empty, String.Empty, _
                        0, String.Empty, OpenBAlAcNo, String.Empty, Nothing, Nothing, Math.Abs(CDbl(pAmount)), Now(), Session("gs_UserID"), myTrans)
                    Else
                        'Open Balance Transaction 1
                        lsGuid = Guid.NewGuid().ToString()
                        fp_InsertIntoAPTransactionDetail(lsGuid, lsAPId, Now(), 20, String.Empty, String.Empty, String.Empty, -1, _
                        String.Empty, sChartAcNo, String.Empty, Nothing, Nothing, Math.Abs(CDbl(pAmount)), Now(), Session("gs_UserID"), myTrans)

                        'Open Balance Transaction 2
                        lsGuid = Guid.NewGuid().ToString()
                        fp_InsertIntoAPTransactionDetail(lsGuid, lsAPId, Now(), CInt(pTransType), String.Empty, String.Empty, String.Empty, _
                        0, OpenBAlAcNo, String.Empty, String.Empty, Nothing, Math.Abs(CDbl(pAmount)), Nothing, Now(), Session("gs_UserID"), myTrans)
                    End If

                    ' The commit happens before the deposit. fp_MakeDeposit therefore writes
                    ' outside the transaction, and a failure there does not undo the posting.
                    myTrans.Commit()

                    If CDbl(pTransType) = 3 Then
                        fp_MakeDeposit(lsAPId, sChartAcNo, Math.Abs(CDbl(pAmount)), OpenBAlAcNo)
                    End If

                    Return True
                Catch ex As Exception
                    Try
                        ' Only OleDbException is caught from a failed rollback. The general alert
                        ' still follows.
                        myTrans.Rollback()
                    Catch ex2 As OleDbException
                        If Not myTrans.Connection Is Nothing Then
                            Alert.Show("An exception of was encountered while attempting to roll back the transaction.", "", False, "", Me.Page.Title)
                        End If
                    End Try
                    Alert.Show("An exception was encountered while inserting the data\nNeither record was written to the database.", "", False, "", Me.Page.Title)
                    Return False
                Finally
                    If Not myTrans Is Nothing Then
                        myTrans.Dispose()
                    End If
                End Try
            End If
        End If

        Return lbResult
    End Function

    ''' <summary>
    ''' Builds the INSERT for the APTransactionTable header. Values follow the column list by
    ''' position. pPayeeType goes into PayeeID, which the caller passes as Nothing so it becomes ''.
    ''' A literal 2 fills PayeeType, and Ref and CheckID are NULL. The transaction date is the
    ''' balance date or today, CreatedOn and LastUpdated use UTC now, and ParentAccountID receives
    ''' the form's account number.
    ''' </summary>
    Private Function ff_GetAPInsertQuery(ByVal pAPTransactionID As String, ByVal pTransType As String, ByVal pPayeeType As String, ByVal pTransactionAmount As Decimal)
        Dim lsSQL As String

        Dim sbSQL As New StringBuilder("INSERT INTO APTransactionTable (APTransactionID,TransactionType,Ref,PayeeID,PayeeType,CheckID,TransactionDate,CreatedOn,TransactionMemo,LastUpdated,LastUpdatedBy,TransactionAmount,ParentAccountID) ")
        sbSQL.Append("VALUES (")

        Select Case UCase(Session("gs_DataProvider"))
            Case "JET"
                ' JET takes a {guid {...}} literal. Other providers take the id as a quoted string
                ' in braces.
                sbSQL.Append(" {guid {" & pAPTransactionID & "}},")
            Case Else
                sbSQL.Append(" '{" & pAPTransactionID & "}',")
        End Select
        sbSQL.Append(pTransType & ",")

        sbSQL.Append(" NULL ,")

        sbSQL.Append("'" & pPayeeType & "'," & CType(2, String) & ",")

        sbSQL.Append(" NULL ,")

        Dim LBlnceDt As String = ""
        If txtBalanceDate.Text <> "" Then
            LBlnceDt = gf_ConvertDateToString(CDate(txtBalanceDate.Text).Day, CDate(txtBalanceDate.Text).Month, CDate(txtBalanceDate.Text).Year)
        Else
            ' The fallback date is converted to text here and back with CDate below, both in the
            ' current culture.
            LBlnceDt = System.DateTime.Now.Date.ToString
        End If

        Select Case UCase(Session("gs_DataProvider"))
            ' SQL receives quoted ISO dates. Other providers get the numeric value from
            ' gf_GetDecimalDate, unquoted.
            Case "SQL"
                sbSQL.Append("'" & gf_ConvertDateToISOFormat(CDate(LBlnceDt)) & "',")
            Case Else
                sbSQL.Append(gf_GetDecimalDate(CDate(LBlnceDt)) & ",")
        End Select

        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                sbSQL.Append("'" & gf_ConvertDateToISOFormat(System.DateTime.UtcNow) & "',")
            Case Else
                sbSQL.Append(gf_GetDecimalDate(System.DateTime.UtcNow) & ",")
        End Select

        Dim ltransmemo As String = ""
        ' The memo is always empty, so this column is always NULL.
        sbSQL.Append(If(String.IsNullOrEmpty(ltransmemo.Trim()), "NULL,", "'" & ltransmemo & "',"))

        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                sbSQL.Append("'" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now())) & "',")
            Case Else
                sbSQL.Append(gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now())) & ",")
        End Select
        sbSQL.Append("'" & Session("gs_UserID") & "',")
        sbSQL.Append(gf_CleanNumber(pTransactionAmount) & ",")
        sbSQL.Append("'" & txtaccno.Text.Trim.Replace("'", "''") & "'")

        sbSQL.Append(");")

        Return sbSQL.ToString
    End Function

    ''' <summary>
    ''' Records a deposit for a posting of transaction type 3. It writes a Deposit header for the AP
    ''' id, then one DepositDetails row. The detail row points to the AP detail line whose debit or
    ''' credit account is the source account. A new deposit GUID links the two rows, so the header
    ''' has to be inserted first. Times use local Now, and any error is swallowed.
    ''' </summary>
    Private Sub fp_MakeDeposit(ByRef pAPID As String, ByRef pDepositToAcId As String, ByRef pDepositAmt As Double, ByRef PDepositFromAcId As String)
        Dim sSql As String
        Try
            Dim lsGuid As Guid

            sSql = ""
            sSql = "INSERT INTO Deposit (APTransactionID,DepositTransactionID,TransactionDate,DepositToAccountID,"
            sSql = sSql & "DepositTotal,CreatedOn,LastUpdated,LastUpdatedBy) "
            sSql = sSql & "VALUES ("
            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    sSql = sSql & " {guid {" & pAPID & "}},"
                Case Else
                    sSql = sSql & " '{" & pAPID & "}',"
            End Select

            ' Used for both the header's DepositTransactionID and the detail row's reference to
            ' it.
            lsGuid = Guid.NewGuid()

            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    sSql = sSql & " {guid {" & lsGuid.ToString() & "}},"
                Case Else
                    sSql = sSql & " '{" & lsGuid.ToString() & "}',"
            End Select

            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    sSql = sSql & "'" & gf_ConvertDateToISOFormat(Now()) & "',"
                Case Else
                    sSql = sSql & gf_GetDecimalDate(Now()) & ","
            End Select

            sSql = sSql & "'" & pDepositToAcId.Replace("'", "''") & "',"
            ' The amount is turned into text with CStr and placed unquoted in the SQL.
            sSql = sSql & CStr(pDepositAmt) & ","
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    sSql = sSql & "'" & gf_ConvertDateToISOFormat(Now()) & "',"
                Case Else
                    sSql = sSql & gf_GetDecimalDate(Now()) & ","
            End Select
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    sSql = sSql & "'" & gf_ConvertDateToISOFormat(Now()) & "',"
                Case Else
                    sSql = sSql & gf_GetDecimalDate(Now()) & ","
            End Select
            sSql = sSql & "'" & Session("gs_UserID") & "'"

            sSql = sSql & ");"
            gf_ExecuteQuery(Session("cnGlobal"), sSql)

            sSql = "INSERT INTO DepositDetails (DepositDetailTransactionID,DepositTransactionID,TransactionDate,DepositFromAccountID,"
            sSql = sSql & "Amount,CreatedOn,LastUpdated,LastUpdatedBy,APTransDetailID) "
            sSql = sSql & "VALUES ("
            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    sSql = sSql & " {guid {" & Guid.NewGuid().ToString() & "}},"
                Case Else
                    sSql = sSql & " '{" & Guid.NewGuid().ToString() & "}',"
            End Select

            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    sSql = sSql & " {guid {" & lsGuid.ToString() & "}},"
                Case Else
                    sSql = sSql & " '{" & lsGuid.ToString() & "}',"
            End Select

            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    sSql = sSql & "'" & gf_ConvertDateToISOFormat(Now()) & "',"
                Case Else
                    sSql = sSql & gf_GetDecimalDate(Now()) & ","
            End Select

            sSql = sSql & "'" & PDepositFromAcId.Replace("'", "''") & "',"
            sSql = sSql & CStr(pDepositAmt) & ","

            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    sSql = sSql & "'" & gf_ConvertDateToISOFormat(Now()) & "',"
                Case Else
                    sSql = sSql & gf_GetDecimalDate(Now()) & ","
            End Select

            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    sSql = sSql & "'" & gf_ConvertDateToISOFormat(Now()) & "',"
                Case Else
                    sSql = sSql & gf_GetDecimalDate(Now()) & ","
            End Select

            sSql = sSql & "'" & Session("gs_UserID") & "'"

            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    ' Looks up the detail line id by AP id and account, then wraps it in the same
                    ' GUID literal form as the other ids.
                    sSql = sSql & " ,{guid {" & gf_ExecuteQueryScalar("SELECT APTransDetailID FROM APTransactionDetails WHERE APTransactionID='" & pAPID & "' AND (CreditAccountID='" & PDepositFromAcId.Replace("'", "''") & "' OR DebitAccountID='" & PDepositFromAcId.Replace("'", "''") & "')", Session("cnGlobal")) & "}}"
                Case Else
                    sSql = sSql & ", '{" & gf_ExecuteQueryScalar("SELECT APTransDetailID FROM APTransactionDetails WHERE APTransactionID='" & pAPID & "' AND (CreditAccountID='" & PDepositFromAcId.Replace("'", "''") & "' OR DebitAccountID='" & PDepositFromAcId.Replace("'", "''") & "')", Session("cnGlobal")) & "}'"
            End Select

            sSql = sSql & ");"

            gf_ExecuteQuery(Session("cnGlobal"), sSql)
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Hides the opening-balance panel for the account type ids in this list and shows it for all
    ''' others. The ids are strings because SelectedValue is compared as text. For example, "3"
    ''' hides the panel and "2" shows it.
    ''' </summary>
    Private Sub fp_ShowHideOpeningBalance()
        Dim AccntTypes As String() = {"0", "1", "3", "6", "8", "14", "10", "15"}
        If AccntTypes.Contains(DDAcctype.SelectedValue) Then
            pnlOpeningBalance.Visible = False
        Else
            pnlOpeningBalance.Visible = True
        End If
    End Sub
End Class
