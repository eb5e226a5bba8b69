Imports System.IO
Imports System.Web
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Globalization
Imports TimeLockRegLic
Imports BQSDK.AccountingService
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.Interaction

''' <summary>
''' Builds links that open the separate ReportCenter page in a browser popup, and works out the PDF
''' file name for emailed invoices. gp_PrintReport, gp_PrintReportWithFilters and gp_OpenReport all
''' funnel into gp_PrintReportNET. When gbAttachInvtoSingleEmail is set, gp_PrintReportNET only adds
''' report details to session keys, and gp_PrintReportNET_MultiInv later sends them all in one popup
''' and clears those keys. The module also holds the parallel formula name/value arrays that
''' fp_LoadCustomLabelArrays fills from session custom labels.
''' </summary>
Public Module mdlReports
    Private _commandSQL As Dictionary(Of String, String)
    Public g_ReportObject As New ArrayList
    Public gs_ReportDir As String = ""
    ''' <summary>
    ''' The bound is the upper index, so this array has 22 slots (0 to 21); fp_LoadCustomLabelArrays
    ''' reads its company labels straight from session keys, not from this array.
    ''' </summary>
    Public gs_Company_CusLabels(21) As String
    Private gs_Company_CusLabelsType(5) As String
    ''' <summary>
    ''' Holds 101 slots paired by index with gs_FormulaValue; fp_LoadCustomLabelArrays fills indexes
    ''' 0 to 30 and leaves the rest as they were.
    ''' </summary>
    Public gs_FormulaName(100) As String
    Public gs_FormulaValue(100) As String
    ''' <summary>
    ''' Set by fp_LoadCustomLabelArrays once it finishes, whether or not the load succeeded.
    ''' </summary>
    Private gi_PrintFormulasLoaded As Boolean = False
    Private _FirstDayWeek As String
    ''' <summary>
    ''' Picks the LoadApp value that gf_BuildReportCenterLandingPageURL writes into the ReportCenter
    ''' link.
    ''' </summary>
    Public Enum LandingModule
        ContextReport = 0
        ReportCenter = 1
        Statements = 2
    End Enum
    ''' <summary>
    ''' Fills gs_FormulaName and gs_FormulaValue as pairs at the same index, for 31 pairs in total.
    ''' Each value is a session custom label, often with a fixed suffix; for example, if
    ''' gs_Client_CusLabels_0 is "Customer", LABEL_CLIENT_BALANCE becomes "Customer Balance". A
    ''' missing session key concatenates as an empty string, so a suffixed entry becomes just the
    ''' suffix, such as " ID". Any exception stops filling at that pair and is swallowed.
    ''' </summary>
    Public Sub fp_LoadCustomLabelArrays()
        'Description: Load the custom labels for auto print

        Try

            ' A single counter keeps each name and its value on the same slot; it is advanced
            ' after every pair and ends at 31.
            Dim Index As Int16 = 0


            gs_FormulaName(Index) = "LABEL_ACTIVITY_ID"
            ' The activity label only appears here, suffixed with " ID"; no plain activity label
            ' is stored.
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_ActivityCode_CusLabels_0") & " ID", String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_CLIENT"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Client_CusLabels_0"), String)
            Index = Index + 1

            ' LABEL_CLIENT_ID and LABEL_CLIENTID (below) carry the same text under two formula
            ' names, so reports using either spelling receive a value.
            gs_FormulaName(Index) = "LABEL_CLIENT_ID"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Client_CusLabels_0") & " ID", String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_CLIENT_BALANCE"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Client_CusLabels_0") & " Balance", String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_CLIENT_INFORMATION"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Client_CusLabels_0") & " Information", String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_CLIENTID"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Client_CusLabels_0") & " ID", String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_EXPID"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_ExpenseCode_CusLabels_0") & " ID", String)
            Index = Index + 1

            ' The project block reads the same session label each time and only changes the
            ' suffix; LABEL_PROJECT_ID_H and LABEL_PROJECT_NAME_H repeat the values of
            ' LABEL_PROJECTID and LABEL_PROJECT_NAME.
            gs_FormulaName(Index) = "LABEL_PROJECT"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0"), String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_PROJECT_BALANCE"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " Balance", String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_PROJECT_INFORMATION"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " Information", String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_PROJECTID"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID", String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_PROJECT_ID_H"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID", String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_PROJECT_MANAGER"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " Manager", String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_PROJECT_NAME"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " Name", String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_PROJECT_NAME_AND_ADDRESS"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " Name and Address", String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_PROJECT_NAME_H"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " Name", String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_PROJECT_PHASE"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " Phase", String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_PROJECT_CITY"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " City", String)
            Index = Index + 1


            gs_FormulaName(Index) = "LABEL_EMPLOYEE"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0"), String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_EMPLOYEE_NAME"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " Name", String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_EMPLOYEE_NAME_ADDRESS"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " Name and Address", String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_EMPLOYEE_TITLE"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " Title", String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_EMPLOYEEID"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " ID", String)
            Index = Index + 1

            ' Company labels come from slots 13 and 14 of the company label set, with no suffix
            ' added.
            gs_FormulaName(Index) = "LABEL_COMPANY_MST"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Company_CusLabels_13"), String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_COMPANY_MET"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Company_CusLabels_14"), String)
            Index = Index + 1


            ' The OTHER labels use slots 1 to 3 of the project and client label sets, copied with
            ' no suffix.
            gs_FormulaName(Index) = "LABEL_PROJECT_OTHER1"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Project_CusLabels_1"), String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_PROJECT_OTHER2"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Project_CusLabels_2"), String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_PROJECT_OTHER3"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Project_CusLabels_3"), String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_CLIENT_OTHER1"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Client_CusLabels_1"), String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_CLIENT_OTHER2"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Client_CusLabels_2"), String)
            Index = Index + 1

            gs_FormulaName(Index) = "LABEL_CLIENT_OTHER3"
            gs_FormulaValue(Index) = CType(System.Web.HttpContext.Current.Session("gs_Client_CusLabels_3"), String)
            Index = Index + 1

        Catch ex As Exception
        End Try
        ' Runs after the Try, so the flag is set even when an exception cut the list short.
        gi_PrintFormulasLoaded = True

    End Sub
    ''' <summary>
    ''' Forwards to gp_PrintReportNET with no group selection and no memorized row. Because this
    ''' method takes its strings ByVal and gp_PrintReportNET takes them ByRef, the encrypted
    ''' selection formula and email string written back by gp_PrintReportNET land on these copies
    ''' and do not reach the caller.
    ''' </summary>
    Public Sub gp_PrintReport(ByVal PRorPV As String, ByVal ls_ReportFile As String, ByVal ls_SelectionFormula As String, ByVal li_FormulaCount As Int16, _
        ByVal ls_formulaName() As String, ByVal ls_formulaValue() As String, ByVal emailString As String, _
        ByVal lb_AppendFormula As Boolean, Optional ByVal fs_ArchiveConnectString As String = "", Optional ByVal pShowGroupTree As Boolean = False, _
        Optional ByVal ds As System.Data.DataSet = Nothing, Optional ByVal pEmailNoPreview As Boolean = False, Optional ByVal pPassParameter As Boolean = False, Optional ByVal pQueryID As String = "", _
        Optional ByVal InvNum As String = "", Optional ByRef pSyncSoftware As String = "")

        ' The group-tree flag and dataset are copied into locals only to hand them on;
        ' pShowGroupTree and ds are otherwise left as passed.
        Dim lb_ShowGroupFromChangeSetting As Boolean = pShowGroupTree
        Dim lf_DS As System.Data.DataSet = ds
        Dim ls_GroupSelection As String = ""
        gp_PrintReportNET(PRorPV, ls_ReportFile, ls_SelectionFormula, li_FormulaCount, ls_formulaName, ls_formulaValue, emailString, _
                lb_AppendFormula, fs_ArchiveConnectString, lb_ShowGroupFromChangeSetting, lf_DS, ls_GroupSelection, pEmailNoPreview, pPassParameter, pQueryID, Nothing, InvNum, pSyncSoftware)
    End Sub
    ''' <summary>
    ''' Makes sure a ReportExports folder exists under the application's physical path and prunes
    ''' it. A new folder gets permissions through gp_ApplyFolderPermission. An existing folder loses
    ''' every file whose creation time is more than two whole days old. Errors on either branch are
    ''' swallowed, so a locked file or missing permission leaves the folder as it is.
    ''' </summary>
    Private Sub gp_EnsureReportExportFolder()
        Dim loDir As System.IO.DirectoryInfo
        Dim lsExportDir As String = "ReportExports"
        Dim loFile As IO.FileInfo
        ' The folder name is appended to the physical path with no separator added here.
        lsExportDir = HttpContext.Current.Request.PhysicalApplicationPath & "ReportExports"
        If System.IO.Directory.Exists(lsExportDir) = False Then
            Try
                loDir = System.IO.Directory.CreateDirectory(lsExportDir)
                Call mdlGProc.gp_ApplyFolderPermission(loDir)
            Catch ex As Exception
            End Try
        Else
            Try
                loDir = New DirectoryInfo(lsExportDir)
                For Each loFile In loDir.GetFiles("*.*")
                    ' TimeSpan.Days truncates, so a file created 2 days 23 hours ago gives 2 and
                    ' is kept, while one created 3 days ago gives 3 and is deleted.
                    If (Now - loFile.CreationTime).Days > 2 Then
                        loFile.Delete()
                    End If
                Next
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Removes the nine characters Windows forbids in file names, including the double quote from
    ''' Chr(34). Under Firefox it also removes spaces. For example, "Inv: 12/3 A" becomes "Inv 123
    ''' A", and under Firefox "Inv123A". With no declared return type, it returns Object.
    ''' </summary>
    Private Function fp_RemoveSpecialCharactersFileName(ByVal fileName As String)

        Dim invalidChars As Char() = {CType("\", Char), CType("/", Char), CType(":", Char), CType("*", Char), CType("?", Char), CType("<", Char), CType(">", Char), CType("|", Char), Chr(34)}

        For Each invalidChar As Char In invalidChars

            ' The Contains test only skips a Replace that would change nothing; the result is the
            ' same without it.
            If fileName.Contains(invalidChar) Then
                fileName = fileName.Replace(invalidChar, "")
            End If

        Next

        'when Renaming PDF on different browsers it removes spaces causing the program to ask for a secure/insecure connection' 
        If gf_GetBrowserName() = "Firefox" Then
            fileName = fileName.Replace(" ", "")
        End If

        Return fileName

    End Function

    ''' <summary>
    ''' Turns the invoice attachment template setting into a file name by replacing placeholders
    ''' such as {CLIENTNAME} or {INVOICE_DATE} with data for the invoice. It returns "" when no
    ''' template is configured. Data comes from one aggregate query over the invoice's transactions.
    ''' Joint invoices switch to a separate template and blank the project placeholders. Slashes
    ''' become dashes at the end so dates cannot create path separators.
    ''' </summary>
    Private Function fp_GetPDFInvoiceAttachmentSetting(ByVal pInvNumber As String) As String
        Dim ls_BQCompany As String = CType(System.Web.HttpContext.Current.Session("gs_CoName"), String)
        Dim ls_InvPDFAttachment As String = ""
        Dim ls_SMTPOUTGOINGMAILSERVER As String = ""
        Dim ls_attachmentUserID As String = ""
        Dim ls_UserName As String = ""
        'Accounting Data
        Dim ls_ClientID As String = ""
        Dim ls_ClientName As String = ""
        Dim ls_ClientNameSelect As String = ""
        Dim ls_ClientManagerName As String = ""
        Dim ls_ClientManagerSelect As String = ""
        Dim ls_ClientManagerID As String = ""
        Dim ls_ClientCompany As String = ""
        Dim ls_ProjectID As String = ""
        Dim ls_ProjectName As String = ""
        Dim ls_ProjectManagerName As String = ""
        Dim ls_ProjectManagerID As String = ""
        Dim ls_InvoiceAmount As String = ""
        Dim ls_InvoiceDate As String = ""
        Dim lo_Reader As IDataReader = Nothing
        Dim ls_Sql As String = ""
        Dim ls_JointInv As String = ""

        Try
            ' A configured outgoing mail server means the template is read company-wide with an
            ' empty user ID; without one, the template is read for the current user.
            ls_SMTPOUTGOINGMAILSERVER = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPOUTGOINGMAILSERVER")

            'check if Invoice PDF Attachments is Set to All Users or Individual User
            If Not ls_SMTPOUTGOINGMAILSERVER = "" Then
                ls_attachmentUserID = ""
            Else
                ls_attachmentUserID = CType(HttpContext.Current.Session("gs_UserID"), String)
            End If

            ls_InvPDFAttachment = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "EMAIL_ATTACHMENT_INV", , , ls_attachmentUserID)

            ' No template means no custom name, so the caller gets "" and no query runs.
            If ls_InvPDFAttachment = "" Then
                Return ""
            End If

            'check if security is enabled
            If System.Web.HttpContext.Current.Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                ls_UserName = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT EmpFName + ' ' + EmpLName FROM Employee WHERE EmployeeID='" & Replace(CStr(System.Web.HttpContext.Current.Session("gs_UserID")), "'", "''") & "';", System.Web.HttpContext.Current.Session.Item("CnGlobal"))
            Else
                ls_UserName = "SUPERVISOR"
            End If

            ' SQL Server uses the two-argument ISNULL, while the other provider needs
            ' IIF(ISNULL(x),...). Both add the trailing space only when the first name exists, so
            ' first name "Ann" with a null last name gives "Ann ".
            Select Case UCase(HttpContext.Current.Session("gs_DataProvider"))
                Case "SQL"
                    ls_ClientNameSelect = "ISNULL(MAX(ClientFName) + ' ','') + ISNULL(MAX(ClientLName),'') AS ClientName, ISNULL(MAX(EmpFName) + ' ','')+ ISNULL(MAX(EmpLName),'') AS ProjectManager"
                    ' Appending to an empty string is the same as assigning it here.
                    ls_ClientManagerSelect &= " ISNULL(MAX(CliEmpFName) + ' ','')+ ISNULL(MAX(CliEmpLName),'') AS ClientManager"
                Case Else
                    ls_ClientNameSelect = "IIF(ISNULL(MAX(ClientFName)),'',MAX(ClientFName) + ' ') + IIF(ISNULL(MAX(ClientLName)),'',MAX(ClientLName)) AS ClientName,IIF(ISNULL(MAX(EmpFName)),'',MAX(EmpFName) + ' ') + IIF(ISNULL(MAX(EmpLName)),'',MAX(EmpLName)) AS ProjectManager"
                    ls_ClientManagerSelect &= " IIF(ISNULL(MAX(CliEmpFName)),'',MAX(CliEmpFName) + ' ') + IIF(ISNULL(MAX(CliEmpLName)),'',MAX(CliEmpLName)) AS ClientManager"
            End Select

            ' Every column is wrapped in MAX or SUM with no GROUP BY, so all transaction rows of
            ' the invoice collapse into one row. InvoiceAmount is the total of
            ' TransactionInvBillAmt over those rows. If nothing matches, SQL still returns one row
            ' of NULLs, and every field stays empty.
            ls_Sql = "SELECT MAX(Project.ProjectID) AS ProjectID ,MAX(Project.ProjectName) AS ProjectName,"
            ls_Sql = ls_Sql & " MAX(Cli.ClientID) AS ClientID," & ls_ClientNameSelect & "," & ls_ClientManagerSelect & ",MAX(Cli.ClientCompany) AS ClientCompany,"
            ls_Sql = ls_Sql & " SUM(TransactionInvBillAmt) AS InvoiceAmount,MAX(TransactionTable.InvoiceDate) AS InvoiceDate,"
            ls_Sql = ls_Sql & " MAX(Cli.EmployeeID) AS ClientManagerID, MAX(Project.EmployeeID) AS ProjectManagerID "
            ls_Sql = ls_Sql & " ,MAX(TransactionJointInv) AS JointInv "
            ls_Sql = ls_Sql & " FROM ((Project "
            ls_Sql = ls_Sql & "INNER JOIN TransactionTable ON TransactionTable.ProjectID=Project.ProjectID) INNER JOIN "
            ' The derived table LEFT JOINs each client to its manager, so clients without a
            ' manager still match. The manager's name columns are aliased so they do not clash
            ' with the project manager's Employee columns joined next.
            ls_Sql = ls_Sql & "(SELECT C.*,E.EmpFName  AS CliEmpFName , E.EmpLName  as CliEmpLName FROM Client C LEFT JOIN Employee E ON C.EmployeeID=E.EmployeeID) Cli"
            ' The INNER JOIN on Employee only keeps projects whose manager exists in Employee.
            ls_Sql = ls_Sql & " ON Project.ClientID=Cli.ClientID) INNER JOIN Employee ON Project.EmployeeID=Employee.EmployeeID  "

            ' Only transactions with a null PayID count toward the invoice. The number is quoted
            ' or left bare by fp_InvoiceNumberLiteral.
            ls_Sql = ls_Sql & " WHERE TransactionInvNum=" & fp_InvoiceNumberLiteral(pInvNumber) & " AND PayID IS NULL;"

            Try
                lo_Reader = mdlGDataAccess.gf_ExecuteReader(ls_Sql, HttpContext.Current.Session.Item("CnGlobal"))

                ' The aggregate query yields at most one row. Each non-null column overwrites its
                ' empty default.
                While lo_Reader.Read()
                    If Not IsDBNull(lo_Reader("ProjectID")) Then
                        ls_ProjectID = lo_Reader("ProjectID").ToString
                    End If

                    If Not IsDBNull(lo_Reader("ProjectName")) Then
                        ls_ProjectName = lo_Reader("ProjectName").ToString
                    End If

                    If Not IsDBNull(lo_Reader("ProjectManager")) Then
                        ls_ProjectManagerName = lo_Reader("ProjectManager").ToString
                    End If

                    If Not IsDBNull(lo_Reader("ProjectManagerID")) Then
                        ls_ProjectManagerID = lo_Reader("ProjectManagerID").ToString
                    End If

                    If Not IsDBNull(lo_Reader("ClientID")) Then
                        ls_ClientID = lo_Reader("ClientID").ToString
                    End If

                    If Not IsDBNull(lo_Reader("ClientName")) Then
                        ls_ClientName = lo_Reader("ClientName").ToString
                    End If

                    If Not IsDBNull(lo_Reader("ClientCompany")) Then
                        ls_ClientCompany = lo_Reader("ClientCompany").ToString
                    End If

                    If Not IsDBNull(lo_Reader("ClientManager")) Then
                        ls_ClientManagerName = lo_Reader("ClientManager").ToString
                    End If

                    If Not IsDBNull(lo_Reader("ClientManagerID")) Then
                        ls_ClientManagerID = lo_Reader("ClientManagerID").ToString
                    End If

                    If Not IsDBNull(lo_Reader("InvoiceAmount")) Then
                        ls_InvoiceAmount = lo_Reader("InvoiceAmount").ToString
                    End If

                    If Not IsDBNull(lo_Reader("InvoiceDate")) Then
                        ' The value goes through text to a DateTime and keeps only the date part.
                        ' Converting a midnight DateTime back to a string gives just the short
                        ' date in the current culture.
                        ls_InvoiceDate = CType(CType(lo_Reader("InvoiceDate").ToString, DateTime).Date, String)
                    End If


                    If Not IsDBNull(lo_Reader("JointInv")) Then
                        ls_JointInv = lo_Reader("JointInv").ToString
                    End If

                End While

            Catch ex As Exception
                gp_ExceptionHandler(ex)
            Finally
                ' Runs even when the read fails, so the reader is closed before the template work
                ' continues.
                gp_CloseReader(lo_Reader)
            End Try

            ' A joint flag that is present and not "0" swaps in the joint-invoice template. If
            ' that setting is empty, the template becomes "", no placeholder matches, and "" is
            ' returned.
            If ls_JointInv <> "" Then
                If ls_JointInv <> "0" Then
                    ls_InvPDFAttachment = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "EMAIL_ATTACHMENT_JINV", , , ls_attachmentUserID)
                End If
            End If

            ' Project placeholders get real values only for non-joint invoices. For the joint
            ' values "-1" and "1", they are blanked below. Colons in the project ID become spaces,
            ' so "1001:02" becomes "1001 02".
            If ls_InvPDFAttachment.Contains("{PROJECTID") Then
                If ls_JointInv = "" OrElse ls_JointInv = "0" Then
                    ls_InvPDFAttachment = ls_InvPDFAttachment.Replace("{PROJECTID}", ls_ProjectID.Replace(":", " "))
                End If
            End If

            If ls_JointInv = "-1" OrElse ls_JointInv = "1" Then
                ls_InvPDFAttachment = ls_InvPDFAttachment.Replace("{PROJECTID}", "")
            End If

            If ls_InvPDFAttachment.Contains("{PROJECTNAME") Then
                If ls_JointInv = "" OrElse ls_JointInv = "0" Then
                    ls_InvPDFAttachment = ls_InvPDFAttachment.Replace("{PROJECTNAME}", ls_ProjectName)
                End If
            End If

            If ls_JointInv = "-1" OrElse ls_JointInv = "1" Then
                ls_InvPDFAttachment = ls_InvPDFAttachment.Replace("{PROJECTNAME}", "")
            End If

            ' The check uses the prefix without the closing brace, so "{PROJECTMANAGERID}" passes
            ' it too. Replace targets the full braced token, though, and leaves that one for the
            ' next step. The same holds for {CLIENTMANAGER} and {CLIENTMANAGERID}.
            If ls_InvPDFAttachment.Contains("{PROJECTMANAGER") Then
                ls_InvPDFAttachment = ls_InvPDFAttachment.Replace("{PROJECTMANAGER}", ls_ProjectManagerName)
            End If

            If ls_InvPDFAttachment.Contains("{PROJECTMANAGERID") Then
                ls_InvPDFAttachment = ls_InvPDFAttachment.Replace("{PROJECTMANAGERID}", ls_ProjectManagerID)
            End If

            If ls_InvPDFAttachment.Contains("{CLIENTID") Then
                ls_InvPDFAttachment = ls_InvPDFAttachment.Replace("{CLIENTID}", ls_ClientID)
            End If

            If ls_InvPDFAttachment.Contains("{CLIENTNAME") Then
                ls_InvPDFAttachment = ls_InvPDFAttachment.Replace("{CLIENTNAME}", ls_ClientName)
            End If

            If ls_InvPDFAttachment.Contains("{CLIENTCOMPANY") Then
                ls_InvPDFAttachment = ls_InvPDFAttachment.Replace("{CLIENTCOMPANY}", ls_ClientCompany)
            End If

            If ls_InvPDFAttachment.Contains("{CLIENTMANAGER") Then
                ls_InvPDFAttachment = ls_InvPDFAttachment.Replace("{CLIENTMANAGER}", ls_ClientManagerName)
            End If

            If ls_InvPDFAttachment.Contains("{CLIENTMANAGERID") Then
                ls_InvPDFAttachment = ls_InvPDFAttachment.Replace("{CLIENTMANAGERID}", ls_ClientManagerID)
            End If

            If ls_InvPDFAttachment.Contains("{INVOICE_NUMBER") Then
                ' The invoice number is trimmed and its quotes removed, so "'INV7 '" gives "INV7".
                ls_InvPDFAttachment = ls_InvPDFAttachment.Replace("{INVOICE_NUMBER}", pInvNumber.Trim.Replace("'", ""))
            End If

            If ls_InvPDFAttachment.Contains("{INVOICE_AMOUNT") Then
                ls_InvPDFAttachment = ls_InvPDFAttachment.Replace("{INVOICE_AMOUNT}", ls_InvoiceAmount)
            End If

            If ls_InvPDFAttachment.Contains("{INVOICE_DATE") Then
                ls_InvPDFAttachment = ls_InvPDFAttachment.Replace("{INVOICE_DATE}", ls_InvoiceDate)
            End If

            If ls_InvPDFAttachment.Contains("{TODAY_DATE") Then
                ' Today is converted to text in the current culture; any slashes in it become
                ' dashes at the end.
                ls_InvPDFAttachment = ls_InvPDFAttachment.Replace("{TODAY_DATE}", Today)
            End If

            If ls_InvPDFAttachment.Contains("{CURRENT_TIME") Then
                ' The colon is replaced so the time fits in a file name, so "4:05 PM" becomes "4
                ' 05 PM".
                ls_InvPDFAttachment = ls_InvPDFAttachment.Replace("{CURRENT_TIME}", Now.ToShortTimeString().Replace(":", " ")) 'remove colons 
            End If

            If ls_InvPDFAttachment.Contains("{LOGGED_USER_NAME") Then
                ls_InvPDFAttachment = ls_InvPDFAttachment.Replace("{LOGGED_USER_NAME}", ls_UserName)
            End If

            If ls_InvPDFAttachment.Contains("{COMPANY_NAME") Then
                ls_InvPDFAttachment = ls_InvPDFAttachment.Replace("{COMPANY_NAME}", ls_BQCompany)
            End If

        Catch ex As Exception
            ' Any failure is logged, and whatever the template holds at that point is still
            ' returned, possibly with placeholders left unreplaced.
            gp_ExceptionHandler(ex)
        End Try
        'replace forward slash with dash 
        If Not ls_InvPDFAttachment = "" Then ls_InvPDFAttachment = ls_InvPDFAttachment.Replace("/", "-")

        Return ls_InvPDFAttachment
    End Function

    ''' <summary>
    ''' Makes the invoice number into an SQL literal. A value wrapped in single quotes is unwrapped
    ''' and unescaped, then re-quoted. A plain decimal is returned bare. Anything else is quoted
    ''' with embedded quotes doubled. Examples: " 1024 " gives 1024, "-12.5" stays bare, "1,000" (no
    ''' thousands style allowed) gives '1,000', "INV-9" gives 'INV-9', and "'1024'" stays quoted
    ''' because the numeric test is skipped. Nothing becomes '' (an empty quoted literal).
    ''' </summary>
    Private Function fp_InvoiceNumberLiteral(ByVal pInvNumber As String) As String
        Dim ls_Value As String = If(pInvNumber, "").Trim
        Dim ld_Number As Decimal
        If ls_Value.Length >= 2 AndAlso ls_Value.StartsWith("'") AndAlso ls_Value.EndsWith("'") Then
            ls_Value = ls_Value.Substring(1, ls_Value.Length - 2).Replace("''", "'")
        ElseIf Decimal.TryParse(ls_Value, NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, ld_Number) Then
            Return ls_Value
        End If
        Return "'" & ls_Value.Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' Makes a folder or file name usable by putting dashes for slashes, spaces for : * ? &lt; &gt;
    ''' | and the apostrophe, and dropping double quotes. It writes the result back through the
    ''' ByRef argument and also returns it, as Object. "A/B: C" becomes "A-B  C". With On Error
    ''' Resume Next, a Nothing input raises errors that are skipped, and the argument is left
    ''' Nothing.
    ''' </summary>
    Public Function gf_CleanFileName(ByRef pFolderOrFileName As String)
        On Error Resume Next
        Dim ls_Temp As String
        ls_Temp = pFolderOrFileName.Trim
        ls_Temp = ls_Temp.Replace("\", "-")
        ls_Temp = ls_Temp.Replace("/", "-")
        ls_Temp = ls_Temp.Replace(":", " ")
        ls_Temp = ls_Temp.Replace("*", " ")
        ls_Temp = ls_Temp.Replace("?", " ")
        ls_Temp = ls_Temp.Replace(Chr(34), "")
        ls_Temp = ls_Temp.Replace("<", " ")
        ls_Temp = ls_Temp.Replace(">", " ")
        ls_Temp = ls_Temp.Replace("|", " ")
        ls_Temp = ls_Temp.Replace("'", " ")
        pFolderOrFileName = ls_Temp
        Return pFolderOrFileName
    End Function

    ''' <summary>
    ''' Opens a preview ("PV") with the filter string as the selection formula and append set to
    ''' True. The formula count is the length of the names array, or 0 when none is given. Because
    ''' pFilterString is handed ByRef to gp_PrintReportNET, the caller's string comes back encrypted
    ''' and URL-encoded unless gbAttachInvtoSingleEmail is set.
    ''' </summary>
    Public Sub gp_PrintReportWithFilters(ByRef pReportFullPath As String, ByRef pFilterString As String, Optional ByVal strformulaName() As String = Nothing, Optional ByVal strformulaValue() As String = Nothing)
        Dim ls_formulaName() As String = Nothing
        Dim ls_formulaValue() As String = Nothing
        Dim li_FormulaCount As Int16 = 0
        Dim ls_ReportFile As String = ""
        Dim ls_emailString As String = ""
        Try
            ls_formulaName = strformulaName
            ls_formulaValue = strformulaValue
            If ls_formulaName IsNot Nothing Then
                li_FormulaCount = ls_formulaName.Length
            End If
            ls_ReportFile = pReportFullPath
            Dim ls_FileName As String = ""
            ls_FileName = Path.GetFileNameWithoutExtension(ls_ReportFile)
            Dim ls_FileNameRem As String = gf_CleanReportFilePathName(ls_FileName)
            gp_PrintReportNET("PV", ls_ReportFile, pFilterString, li_FormulaCount, ls_formulaName, ls_formulaValue, ls_emailString, True)
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Main report launcher. In single-email mode, it adds the report details to session and
    ''' returns without opening anything. Otherwise it encrypts and URL-encodes each sensitive value
    ''' and builds one query string. It encrypts that whole string again into the
    ''' ReportCenterReportInfo parameter of the ContextReport landing link, then registers a script
    ''' that opens the link in a popup. ByRef parameters such as ls_SelectionFormula and emailString
    ''' come back to the caller in their encrypted form.
    ''' </summary>
    Public Sub gp_PrintReportNET(ByRef PRorPV As String, ByRef ls_ReportFile As String, ByRef ls_SelectionFormula As String, ByRef li_FormulaCount As Int16, _
            ByRef arr_formulaName() As String, ByRef arr_formulaValue() As String, ByRef emailString As String, _
            ByRef lb_AppendFormula As Boolean, Optional ByVal fs_ArchiveConnectString As String = "", Optional ByVal pShowGroupTree As Boolean = False, _
                Optional ByVal DsFilters As System.Data.DataSet = Nothing, Optional ByRef pGroupSelection As String = "", Optional ByVal pEmailNoPreview As Boolean = False, Optional ByVal pPassParameter As Boolean = False, _
                    Optional ByVal pQueryID As String = "", Optional ByVal pMemorizedRow As DataRow = Nothing, Optional ByVal InvNum As String = "", Optional ByRef pSyncSoftware As String = "")
        Dim ls_formulaName As String
        Dim ls_formulaValue As String
        Dim ls_pRorPV As String


        Dim ls_FileName As String = ""
        ' The cleaned report file name becomes the popup window's name. Opening the same report
        ' again therefore targets the same browser window.
        ls_FileName = Path.GetFileNameWithoutExtension(ls_ReportFile)
        Dim ls_FileNameRem As String = ""
        ls_FileNameRem = gf_CleanReportFilePathName(ls_FileName)

        ls_formulaName = ""
        If Not arr_formulaName Is Nothing Then
            ' Formula names travel as plain text joined by "|", so {"A","B"} becomes "A|B". Values
            ' are joined the same way but encrypted afterwards.
            ls_formulaName = Join(arr_formulaName, "|")
        End If

        ls_formulaValue = ""
        If Not arr_formulaValue Is Nothing Then
            ls_formulaValue = Join(arr_formulaValue, "|")
        End If

        ' VB treats an empty string as equal to Nothing, so both "" and Nothing default to preview
        ' ("PV").
        ls_pRorPV = If(PRorPV = Nothing, "PV", PRorPV)

        If gbAttachInvtoSingleEmail Then

            ' These keys start as "" so the appends below build from an empty string rather than
            ' from a missing value.
            If HttpContext.Current.Session("ReportName") Is Nothing Then
                HttpContext.Current.Session("ReportName") = ""
            End If


            If HttpContext.Current.Session("SelectionFormula") Is Nothing Then
                HttpContext.Current.Session("SelectionFormula") = ""
            End If

            If HttpContext.Current.Session("FormulaCount") Is Nothing Then
                HttpContext.Current.Session("FormulaCount") = ""
            End If

            If HttpContext.Current.Session("FormulaName") Is Nothing Then
                HttpContext.Current.Session("FormulaName") = ""
            End If

            If HttpContext.Current.Session("FormulaValue") Is Nothing Then
                HttpContext.Current.Session("FormulaValue") = ""
            End If

            If HttpContext.Current.Session("pInvNumber") Is Nothing Then
                HttpContext.Current.Session("pInvNumber") = ""
            End If


            ' Each queued report appends its file and a "|", so two invoices give "a.rpt|b.rpt|";
            ' the email string and invoice number are queued the same way.
            HttpContext.Current.Session("ReportName") += ls_ReportFile & "|"
            HttpContext.Current.Session("SelectionFormula") += ls_SelectionFormula & "|"
            ' The formula count, names and values are replaced rather than appended, so only the
            ' last queued report's formulas reach gp_PrintReportNET_MultiInv.
            HttpContext.Current.Session("FormulaCount") = li_FormulaCount
            HttpContext.Current.Session("FormulaName") = ls_formulaName
            HttpContext.Current.Session("FormulaValue") = ls_formulaValue
            HttpContext.Current.Session("EmailString") += emailString & "|"
            HttpContext.Current.Session("pInvNumber") += InvNum & "|"
            ' Nothing opens in this mode; gp_PrintReportNET_MultiInv must be called afterwards to
            ' send the queue.
            Exit Sub
        Else
            ' The selection formula is encrypted, then URL-encoded, before being embedded. Empty
            ' email strings and invoice numbers are left empty rather than encrypted.
            ls_SelectionFormula = HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode(ls_SelectionFormula))
            ls_formulaValue = HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode(ls_formulaValue))
            If emailString <> "" Then
                emailString = HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode(emailString))
            End If
            If InvNum <> "" Then
                InvNum = HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode(InvNum))
            End If
        End If


        ' The string starts with "&" because it is read as extra parameters. The report path is
        ' escaped with EscapeDataString, since it is the only value not encrypted here besides the
        ' formula names.
        Dim str As String = "&PRorPV=" & ls_pRorPV & "&ReportName=" & System.Uri.EscapeDataString(ls_ReportFile) & "&SelectionFormula=" & ls_SelectionFormula & _
                "&FormulaCount=" & CType(li_FormulaCount, String) & "&FormulaName=" & ls_formulaName & "&FormulaValue=" & ls_formulaValue & "&EmailString=" & emailString & "&AppendFormula=True&pInvNumber=" & InvNum

        ' The whole parameter set is encrypted once more, so the values that were already
        ' encrypted are now encrypted twice inside one parameter.
        str = HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode(str))
        Dim ls_ConfigInfo As String = gf_BuildReportCenterLandingPageURL(LandingModule.ContextReport)
        ls_ConfigInfo += "&ReportCenterReportInfo=" & str

        ' Only a Page can register script. From any other handler this method builds the link but
        ' opens no window.
        Dim mypage As System.Web.UI.Page = TryCast(HttpContext.Current.Handler, Page)
        If Not mypage Is Nothing Then
            ' Email requests get a small fixed-size window without scrollbars. Previews and prints
            ' get a large resizable, scrolling window.
            If PRorPV = "EMAIL" Then
                ' Script blocks are keyed by type and key, so a second launch in the same request
                ' with the key "MyWin" is ignored by the page.
                mypage.ClientScript.RegisterClientScriptBlock(GetType(mdlReports), "MyWin", "<script language=Javascript> var RptWnd=window.open('" & ls_ConfigInfo & "','" & ls_FileNameRem & "','status=0,top=300,left=250,toolbar=0,height=450,scrollbars=0,resizable=0, width=563');if(RptWnd!=null){RptWnd.focus()} </script>")
            Else
                mypage.ClientScript.RegisterClientScriptBlock(GetType(mdlReports), "MyWin", "<script language=Javascript> var RptWnd=window.open('" & ls_ConfigInfo & "','" & ls_FileNameRem & "','status=0,top=70,left=70,toolbar=0,height=800,scrollbars=1,resizable=1,width=1024');if(RptWnd!=null){RptWnd.focus()} </script>")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends the reports queued by gp_PrintReportNET in single-email mode as one EMAIL request
    ''' marked InvToSingleMail=True. The queued values are sent as stored, without the per-value
    ''' encryption of the single-report path, and the whole string is then encrypted once. If
    ''' nothing was queued, the parameters are empty.
    ''' </summary>
    Public Sub gp_PrintReportNET_MultiInv()

        Dim mystr As String = "&PRorPV=" & "EMAIL" & "&ReportName=" & System.Web.HttpContext.Current.Session("ReportName") & "&SelectionFormula=" & System.Web.HttpContext.Current.Session("SelectionFormula") & _
                    "&FormulaCount=" & System.Web.HttpContext.Current.Session("FormulaCount") & "&FormulaName=" & System.Web.HttpContext.Current.Session("FormulaName") & "&FormulaValue=" & System.Web.HttpContext.Current.Session("FormulaValue") & "&EmailString=" & System.Web.HttpContext.Current.Session("EmailString") & "&AppendFormula=True" & "&pInvNumber=" & System.Web.HttpContext.Current.Session("pInvNumber")


        ' The queue is cleared after the string is built and before the window opens, so the next
        ' batch starts fresh even if no page is available to open it.
        HttpContext.Current.Session("ReportName") = Nothing
        HttpContext.Current.Session("SelectionFormula") = Nothing
        HttpContext.Current.Session("FormulaCount") = Nothing
        HttpContext.Current.Session("FormulaName") = Nothing
        HttpContext.Current.Session("FormulaValue") = Nothing
        HttpContext.Current.Session("EmailString") = Nothing
        HttpContext.Current.Session("pInvNumber") = Nothing

        mystr = HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode(mystr))
        Dim mypage As System.Web.UI.Page = TryCast(HttpContext.Current.Handler, Page)
        Dim ls_ConfigInfo As String = gf_BuildReportCenterLandingPageURL(LandingModule.ContextReport)
        ls_ConfigInfo += "&ReportCenterReportInfo=" & mystr & "&InvToSingleMail=True"
        If Not mypage Is Nothing Then
            mypage.ClientScript.RegisterClientScriptBlock(GetType(mdlReports), "MyWin", "<script language=Javascript> var RptWnd=window.open('" & ls_ConfigInfo & "','Email Multiple Invoice','status=0,top=300,left=250,toolbar=0,height=450,scrollbars=0,resizable=0, width=563,scrollbars=0,resizable=0');if(RptWnd!=null){RptWnd.focus()} </script>")
        End If
    End Sub

    ''' <summary>
    ''' Builds the ReportCenter link. It encrypts the connection string for the data provider in
    ''' use, the user ID and the password, adds culture, attachment and export paths, and packs all
    ''' of it into one encrypted ReportCenterConfigInfo parameter. LoadApp comes from
    ''' pLandingModule; in HOST mode, the host's own query string is appended after it.
    ''' </summary>
    Public Function gf_BuildReportCenterLandingPageURL(ByVal pLandingModule As LandingModule) As String
        Dim strUron As String = ""
        strUron = gf_GetReportCenterAppURL()
        Dim CoConString As String = ""
        ' The SQL provider uses the native SQL connection string; every other provider uses the
        ' general one.
        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            CoConString = CType(HttpContext.Current.Session("gs_ConnectStringSQLNative"), String)
        Else
            CoConString = CType(HttpContext.Current.Session("gs_ConnectString"), String)
        End If
        CoConString = HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode(CoConString))
        Dim currentCulture As String = CultureInfo.CurrentCulture.Name
        Dim strSingleSignOnUserId As String = HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode(CType(HttpContext.Current.Session("gs_UserID"), String)))
        Dim strSingleSignOnPwd As String = HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode(CType(HttpContext.Current.Session("gs_UserPassword"), String)))
        Dim strReportCenterConfigString As String = "&DataProvider=" & HttpContext.Current.Session("gs_DataProvider") & "&DBConString=" & CoConString & "&IsSecurityOn=" & HttpContext.Current.Session("gb_SecurityOn") & _
                                                                "&UserID=" & strSingleSignOnUserId & "&UserPassword= " & strSingleSignOnPwd & "&currentCulture=" & currentCulture & "&FileAttachmentPath=" & HttpContext.Current.Session("LinkedFilePath") & _
                                                                "&DBID=" & HttpContext.Current.Session("DBID") & "&ReportExportsPath=" & HttpContext.Current.Session("gs_ReportExportsPath")
        strReportCenterConfigString = HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode(strReportCenterConfigString))
        Dim strNavigationTree As String = String.Empty
        If pLandingModule = LandingModule.ReportCenter Then
            If HttpContext.Current.Session("Mode") = "HOST" Then
                strNavigationTree = strUron & "?LoadApp=ReportCenter&" & HttpContext.Current.Session("HostQueryString")
            Else
                strNavigationTree = strUron & "?LoadApp=ReportCenter"
            End If
        ElseIf pLandingModule = LandingModule.ContextReport Then
            If HttpContext.Current.Session("Mode") = "HOST" Then
                strNavigationTree = strUron & "?LoadApp=ContextReport&" & HttpContext.Current.Session("HostQueryString")
            Else
                strNavigationTree = strUron & "?LoadApp=ContextReport"
            End If
        ElseIf pLandingModule = LandingModule.Statements Then
            If HttpContext.Current.Session("Mode") = "HOST" Then
                strNavigationTree = strUron & "?LoadApp=Statements&" & HttpContext.Current.Session("HostQueryString")
            Else
                strNavigationTree = strUron & "?LoadApp=Statements"
            End If
        End If
        strNavigationTree += "&ReportCenterConfigInfo=" & strReportCenterConfigString
        '--> Return Information
        Return strNavigationTree
    End Function

    ''' <summary>
    ''' Works out the ReportCenter page address. In HOST mode, it is always built from the current
    ''' request's scheme, host and port, plus the application's virtual path and
    ''' /ReportCenter/Default.aspx. Otherwise it takes the database setting REPORTCENTER_URL first,
    ''' then the ReportCenterAppURL entry from the settings file, and falls back to the same built
    ''' address.
    ''' </summary>
    Public Function gf_GetReportCenterAppURL() As String
        Dim strUrl As String = String.Empty
        If HttpContext.Current.Session("Mode") = "HOST" Then
            Dim strRequestedUrl As String
            Dim strAppVirtualPath As String
            strAppVirtualPath = HttpRuntime.AppDomainAppVirtualPath
            ' An empty virtual path is turned into "/" so the host and the page path stay
            ' separated.
            If String.IsNullOrWhiteSpace(strAppVirtualPath) Then
                strAppVirtualPath += "/"
            End If
            strRequestedUrl = String.Format("{0}://{1}{2}", _
                HttpContext.Current.Request.Url.Scheme, _
                HttpContext.Current.Request.Url.Authority, _
                strAppVirtualPath)
            strUrl = strRequestedUrl & "/ReportCenter/Default.aspx"
        Else
            Try
                Dim strRequestedUrl As String
                Dim strAppVirtualPath As String
                strAppVirtualPath = HttpRuntime.AppDomainAppVirtualPath
                If String.IsNullOrWhiteSpace(strAppVirtualPath) Then
                    strAppVirtualPath += "/"
                End If
                strRequestedUrl = String.Format("{0}://{1}{2}", _
                    HttpContext.Current.Request.Url.Scheme, _
                    HttpContext.Current.Request.Url.Authority, _
                    strAppVirtualPath)
                strUrl = strRequestedUrl & "/ReportCenter/Default.aspx"
            Catch ex As Exception

            End Try
            ' The setting is read again on every call and written to session, with the built
            ' address passed along; the session value is then used as the result.
            HttpContext.Current.Session("ReportCenterURL") = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "REPORTCENTER_URL", strUrl)
            ' An empty database setting falls back to the settings file, and an empty file entry
            ' falls back to the built address.
            If HttpContext.Current.Session("ReportCenterURL") = "" Then
                Dim ls_ReportCenterURL As String = Nothing
                ls_ReportCenterURL = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ReportCenterAppURL", CType(HttpContext.Current.Session("gs_SettingPath"), String))
                If Not ls_ReportCenterURL.Trim = "" Then
                    strUrl = ls_ReportCenterURL
                Else
                    Dim strRequestedUrl As String
                    Dim strAppVirtualPath As String
                    strAppVirtualPath = HttpRuntime.AppDomainAppVirtualPath
                    If String.IsNullOrWhiteSpace(strAppVirtualPath) Then
                        strAppVirtualPath += "/"
                    End If
                    strRequestedUrl = String.Format("{0}://{1}{2}", _
                        HttpContext.Current.Request.Url.Scheme, _
                        HttpContext.Current.Request.Url.Authority, _
                        strAppVirtualPath)
                    strUrl = strRequestedUrl & "/ReportCenter/Default.aspx"
                End If
            Else
                strUrl = HttpContext.Current.Session("ReportCenterURL")
            End If
        End If
        '--> Return Information
        Return strUrl
    End Function

    ''' <summary>
    ''' Redirects to ReportCenter when the request's LoadApp parameter names REPORTCENTER,
    ''' STATEMENTS or CONTEXTREPORT, matched without regard to case. Any other LoadApp value does
    ''' nothing. Without LoadApp, isContextReport alone triggers the context-report redirect. Each
    ''' redirect passes True, so the response ends there.
    ''' </summary>
    Public Sub gp_LaunchReportCenterApplication(Optional ByVal isContextReport As Boolean = False)
        Dim strNavigationString As String = ""
        If Not String.IsNullOrWhiteSpace(HttpContext.Current.Request.QueryString("LoadApp")) Then
            If HttpContext.Current.Request.QueryString("LoadApp").ToUpper = "REPORTCENTER" Then
                'Check security Session is valid
                If HttpContext.Current.Session("ID") <> HttpContext.Current.Session.SessionID Then
                    Dim LoginPageUrl As String = System.Configuration.ConfigurationManager.AppSettings("WSURL2").ToString()
                    ' When the HostMode app setting is true, the timeout message gets no login
                    ' page address.
                    If System.Configuration.ConfigurationManager.AppSettings("HostMode") IsNot Nothing AndAlso CBool(System.Configuration.ConfigurationManager.AppSettings("HostMode")) Then
                        Call gp_DisplaySessionTimeOutMessage("")
                    Else
                        Call gp_DisplaySessionTimeOutMessage(LoginPageUrl)
                    End If
                    HttpContext.Current.Response.Write(mdlGProc.gs_SessionExpireMessage)
                    HttpContext.Current.Response.End()
                End If
                strNavigationString = gf_BuildReportCenterLandingPageURL(LandingModule.ReportCenter)
                HttpContext.Current.Response.Redirect(strNavigationString, True)
            ElseIf HttpContext.Current.Request.QueryString("LoadApp").ToUpper = "STATEMENTS" Then
                strNavigationString = gf_BuildReportCenterLandingPageURL(LandingModule.Statements)
                HttpContext.Current.Response.Redirect(strNavigationString, True)
            ElseIf HttpContext.Current.Request.QueryString("LoadApp").ToUpper = "CONTEXTREPORT" Then
                strNavigationString = gf_BuildReportCenterLandingPageURL(LandingModule.ContextReport)
                HttpContext.Current.Response.Redirect(strNavigationString, True)
            End If
        ElseIf isContextReport Then
            strNavigationString = gf_BuildReportCenterLandingPageURL(LandingModule.ContextReport)
            HttpContext.Current.Response.Redirect(strNavigationString, True)
        End If
    End Sub

    ''' <summary>
    ''' Opens a report preview by name. CalledFrom and TempCalledFrom are cleared except for the
    ''' names IR and BR, compared without regard to case. The plain name is stored in Report_Name,
    ''' and that session value is what gp_PrintReport receives as the report file. FiltersEnabled is
    ''' stored inverted as ReportFromNavigator.
    ''' </summary>
    Public Sub gp_OpenReport(ByVal ReportName As String, ByVal Session As System.Web.SessionState.HttpSessionState, ByVal Page1 As System.Web.UI.Page, _
                             Optional ByVal ChangePath As Boolean = False, Optional ByVal FiltersEnabled As Boolean = False)

        If ReportName.ToUpper <> "IR" AndAlso ReportName.ToUpper <> "BR" Then
            Session("CalledFrom") = Nothing
            Session("TempCalledFrom") = Nothing
        End If
        System.Web.HttpContext.Current.Session("currentReport") = Nothing
        Session("Report_Name") = ReportName
        Dim guidResult As System.Guid = System.Guid.NewGuid()
        ' A GUID is appended to the name; its hyphens are removed by the loop below.
        ReportName = ReportName & guidResult.ToString()

        If FiltersEnabled Then
            Session("ReportFromNavigator") = False
        Else
            Session("ReportFromNavigator") = True
        End If

        ' The loop repeats while a space, parenthesis, hyphen or comma remains. Each pass also
        ' removes "&" and "+", but those two alone do not start another pass. "Aged (A/R)" plus a
        ' GUID gives "AgedA/R" followed by the GUID's hex digits.
        While (InStr(ReportName, " ") Or InStr(ReportName, "(") Or InStr(ReportName, ")") Or InStr(ReportName, "-") Or InStr(ReportName, ","))
            ReportName = Replace(ReportName, " ", "")
            ReportName = Replace(ReportName, "(", "")
            ReportName = Replace(ReportName, ")", "")
            ReportName = Replace(ReportName, "-", "")
            ReportName = Replace(ReportName, ",", "")
            ReportName = Replace(ReportName, "-", "")
            ReportName = Replace(ReportName, "&", "")
            ReportName = Replace(ReportName, "+", "")
        End While

        Dim ls_ConnectString As String = ""
        Dim ls_GroupSelection As String = ""
        Dim lb_ShowGroupFromChangeSetting As Boolean = True
        Dim arr_formulaName() As String
        Dim arr_formulaValue() As String
        ' Each array has a single empty slot, and the count passed is 0, so no formulas are sent.
        ReDim arr_formulaName(0)
        ReDim arr_formulaValue(0)
        mdlReports.gp_PrintReport("PV", Session("Report_Name"), "", 0, arr_formulaName, arr_formulaValue, "", False)
    End Sub

End Module
