#Region "Imports..."

Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BQAccountingDataAccess
Imports WebSuite.WebFormUtil
Imports System.Linq
Imports System.EventArgs
Imports System.Object
Imports System.Web
Imports BQTimeLock2015.WebUtils.WebApp_Code
Imports System.Web.Services
Imports System.Web.Script.Serialization
Imports System.Web.UI.HtmlControls

Imports BQTimeLock2015Netx64

#End Region

Partial Public Class ManualInvoice
    Inherits BasePage

    ''' <summary>
    ''' Kept in the page's view state, so each user's open invoice has its own values, and they
    ''' keep their value between postbacks.
    ''' </summary>
    Private Property fi_CurrTEProcessed As Integer
        Get
            Return CInt(ViewState("fi_CurrTEProcessed"))
        End Get
        Set(ByVal value As Integer)
            ViewState("fi_CurrTEProcessed") = value
        End Set
    End Property
    Private Property fi_CurrExpProcessed As Integer
        Get
            Return CInt(ViewState("fi_CurrExpProcessed"))
        End Get
        Set(ByVal value As Integer)
            ViewState("fi_CurrExpProcessed") = value
        End Set
    End Property

    Private Property fb_TEDetailsClicked As Boolean
        Get
            Return CBool(ViewState("fb_TEDetailsClicked"))
        End Get
        Set(ByVal value As Boolean)
            ViewState("fb_TEDetailsClicked") = value
        End Set
    End Property
    Private Property fb_ELDetailsClicked As Boolean
        Get
            Return CBool(ViewState("fb_ELDetailsClicked"))
        End Get
        Set(ByVal value As Boolean)
            ViewState("fb_ELDetailsClicked") = value
        End Set
    End Property
    Private Property fb_DeleteJournalEntries As Boolean
        Get
            Return CBool(ViewState("fb_DeleteJournalEntries"))
        End Get
        Set(ByVal value As Boolean)
            ViewState("fb_DeleteJournalEntries") = value
        End Set
    End Property

    '****These are kept per page (view state), not as Global variables, so users working in
    '****Multiuser mode do not Add/Delete/Update each other's TEELDivisions.

