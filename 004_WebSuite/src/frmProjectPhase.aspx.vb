' Creates a phase beneath an existing project. Each request loads the whole Project table into a
' DataSet, picks the parent row named by the session's ProjectID, and prepares an empty row whose
' numeric columns default to 0. On first display the parent's code, contract type and contract
' amount fill the form, and the percentage box can then derive the phase's contract amount from
' the parent's. Saving validates the entry, copies the form and many parent settings into the new
' row with the ID "code:phase", inserts it through the command builder's generated INSERT, and
' links it to the ALL project group.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Page
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports BQTimeLock2015Netx64.clsEncrypt

Partial Class Project_frmProjectPhase
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Adapter over the Project table, rebuilt in every Page_Load; fp_CreatePhase reuses it to push
    ''' the new row back to the database.
    ''' </summary>
    Private f_daProj As OleDbDataAdapter
    ''' <summary>
    ''' Parent project row and the pending phase row; both are recreated on each request, so nothing
    ''' carries across postbacks except control values and ViewState.
    ''' </summary>
    Private f_drProjectPhase, f_drProjectPhaseTobeAdded As DataRow
    Private WithEvents f_dsProjectPhase As New DataSet

    ''' <summary>
    ''' Page_Load reassigns the backing field on every request, so a value set through this property
    ''' before loading is replaced by the row selected there.
    ''' </summary>
    Public Property drProjectsPhaseDataRow() As DataRow
        Get
            Return f_drProjectPhase
        End Get
        Set(value As DataRow)
            f_drProjectPhase = value
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID no longer matches the current session ID gets the timeout
        ' message, and Response.End stops the request before any data is loaded.
        If (Session("ID") <> Session.SessionID) Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        gp_AddGlobalClientVar(Page)

        If Not Me.Page.IsPostBack Then
            ' Only a provisional value: on first load fp_FillProjectPhaseRows overwrites it with
            ' the parent's code or its dash form.
            txtProjectID.Text = Session("ProjectID").ToString.Trim
        End If

        'Define DataAdapter
        f_daProj = New OleDbDataAdapter("SELECT * FROM Project", CStr(Session("gs_ConnectString")))
        ' Attaching the builder lets f_daProj.Update generate the INSERT for the added row without
        ' a hand-written command.
        Dim cmdBuilder As OleDbCommandBuilder
        cmdBuilder = New OleDbCommandBuilder(f_daProj)

        'Fill DataSet with DataAdapter
        f_daProj.Fill(f_dsProjectPhase, "ProjectPhase")

        'set Default Value for Columns
        fp_DefaultValue()

        'Set DataRow
        Dim RowSelectedArr() As DataRow
        ' The parent must exist in the filled table; the code takes element 0 without checking, so
        ' the session's ProjectID is a precondition for the page. Quotes are doubled so an ID such
        ' as O'Neil stays inside the filter literal.
        RowSelectedArr = f_dsProjectPhase.Tables("ProjectPhase").Select("ProjectID ='" & Session("ProjectID").ToString.Trim.Replace("'", "''") & "'")
        f_drProjectPhase = RowSelectedArr(0)
        ' NewRow applies column defaults as it creates the row, so fp_DefaultValue has to run
        ' first for the zeros to appear here rather than DBNull.
        f_drProjectPhaseTobeAdded = f_dsProjectPhase.Tables("ProjectPhase").NewRow()

        'Fill Designer Values to DataRow
        fp_FillProjectPhaseRows()
        ' Runs on every load as well as on dropdown change, because control visibility is reset
        ' from markup on each postback.
        fp_ShowHideControls()
    End Sub

    ''' <summary>
    ''' Client handlers are attached at render time so they are present whichever event caused the
    ''' postback.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        lnkClose.Attributes.Add("onclick", "javascript:window.close()")
        ' Returning false cancels the link's own navigation after the help window opens.
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/create_project_phase.htm',false);return false;")

        txtContractAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtLaborAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtExpAmt.Attributes.Add("onfocus", "javascript:Focused(this)")

        ' The contract box reacts on change, while the labor and expense boxes react on blur.
        txtContractAmt.Attributes.Add("onchange", "javascript:contractAmt();")
        txtLaborAmt.Attributes.Add("onblur", "javascript:laborAmt();")
        txtExpAmt.Attributes.Add("onblur", "javascript:expenseAmt();")
    End Sub

    ''' <summary>
    ''' Sets column defaults on the in-memory table only; the database schema is untouched. Any row
    ''' created afterwards starts with 0 in these flag and amount columns, so parent values that are
    ''' not copied still hold a number.
    ''' </summary>
    Private Sub fp_DefaultValue()
        Dim RowPhaseProject As DataTable

        'Define Table
        RowPhaseProject = f_dsProjectPhase.Tables("ProjectPhase")

        With RowPhaseProject
            'Set Default Values 
            .Columns("ProjectIsPhase").DefaultValue = 0
            .Columns("SkipTEEval").DefaultValue = 0
            .Columns("SkipELEval").DefaultValue = 0
            .Columns("StopatLimit").DefaultValue = 0
            .Columns("ACRateSwitch").DefaultValue = 0
            .Columns("Use_EmpfromBudgetOnly").DefaultValue = 0
            .Columns("Use_ACfromBudgetOnly").DefaultValue = 0
            .Columns("Use_ECfromBudgetOnly").DefaultValue = 0
            .Columns("Joint_Invoice").DefaultValue = 0
            .Columns("Email_Invoice").DefaultValue = 0
            .Columns("PreventTEEL").DefaultValue = 0
            .Columns("SeparatePhaseInvoice").DefaultValue = 0
            .Columns("calc_TotLaborCostWOExtra").DefaultValue = 0
            .Columns("calc_TotLaborCostExtra").DefaultValue = 0
            .Columns("calc_TotalLaborCostAmt").DefaultValue = 0
            .Columns("calc_TotalLaborBillAmtWOExtra").DefaultValue = 0
            .Columns("calc_TotalExtraLaborBillAmt").DefaultValue = 0
            .Columns("calc_TotalLaborBillAmt").DefaultValue = 0
            .Columns("calc_TotNonReimbExpCost").DefaultValue = 0
            .Columns("calc_TotReimbExpCost").DefaultValue = 0
            .Columns("calc_TotalExpCostAmt").DefaultValue = 0
            .Columns("ProjectCost").DefaultValue = 0
            .Columns("calc_TotalExpBillAmt").DefaultValue = 0
            .Columns("calc_TotalAmtBillable").DefaultValue = 0
            .Columns("calc_TotalAmtBilled").DefaultValue = 0
            .Columns("calc_TotalAmtPaid").DefaultValue = 0
            .Columns("calc_TotalAmtOwed").DefaultValue = 0
            .Columns("calc_RetainerPaid").DefaultValue = 0
            .Columns("calc_Total_bHours").DefaultValue = 0
            .Columns("calc_Total_aHours").DefaultValue = 0
            .Columns("AutoApproveTE").DefaultValue = 0
            .Columns("AutoApproveEL").DefaultValue = 0
            .Columns("SendInvToContact").DefaultValue = 0
            .Columns("ProjectConAmt").DefaultValue = 0
            .Columns("ContractLaborAmount").DefaultValue = 0
            .Columns("ContractExpAmount").DefaultValue = 0
            .Columns("RetainagePercent").DefaultValue = 0
            .Columns("ProjectConRetainer").DefaultValue = 0
            .Columns("ProjectIRate").DefaultValue = 0
            .Columns("ProjectIRateDays").DefaultValue = 0
            .Columns("ProjectRetainApply").DefaultValue = 0
            .Columns("ProjectBillSchedRecurrAmt").DefaultValue = 0
            .Columns("MainServiceTax").DefaultValue = 0
            .Columns("MainExpenseTax").DefaultValue = 0
            .Columns("PercentComplete").DefaultValue = 0
            .Columns("PhasePercent").DefaultValue = 0
            .Columns("SelectionFlag").DefaultValue = 0
            .Columns("ProjectServAmt").DefaultValue = 0
            .Columns("ProjectExpAmt").DefaultValue = 0
            .Columns("ProjectRecurrExpFlag").DefaultValue = 0
            .Columns("IsPeachtreeProject").DefaultValue = 0
            .Columns("ProjectConSettlementPercent").DefaultValue = 0
            .Columns("DelayFSTriggerType").DefaultValue = 0
            .Columns("DelayFSTriggerValue").DefaultValue = 0
            .Columns("MSTNoItemTax").DefaultValue = 0
            .Columns("METNoItemTax").DefaultValue = 0
            .Columns("ExpPartofContract").DefaultValue = 0
            .Columns("UseCustomInvNum").DefaultValue = 0
            .Columns("MaxRetainageAmt").DefaultValue = 0
            .Columns("FixedFee").DefaultValue = 0
            .Columns("FixedFeePercentage").DefaultValue = 0
            .Columns("HasLinkedFiles").DefaultValue = 0
            .Columns("ProjectControlOff").DefaultValue = 0
            .Columns("TEMemoRequired").DefaultValue = 0
            .Columns("ELMemoRequired").DefaultValue = 0
            .Columns("PreventEL").DefaultValue = 0
            .Columns("ShowACTSummary").DefaultValue = 0
            .Columns("ShowGST").DefaultValue = 0
            .Columns("StopatCtrlHrs").DefaultValue = 0
            .Columns("StopatCtrlExp").DefaultValue = 0
            .Columns("UseProjectMemoOnInv").DefaultValue = 0
            .Columns("AlwaysInBR").DefaultValue = 0
            .Columns("NoTax").DefaultValue = 0

            'clean memory
            RowPhaseProject = Nothing
        End With
    End Sub

    ''' <summary>
    ''' Save button; all checks and the insert happen in fp_CreatePhase.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSave.Click
        fp_CreatePhase()
    End Sub

    ''' <summary>
    ''' Checks run in order and the first failure shows one alert and stops. Any exception inside
    ''' the Try ends the save with one alert.
    ''' </summary>
    Private Sub fp_CreatePhase()
        'Check  Tb1_Project
        If gf_ExecuteQueryScalar("SELECT COUNT(ProjectID) FROM Project ;", HttpContext.Current.Session("cnGlobal")).Trim = "" Then
            ' All alerts on this page use the same type and key, and ClientScript keeps only the
            ' first block registered for a pair, so each postback can show one alert.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','There are no " & Session("gs_Project_CusLabels_0") & " in the file'); </script>")
            Exit Sub
        End If

        'Check ProjectPhase
        If Trim(txtProjPhase.Text) = "" Then
            ' An empty phase is refused here, so the blank-phase test inside the Try below is not
            ' reached through this path.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','" & Session("gs_Project_CusLabels_0") & " Phase cannot be blank'); </script>")
            txtProjPhase.Focus()
            Exit Sub
        End If

        If Trim(txtProjName.Text) = "" Then
            ' Without a name of its own, the phase takes the project code as its name; this
            ' happens before fp_FillProjectPhaseRows reads txtProjName.
            txtProjName.Text = txtProjectID.Text.Trim
        End If

        ' Projects at level 4, as reported by gf_GetLevelOfProject, cannot receive further phases.
        If gf_GetLevelOfProject(txtProjectID.Text.Trim) = 4 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Phase creation for this level is not allowed.'); </script>")
            Exit Sub
        End If

        Dim blnError As Boolean
        Dim strProjId As String
        Dim strErrMsg As String
        Dim strSQL As String
        Dim strTemp1 As String

        Try
            'check for validations for Create Phase
            blnError = False
            strErrMsg = String.Empty
            If (txtProjectID.Text.Trim() = String.Empty) Then
                blnError = True
                strErrMsg = Session("gs_Project_CusLabels_0") & " Code, ".ToString()
            End If
            If (txtProjPhase.Text.Trim() = String.Empty) Then
                blnError = True
                strErrMsg = Session("gs_Project_CusLabels_0") & " Phase, ".ToString()
            End If
            If blnError Then
                strErrMsg = strErrMsg.Remove(strErrMsg.Length - 2)
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','" & strErrMsg & " cannot be blank.'); </script>")
                Exit Sub
            End If

            If txtContractAmt.Text.Trim <> "" Then
                If Not IsNumeric(txtContractAmt.Text) Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Contract Amount is not Valid.'); </script>")
                    txtContractAmt.Focus()
                    Exit Sub
                End If
            End If

            If txtContractAmt.Text = "" Then
                ' A blank amount becomes a formatted zero using the session's decimal places,
                ' while entered values use gs_DecimalPlacesForAmounts. From here on the box holds
                ' currency text, for example "1500" becomes "$1,500.00" under a US culture, which
                ' is why later parses pass NumberStyles.Currency.
                txtContractAmt.Text = FormatCurrency("0", Session("Decimal_Places"))
            Else
                txtContractAmt.Text = FormatCurrency(CDec(txtContractAmt.Text), gs_DecimalPlacesForAmounts)
            End If

            If txtLaborAmt.Text.Trim <> "" Then
                If Not IsNumeric(txtLaborAmt.Text) Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Service Amount is not Valid.'); </script>")
                    txtLaborAmt.Focus()
                    Exit Sub
                End If
            End If

            If txtLaborAmt.Text = "" Then
                txtLaborAmt.Text = FormatCurrency("0", Session("Decimal_Places"))

            Else
                txtLaborAmt.Text = FormatCurrency(CDec(txtLaborAmt.Text), gs_DecimalPlacesForAmounts)
            End If

            If txtExpAmt.Text.Trim <> "" Then
                If Not IsNumeric(txtExpAmt.Text) Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Expense Amount is not Valid.'); </script>")
                    txtExpAmt.Focus()
                    Exit Sub
                End If
            End If

            If txtExpAmt.Text = "" Then
                txtExpAmt.Text = FormatCurrency("0", Session("Decimal_Places"))
            Else
                txtExpAmt.Text = FormatCurrency(CDec(txtExpAmt.Text), gs_DecimalPlacesForAmounts)
            End If

            If txtFixedFee.Text = "" Then
                txtFixedFee.Text = FormatCurrency("0", Session("Decimal_Places"))
            End If

            ' These six contract types need a positive contract amount. A zero, a negative value,
            ' or text that cannot be parsed as currency sets fError and stops the save.
            If cmbContractType.Text.Trim = "Fixed" Or cmbContractType.Text.Trim = "Hourly Not to Exceed" Or cmbContractType.Text.Trim = "Percentage" Or cmbContractType.Text.Trim = "Recurring With Cap" Or cmbContractType.Text.Trim = "Cost + Fixed Fee" Or cmbContractType.Text.Trim = "Cost + Percentage" Then
                'Make sure amount is greater than 0
                Dim fError As Boolean
                fError = False
                If txtContractAmt.Text.Trim = "" Then fError = True
                Try
                    If Decimal.Parse(txtContractAmt.Text.Trim, System.Globalization.NumberStyles.Currency) <= 0 Then
                        fError = True
                    Else
                        fError = False
                    End If
                Catch ex As Exception
                    fError = True
                End Try

                If fError = True Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','You need to specify a contract amount greater than zero.'); </script>")
                    txtContractAmt.Focus()
                    Exit Sub
                End If
            End If

            ' Cost + Fixed Fee needs both the contract amount and the fixed fee to be above zero;
            ' the fixed-fee box has already been filled with a formatted zero if it was left
            ' blank.
            If cmbContractType.Text = "Cost + Fixed Fee" Then
                If txtFixedFee.Text = "" Then
                    txtFixedFee.Text = 0
                End If
                If Decimal.Parse(txtContractAmt.Text.Trim, System.Globalization.NumberStyles.Currency) <= 0 Or Decimal.Parse(txtFixedFee.Text.Trim, System.Globalization.NumberStyles.Currency) <= 0 Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Fixed Fee Amount need to be greater than zero for Cost + Fixed Fee " & Session("gs_Project_CusLabels_0") & " type '); </script>")
                    txtFixedFee.Focus()
                    Exit Sub
                End If
            End If

            ' For the recurring types, the fixed-fee box holds the monthly recurring amount, and
            ' that amount must be positive.
            If cmbContractType.Text.Trim = "Recurring" Or cmbContractType.Text.Trim = "Recurring With Cap" Or cmbContractType.Text.Trim = "Recurring + Expense" Or cmbContractType.Text.Trim = "Recurring + Hourly" Then
                If txtFixedFee.Text = "" Then
                    txtFixedFee.Text = 0
                End If
                If Decimal.Parse(txtFixedFee.Text.Trim, System.Globalization.NumberStyles.Currency) <= 0 Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Recurring Amount must to be greater than zero for Recurring " & Session("gs_Project_CusLabels_0") & " type  '); </script>")
                    txtFixedFee.Focus()
                    Exit Sub
                End If
            End If

            Try

                ' Phase IDs are the parent code and the phase joined by a colon, for example
                ' "P100" and "02" give "P100:02".
                strProjId = txtProjectID.Text.Trim & ":" & txtProjPhase.Text.Trim

                strSQL = "SELECT COUNT(*) FROM Project WHERE ProjectID = '" & strProjId.Replace("'", "''") & "';"
                strTemp1 = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))

                ' Any nonzero count means the composite ID is already taken, so the phase box is
                ' cleared for a new entry. An exception in this lookup is swallowed, and the save
                ' continues without the duplicate check.
                If strTemp1 <> "" And strTemp1 <> "0" Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','The " & Session("gs_Project_CusLabels_0") & " ID is already in use. Please provide a different value for the Phase.'); </script>")
                    txtProjPhase.Focus()
                    txtProjPhase.Text = ""
                    Exit Sub
                End If
            Catch ex As Exception

            End Try

            ' Builds the new row and adds it to the table, which makes HasChanges true, so the
            ' Update below runs when this call succeeds.
            fp_FillProjectPhaseRows(True)
            ' Update DataSet
            If f_dsProjectPhase.HasChanges Then
                f_daProj.Update(f_dsProjectPhase.Tables("ProjectPhase"))
                ' The log entry records the parent's ProjectID from the session, not the new
                ' composite ID.
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Project", "New", Session("ProjectID") & " ")
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Data Saved Sucessfully.'); </script>")

                Try
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            ' SQL providers take the GUID as a quoted "{...}" string and the UTC
                            ' time in ISO text. Other providers take a {guid {...}} literal and a
                            ' decimal date. Both link the new phase to the ALL group.
                            strSQL = "INSERT INTO ProjectGroupDetail(PGDetailID,ProjectID,PGID, LastUpdated) VALUES( '{" & System.Guid.NewGuid.ToString & "}','" & txtProjectID.Text.Replace("'", "''") & ":" & txtProjPhase.Text.Replace("'", "''") & "','" & "ALL" & "', '" & gf_ConvertDateToISOFormat(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "');"
                            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)
                        Case Else
                            strSQL = "INSERT INTO ProjectGroupDetail(PGDetailID,ProjectID,PGID, LastUpdated) VALUES({guid {" & System.Guid.NewGuid.ToString & "}},'" & txtProjectID.Text.Replace("'", "''") & ":" & txtProjPhase.Text.Replace("'", "''") & "','" & "ALL" & "', " & gf_GetDecimalDate(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & ");"
                            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)
                    End Select
                Catch ex As Exception
                End Try

            End If

        Catch ex As Exception
            ' Any exception from the checks, the row fill or the Update ends here with a single
            ' generic alert.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','The " & Session("gs_Project_CusLabels_0") & " Phase could not be saved.'); </script>")
        End Try

    End Sub

    ''' <summary>
    ''' Runs in two modes. With isFinal False it only fills the form from the parent on first
    ''' display. With True, fp_CreatePhase uses it to populate and add the new phase row.
    ''' </summary>
    Private Sub fp_FillProjectPhaseRows(Optional ByVal isFinal As Boolean = False)
        'Project Phase Table
        Dim strEmployeeId As String

        If isFinal = False Then
            If Not Me.Page.IsPostBack Then
                ' A nonzero ProjectIsPhase means the parent is itself a phase. Its colons are
                ' shown as dashes so the new ID gets just one colon: "P100:01" displays as
                ' "P100-01" and yields "P100-01:02".
                If f_drProjectPhase("ProjectIsPhase") <> 0 Then
                    txtProjectID.Text = f_drProjectPhase("ProjectID").ToString.Replace(":", "-") & ""
                Else
                    txtProjectID.Text = f_drProjectPhase("ProjectCode") & ""
                End If

                cmbContractType.Text = f_drProjectPhase("ProjectConType") & ""

                If Not IsDBNull(f_drProjectPhase("ProjectConAmt")) Then
                    ' The parent's contract amount is kept in ViewState because the percentage
                    ' handler runs on a later postback, when the row would otherwise need
                    ' reloading.
                    ViewState("dblTotProjAmount") = CDbl(f_drProjectPhase("ProjectConAmt"))
                Else
                    ViewState("dblTotProjAmount") = 0
                End If
                txtProjPhase.Focus()
            End If
        Else
            f_drProjectPhaseTobeAdded.BeginEdit()
            txtProjectID.Text = txtProjectID.Text.Trim
            txtProjPhase.Text = txtProjPhase.Text.Trim
            ' When the code ends with a colon, Replace removes every colon in it, not just the
            ' last: "P100:" becomes "P100".
            If txtProjectID.Text.EndsWith(":") Then
                txtProjectID.Text = txtProjectID.Text.Replace(":", "")
            End If

            f_drProjectPhaseTobeAdded("ProjectID") = txtProjectID.Text.Trim & ":" & txtProjPhase.Text.Trim
            f_drProjectPhaseTobeAdded("Projectcode") = txtProjectID.Text.Trim
            f_drProjectPhaseTobeAdded("ProjectPhase") = txtProjPhase.Text.Trim

            ' PhasePercent stores the percentage box text as passed through
            ' gf_ValidateConstraints.
            f_drProjectPhaseTobeAdded("PhasePercent") = gf_ValidateConstraints(txtProjTotalPercent.Text, "String")

            ' Name fallback order: the name box, then the phase description, then the parent's
            ' name when both are blank.
            If txtProjName.Text.Trim = "" Then
                f_drProjectPhaseTobeAdded("ProjectName") = txtProjPhaseDescription.Text
                Try
                    If txtProjPhaseDescription.Text.Trim = "" Then
                        f_drProjectPhaseTobeAdded("ProjectName") = f_drProjectPhase("ProjectName")
                    End If
                Catch ex As Exception

                End Try

            Else
                f_drProjectPhaseTobeAdded("ProjectName") = txtProjName.Text
            End If

            If txtProjPhaseDescription.Text.Trim <> "" Then
                f_drProjectPhaseTobeAdded("PhaseDescription") = txtProjPhaseDescription.Text
            End If

            f_drProjectPhaseTobeAdded("ProjectConType") = cmbContractType.Text
            ' The amount boxes hold currency text by now, and CDec reads it under the current
            ' culture, so "$1,500.00" stores 1500.
            f_drProjectPhaseTobeAdded("ProjectConAmt") = CDec(gf_ValidateConstraints(txtContractAmt.Text, "String"))
            f_drProjectPhaseTobeAdded("ContractLaborAmount") = CDec(gf_ValidateConstraints(txtLaborAmt.Text, "String"))
            f_drProjectPhaseTobeAdded("ContractExpAmount") = CDec(gf_ValidateConstraints(txtExpAmt.Text, "String"))
            f_drProjectPhaseTobeAdded("ProjectStartDate") = Now.Date
            f_drProjectPhaseTobeAdded("ProjectStreet") = f_drProjectPhase("ProjectStreet")
            f_drProjectPhaseTobeAdded("ProjectStreet2") = f_drProjectPhase("ProjectStreet2")
            f_drProjectPhaseTobeAdded("ProjectCity") = f_drProjectPhase("ProjectCity")
            f_drProjectPhaseTobeAdded("ProjectState") = f_drProjectPhase("ProjectState")
            f_drProjectPhaseTobeAdded("ProjectCountry") = f_drProjectPhase("ProjectCountry")
            f_drProjectPhaseTobeAdded("ProjectZip") = f_drProjectPhase("ProjectZip")
            f_drProjectPhaseTobeAdded("ClientID") = f_drProjectPhase("ClientID")
            f_drProjectPhaseTobeAdded("EmployeeID") = f_drProjectPhase("EmployeeID")
            f_drProjectPhaseTobeAdded("FSID") = f_drProjectPhase("FSID")
            f_drProjectPhaseTobeAdded("FSID2") = f_drProjectPhase("FSID2")
            f_drProjectPhaseTobeAdded("FSExpID") = f_drProjectPhase("FSExpID")
            f_drProjectPhaseTobeAdded("TermID") = f_drProjectPhase("TermID")
            f_drProjectPhaseTobeAdded("CurrencyID") = f_drProjectPhase("CurrencyID")
            ' -1 is the True value stored here; Page_Load's nonzero test treats such a row as a
            ' phase, and ParentProjectID ties it to the parent.
            f_drProjectPhaseTobeAdded("ProjectISPhase") = -1
            f_drProjectPhaseTobeAdded("ParentProjectID") = f_drProjectPhase("ProjectID")
            f_drProjectPhaseTobeAdded("ProjectStatus") = "Active"

            ' Tax, invoicing, approval, custom-field and file settings are inherited from the
            ' parent, so the phase bills like its project unless edited later.
            f_drProjectPhaseTobeAdded("NoTax") = f_drProjectPhase("NoTax")
            f_drProjectPhaseTobeAdded("MainServiceTax") = f_drProjectPhase("MainServiceTax")
            f_drProjectPhaseTobeAdded("MainExpenseTax") = f_drProjectPhase("MainExpenseTax")
            f_drProjectPhaseTobeAdded("MSTNoItemTax") = f_drProjectPhase("MSTNoItemTax")
            f_drProjectPhaseTobeAdded("METNoItemTax") = f_drProjectPhase("METNoItemTax")
            f_drProjectPhaseTobeAdded("ExpPartofContract") = f_drProjectPhase("ExpPartofContract")
            f_drProjectPhaseTobeAdded("UseCustomInvNum") = f_drProjectPhase("UseCustomInvNum")

            'Case 47 Change
            f_drProjectPhaseTobeAdded("ProjectControlOff") = f_drProjectPhase("ProjectControlOff")

            'Case75
            f_drProjectPhaseTobeAdded("Email_Invoice") = f_drProjectPhase("Email_Invoice")
            f_drProjectPhaseTobeAdded("Joint_Invoice") = f_drProjectPhase("Joint_Invoice")

            'case 71 change
            f_drProjectPhaseTobeAdded("ProjectIRate") = f_drProjectPhase("ProjectIRate")
            f_drProjectPhaseTobeAdded("ProjectIRateDays") = f_drProjectPhase("ProjectIRateDays")

            f_drProjectPhaseTobeAdded("ACRateSwitch") = f_drProjectPhase("ACRateSwitch")
            f_drProjectPhaseTobeAdded("CliConID") = f_drProjectPhase("CliConID")

            f_drProjectPhaseTobeAdded("ProfileCode") = f_drProjectPhase("ProfileCode")
            f_drProjectPhaseTobeAdded("SkipTEEVal") = f_drProjectPhase("SkipTEEVal")
            f_drProjectPhaseTobeAdded("SkipELEval") = f_drProjectPhase("SkipELEval")

            f_drProjectPhaseTobeAdded("ProjectPONum") = f_drProjectPhase("ProjectPONum")
            f_drProjectPhaseTobeAdded("AutoApproveTE") = f_drProjectPhase("AutoApproveTE")
            f_drProjectPhaseTobeAdded("AutoApproveEL") = f_drProjectPhase("AutoApproveEL")
            f_drProjectPhaseTobeAdded("SendInvToContact") = f_drProjectPhase("SendInvToContact")
            f_drProjectPhaseTobeAdded("UseProjectMemoOnInv") = f_drProjectPhase("UseProjectMemoOnInv")
            f_drProjectPhaseTobeAdded("AlwaysInBR") = f_drProjectPhase("AlwaysInBR")
            f_drProjectPhaseTobeAdded("ProjectOther1") = f_drProjectPhase("ProjectOther1")
            f_drProjectPhaseTobeAdded("ProjectOther2") = f_drProjectPhase("ProjectOther2")
            f_drProjectPhaseTobeAdded("ProjectOther3") = f_drProjectPhase("ProjectOther3")
            f_drProjectPhaseTobeAdded("ProjectOther4") = f_drProjectPhase("ProjectOther4")
            f_drProjectPhaseTobeAdded("ProjectOther5") = f_drProjectPhase("ProjectOther5")
            f_drProjectPhaseTobeAdded("ProjectOther6") = f_drProjectPhase("ProjectOther6")
            f_drProjectPhaseTobeAdded("ProjectOther7") = f_drProjectPhase("ProjectOther7")
            f_drProjectPhaseTobeAdded("PreventTEEL") = f_drProjectPhase("PreventTEEL")
            f_drProjectPhaseTobeAdded("PreventEL") = f_drProjectPhase("PreventEL")

            f_drProjectPhaseTobeAdded("ProjectInvoiceFile") = f_drProjectPhase("ProjectInvoiceFile")
            f_drProjectPhaseTobeAdded("ProjectJointInvFile") = f_drProjectPhase("ProjectJointInvFile")
            f_drProjectPhaseTobeAdded("ProjectStatementFile") = f_drProjectPhase("ProjectStatementFile")
            f_drProjectPhaseTobeAdded("ProjectMIFile") = f_drProjectPhase("ProjectMIFile")

            If txtFixedFee.Text <> "" Then
                ' The fixed-fee box is never empty here because fp_CreatePhase fills it, so
                ' FixedFee is always taken from the form on this path.
                f_drProjectPhaseTobeAdded("FixedFee") = CDbl(txtFixedFee.Text.Trim)
            End If

            ' Recurring types bill monthly at the amount entered in the fixed-fee box.
            If cmbContractType.Text.Trim.ToUpper = "RECURRING" Or cmbContractType.Text.Trim.ToUpper = "RECURRING WITH CAP" Or cmbContractType.Text.Trim.ToUpper = "RECURRING + EXPENSE" Or cmbContractType.Text.Trim = "Recurring + Hourly" Then
                f_drProjectPhaseTobeAdded("ProjectBillSchedFreq") = "Monthly"
                f_drProjectPhaseTobeAdded("ProjectBillSchedRecurrAmt") = CDec(gf_ValidateConstraints(txtFixedFee.Text, "String"))

            End If

            ' The setting must be empty or a GUID. Any other text makes Guid.Parse throw, and the
            ' enclosing Try in fp_CreatePhase ends the save with an alert.
            strEmployeeId = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_PROJECT_CLASS", "", False, "")

            If strEmployeeId <> "" Then
                f_drProjectPhaseTobeAdded("ClassID") = System.Guid.Parse(strEmployeeId)
            Else
                f_drProjectPhaseTobeAdded("ClassID") = System.DBNull.Value
            End If

            ' A parent with no invoice-link setting gives the phase 0 rather than DBNull.
            If Not IsDBNull(f_drProjectPhase("LinkTEToInvoices")) Then
                f_drProjectPhaseTobeAdded("LinkTEToInvoices") = f_drProjectPhase("LinkTEToInvoices")
            Else
                f_drProjectPhaseTobeAdded("LinkTEToInvoices") = 0
            End If

            If Not IsDBNull(f_drProjectPhase("LinkELToInvoices")) Then
                f_drProjectPhaseTobeAdded("LinkELToInvoices") = f_drProjectPhase("LinkELToInvoices")
            Else
                f_drProjectPhaseTobeAdded("LinkELToInvoices") = 0
            End If
            f_drProjectPhaseTobeAdded.EndEdit()

            ' Adding the row marks it Added, which is what f_daProj.Update turns into an INSERT.
            f_dsProjectPhase.Tables("ProjectPhase").Rows.Add(f_drProjectPhaseTobeAdded)
        End If
    End Sub

    Private Sub fp_ShowHideControls()
        ' One box and label serve two purposes: Fixed Fee for Cost + Fixed Fee, and Recurring Bill
        ' Amt for the recurring types. All other types hide them.
        If cmbContractType.Text.Trim = "Cost + Fixed Fee" Then
            txtFixedFee.Visible = True
            lblFF.Visible = True
            lblFF.Text = "Fixed Fee:"
        ElseIf cmbContractType.Text.Trim = "Recurring" Or cmbContractType.Text.Trim = "Recurring With Cap" Or cmbContractType.Text.Trim = "Recurring + Expense" Or cmbContractType.Text.Trim = "Recurring + Hourly" Then
            txtFixedFee.Visible = True
            lblFF.Visible = True
            lblFF.Text = "Recurring Bill Amt:"
        Else
            txtFixedFee.Visible = False
            lblFF.Visible = False
        End If
    End Sub

    Protected Sub cmbContractType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbContractType.SelectedIndexChanged
        fp_ShowHideControls()
    End Sub

    Protected Sub txtProjTotalPercent_TextChanged(sender As Object, e As EventArgs) Handles txtProjTotalPercent.TextChanged
        Try
            ' A blank percentage counts as 0, which sets the contract amount to zero.
            If txtProjTotalPercent.Text.Trim = "" Then
                txtProjTotalPercent.Text = "0"
            End If

            ' Above 100 is refused, and the contract amount is left as it was.
            If CDbl(txtProjTotalPercent.Text) > 100 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Percentage Value is too large.'); </script>")
                Exit Sub
            Else
                Dim dblTemp As Decimal
                ' The Decimal parse acts as a further check, because its failure falls into the
                ' catches below; the result itself is unused.
                dblTemp = Decimal.Parse(txtProjTotalPercent.Text.Trim)
                ' Derives the phase contract from the parent's stored amount: a 20000 parent at 25
                ' percent gives 5000. FormatCurrency then reformats that text to the session's
                ' decimal places.
                txtContractAmt.Text = Format(CDbl(ViewState("dblTotProjAmount") * (CDbl(txtProjTotalPercent.Text)) / 100), "Currency")
                txtContractAmt.Text = FormatCurrency(txtContractAmt.Text, Session("Decimal_Places"))
            End If
        Catch x As OverflowException
            ' Values too large for the numeric conversion land here with the same message as the
            ' over-100 check.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Percentage Value is too large.'); </script>")
            Exit Sub
        Catch ex As Exception
            ' Non-numeric input such as "abc" fails the conversion and is reported as not valid.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Percentage Value is not Valid.'); </script>")
            Exit Sub
        End Try
    End Sub

End Class
