' Sets up the submit-and-approve choices on the submission page for PO entries and one other
' module: which routing radio buttons (submit to a chosen employee, or to the client, project or
' employee manager) are enabled and preselected, which client-side confirmations they show, and
' the employee list for the drop-down. The routing code comes either from the session value
' SubmitTowhome, which is read once and then cleared, or from the current user's SubmitTo column.
' The ship-to type and number in the request decide which managers exist. fp_ControlOptionsForPO
' hands the per-ship-to lookups to ff_DisableTabsPO, which reports back through two ByRef flags.
' Lookups are single-value queries through gf_ExecuteQueryScalar on the session connection, with
' single quotes doubled in the embedded values.
Imports System.Exception
Imports System.Data.OleDb
Imports BQTimeLock2015Netx64.clsTimeLock
Imports System.Linq


Partial Public Class SubmitForm
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Picks and enables the routing radio buttons from a submit-to code: 0 or empty submits to a
    ''' chosen employee, 1 to the client manager, 2 to the project manager and 3 to the employee
    ''' manager. With pModule "PO" the vendor ID comes from pVendorIDPO, otherwise from
    ''' pVB_VendorID.
    ''' </summary>
    Private Sub fp_controlTabsForPOVB(Optional ByVal pModule As String = "PO")
        Const cFn As String = "fp_controlTabsForPOVB"

        Dim pSubmitTo As String = ""
        Dim lnNo As String
        Dim psUserId As String = Nothing

        psUserId = Session("gs_UserID")


        ' A pending SubmitTowhome value, or a SUPERVISOR login, wins over the stored setting. The
        ' value is cleared after reading so it applies to one pass only, and a supervisor takes
        ' the pending value even when it is empty.
        If Session("SubmitTowhome") <> "" Or Session("gs_UserID") = "SUPERVISOR" Then
            pSubmitTo = Session("SubmitTowhome")
            Session("SubmitTowhome") = ""

        Else

            ' Otherwise the user's own SubmitTo column decides.
            pSubmitTo = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "'", Session("cnGlobal"))
        End If


        lnNo = IIf(pModule = "PO", Request.Params("pVendorIDPO"), Request.Params("pVB_VendorID"))


        Select Case pSubmitTo
            Case 0, ""
                rbSubmitTo.Checked = True
                cmbEmp.Enabled = True

            Case 1
                rbClientmanager.Checked = True
                ' psUserId now names the vendor, so for codes 1 and 2 the EmpManager lookup below
                ' tests that record instead of the logged-in user.
                psUserId = lnNo

            Case 2
                rbProjManager.Checked = True
                psUserId = lnNo

            Case 3
                rbEmpManager.Checked = True


        End Select


        ''''''''''''''''Enabling/Disabling EmpManager,proj manager and client manager depending upon EmpManager and SubmitTo''''''''''


        If gf_ExecuteQueryScalar("SELECT EmpManager FROM Employee WHERE EmployeeID = '" & Replace(psUserId, "'", "''") & "';", Session("cnGlobal")).Trim <> "" Then


            ' Reached when the looked-up record has an EmpManager: all three manager choices open
            ' up, except that code 1 keeps the employee-manager choice closed.
            rbProjManager.Enabled = True

            rbEmpManager.Enabled = True

            rbClientmanager.Enabled = True

            If pSubmitTo = "1" Then
                rbEmpManager.Enabled = False
                rbClientmanager.Enabled = True
            End If
        Else
            ' With no EmpManager every manager choice is disabled and unchecked, leaving only
            ' submit-to-employee usable. This overrides any check made in the Select above.
            rbProjManager.Enabled = False
            rbEmpManager.Enabled = False
            rbClientmanager.Enabled = False
            rbProjManager.Checked = False
            rbEmpManager.Checked = False
            rbClientmanager.Checked = False
        End If


    End Sub
    ''' <summary>
    ''' Routing setup that takes the ship-to target into account. The submit-to code is resolved as
    ''' in fp_controlTabsForPOVB and the employee-manager choice is opened from the user's
    ''' EmpManager. ff_DisableTabsPO then fills lbEnableEmpToSpecify and lbhasManager for the
    ''' request's ship-to; these decide whether the employee drop-down is usable and whether a
    ''' manager choice is preselected.
    ''' </summary>
    Private Sub fp_ControlOptionsForPO()
        Const cFn As String = "fp_ControlOptionsForPO"
        Dim lbEnableEmpToSpecify, lbhasManager As Boolean
        Dim submitTo As String


        ' Same consumption rule as above: a pending SubmitTowhome or a SUPERVISOR login takes the
        ' value and clears it from the session.
        If Session("SubmitTowhome") <> "" Or Session("gs_UserID") = "SUPERVISOR" Then
            submitTo = Session("SubmitTowhome")
            Session("SubmitTowhome") = ""
        Else

            submitTo = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "'", Session("cnGlobal"))
        End If


        'Modify the employee manager tab according to the value of EmpManager
        Dim lsEmpManager As String
        lsEmpManager = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "';", Session("cnGlobal")).Trim

        If lsEmpManager <> "" Then
            rbEmpManager.Enabled = True

        Else
            ' Without an EmpManager the choice is closed, except for a PROJECT ship-to, where
            ' ff_DisableTabsPO decides it for the project case.
            If Request.Params("pShipToAdressTO") <> "PROJECT" Then
                rbEmpManager.Enabled = False
            End If

        End If

        ' The flags start False, and ff_DisableTabsPO leaves the employee flag untouched for an
        ' unknown ship-to type, so the drop-down stays disabled then. The ship-to comparisons in
        ' this method are exact, while ff_DisableTabsPO upper-cases the type first.
        Select Case submitTo
            Case "0"

                ff_DisableTabsPO(lbEnableEmpToSpecify, lbhasManager, submitTo)
                cmbEmp.Enabled = lbEnableEmpToSpecify
                rbSubmitTo.Checked = True


            Case "1"
                ff_DisableTabsPO(lbEnableEmpToSpecify, lbhasManager, submitTo)
                cmbEmp.Enabled = lbEnableEmpToSpecify
                ' Client manager is preselected only when the ship-to is a client or client
                ' contact whose client has a manager. For example, code "1" with CLIENT and a
                ' client EmployeeID found checks it.
                If lbhasManager = True And (Request.Params("pShipToAdressTO") = "CLIENT" Or Request.Params("pShipToAdressTO") = "CLICONTACT") Then
                    rbClientmanager.Checked = True
                End If

            Case "2"
                ff_DisableTabsPO(lbEnableEmpToSpecify, lbhasManager, submitTo)
                cmbEmp.Enabled = lbEnableEmpToSpecify
                If lbhasManager = True And Request.Params("pShipToAdressTO") = "PROJECT" Then
                    rbProjManager.Checked = True
                End If

            Case "3"
                ff_DisableTabsPO(lbEnableEmpToSpecify, lbhasManager, submitTo)

                ' Code 3 leaves the drop-down as it is and preselects the employee manager when
                ' the user has one. With none it is unchecked, unless the ship-to is PROJECT.
                If gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "';", Session("cnGlobal")).Trim <> "" Then
                    rbEmpManager.Checked = True
                Else
                    'No change in radiobutton if  type=Project

                    If Request.Params("pShipToAdressTO") <> "PROJECT" Then
                        rbEmpManager.Checked = False

                    End If

                End If

        End Select

    End Sub

    ''' <summary>
    ''' Enables or disables the project and client manager choices for the ship-to given in
    ''' pShipToAdressTO and pShipToAdres_ProjCliOrCliCon. Through the ByRef flags it returns whether
    ''' a free employee choice is needed (no manager found, or CUSTOM) and whether a manager exists.
    ''' When both are set they are opposite; for an unknown type only phasManager is set, to False.
    ''' </summary>
    Private Sub ff_DisableTabsPO(ByRef plb_EnableEmpToSpecify As Boolean, ByRef phasManager As Boolean, ByVal pSubmitTo As String)
        'Purpose: Disable rb according to certain value of ShipToAdress
        Const cFn As String = "ff_DisableTabsPO"
        Dim lsShipToType As String = Request.Params("pShipToAdressTO")
        ' Quotes are doubled once here, so each query below can embed the number directly.
        Dim lsShipToNo As String = Replace(Request.Params("pShipToAdres_ProjCliOrCliCon"), "'", "''")
        Dim lsShipTo As String


        lsShipTo = ""

        ' Upper-casing makes the type match regardless of case. An EmployeeID on the client, the
        ' project or the contact's client counts as that record's manager.
        Select Case lsShipToType.ToUpper
            Case "CLIENT"

                lsShipTo = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Client WHERE ClientID='" & lsShipToNo & "'", Session("cnGlobal"))
                If lsShipTo.Trim <> "" Then
                    rbProjManager.Enabled = False
                    plb_EnableEmpToSpecify = False
                    phasManager = True


                Else
                    rbProjManager.Enabled = False
                    rbClientmanager.Enabled = False
                    plb_EnableEmpToSpecify = True
                    phasManager = False
                End If

            Case "PROJECT"

                ' For a project, a manager on the project enables the project path. The client
                ' manager choice then depends on the project's client having a manager, found
                ' through the left join.
                lsShipTo = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID = '" & Trim(lsShipToNo) & "';", Session("cnGlobal"))
                If lsShipTo.Trim <> "" Then
                    plb_EnableEmpToSpecify = False
                    phasManager = True


                    lsShipTo = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & Trim(lsShipToNo) & "'", Session("cnGlobal"))
                    If lsShipTo.Trim <> "" Then
                        rbClientmanager.Enabled = True
                    Else
                        rbClientmanager.Enabled = False
                    End If

                    ' Non-supervisors get the employee-manager choice from their own EmpManager.
                    ' For a supervisor it follows the project's EmployeeID, the same value found
                    ' at the start of this case.
                    If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        If gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "';", Session("cnGlobal")).Trim <> "" Then
                            rbEmpManager.Enabled = True

                        Else
                            rbEmpManager.Enabled = False

                        End If
                    ElseIf Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                        lsShipTo = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Trim(lsShipToNo) & "'", Session("cnGlobal"))
                        If lsShipTo.Trim <> "" Then
                            rbEmpManager.Enabled = True
                        Else
                            rbEmpManager.Enabled = False
                        End If
                    End If
                Else
                    'This part is added for disabling the tabs when Project has no ProjectManager

                    rbProjManager.Enabled = False
                    rbClientmanager.Enabled = False
                    plb_EnableEmpToSpecify = True
                    phasManager = False

                End If
            Case "CLICONTACT"


                ' A client contact is traced to its client's EmployeeID through
                ' ClientContact.CliConID.
                lsShipTo = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Client LEFT JOIN ClientContact ON Client.ClientID=ClientContact.ClientID where ClientContact.CliConID='" & lsShipToNo & "'", Session("cnGlobal"))


                If lsShipTo.Trim <> "" Then

                    rbProjManager.Enabled = False
                    plb_EnableEmpToSpecify = False
                    phasManager = True


                Else
                    rbProjManager.Enabled = False
                    rbClientmanager.Enabled = False
                    plb_EnableEmpToSpecify = True
                    phasManager = False
                End If
            ' CUSTOM has no manager to look up, so only submitting to a chosen employee is left.
            Case "CUSTOM"

                rbProjManager.Enabled = False
                rbClientmanager.Enabled = False
                plb_EnableEmpToSpecify = True
                phasManager = False

            ' Other types change no control and leave plb_EnableEmpToSpecify as the caller set it.
            Case Else
                phasManager = False
        End Select

    End Sub


    ''' <summary>
    ''' Attaches client-side onclick scripts to the action radio buttons. Each one replaces the
    ''' onclick of the lnkOK element with a confirm prompt and then calls EnableRB. The question
    ''' asked on OK therefore follows the last radio button clicked.
    ''' </summary>
    Private Sub addattributes()
        Const cFn As String = "addattributes"
        Dim msg As String = String.Empty

        rbApprove.Attributes.Add("onclick", "javascript:document.getElementById('lnkOK').onclick=function(){return confirm('Do you want to approve the entries?')};EnableRB()")

        ' The manager prompts come from fp_getMsgForSubmitingToManager, using the custom labels
        ' held in session for client, employee and project. Each message is placed inside a
        ' single-quoted script string.
        msg = fp_getMsgForSubmitingToManager("Client", Session("Client_CustomLabel"))

        rbClientmanager.Attributes.Add("onclick", "javascript:document.getElementById('lnkOK').onclick=function(){return confirm('" & msg & "')};EnableRB()")

        msg = fp_getMsgForSubmitingToManager("Employee", Session("gs_Employee_CusLabels_0"))

        rbEmpManager.Attributes.Add("onclick", "javascript:document.getElementById('lnkOK').onclick=function(){return confirm('" & msg & "')};EnableRB()")
        msg = fp_getMsgForSubmitingToManager("Project", Session("gs_Project_CusLabels_0"))

        rbProjManager.Attributes.Add("onclick", "javascript:document.getElementById('lnkOK').onclick=function(){return confirm('" & msg & "')};EnableRB()")

        rbSubmitTo.Attributes.Add("onclick", "javascript:document.getElementById('lnkOK').onclick=function(){return confirm('Do you want to submit the entries?')};EnableRB()")


        Try
            ' In Visual Basic a string compared with Nothing is compared with the empty string, so
            ' this branch runs only for a non-empty PO status. Within it only status "1" reaches
            ' the AttachMsgOnSave handlers; any other value, such as "2" or "3", gets the plain
            ' confirmations.
            If Request.Params("pPO_ApprovalStatus") <> Nothing Then
                If Request.Params("pPO_ApprovalStatus") <> "2" And (Request.Params("pPO_ApprovalStatus") = "" Or Request.Params("pPO_ApprovalStatus") = "1") Then
                    rbReject.Attributes.Add("onclick", "javascript:AttachMsgOnSave('lnkOK','reject');EnableRB()")
                    rbUnSubmit.Attributes.Add("onclick", "javascript:AttachMsgOnSave('lnkOK','UnSubmit');EnableRB()")

                Else
                    rbReject.Attributes.Add("onclick", "javascript:document.getElementById('lnkOK').onclick=function(){return confirm('Are you sure you want to Reject the Entries?')};EnableRB()")
                    rbUnSubmit.Attributes.Add("onclick", "javascript:document.getElementById('lnkOK').onclick=function(){return confirm('Are you sure you want to UnSubmit the Entries?')};EnableRB()")

                End If
            ElseIf Request.Params("pVB_ApprovalStatus") <> Nothing Then

                If Request.Params("pVB_ApprovalStatus") <> "2" And (Request.Params("pVB_ApprovalStatus") = "" Or Request.Params("pVB_ApprovalStatus") = "1") Then
                    rbReject.Attributes.Add("onclick", "javascript:AttachMsgOnSave('lnkOK','reject');EnableRB()")
                    rbUnSubmit.Attributes.Add("onclick", "javascript:AttachMsgOnSave('lnkOK','UnSubmit');EnableRB()")

                Else
                    rbReject.Attributes.Add("onclick", "javascript:document.getElementById('lnkOK').onclick=function(){return confirm('Are you sure you want to Reject the Entries?')};EnableRB()")
                    rbUnSubmit.Attributes.Add("onclick", "javascript:document.getElementById('lnkOK').onclick=function(){return confirm('Are you sure you want to UnSubmit the Entries?')};EnableRB()")

                End If
            Else
                ' With neither status present, reject and unsubmit use AttachMsgOnSave.
                rbReject.Attributes.Add("onclick", "javascript:AttachMsgOnSave('lnkOK','reject');EnableRB()")
                rbUnSubmit.Attributes.Add("onclick", "javascript:AttachMsgOnSave('lnkOK','UnSubmit');EnableRB()")

            End If

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Builds the employee list for a drop-down as a single column ID: EmployeeID, first name, last
    ''' name, then VEN for IsSub -1 or EMP otherwise, with parts separated by ' |. '. With
    ''' pDataProvider "JET" the IIF/ISNULL forms are used, otherwise two-argument ISNULL and CASE.
    ''' For example, EmployeeID E01 with both names null and IsSub -1 gives "E01 |.   |. VEN".
    ''' </summary>
    Public Function ff_Build_ddTables(ByVal FiltersOn As Boolean, ByVal pUserID As String, _
         ByVal MaxRecords As Integer, ByVal pDataProvider As String, ByRef CN As OleDbConnection, ByVal pProjectID As String, ByVal pEmployeeID As String, Optional ByVal ShowVndrs As Boolean = False) As DataTable
        Dim ds As New DataTable
        Dim sql As String


        If pDataProvider = "JET" Then
            sql = "SELECT EmployeeID + ' |. ' + IIF(ISNULL(EmpFName),'',EmpFName) + ' ' +  " & _
             "IIF(ISNULL(EmpLName),'',EmpLName) + ' |. ' + IIf(Employee.IsSub=-1,'VEN','EMP') as ID FROM Employee "
        Else
            sql = "SELECT EmployeeID + ' |. ' + ISNULL(EmpFName,'') + ' ' + " & _
             "ISNULL(EmpLName,'') + ' |. ' + (CASE WHEN Employee.IsSub='-1' then 'VEN' ELSE 'EMP' END) as ID FROM Employee "
        End If


        ' Both filters keep rows whose Status is Active or null. Without ShowVndrs, a row is kept
        ' if IsSub is 0 or null, or if VendorType is non-zero or null; so IsSub -1 with VendorType
        ' 0 is dropped.
        If ShowVndrs Then
            sql = sql & " WHERE (Status='Active' OR Status IS NULL) "
        Else
            sql = sql & " WHERE (Status='Active' OR Status IS NULL) AND ((IsSub = 0 OR IsSub IS NULL) OR (VendorType <>" & 0 & " OR VendorType IS NULL)) "
        End If


        ds = gf_GetDataTable(CN, sql, 0, 10, 0, True)


        Return ds


    End Function



End Class
