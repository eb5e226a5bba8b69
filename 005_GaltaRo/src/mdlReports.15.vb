Imports System.Web
Imports System.Web.HttpContext
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing.Printing

Partial Public Module mdlReports

    ''' <summary>
    ''' Builds a table of member IDs for the chosen group or groups and adds it to pDataSet. It
    ''' picks the group kind by matching pFieldName against a custom label held in the session
    ''' followed by " Groups". Each branch follows the same pattern: filter on the group ID, either
    ''' as an inclusive From/To range or as a list of IDs, load the rows, then give pDetailField a
    ''' default record field if the caller left it empty. When pFieldName matches no label, nothing
    ''' is added and pDetailField keeps its value.
    ''' </summary>
    Public Sub gp_MakeGroupDiscreteDataTable(ByRef pFieldName As String, _
                                                 ByRef pFilterType As String, _
                                                 ByRef pComboOrder As String, _
                                                 ByRef pDataSet As DataSet, _
                                                 ByRef pFrom As String, _
                                                 ByRef pTo As String, _
                                                 ByRef pDetailField As String)

        Dim l_dt As DataTable
        Dim ls_Sql As String
        Dim ls_PGIDRange As String
        Dim ls_PGIDList As String
        Dim pPGList() As String
        Dim pPGID As String

        Dim ls_CLIDRange As String
        Dim ls_CLIDList As String
        Dim pCLList() As String
        Dim pCGID As String

        Dim ls_AGIDRange As String
        Dim ls_AGIDList As String
        Dim pAGList() As String
        Dim pAGID As String

        Dim ls_XG_CrossStudyIDRange As String
        Dim ls_XG_CrossStudyList As String
        Dim pXG_CrossStudyList() As String
        Dim pXG_CrossStudyID As String

        Dim ls_EGIDRange As String
        Dim ls_EGIDList As String
        Dim pEGIDList() As String
        Dim pEGID As String

        Dim ls_VNGIDRange As String
        Dim ls_VNGIDList As String
        Dim pVNListID() As String
        Dim pVNGID As String

        ' Cases are tested in order, so if two session labels are equal only the first matching
        ' branch runs. Example: with the project label "Job", pFieldName "Job Groups" selects the
        ' first branch.
        Select Case pFieldName
            'Project Group
            Case HttpContext.Current.Session("gs_Project_CusLabels_0") & " Groups"

                ' Every row gets the same constant columns: SEL -1, the caller's pComboOrder
                ' expression as ComboOrder, and zeros for CustomValue and IsNumericValue. All
                ' branches therefore yield tables of the same shape, differing only in the ID
                ' column. pComboOrder goes into the SQL exactly as passed, not quoted.
                ls_Sql = "SELECT ProjectID,-1 AS SEL," & pComboOrder & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM ProjectGroupDetail WHERE "

                ' Any filter type other than "Range" is handled as a list of IDs.
                If pFilterType = "Range" Then
                    ' Both bounds are inclusive and are quoted as string literals, with any single
                    ' quote inside them doubled so it stays within the literal. For From "A" and
                    ' To "C" the clause compares PGID >='A' And PGID <='C'.
                    ls_PGIDRange = "PGID >='" & Replace(pFrom, "'", "''") & "' And PGID <='" & Replace(pTo, "'", "''") & "';"
                    ls_Sql = ls_Sql + ls_PGIDRange
                Else
                    ls_PGIDList = ""

                    ' List entries arrive in pFrom, joined by the character with code 254; pTo is
                    ' not used in this branch. Example: "5" & Chr(254) & "9" splits into two
                    ' entries, giving one PGID equality test per entry, joined by OR.
                    pPGList = pFrom.Split(Chr(254))
                    For Each pPGID In pPGList
                        ' The first entry starts the clause without OR; each later entry is
                        ' appended with OR. An empty pFrom still splits into one entry, so the
                        ' clause tests against an empty string.
                        If ls_PGIDList = "" Then
                            ls_PGIDList = "PGID ='" & Replace(pPGID, "'", "''") & "'"
                        Else
                            ls_PGIDList = ls_PGIDList & "OR PGID ='" & Replace(pPGID, "'", "''") & "'"
                        End If
                    Next
                    ls_Sql = ls_Sql + ls_PGIDList
                End If

                ' The query runs on the shared OleDb connection stored in the session under
                ' "cnGlobal". Adding the loaded table to the caller's dataset is how the result
                ' reaches the caller, since the method returns nothing itself.
                l_dt = gf_GetDataTable_NoDataSet(ls_Sql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                pDataSet.Tables.Add(l_dt)

                ' This only fills a default; a detail field the caller already supplied is kept.
                If pDetailField = "" Then
                    pDetailField = "{Project.ProjectID}"
                End If

                'Client Group
            Case HttpContext.Current.Session("Client_CustomLabel") & " Groups"

                ' Same pattern as the project branch, reading client IDs from ClientGroupDetail
                ' filtered on CGID.
                ls_Sql = "SELECT ClientID,-1 AS SEL," & pComboOrder & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM ClientGroupDetail WHERE "

                If pFilterType = "Range" Then
                    ls_CLIDRange = "CGID >='" & Replace(pFrom, "'", "''") & "' And CGID <='" & Replace(pTo, "'", "''") & "';"
                    ls_Sql = ls_Sql + ls_CLIDRange
                Else
                    ls_CLIDList = ""

                    pCLList = pFrom.Split(Chr(254))
                    For Each pCGID In pCLList
                        If ls_CLIDList = "" Then
                            ls_CLIDList = "CGID ='" & Replace(pCGID, "'", "''") & "'"
                        Else
                            ls_CLIDList = ls_CLIDList & "OR CGID ='" & Replace(pCGID, "'", "''") & "'"
                        End If
                    Next
                    ls_Sql = ls_Sql + ls_CLIDList
                End If

                l_dt = gf_GetDataTable_NoDataSet(ls_Sql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                pDataSet.Tables.Add(l_dt)

                If pDetailField = "" Then
                    pDetailField = "{Client.ClientID}"
                End If

                'Activity Group
            Case HttpContext.Current.Session("Activity_CustomLabel") & " Groups"

                ' Same pattern, reading activity IDs from ActivityGroupDetail filtered on AGID.
                ls_Sql = "SELECT ActivityID,-1 AS SEL," & pComboOrder & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM ActivityGroupDetail WHERE "

                If pFilterType = "Range" Then
                    ls_AGIDRange = "AGID >='" & Replace(pFrom, "'", "''") & "' And AGID <='" & Replace(pTo, "'", "''") & "';"
                    ls_Sql = ls_Sql + ls_AGIDRange
                Else
                    ls_AGIDList = ""

                    pAGList = pFrom.Split(Chr(254))
                    For Each pAGID In pAGList
                        If ls_AGIDList = "" Then
                            ls_AGIDList = "AGID ='" & Replace(pAGID, "'", "''") & "'"
                        Else
                            ls_AGIDList = ls_AGIDList & "OR AGID ='" & Replace(pAGID, "'", "''") & "'"
                        End If
                    Next
                    ls_Sql = ls_Sql + ls_AGIDList
                End If

                l_dt = gf_GetDataTable_NoDataSet(ls_Sql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                pDataSet.Tables.Add(l_dt)

                If pDetailField = "" Then
                    pDetailField = "{Activity.ActivityID}"
                End If

            Case HttpContext.Current.Session("EC_CustomLabel") & " Groups"
                ' Same pattern, reading expense IDs from ExpenseGroupDetail filtered on XGID; the
                ' default detail field is the expense ID.
                ls_Sql = "SELECT ExpID,-1 AS SEL," & pComboOrder & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM ExpenseGroupDetail WHERE "

                If pFilterType = "Range" Then
                    ls_XG_CrossStudyIDRange = "XGID >='" & Replace(pFrom, "'", "''") & "' And XGID <='" & Replace(pTo, "'", "''") & "';"
                    ls_Sql = ls_Sql + ls_XG_CrossStudyIDRange
                Else
                    ls_XG_CrossStudyList = ""

                    pXG_CrossStudyList = pFrom.Split(Chr(254))
                    For Each pXG_CrossStudyID In pXG_CrossStudyList
                        If ls_XG_CrossStudyList = "" Then
                            ls_XG_CrossStudyList = "XGID ='" & Replace(pXG_CrossStudyID, "'", "''") & "'"
                        Else
                            ls_XG_CrossStudyList = ls_XG_CrossStudyList & "OR XGID ='" & Replace(pXG_CrossStudyID, "'", "''") & "'"
                        End If
                    Next
                    ls_Sql = ls_Sql + ls_XG_CrossStudyList
                End If

                l_dt = gf_GetDataTable_NoDataSet(ls_Sql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                pDataSet.Tables.Add(l_dt)

                If pDetailField = "" Then
                    pDetailField = "{Expense.ExpID}"
                End If

            Case HttpContext.Current.Session("gs_Employee_CusLabels_0") & " Groups"
                ' Same pattern, reading employee IDs from EmployeeGroupDetail filtered on EGID.
                ls_Sql = "SELECT EmployeeID,-1 AS SEL," & pComboOrder & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM EmployeeGroupDetail WHERE "

                If pFilterType = "Range" Then
                    ls_EGIDRange = "EGID >='" & Replace(pFrom, "'", "''") & "' And EGID <='" & Replace(pTo, "'", "''") & "';"
                    ls_Sql = ls_Sql + ls_EGIDRange
                Else
                    ls_EGIDList = ""

                    pEGIDList = pFrom.Split(Chr(254))
                    For Each pEGID In pEGIDList
                        If ls_EGIDList = "" Then
                            ls_EGIDList = "EGID ='" & Replace(pEGID, "'", "''") & "'"
                        Else
                            ls_EGIDList = ls_EGIDList & "OR EGID ='" & Replace(pEGID, "'", "''") & "'"
                        End If
                    Next
                    ls_Sql = ls_Sql + ls_EGIDList
                End If

                l_dt = gf_GetDataTable_NoDataSet(ls_Sql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                pDataSet.Tables.Add(l_dt)

                If pDetailField = "" Then
                    pDetailField = "{Employee.EmployeeID}"
                End If

            Case HttpContext.Current.Session("VNDRCustonLabel") & " Groups"
                ' This branch is chosen by the vendor label but reads the same EmployeeGroupDetail
                ' table with the same EGID filter, and defaults to the same employee field, as the
                ' employee branch. The two differ only in the label that selects them.
                ls_Sql = "SELECT EmployeeID,-1 AS SEL," & pComboOrder & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM EmployeeGroupDetail WHERE "

                If pFilterType = "Range" Then
                    ls_VNGIDRange = "EGID >='" & Replace(pFrom, "'", "''") & "' And EGID <='" & Replace(pTo, "'", "''") & "';"
                    ls_Sql = ls_Sql + ls_VNGIDRange
                Else
                    ls_VNGIDList = ""

                    pVNListID = pFrom.Split(Chr(254))
                    For Each pVNGID In pVNListID
                        If ls_VNGIDList = "" Then
                            ls_VNGIDList = "EGID ='" & Replace(pVNGID, "'", "''") & "'"
                        Else
                            ls_VNGIDList = ls_VNGIDList & "OR EGID ='" & Replace(pVNGID, "'", "''") & "'"
                        End If
                    Next
                    ls_Sql = ls_Sql + ls_VNGIDList
                End If

                l_dt = gf_GetDataTable_NoDataSet(ls_Sql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                pDataSet.Tables.Add(l_dt)

                If pDetailField = "" Then
                    pDetailField = "{Employee.EmployeeID}"
                End If

        End Select

    End Sub


    Public Function gf_GetDataTable_NoDataSet(ByVal pSQL As String, _
                           ByRef pConn As System.Data.OleDb.OleDbConnection) As DataTable
        'DESCRIPTION:   Get a data table without adding it to a dataset.
        'PARAMETERS:  pSQL which determines which table to get, pConn the connection to query
        'RETURNS:      Datatable
        Dim lt_Table As DataTable = Nothing
        Dim lda_DA As OleDbDataAdapter = Nothing
        ' The function returns Nothing whenever loading fails, so callers receive a null table
        ' rather than an exception.
        gf_GetDataTable_NoDataSet = Nothing        '//Initialize function return value

        Try
            lt_Table = New DataTable
            lda_DA = New OleDbDataAdapter(pSQL, pConn)
            ' BeginLoadData suspends change notifications, index maintenance and constraint checks
            ' while Fill adds rows. EndLoadData turns them back on and checks the loaded rows, so
            ' a constraint error would surface there and reach the Catch.
            lt_Table.BeginLoadData()
            ' Fill opens the connection if it is closed and closes it again afterwards; a
            ' connection that is already open is left open.
            lda_DA.Fill(lt_Table)
            lt_Table.EndLoadData()
            gf_GetDataTable_NoDataSet = lt_Table               '//Set function to return a datatable
        Catch ex As Exception
            ' The error goes to the shared handler with False as its second argument. The function
            ' then returns Nothing instead of rethrowing.
            gp_ExceptionHandler(ex, False)
            gf_GetDataTable_NoDataSet = Nothing
        Finally
            ' Only the adapter is disposed. The connection belongs to the caller and remains
            ' usable after this call.
            If Not lda_DA Is Nothing Then lda_DA.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Passes a report request straight through to gp_PrintReportNET and adds no logic of its own.
    ''' Its own arguments keep their order, and the callee parameters it does not expose are filled
    ''' with fixed values.
    ''' </summary>
    Public Sub gp_PrintReport(ByVal PRorPV As String, _
                              ByVal ls_ReportFile As String, _
                              ByVal ls_SelectionFormula As String, _
                              ByVal li_FormulaCount As Short, _
                              ByVal ls_formulaName() As String, _
                              ByVal ls_formulaValue() As String, _
                              ByVal emailString As String, _
                              ByVal lb_AppendFormula As Boolean, _
                              Optional ByVal fs_ArchiveConnectString As String = "", _
                              Optional ByVal pShowGroupTree As Boolean = False, _
                              Optional ByVal ds As DataSet = Nothing, _
                              Optional ByVal pEmailNoPreview As Boolean = False, _
                              Optional ByVal pPassParameter As Boolean = False, _
                              Optional ByVal pQueryID As String = "", _
                              Optional ByVal InvNum As String = "", _
                              Optional ByRef pSyncSoftware As String = "")

        ' The fixed values are an empty string after ds, Nothing after pQueryID, and False as the
        ' last argument. Every other argument, including the optional ones with their defaults, is
        ' forwarded unchanged.
        gp_PrintReportNET(PRorPV, ls_ReportFile, ls_SelectionFormula, li_FormulaCount, ls_formulaName, ls_formulaValue, emailString, lb_AppendFormula, fs_ArchiveConnectString, pShowGroupTree, ds, "", pEmailNoPreview, pPassParameter, pQueryID, Nothing, InvNum, pSyncSoftware, False)
    End Sub

End Module