#Region "Time/Expense Details Modal Forms"

    Private Sub fp_TD_Click()
        fb_TEDetailsClicked = True

        'Checking whether the Project is selected or not
        If Me.txtProjectID.Text.Trim() = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Manual Invoice','Please select a " & Session("gs_Project_CusLabels_0") & "  to view its Details'); </script>")
            Exit Sub
        End If

        ' CDate throws on an empty or unparsable date box and parses by the current culture,
        ' so both build dates must be filled before the details screens open.
        If Not IsDate(txtBuildDateFrom.Text) OrElse Not IsDate(txtBuildDateTo.Text) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Manual Invoice','Please enter valid build dates to view the Details'); </script>")
            Exit Sub
        End If
        Session("BR_TEDProjectID") = Trim(Me.txtProjectID.Text)
        ' A value of -1 means the pending time entries were already handled, so
        ' fp_CurrTEProcessedForL runs at most once until something sets the counter back.
        If fi_CurrTEProcessed <> -1 Then
            fi_CurrTEProcessed = -1
            fp_CurrTEProcessedForL("", "")
        End If

        If Not Session.Item("BR_TEDProjectID") Is Nothing Then
            Session("ReturnURL") = "ManualInvoice.aspx"
            Session("TEDetails_SessionGUID") = Session("ManInv_SessionGUID")
            fb_IsTEELEdited = True
            Session("TEProjID") = Me.txtProjectID.Text.Trim()
            Session("TEInvNO") = Me.txtInv.Text.Trim()
            Session("TEInvNoBraces") = Me.txtInv.Attributes("InvNoWithBraces")

            Dim TEidt As String = gf_ConvertDateToString(CDate(txtBuildDateFrom.Text).Day, CDate(txtBuildDateFrom.Text).Month, CDate(txtBuildDateFrom.Text).Year)
            Dim TEidt1 As String = gf_ConvertDateToString(CDate(txtBuildDateTo.Text).Day, CDate(txtBuildDateTo.Text).Month, CDate(txtBuildDateTo.Text).Year)

            Session("TEdtFrom") = TEidt
            Session("TEdtTo") = TEidt1

            Session("Clientaddress") = lblClient.Text.Trim() + ""
            Session("MIClientRet") = Me.txtClientRetainer.Text.Trim()
            Session("MIProjRetAva") = Me.txtRetAva.Text.Trim()
            Session("chkNonBilllableItems") = Me.chkNonBilllableItems.Checked
            Session("chkShowDates") = Me.chkShowDates.Checked
            Session("TransID") = Me.ddInvNum.SelectedValue
            ' The session values above are written even when no entries exist; only the opening of
            ' the details screen is skipped.
            If fp_TimeEntriesExist() = False Then
                Exit Sub
            End If
            ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "keyTimeDetails_Click", "<script language=Javascript> OpenTEELDetailsScreen('../Billing/TEDetails.aspx');</script>")
        End If
    End Sub
    Private Sub fp_ED_Click()
        fb_ELDetailsClicked = True

        'Checking whether the Project is selected or not
        If Me.txtProjectID.Text.Trim() = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Manual Invoice','Please select a " & Session("gs_Project_CusLabels_0") & "  to view its Details'); </script>")
            Exit Sub
        End If

        If Not IsDate(txtBuildDateFrom.Text) OrElse Not IsDate(txtBuildDateTo.Text) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Manual Invoice','Please enter valid build dates to view the Details'); </script>")
            Exit Sub
        End If
        Session("BR_TEDProjectID") = Trim(Me.txtProjectID.Text)
        ' The expense path calls fp_CurrExpProcessedForL before setting -1, while the time path
        ' sets -1 first; keep this in mind if either routine reads the counter.
        If fi_CurrExpProcessed <> -1 Then
            fp_CurrExpProcessedForL("", "")
            fi_CurrExpProcessed = -1
        End If

        If Not Session.Item("BR_TEDProjectID") Is Nothing Then
            Session("ReturnURL") = "ManualInvoice.aspx"

            Session("ExpDetails_SessionGUID") = Session("ManInv_SessionGUID")
            fb_IsTEELEdited = True
            Session("TEProjID") = Me.txtProjectID.Text.Trim()
            Session("TEInvNO") = Me.txtInv.Text.Trim()
            Session("TEInvNoBraces") = Me.txtInv.Attributes("InvNoWithBraces")

            Dim ELidt As String = gf_ConvertDateToString(CDate(txtBuildDateFrom.Text).Day, CDate(txtBuildDateFrom.Text).Month, CDate(txtBuildDateFrom.Text).Year)
            Dim ELidt1 As String = gf_ConvertDateToString(CDate(txtBuildDateTo.Text).Day, CDate(txtBuildDateTo.Text).Month, CDate(txtBuildDateTo.Text).Year)

            Session("TEdtFrom") = ELidt
            Session("TEdtTo") = ELidt1

            Session("Clientaddress") = lblClient.Text.Trim() + ""
            Session("MIClientRet") = Me.txtClientRetainer.Text.Trim()
            Session("MIProjRetAva") = Me.txtRetAva.Text.Trim()
            Session("TransID") = Me.ddInvNum.SelectedValue
            Session("chkNonBilllableItems") = Me.chkNonBilllableItems.Checked
            Session("chkShowDates") = Me.chkShowDates.Checked
            If fp_ExpenseEntriesExist() = False Then
                Exit Sub
            End If
            ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "keyExpDetails_Click", "<script language=Javascript> OpenTEELDetailsScreen('../Billing/ExpDetails.aspx');</script>")
        End If
    End Sub


