#Region " Imports "

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Security.Cryptography

#End Region

Partial Public Class PurchaseOrder_PurchaseOrder
    Inherits BasePage

#Region "Local Variables"
    ''' <summary>
    ''' Holds the SQL text that fp_SetAjaxAttributes builds; each ship-to case overwrites it before
    ''' running its query.
    ''' </summary>
    Private lsTemp As String
    ''' <summary>
    ''' Holds the last lookup table loaded by fp_SetAjaxAttributes; the same table is stored in
    ''' Session under the key that the keyup script names.
    ''' </summary>
    Private dt As DataTable
#End Region

#Region "Declarations updated 071818"
#End Region

#Region "Set Attributes"
    ''' <summary>
    ''' Builds the ship-to lookup list for the type chosen in cmbShipTo (0 client, 1 contact, 2
    ''' project, 3 none). Each case writes SQL in the provider's dialect, loads rows of "ID |. Name"
    ''' strings, stores them in Session, and wires onkeyup to GetItems with that Session key. The
    ''' key in the script and the key in Session must stay identical, or the typeahead finds no
    ''' list. Case 3 loads no table and adds no onkeyup handler.
    ''' </summary>
    Sub fp_SetAjaxAttributes()
        Dim lsProjectIDFilter As String
        Dim lsClientIDFilter As String
        Dim lsClientContactIDFilter As String

        Select Case cmbShipTo.SelectedIndex
            Case 0 'client
                ' Access (JET) has only a one-argument ISNULL that returns a boolean, so it needs
                ' IIF(ISNULL(x),'',x). The other branch uses the two-argument ISNULL(x,'') form
                ' instead.
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lsTemp = "SELECT Client.ClientID + ' |. ' + IIF(ISNULL(ClientCompany),'',ClientCompany) AS ID " & _
                     "FROM Client "                  'CLIENTID, CLIENTCOMPANY
                    ' The employee-control join applies only when security is on, the user is not
                    ' SUPERVISOR and the PO skip flag is False. It then keeps only clients that
                    ' own at least one project linked to this user in EmployeeControl with
                    ' ControlType 1. DISTINCT keeps each such client to one row when several of
                    ' its projects match.
                    If Session("giPO_SkipEmployeeControl") = False _
                     And Session("gb_SecurityOn") = True _
                     And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                        lsTemp = lsTemp + "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                        lsTemp = lsTemp + "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                        lsTemp += "EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC2 "
                        lsTemp = lsTemp + "ON Project.ProjectID = EC2.ControlID) EC "
                        lsTemp = lsTemp + "ON Client.ClientID = EC.ClientID "
                    End If
                    ' WHERE follows the optional join so the join always sits between FROM and
                    ' WHERE. Rows whose Status is 'InActive' are dropped.
                    lsTemp = lsTemp + " WHERE Status <> 'InActive' "

                    ' The per-user client filter is pasted into IN(...) as it stands, so it must
                    ' already be a valid SQL value list. It is used only when chkFilters is
                    ' checked and the filter is not empty.
                    lsClientIDFilter = mdlGProc.gf_GetSettings(Session("cnGlobal"), "CLIENT_FILTERS", "", True, UCase(Session("gs_UserID")))      'validate client filter Security--------------------


                    If chkFilters.Checked And lsClientIDFilter <> "" Then
                        lsTemp = lsTemp & "AND Client.ClientID IN(" & lsClientIDFilter & ") "
                    End If
                    lsTemp = lsTemp & " ORDER BY Client.ClientID;"
                Else
                    lsTemp = "SELECT Client.ClientID + ' |. ' + ISNULL(ClientCompany,'') AS ID " & _
                    "FROM Client " 'CLIENTID, CLIENTCOMPANY
                    If Session("giPO_SkipEmployeeControl") = False _
                    And Session("gb_SecurityOn") = True _
                    And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                        lsTemp = lsTemp + "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                        lsTemp = lsTemp + "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                        lsTemp += "EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC2 "
                        lsTemp = lsTemp + "ON Project.ProjectID = EC2.ControlID) EC "
                        lsTemp = lsTemp + "ON Client.ClientID = EC.ClientID "
                    End If
                    lsTemp = lsTemp + " WHERE Status <> 'InActive' "

                    lsClientIDFilter = mdlGProc.gf_GetSettings(Session("cnGlobal"), "CLIENT_FILTERS", "", True, UCase(Session("gs_UserID")))      'validate client filter Security--------------------

                    If chkFilters.Checked And lsClientIDFilter <> "" Then
                        lsTemp = lsTemp & "AND Client.ClientID IN(" & lsClientIDFilter & ") "
                    End If
                    lsTemp = lsTemp & " ORDER BY Client.ClientID;"
                End If

                ' The table is stored under cClientTableAjax, which is the name the keyup script
                ' below passes to GetItems.
                dt = mdlGDataAccess.gf_GetDataTable(Session("cnGlobal"), lsTemp, 1, 10, Session("MaximumRecords"), True)

                Session("cClientTableAjax") = dt
                txtShipToAjx.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'cClientTableAjax',true)")

            ' Contacts use the same join pattern, matched on ClientContact.ClientID. This case has
            ' no status filter and no ORDER BY.
            Case 1 'contact

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lsTemp = "SELECT  CliConID + ' |. ' + IIF(ISNULL(CliConCompany),'',CliConCompany) AS ID"
                Else
                    lsTemp = "SELECT  CliConID + ' |. ' + ISNULL(CliConCompany,'') as ID "
                End If
                lsTemp = lsTemp & " FROM ClientContact "
                If Session("giPO_SkipEmployeeControl") = False _
                And Session("gb_SecurityOn") = True _
                And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                    lsTemp = lsTemp + "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                    lsTemp += "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 and EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC2 "
                    lsTemp = lsTemp + "ON Project.ProjectID = EC2.ControlID) EC "
                    lsTemp = lsTemp + "ON ClientContact.ClientID = EC.ClientID "

                End If

                ' Contacts are filtered by the CLIENT_FILTERS setting. The list therefore
                ' restricts contacts through the IDs of their owning clients, not through contact
                ' IDs.
                lsClientContactIDFilter = mdlGProc.gf_GetSettings(Session("cnGlobal"), "CLIENT_FILTERS", "", True, UCase(Session("gs_UserID")))      'validate client filter Security--------------------

                If chkFilters.Checked And lsClientContactIDFilter <> "" Then
                    ' No WHERE exists yet in this case, so the filter opens its own WHERE clause.
                    ' When no filter applies, the query has no WHERE at all.
                    lsTemp = lsTemp & " WHERE ClientContact.ClientID IN(" & lsClientContactIDFilter & ");"
                End If

                dt = mdlGDataAccess.gf_GetDataTable(Session("cnGlobal"), lsTemp, 1, 10, Session("MaximumRecords"), True)

                Session("POcClientContactTableAjax") = dt
                txtShipToAjx.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'POcClientContactTableAjax',true)")

            Case 2 'project
                ' This case tests for "SQL" rather than "JET", so every other provider gets the
                ' Access-style & concatenation. The doubled quotes inside the VB string produce
                ' the literal " |. ".
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    lsTemp = "SELECT   ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
                Else
                    lsTemp = "SELECT  ProjectID & "" |. "" & ProjectName  as ID "
                End If

                lsTemp = lsTemp & " FROM Project "
                If Session("giPO_SkipEmployeeControl") = False _
                And Session("gb_SecurityOn") = True _
                And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                    ' Projects are themselves the controlled items, so EmployeeControl is joined
                    ' directly on ProjectID with no client subquery.
                    lsTemp = lsTemp + " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                    lsTemp = lsTemp + " ON Project.ProjectID = EC.ControlID "

                End If
                ' The WHERE clause is always present here, so the project filter below can start
                ' with AND.
                lsTemp = lsTemp + " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "

                lsProjectIDFilter = mdlGProc.gf_GetSettings(Session("cnGlobal"), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))      'validate project filter Security--------------------

                ' One trailing comma is trimmed so IN(...) gets no empty element. For example,
                ' "'P1','P2'," becomes "'P1','P2'".
                If lsProjectIDFilter.EndsWith(",") Then lsProjectIDFilter = lsProjectIDFilter.Substring(0, lsProjectIDFilter.Length - 1)
                If chkFilters.Checked And lsProjectIDFilter <> "" Then
                    lsTemp = lsTemp & "AND ProjectID IN(" & lsProjectIDFilter & ") "
                End If

                lsTemp = lsTemp & " ORDER BY ProjectID;"

                ' Session keys are case-insensitive in ASP.NET, so "CnGlobal" reads the same
                ' connection as "cnGlobal".
                dt = mdlGDataAccess.gf_GetDataTable(Session("CnGlobal"), lsTemp, 1, 10, Session("MaximumRecords"), True)

                Session("cProjectTableAjax") = dt
                txtShipToAjx.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'cProjectTableAjax',true)")

            Case 3 'None
        End Select

        ' onblur and autocomplete are added for every case, including None. Leaving the box hides
        ' lstMatch, and turning off browser autocomplete keeps its suggestions from covering the
        ' lookup list.
        txtShipToAjx.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtShipToAjx')")
        txtShipToAjx.Attributes.Add("autocomplete", "off")
    End Sub
#End Region

    ''' <summary>
    ''' Runs when the ship-to ID text changes. It looks up the address for the chosen type and
    ''' writes it to txtShipAddress. It then reloads the project choices for the PO details,
    ''' refreshes the details panel and moves focus. An empty or blank ID skips every address
    ''' lookup.
    ''' </summary>
    Protected Sub txtShipToAjx_TextChanged(sender As Object, e As EventArgs) Handles txtShipToAjx.TextChanged

        Dim lsSqlCmd As String = ""
        'this If arguement should not be effective (0 needed for add)
        Dim lbProcessProjChange As Boolean = (cmbShipTo.SelectedIndex = 1) And (txtShipToAjx.Text.Trim <> "")

        Try
            ' Single quotes are doubled before the ID goes into the literal, so O'Neil becomes
            ' O''Neil. Each non-null address part is followed by a space except the zip, which
            ' comes last.
            If cmbShipTo.SelectedIndex = 0 And (txtShipToAjx.Text.Trim <> "") Then
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lsSqlCmd = "Select IIF(ISNULL(Client.ClientStreet),'',Client.ClientStreet & ' ') & IIF(ISNULL(Client.ClientStreet2),'',Client.ClientStreet2 & ' ') & IIF(ISNULL(Client.ClientCity),'',Client.ClientCity & ' ')  &  IIF(ISNULL(Client.ClientState),'',Client.ClientState & ' ') &  IIF(ISNULL(Client.ClientZip),'',Client.ClientZip)"
                    lsSqlCmd = lsSqlCmd & " FROM Client WHERE Client.ClientID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "';"
                Else
                    ' In the SQL Server form every part, the zip included, gets a trailing space
                    ' when it is not null. Null parts add nothing.
                    lsSqlCmd = "SELECT CASE WHEN Client.ClientStreet IS NULL THEN '' ELSE Client.ClientStreet + ' ' END  "
                    lsSqlCmd = lsSqlCmd + "+ CASE WHEN Client.ClientStreet2 IS NULL THEN '' ELSE Client.ClientStreet2 + ' ' END  "
                    lsSqlCmd = lsSqlCmd + "+ CASE WHEN Client.ClientCity IS NULL THEN '' ELSE Client.ClientCity + ' ' END  "
                    lsSqlCmd = lsSqlCmd + "+ CASE WHEN Client.ClientState IS NULL THEN '' ELSE Client.ClientState + ' ' END  "
                    lsSqlCmd = lsSqlCmd + "+ CASE WHEN Client.ClientZip IS NULL THEN '' ELSE Client.ClientZip + ' ' END  "

                    lsSqlCmd = lsSqlCmd & " FROM Client WHERE Client.ClientID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "';"
                End If
                ' The scalar result replaces the address text in full.
                txtShipAddress.Text = mdlGDataAccess.gf_ExecuteQueryScalar(lsSqlCmd, Session("cnGlobal"))
            End If

            ' A contact's address starts with the contact company, ahead of the street lines.
            If cmbShipTo.SelectedIndex = 1 And (txtShipToAjx.Text.Trim <> "") Then
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lsSqlCmd = "Select IIF(ISNULL(ClientContact.CliConCompany),'',ClientContact.CliConCompany & ' ') & IIF(ISNULL(ClientContact.CliConStreet),'',ClientContact.CliConStreet & ' ') & IIF(ISNULL(ClientContact.CliConStreet2),'',ClientContact.CliConStreet2 & ' ') & IIF(ISNULL(ClientContact.CliConCity),'',ClientContact.CliConCity & ' ')  &  IIF(ISNULL(ClientContact.CliConState),'',ClientContact.CliConState & ' ') &  IIF(ISNULL(ClientContact.CliConZip),'',ClientContact.CliConZip)"
                    lsSqlCmd = lsSqlCmd & " FROM ClientContact WHERE ClientContact.CliConID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "';"
                Else
                    lsSqlCmd = "SELECT CASE WHEN ClientContact.CliConCompany IS NULL THEN '' ELSE ClientContact.CliConCompany + ' ' END  "
                    lsSqlCmd = lsSqlCmd + "+ CASE WHEN ClientContact.CliConStreet IS NULL THEN '' ELSE ClientContact.CliConStreet + ' ' END  "
                    lsSqlCmd = lsSqlCmd + "+ CASE WHEN ClientContact.CliConStreet2 IS NULL THEN '' ELSE ClientContact.CliConStreet2 + ' ' END  "
                    lsSqlCmd = lsSqlCmd + "+ CASE WHEN ClientContact.CliConCity IS NULL THEN '' ELSE ClientContact.CliConCity + ' ' END  "
                    lsSqlCmd = lsSqlCmd + "+ CASE WHEN ClientContact.CliConState IS NULL THEN '' ELSE ClientContact.CliConState + ' ' END  "
                    lsSqlCmd = lsSqlCmd + "+ CASE WHEN ClientContact.CliConZip IS NULL THEN '' ELSE ClientContact.CliConZip + ' ' END  "

                    lsSqlCmd = lsSqlCmd & " FROM ClientContact WHERE ClientContact.CliConID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "';"
                End If
                txtShipAddress.Text = mdlGDataAccess.gf_ExecuteQueryScalar(lsSqlCmd, Session("cnGlobal"))
            End If

            ' A project address is built from the project's own street, city, state and zip
            ' columns.
            If cmbShipTo.SelectedIndex = 2 And (txtShipToAjx.Text.Trim <> "") Then
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lsSqlCmd = "Select Project.ProjectStreet & IIF(ISNULL(Project.ProjectStreet2),'',Project.ProjectStreet2 & ' ') & IIF(ISNULL(Project.ProjectCity),'',Project.ProjectCity & ' ')  &  IIF(ISNULL(Project.ProjectState),'',Project.ProjectState & ' ') &  IIF(ISNULL(Project.ProjectZip),'',Project.ProjectZip)"
                    lsSqlCmd = lsSqlCmd & " FROM Project WHERE Project.ProjectID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "';"
                Else
                    lsSqlCmd = "SELECT CASE WHEN Project.ProjectStreet IS NULL THEN '' ELSE Project.ProjectStreet + ' ' END  "
                    lsSqlCmd = lsSqlCmd + "+ CASE WHEN Project.ProjectStreet2 IS NULL THEN '' ELSE Project.ProjectStreet2 + ' ' END  "
                    lsSqlCmd = lsSqlCmd + "+ CASE WHEN Project.ProjectCity IS NULL THEN '' ELSE Project.ProjectCity + ' ' END  "
                    lsSqlCmd = lsSqlCmd + "+ CASE WHEN Project.ProjectState IS NULL THEN '' ELSE Project.ProjectState + ' ' END  "
                    lsSqlCmd = lsSqlCmd + "+ CASE WHEN Project.ProjectZip IS NULL THEN '' ELSE Project.ProjectZip + ' ' END  "

                    lsSqlCmd = lsSqlCmd & " FROM Project WHERE Project.ProjectID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "';"
                End If
                txtShipAddress.Text = mdlGDataAccess.gf_ExecuteQueryScalar(lsSqlCmd, Session("cnGlobal"))
            End If

            ' A client ID is passed on directly. For a contact, the contact's ClientID is looked
            ' up first and that client is used. The project type, None, or a blank ID passes a
            ' single space instead. For clients and contacts the chosen detail project ID is
            ' cleared before the refill, so a stale project from another client is not kept.
            If cmbShipTo.SelectedIndex = 0 And (txtShipToAjx.Text.Trim <> "") Then
                txtProjectIDajxForPoDet.Text = ""
                fp_FillProjectsForPoDetails(txtShipToAjx.Text.Trim)
            ElseIf cmbShipTo.SelectedIndex = 1 And (txtShipToAjx.Text.Trim <> "") Then
                txtProjectIDajxForPoDet.Text = ""
                fp_FillProjectsForPoDetails(mdlGDataAccess.gf_ExecuteQueryScalar("select clientid from ClientContact where CliConID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "'", Session("cnGlobal")))
            Else
                fp_FillProjectsForPoDetails(" ")
            End If
        Catch ex As Exception

        End Try

        ' This runs after the Try block. Any exception raised by the lookups above is caught
        ' there, so the panel refresh and the focus change still run.
        fp_SetDetailsPanel() 'grid events fires this after this sub

        ' Focus moves to the payment term, the next field after the ship-to address.
        cmbPaymentTerm.Focus()
    End Sub

End Class
