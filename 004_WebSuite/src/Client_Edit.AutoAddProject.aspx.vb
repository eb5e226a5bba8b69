Imports System.Web
Imports System.Data.OleDb


Partial Public Class Client_Edit
    Inherits BasePage

    ''' <summary>
    ''' Adds one default project for the client being saved. Settings come from the project in
    ''' f_strcmbProj when that ID exists, or else from the firm's general settings. The ID is made
    ''' unique by changing the phase. The f_str fields and the form controls must be filled before
    ''' this is called.
    ''' </summary>
    Private Sub fp_AutoAddNewProject()
        'Function adds a record to the Project table with fields set to show that
        'the project was added automatically.
        'The only fields that will be modified afterwards are projectcode, projectid, clientid and projectname

        'PROBLEM   Currently, the only way a project is auto added to the DB is
        '          when a client is added.  A change needs to be made so that in
        '          Contact_maint, if no projects are selected in the list
        '          and a client is added, default projects should be added to the DB
        'SOLUTION  If there are no projects in the display list, we will add one default project
        '          when the client is saved for the first time in the client_Edit.aspx form.

        Dim cntr As Short = 0
        Dim daProject, daSearchedProject As OleDbDataAdapter
        Dim dsSearchedProject As New DataSet
        Dim bSearchedProjectExists As Boolean = False 'Will be set to True if a selected project in list box has same clientid, projectcode and projectphase

        Dim idx As Short 'Dim and set looping vars.  method varies with VB version
        Dim DefaultIRate As Double
        Dim DefaultIRateDays As Short
        Dim cmdBuildProject As OleDbCommandBuilder
        Dim sSql As String
        Dim lCnt As Short
        Dim i As Short
        Dim idxBC As Short 'Set when the project ID already exists
        Dim sProjectName As String
        Dim sProjectIDOld As String
        Dim nwRowProject As DataRow
        Dim sFrmBillRevLinkTEAttachments As String

        '--- beginning of actual procedure work ----

        'get Default Project Interest Rate from General Settings
        DefaultIRate = gf_ConvertUSNumToGlobalDecimal(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_INTEREST_RATE", "0", False, ""))
        ' A zero rate is stored as the string "0". The default branch turns it back with CDbl.
        If DefaultIRate <> 0 Then
            Session("ProjectIRate") = DefaultIRate
        Else
            Session("ProjectIRate") = "0"
        End If

        ' The setting is converted to Short here, outside the Try. A non-numeric setting or one
        ' over 32767 throws to the caller.
        DefaultIRateDays = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_INTEREST_DAYS", "0", False, "")
        If DefaultIRateDays <> 0 Then
            Session("ProjectIRateDays") = DefaultIRateDays
        Else
            Session("ProjectIRateDays") = "0"
        End If


        ' f_strcmbProj must not be Nothing, because Trim would throw. A blank value skips the
        ' search and the default settings are used.
        If f_strcmbProj.Trim <> "" Then 'at least one project was selected
            sSql = "SELECT * FROM Project WHERE ProjectID=?;"

            'fill dataset with any chosen project.
            'We will use the chosen project, to auto add a project for the client.
            Dim cmdSearchedProject As New OleDbCommand(sSql, Session("cnGlobal"))
            cmdSearchedProject.Parameters.AddWithValue("@ProjectID", Trim(f_strcmbProj))
            daSearchedProject = New OleDbDataAdapter(cmdSearchedProject)

            daSearchedProject.Fill(dsSearchedProject, "SRCProject")

            ' Copying only happens when the chosen ID matches a row. An unknown ID takes the
            ' default branch, as if no project was chosen.
            If dsSearchedProject.Tables("SRCProject").Rows.Count > 0 Then
                bSearchedProjectExists = True
            End If
        End If

        ' This query only supplies the Project table's schema and the source for the command
        ' builder. FillSchema loads no rows.
        sSql = "SELECT * FROM Project WHERE ProjectID = '';"

        'Adapter & CommandBuilder to update Project Table
        daProject = New OleDbDataAdapter(New OleDbCommand(sSql, Session("cnGlobal")))

        ' The command builder creates the INSERT that daProject.Update runs later, so it must
        ' exist before Update.
        cmdBuildProject = New OleDbCommandBuilder(daProject)

        ' FillSchema puts DESTProject in the same dataset as SRCProject. Both come from SELECT *
        ' on Project, so the copy loop's use of one column index for both tables relies on them
        ' having the same column order.
        daProject.FillSchema(dsSearchedProject, SchemaType.Source, "DESTProject")
        daProject.MissingSchemaAction = MissingSchemaAction.Add

        'Check if the project already exists
        'while loop will continue checking if proj phase + proj code combo is unique
        Session("ProjPhase") = f_strProjPhase '  get a copy of original projphase

        ' Each pass builds code:phase and counts matching rows, with quotes doubled in the SQL.
        ' The loop only ends when the count is zero, so there is no limit on the number of tries.
        Do
            sProjectIDOld = f_strProjCode & ":" & f_strProjPhase

            ' note the ProjectID may then appear in the Confirmation message,
            ' but the code must continue in case the ID is ultimately reused.
            lCnt = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT Count(ProjectID) FROM Project WHERE projectID='" & Replace(Trim(sProjectIDOld), "'", "''") & "'", Session("cnGlobal"), "Double")

            If lCnt > 0 Then

                ' Set warning message to this effect. needed iff ID is duplicate
                sProjectName = "" & Session("gs_Project_CusLabels_0") & " ID Already Exists. " + Session("gs_MyProductName") + " will Automatically create a new ID for You."
                ' Process a client side event with the JavaScript modal dialog just like the Confirm dialog
                Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & HttpUtility.JavaScriptStringEncode(Session("Client_CustomLabel") & "") & "','" & HttpUtility.JavaScriptStringEncode(sProjectName) & "'); </script>")
                ' idxBC is a Short, so True is stored as -1. The check idxBC = True after the save
                ' matches that value.
                idxBC = True 'ID already Exists

                'increment projphase
                cntr = cntr + 1
                ' The suffix is always added to the original phase kept in Session, not to the
                ' last attempt, so suffixes do not pile up. For code "P1" and phase "A": "P1:A"
                ' taken gives "A1", then "A2".
                f_strProjPhase = Session("ProjPhase") & CStr(cntr)
                ' Keeps only the last 10 characters. For example, "ABCDEFGHIJ" with suffix 1 is
                ' "ABCDEFGHIJ1", which becomes "BCDEFGHIJ1". The start of a long phase is lost.
                If Len(f_strProjPhase) > 10 Then
                    f_strProjPhase = Right(f_strProjPhase, 10)
                End If
                'Check again if projectid is in use when projphase is incremented
            Else
                'new project name is ok to use
                Exit Do '..exit the do loop
            End If

        Loop

        ' This is the same ID the loop last found unused.
        sProjectIDOld = f_strProjCode & ":" & f_strProjPhase

        Try
            'Create record
            nwRowProject = dsSearchedProject.Tables("DESTProject").NewRow()
            nwRowProject.Item("ProjectCode") = f_strProjCode
            If f_strProjPhase <> "" Then
                nwRowProject.Item("ProjectPhase") = f_strProjPhase
            End If
            ' The ID is "code:phase", for example "P1:A1". ProjectPhase is left unset when the
            ' phase is empty.
            nwRowProject.Item("ProjectID") = sProjectIDOld
            nwRowProject.Item("ProjectIsPhase") = 0


            ' Copy mode. Keys, the phase fields, cost, memo, CLICONID and every column starting
            ' with CALC are skipped. Most others are copied from the first source row.
            If bSearchedProjectExists Then

                'Will copy the needed data from the searched Project into the record
                With dsSearchedProject.Tables("SRCProject")
                    'For each field in the src project dataset do this.
                    For idx = 0 To .Columns.Count - 1
                        'Copy the fields we are interested, if they are not NULL, to the new project record
                        'Fields that are set elsewhere or calculated are skipped
                        If Not (UCase(.Columns(idx).ColumnName) = "PROJECTCODE") And Not (UCase(.Columns(idx).ColumnName) = "PARENTPROJECTID") And _
                           Not (UCase(.Columns(idx).ColumnName) = "PROJECTPHASE") And Not (UCase(.Columns(idx).ColumnName) = "PROJECTID") And _
                           Not (UCase(Left(.Columns(idx).ColumnName, 4)) = "CALC") And Not (UCase(.Columns(idx).ColumnName) = "CLICONID") And _
                           Not (UCase(.Columns(idx).ColumnName) = "PHASEDESCRIPTION") And Not (UCase(.Columns(idx).ColumnName) = "PHASEPERCENT") And _
                           Not (UCase(.Columns(idx).ColumnName) = "PROJECTCOST") And Not (UCase(.Columns(idx).ColumnName) = "PROJECTISPHASE") And _
                           Not (UCase(.Columns(idx).ColumnName) = "PROJECTMEMO") Then
                            ' Names are compared in upper case, so the case of schema column names
                            ' does not matter.
                            Select Case UCase(.Columns(idx).ColumnName)
                                Case "CLIENTID"
                                    'Replace with the data from entry form
                                    'Data should be correct, including blank. Nothing to validate.
                                    nwRowProject.Item(idx) = txtCliID.Text
                                Case "PROJECTNAME"
                                    'Use project name from client name, or fallback equal to caption_project +" by Auto Add"
                                    If f_strCliCo <> "" Then
                                        nwRowProject.Item(idx) = f_strCliCo
                                    Else
                                        nwRowProject.Item(idx) = Session("gs_Project_CusLabels_0") & " by Auto Add"
                                    End If
                                Case "PROJECTSTREET"
                                    'Copy any value into the posting field.
                                    If f_strCliSt <> "" Then
                                        nwRowProject.Item(idx) = f_strCliSt
                                    Else
                                        ' A blank client value falls back to the source project's
                                        ' value, which may be DBNull. The same rule applies to
                                        ' city, state and zip.
                                        nwRowProject.Item(idx) = .Rows(0).Item(idx)
                                    End If
                                Case "PROJECTCITY"
                                    'Copy any value into the posting field.
                                    If f_strCliCity <> "" Then
                                        nwRowProject.Item(idx) = f_strCliCity
                                    Else
                                        nwRowProject.Item(idx) = .Rows(0).Item(idx)
                                    End If
                                Case "PROJECTSTATE"
                                    'Copy any value into the posting field.
                                    If f_strCliState <> "" Then
                                        nwRowProject.Item(idx) = f_strCliState
                                    Else
                                        nwRowProject.Item(idx) = .Rows(0).Item(idx)
                                    End If
                                Case "PROJECTZIP"
                                    'Copy any value into the posting field.
                                    If f_strCliZip <> "" Then
                                        nwRowProject.Item(idx) = f_strCliZip
                                    Else
                                        nwRowProject.Item(idx) = .Rows(0).Item(idx)
                                    End If
                                Case "PERCENTCOMPLETE"
                                    'Reset to zero
                                    nwRowProject.Item(idx) = 0
                                Case "PROJECTSTARTDATE"
                                    'Reset to today
                                    nwRowProject.Item(idx) = FormatDateTime(Now, DateFormat.ShortDate)
                                Case "MESSAGEONINVOICE"
                                    'Copy any value into the posting field.
                                    nwRowProject.Item(idx) = .Rows(0).Item(idx)
                                Case "PROJECTSERVAMT", "PROJECTEXPAMT"
                                    nwRowProject.Item(idx) = 0
                                Case "AUTOAPPROVETE", "AUTOAPPROVEEL"
                                    nwRowProject.Item(idx) = .Rows(0).Item(idx)
                                Case Else
                                    'If not DBNULL (blank fld in db), copy extracted value into the posting field.
                                    If Not (IsDBNull((.Rows(0).Item(idx)))) Then
                                        nwRowProject.Item(idx) = .Rows(0).Item(idx)
                                    End If
                            End Select
                        End If
                    Next
                End With

                'Set last update time to current datetime
                nwRowProject.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

            Else

                '-- Set Clientid ****
                nwRowProject.Item("ClientID") = f_strCliID


                '-- Set Project Mgr equal to client's mgr/spvsr
                nwRowProject.Item("EmployeeID") = f_strCliMgr

                'Project Name is client's name
                If f_strCliCo <> "" Then
                    nwRowProject.Item("ProjectName") = f_strCliCo
                Else
                    nwRowProject.Item("ProjectName") = Session("gs_Project_CusLabels_0") & " by Auto Add"
                End If

                nwRowProject.Item("ProjectStatus") = "Active"
                nwRowProject.Item("ProjectConType") = "Hourly"

                'Get the client's address info, unless the address fields for the project have been filled in with valid data.
                nwRowProject.Item("ProjectStreet") = gf_ValidateConstraints(f_strCliSt, "String")
                nwRowProject.Item("ProjectStreet2") = gf_ValidateConstraints(txtStreet2.Text.Trim, "String")
                nwRowProject.Item("ProjectCity") = gf_ValidateConstraints(f_strCliCity, "String")
                nwRowProject.Item("ProjectState") = gf_ValidateConstraints(f_strCliState, "String")
                nwRowProject.Item("ProjectZip") = gf_ValidateConstraints(f_strCliZip, "String")
                nwRowProject.Item("ProjectCountry") = gf_ValidateConstraints(f_strCliCountry, "String")

                nwRowProject.Item("PercentComplete") = 0

                'Invoice fields
                nwRowProject.Item("ProjectInvoiceType") = DBNull.Value
                nwRowProject.Item("ProjectInvoiceFile") = DBNull.Value
                nwRowProject.Item("ProjectStatementType") = DBNull.Value
                nwRowProject.Item("ProjectStatementFile") = DBNull.Value
                nwRowProject.Item("ProjectMIType") = DBNull.Value
                nwRowProject.Item("ProjectMIFile") = DBNull.Value

                nwRowProject.Item("ProjectCost") = 0
                nwRowProject.Item("ProjectMemo") = DBNull.Value
                nwRowProject.Item("BudgetID") = DBNull.Value

                'Default contract type, conamt and retainer amts
                nwRowProject.Item("ProjectConType") = "Hourly"
                nwRowProject.Item("ProjectConAmt") = 0
                nwRowProject.Item("ProjectConRetainer") = 0

                nwRowProject.Item("ProjectIRate") = 0
                nwRowProject.Item("ProjectIRateDays") = 0
                nwRowProject.Item("UseCustomInvNum") = 0

                nwRowProject.Item("ExpPartofContract") = 0	 'do not append METNoItemTax for vbExpensable and Combined Expense
                nwRowProject.Item("METNoItemTax") = 0
                nwRowProject.Item("MSTNoItemTax") = 0
                nwRowProject.Item("RetainagePercent") = 0
                nwRowProject.Item("MaxRetainageAmt") = 0
                nwRowProject.Item("FixedFee") = 0
                nwRowProject.Item("BillSchedID") = DBNull.Value

                nwRowProject.Item("ProjectStartDate") = CDate(Today)
                nwRowProject.Item("ProjectStatus") = "Active"
                nwRowProject.Item("FSID") = DBNull.Value
                nwRowProject.Item("ProjectStartDate") = FormatDateTime(Now, DateFormat.ShortDate)

                nwRowProject.Item("MainExpenseTax") = MainExpenseTax.Text
                nwRowProject.Item("MainServiceTax") = MainServiceTax.Text


                nwRowProject.Item("ProjectIRate") = CDbl(Session("ProjectIRate"))
                nwRowProject.Item("ProjectIRateDays") = Session("ProjectIRateDays")

                ' CShort of a Boolean gives -1 when checked and 0 when not. The same convention
                ' applies to the other check boxes and to ShowACTSummary.
                nwRowProject.Item("Joint_Invoice") = CShort(chkJointInvoice.Checked)
                nwRowProject.Item("Email_Invoice") = CShort(chkEmailInvoice.Checked)
                nwRowProject.Item("ACRateSwitch") = 0

                'FW:554 - By default Use ACfromBudgetOnly will be unchecked To keep consistent with VB

                nwRowProject.Item("Use_ACfromBudgetOnly") = 0
                nwRowProject.Item("Use_EmpfromBudgetOnly") = 0
                nwRowProject.Item("Use_ECfromBudgetOnly") = 0

                Dim sFrmBillRevLinkAttachments As String
                Dim iFrmBillRevLinkTEAttachments, iFrmBillRevLinkELAttachments As Short

                sFrmBillRevLinkAttachments = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_LINK_TEATTACHMENTS", "", False, "")

                ' Check If value of "FrmBillRevLinkTEAttachments" in General Settings Is empty Or Null
                If sFrmBillRevLinkAttachments.Trim.Length() = 0 Then
                    sFrmBillRevLinkAttachments = "0" ' It will be set to default value Of Project
                End If

                ' A blank setting becomes "0". Any other non-numeric text fails this implicit
                ' Short conversion, and the Catch handles it before the row is saved.
                iFrmBillRevLinkTEAttachments = sFrmBillRevLinkAttachments

                sFrmBillRevLinkAttachments = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_LINK_ELATTACHMENTS", "", False, "")

                ' Check If value of "FrmBillRevLinkELAttachments" in General Settings Is empty Or Null
                If sFrmBillRevLinkAttachments.Trim.Length() = 0 Then
                    sFrmBillRevLinkAttachments = "0" ' It will be set to default value Of Project
                End If

                iFrmBillRevLinkELAttachments = sFrmBillRevLinkAttachments
                nwRowProject.Item("LinkTEToInvoices") = iFrmBillRevLinkTEAttachments
                nwRowProject.Item("LinkELToInvoices") = iFrmBillRevLinkELAttachments
                nwRowProject.Item("ExpPartofContract") = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_EXPENSE_PART_OF_CONTRACT", "0", False, ""))


                Dim sClassID As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_PROJECT_CLASS", "", False, "")
                If sClassID <> "" Then
                    ' Guid.Parse throws FormatException on a value that is not a GUID. The Catch
                    ' then handles it and no project is added.
                    nwRowProject.Item("ClassID") = Guid.Parse(sClassID)
                Else
                    nwRowProject.Item("ClassID") = DBNull.Value
                End If


                ' "0" gives False and then 0. "1" or "True" gives True and then -1. Both
                ' evaluation flags get the same value.
                Dim iSkipSort As Short = CShort(CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_SKIP_EVAL", "0", False, "")))
                nwRowProject.Item("SkipTEEval") = iSkipSort
                nwRowProject.Item("SkipELEval") = iSkipSort
                nwRowProject.Item("UseProjectMemoOnInv") = 0
                nwRowProject.Item("AlwaysInBR") = 0
                nwRowProject.Item("NoTax") = CShort(chkTaxExempted.Checked) ' Fogbugz - 30
                nwRowProject.Item("MSTNoItemTax") = CShort(ChckMstToExcludeSrvctax.Checked)
                nwRowProject.Item("METNoItemTax") = CShort(ChckMetToExcludeExpnstax.Checked)
                nwRowProject.Item("ProjectConSettlementPercent") = 0
                nwRowProject.Item("calc_TotLaborCostWOExtra") = 0 ' fogBugz-82
                nwRowProject.Item("calc_TotLaborCostExtra") = 0
                nwRowProject.Item("calc_TotalLaborCostAmt") = 0
                nwRowProject.Item("calc_TotalLaborBillAmtWOExtra") = 0
                nwRowProject.Item("calc_TotalExtraLaborBillAmt") = 0
                nwRowProject.Item("calc_TotalLaborBillAmt") = 0
                nwRowProject.Item("calc_TotNonReimbExpCost") = 0
                nwRowProject.Item("calc_TotReimbExpCost") = 0
                nwRowProject.Item("calc_TotalExpCostAmt") = 0
                nwRowProject.Item("ProjectCost") = 0
                nwRowProject.Item("calc_TotalExpBillAmt") = 0
                nwRowProject.Item("calc_TotalAmtBillable") = 0
                nwRowProject.Item("calc_TotalAmtBilled") = 0
                nwRowProject.Item("calc_TotalAmtPaid") = 0
                nwRowProject.Item("calc_TotalAmtOwed") = 0
                nwRowProject.Item("calc_RetainerPaid") = 0
                nwRowProject.Item("calc_Total_bHours") = 0
                nwRowProject.Item("calc_Total_aHours") = 0
                nwRowProject.Item("SendInvToContact") = 0
                nwRowProject.Item("ProjectServAmt") = 0
                nwRowProject.Item("ProjectExpAmt") = 0
                nwRowProject.Item("StopatCtrlHrs") = 0
                nwRowProject.Item("StopatCtrlExp") = 0
                nwRowProject.Item("IsPeachtreeProject") = 0

                Dim iAutoPostExpLog As Short 'FW:2287
                Dim iAutoPostTimecard As Short

                'Auto Approve TimeCard is stored in General Settings(FRMTIMECARD_AUTOPOST) Table
                iAutoPostTimecard = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_AUTOPOST", "0", False, "")
                'Auto Approve Expense Log is stored in General Settings(FRMEXPLOG_AUTOPOST) Table
                iAutoPostExpLog = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_AUTOPOST", "0", False, "")

                nwRowProject.Item("AutoApproveTE") = iAutoPostTimecard
                nwRowProject.Item("AutoApproveEL") = iAutoPostExpLog

                nwRowProject.Item("StopatLimit") = 0
                nwRowProject.Item("SeparatePhaseInvoice") = 0
                nwRowProject.Item("ProjectBillSchedFreq") = 0
                nwRowProject.Item("TEMemoRequired") = 0
                nwRowProject.Item("ELMemoRequired") = 0
                nwRowProject.Item("ShowACTSummary") = -1
                nwRowProject.Item("ShowGST") = 0

                'FW:2755
                nwRowProject.Item("DefaultGroupID") = "ALL"
                ' SelectedItem is Nothing when the list has no selection. The exception then goes
                ' to the Catch. FSID and FSExpID get the same value.
                If cmbFSExp.SelectedItem.Text <> "" Then
                    nwRowProject.Item("FSID") = cmbFSExp.SelectedValue
                End If
                'FW:2755
                If cmbFSExp.SelectedItem.Text <> "" Then
                    nwRowProject.Item("FSExpID") = cmbFSExp.SelectedValue
                End If


                nwRowProject.Item("ProjectBillSchedRecurrAmt") = 0
                nwRowProject.Item("PreventTEEL") = 0
                nwRowProject.Item("PreventEL") = 0
                nwRowProject.Item("ContractLaborAmount") = 0
                nwRowProject.Item("ContractExpAmount") = 0

                'Set last update time to current datetime
                nwRowProject.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

                'Get the default terms id and set it in the project record.
                'An empty value is stored as a Null in the term table.
                If (Session("Clie_TermID") & "") = "" Then
                    nwRowProject.Item("TermID") = DBNull.Value
                Else
                    nwRowProject.Item("TermID") = Session("Clie_TermID")
                End If

                'Get the default currency id and set it in the project record.
                'This is a required field in the client record,
                ' so CurrencyID value will always be valid.
                nwRowProject.Item("CurrencyID") = Session("Clie_CurrencyID")
                ' FW: 2568
                If txtMsgOnInvoice.Text.Trim <> "" Then
                    ' A blank message leaves the column unset.
                    nwRowProject.Item("MessageOnInvoice") = txtMsgOnInvoice.Text.Trim
                End If
                nwRowProject.Item("ProjectControlOff") = 0

            End If

            'NOTE: Default invoices will be used whenever the information is available.
            nwRowProject.Item("ProjectInvoiceFile") = gf_GetDefaultInvoices("HOURLY", False) 'returns the Default value or ""
            nwRowProject.Item("ProjectMIFile") = gf_GetDefaultInvoices("MANUAL", False) 'returns the Default value or ""
            nwRowProject.Item("ProjectJointInvFile") = gf_GetDefaultInvoices("JOINT", False)
            nwRowProject.Item("ProjectStatementFile") = gf_GetDefaultInvoices("HOURLY", True)
            ' If there is no hourly statement default, the statement report falls back to the
            ' project statement file.
            If nwRowProject.Item("ProjectStatementFile") = "" Then
                nwRowProject.Item("ProjectStatementFile") = "Billing\Statement(by project).rpt"
            End If

            'Add row to the DESTProject table in the dataset
            dsSearchedProject.Tables("DESTProject").Rows.Add(nwRowProject)

            ' The insert runs first. The client update, the group tables and the warning follow
            ' only if it succeeds. Any exception skips them and goes to gp_ExceptionHandler, and
            ' nothing is rethrown.
            daProject.Update(dsSearchedProject.Tables("DESTProject"))
            '--- Call the project update status 
            fp_UpdateClientProjectData()

            'FW:477 Update group tables after updating Project table
            gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), sProjectIDOld, "Project", Session("gs_DataProvider"), "")

            'Warn the user that a new project has been created.
            ' except when number of available project ids has been exceeded

            If idxBC = True Then
                ' Each inserted value is encoded on its own so that the literal \n stays a
                ' JavaScript line break. The whole message is therefore not encoded again when it
                ' is registered.
                sProjectName = "While automatically adding a new  " & HttpUtility.JavaScriptStringEncode(Session("gs_Project_CusLabels_0") & "") & " for the " & HttpUtility.JavaScriptStringEncode(Session("Client_CustomLabel") & "") & ", System detected\n"
                sProjectName = sProjectName & " that the Project ID you provided already exists. System has assigned a new\n"
                sProjectName = sProjectName & " " & HttpUtility.JavaScriptStringEncode(Session("gs_Project_CusLabels_0") & "") & " ID " & HttpUtility.JavaScriptStringEncode(sProjectIDOld) & " to avoid duplicate IDs."
                ' This uses a different key from the block registered in the loop.
                ' ClientScript emits only the first block registered under a given type and key.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message New ID", "<script language=Javascript> BRINOMEXShowModalAlert('" & HttpUtility.JavaScriptStringEncode(Session("Client_CustomLabel") & "") & "','" & sProjectName & "'); </script>")
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            dsSearchedProject.Dispose()
            dsSearchedProject = Nothing
            sProjectName = Nothing
            sSql = Nothing
            i = Nothing
            sProjectIDOld = Nothing
            sFrmBillRevLinkTEAttachments = Nothing
            idxBC = Nothing
            lCnt = Nothing
            ' The builder is created before the Try, so it is never Nothing here.
            cmdBuildProject.Dispose()
            cmdBuildProject = Nothing
        End Try

    End Sub
End Class