#End Region

    Private Function ff_process(ByVal ConfirmStatus As Boolean)
        ' The function returns False on a duplicate number, a missing project or an invoice that was
        ' not saved, and returns True once the invoice is added and the journal entries are linked.
        ff_process = False
        Dim fb_Result As Boolean
        Dim fs_DupMsg As String = ""
        fs_DupMsg = "You have entered a duplicate " & Session("Invoice_CustomLabel") & " number.\n"
        fs_DupMsg += "Please select a different " & Session("Invoice_CustomLabel") & " number. You can\n"
        fs_DupMsg += "leave the " & Session("Invoice_CustomLabel") & " number blank and " + Session("gs_MyProductName") + " will\n"
        fs_DupMsg += "pick one for you automatically.\n\n"

        ' fp_AddNewInv stores the invoice date, so a box that holds no date stops the process.
        If Not IsDate(txtInvDate.Text) Then
            Alert.Show("Please enter a valid " & Session("Invoice_CustomLabel") & " date.", "", False, "", Me.Page.Title)
            Exit Function
        End If

        ' The duplicate check runs before the project check, and ff_DupeInv may assign a number
        ' when the box is blank.
        If (ff_DupeInv() = True) Then
            Alert.Show(fs_DupMsg, "", False, "", Me.Page.Title)
            Exit Function
        End If

        fb_Result = fp_ReverseInvoice(txtInv.Text.Trim)

        If Trim(txtProjectID.Text) = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", "<script>alert('You must enter a " & Session("gs_Project_CusLabels_0") & " before processing/Printing an " & Session("Invoice_CustomLabel") & ".')</script>")
            txtProjectID.Focus()
            Exit Function
        End If

        ' Without confirmation both counters become -1, so the two pending-entry calls below are
        ' skipped; with confirmation a counter of 0 triggers its call once.
        If (ConfirmStatus = False) Then
            fi_CurrTEProcessed = -1
            fi_CurrExpProcessed = -1
        End If

        If fi_CurrTEProcessed = 0 Then
            fp_CurrTEProcessedForL("", "")
            fi_CurrTEProcessed = -1
        End If

        If fi_CurrExpProcessed = 0 Then
            fp_CurrExpProcessedForL("", "")
            fi_CurrExpProcessed = -1
        End If

        fp_AddNewInv() 'This function will add New Invoice number to the db,if any
        ' fp_AddNewInv reports its own errors and sets fg_CurrTransID only once the header row is
        ' saved, so an invoice that was not saved is not processed.
        If fg_CurrTransID = Guid.Empty Then Exit Function

        Dim fs_SQLQueryForTIJournal As String

        If fb_DeleteJournalEntries = True Then
            ' Journal rows this user staged under the placeholder LinkID 'ManInv{}' are moved to the
            ' real invoice number, with single quotes doubled. The log entry is written only if at
            ' least one row changed.
            fs_SQLQueryForTIJournal = "UPDATE ProjectJournal SET LinkID='" & Replace(txtInv.Text, "'", "''") & "' WHERE LinkID='ManInv{}' AND EmployeeID='" & Replace(Session("gs_UserID").ToString, "'", "''") & "'"
            If gf_ExecuteQuery(Session("cnGlobal"), fs_SQLQueryForTIJournal) > 0 Then
                WriteToEventLogFile(Session("gs_UserID").ToString, "Manual Invoice", "Bill", txtProjectID.Text)
            End If
        End If

        ff_process = True

        If Session("CustomInvoiceNumber") = True Then
            'This code only gets hit if people are not allowing Reverse Invoices and not Manually using the Invoice number.
            If txtInv.Text.Trim = txtInv.Attributes("InvNoWithBraces").Replace("{", "").Replace("}", "").Trim Then
                fs_SQLQueryForTIJournal = "Update Project Set InvNum='" & Replace(txtInv.Attributes("CustomInvoiceNumber"), "'", "''") & "' WHERE ProjectID='" & Replace(txtProjectID.Text.Trim(), "'", "''") & "'"
                gf_ExecuteQuery(Session("cnGlobal"), fs_SQLQueryForTIJournal)
            End If
        Else
            'This code only gets hit if people are not allowing Reverse Invoices.
            If txtInv.Text.Trim = txtInv.Attributes("InvNoWithBraces").Replace("{", "").Replace("}", "").Trim Then
                Call gp_UpdateInvoiceNum(Session, "INV", txtInv.Attributes("InvNoWithBraces"))
            End If
        End If

        Try
            ' Logging errors are swallowed so they cannot undo a processed invoice. This entry is
            ' written even when one was already logged above.
            Call WriteToEventLogFile(Session("gs_UserID").ToString, "Manual Invoice", "Bill", txtProjectID.Text)
        Catch ex As Exception
            'do nothing.
        End Try
        ViewState("fb_MSTEdit") = True
        ViewState("fb_METEdit") = True
    End Function

    Private Function ff_DupeInv() As Boolean

        Try
            ' Any exception leaves the result True, so a failed lookup blocks processing as if the
            ' number were a duplicate.
            ff_DupeInv = True 'be pessimistic.
            Dim fs_Invnum As String
            Dim fs_TestInvNum As String = ""
            Dim fs_SQL As String = ""
            Dim fs_PaddedInvNum As String = ""

            fs_PaddedInvNum = Trim(txtInv.Text) & ""

            If fs_PaddedInvNum = "" Then
                GetNewInvNumberMI()
            End If


            'This case when Invoice number is Non-Reusable. 

            fs_SQL = "SELECT TransactionTable.TransactionInvNum FROM TransactionTable "
            ' The lookup reads txtInv.Text again rather than fs_PaddedInvNum, so it checks the
            ' box's value after GetNewInvNumberMI has run.
            fs_SQL = fs_SQL & "WHERE TransactionTable.TransactionInvNum = '" & Replace(Trim(txtInv.Text), "'", "''") & "';"

            fs_Invnum = gf_ExecuteQueryScalar(fs_SQL, Session("cnGlobal"))
            ' Any non-empty match in TransactionTable counts as a duplicate, because numbers are
            ' never reused.
            If fs_Invnum <> "" Then
                ff_DupeInv = True
                Exit Function
            End If

            ff_DupeInv = False
            Exit Function
        Catch ex As Exception
        End Try
    End Function


    Protected Sub lnkProcess_Click(sender As Object, e As EventArgs) Handles lnkProcess.Click
        Try
            'Checking whether the Project is selected or not
            If Me.txtProjectID.Text.Trim() = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Manual Invoice','You must enter a " & Session("gs_Project_CusLabels_0") & " and other details before Processing/Printing an " & Session("Invoice_CustomLabel") & ".'); </script>")
                txtProjectID.Focus()
                Exit Sub
            End If

            ' When the balance due box is empty, clicking Process does nothing and shows no
            ' message.
            If (Me.lblBalDue.Text.Trim() <> "") Then
                'Verify if the MI have TE/EL Entries or not
                'Inform the User when he click on Process Button.

                If ViewState("EditModeMI") <> False Then 'When EditModeMI =true Save the MIGeneralinfo  for getting the Total BalDue excluding the New TE/EL Entries
                    ' EditModeMI is set False only around the save and is then restored to True,
                    ' so the page stays in edit mode afterwards.
                    If ViewState("ADDLineItemINEditMode") = True Then
                        ViewState("EditModeMI") = False
                        fp_GeneralSave(False)
                        ViewState("EditModeMI") = True
                    End If
                End If

                'Check if the Particular Proj exists in TE/EL tables with BillNum Null,Can't process MI With TE/EL
                'Else Inform the User

                If ViewState("HasTE_EL_Entries") IsNot Nothing AndAlso ViewState("HasTE_EL_Entries") = True Then
                    fp_SaveAndProcessInvoice() 'call New routine to MoveTE_EL_Entries Without InvNum into Cross Table.
                Else
                    DiablePageControls(False)
                End If
            End If
        Catch ex As Exception
            Alert.Show(ex.Message, "", False, "", Me.Page.Title)
        Finally
            ' The flag is cleared on every exit path, so each click must set it again before
            ' entries are moved.
            ViewState("HasTE_EL_Entries") = Nothing
        End Try
    End Sub

End Class
