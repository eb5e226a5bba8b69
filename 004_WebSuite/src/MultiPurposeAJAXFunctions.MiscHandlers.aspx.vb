' These members answer AJAX requests by writing one plain-text string to the response:
' confirmation prompts, scalar lookups, sync progress text and user settings. Each handler takes
' its input from the posted form, the query string or its parameters. It reaches the database
' through the connection in Session("cnGlobal"), using gf_ExecuteQueryScalar, gf_ExecuteQuery,
' gf_GetSettings and gf_WriteSettings. The QuickBooks sync handlers share settings keys built from
' a sync session ID: progress reads the CurrentRecord_, MaxRecord_ and CurrentModuleInAll_ keys,
' and the stop handlers write the StopButtonPressed_ and CancelSyncAll_ flags.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports System.Data.OleDb
Imports System.IO

Partial Public Class MultiPurposeAJAXFunctions
    Inherits BasePage


#Region "Employee module ajax request handler part"

    ''' <summary>
    ''' Chooses the delete prompt by counting Employee rows whose EmpNSS equals the posted template
    ''' name, with single quotes doubled inside the SQL literal. Any exception falls back to the
    ''' plain prompt, so the client always receives a message.
    ''' </summary>
    Protected Sub fp_TemplateDeleteConfirmation()
        Try
            Dim txtTemplate As String = Context.Request.Form("txtTemplate")
            ' A count above zero means the template is assigned, so the warning names the
            ' session's custom employee and vendor labels.
            If gf_ExecuteQueryScalar("Select Count(EmployeeID) From Employee WHERE EmpNSS='" & Replace(txtTemplate, "'", "''") & "';", Session("cnGlobal"), "") > 0 Then
                Response.Write("The Template is in use. Are you sure you want to delete it? Note: If you choose `Ok` Security profile of " _
                               & Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & " (s) who are assigned this template will be set to Default.")
            Else
                Response.Write("Are you sure you want to delete the selected Security Profile?")
            End If
        Catch ex As Exception
            Response.Write("Are you sure you want to delete the selected Security Profile?")
        End Try
    End Sub

#End Region


#Region "Delete Linked Files For Unsaved Payments on cancel file attachment "

    ''' <summary>
    ''' Runs only when the caller reports linked files. Exceptions are swallowed and nothing is
    ''' written, so the response is empty either way.
    ''' </summary>
    Protected Sub fp_DeleteLinkedFilesForUnsavedPayments(ByVal pHasLinkedFiles As Boolean)
        If pHasLinkedFiles Then
            Dim strSQL As String = ""
            Try
                ' The LIKE pattern contains no wildcard characters, so only rows of entry type 10
                ' whose LinkedRecordID is exactly the unsaved-payment marker are removed.
                strSQL = "DELETE FROM LinkedFiles WHERE EntryType = " & 10 & " AND LinkedRecordID Like '{}UnSavedPaymentAttachments{}'"
                gf_ExecuteQuery(Session("cnGlobal"), strSQL)
            Catch ex As Exception

            End Try
        End If
    End Sub

#End Region


#Region "AR Invoice Ajax Request Handlers"
    ''' <summary>
    ''' Writes the activity's AC_MinHours, or an empty string when pActivityID is absent, empty or
    ''' contains "*"; in those cases the incomplete WHERE query is never executed.
    ''' </summary>
    Protected Sub fp_GetActivityHours()
        Dim strSQL As String = ""
        Dim strValue As String = ""
        strSQL = "SELECT Activity.AC_MinHours FROM Activity WHERE "

        If Request.QueryString("pActivityID") IsNot Nothing Then
            If Request.QueryString("pActivityID").ToString() <> "" AndAlso Not Request.QueryString("pActivityID").ToString().Contains("*") Then
                strSQL &= "Activity.ActivityID = '" & Replace(Request.QueryString("pActivityID").ToString().Trim(), "'", "''") & "'"
                strValue = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            End If
        End If
        Response.Write(strValue)
    End Sub
#End Region


#Region "Security Reports Module Helper Methods"

    ''' <summary>
    ''' Builds "Processing Record: X of Y" from the settings for this sync session, so a current
    ''' value of 5 and a max of 20 give "Processing Record: 5 of 20".
    ''' </summary>
    Protected Sub fpQBUpdateProgressBar(ByVal strQBSyncSessionID As String)

        'Return the current and the maximum value of the QB synchronization record to ajax asp.net page, so that it can display them in ther status label to be shown on progress bar
        Dim strCurrent As String
        Dim strMax As String
        Dim strProgressMsg As String = "Processing Record: "

        strCurrent = gf_GetSettings(Session("cnGlobal"), "CurrentRecord_" & strQBSyncSessionID, "", False, "")
        strMax = gf_GetSettings(Session("cnGlobal"), "MaxRecord_" & strQBSyncSessionID, "", False, "")

        strProgressMsg &= strCurrent & " of " & strMax
        'If syncing all, also print the current modulename before the processed record, from this variable - CurrentModuleInAll_QBValue
        'Note - this key is set only when syncing tables from the synchronization console page
        If Request.QueryString("isSyncAll") IsNot Nothing AndAlso Request.QueryString("isSyncAll").ToString.ToUpper = "TRUE" Then
            Dim strCurrentModuleInAllMsg As String = ""
            Dim strCurrentModuleInAllKey As String = "CurrentModuleInAll_" & strQBSyncSessionID
            ' This key is looked up upper-cased, unlike the record counters above.
            Dim strCurrentModuleInAll As String = gf_GetSettings(Session("cnGlobal"), strCurrentModuleInAllKey.ToUpper, "", False, "")
            If strCurrentModuleInAll <> "" Then
                ' The stored value is read as Direction_Module and needs at least one underscore
                ' for index 1. For example, "Sending_Customers" gives "Sending Customers to
                ' QuickBooks...", while any other first part gives "... from QuickBooks...".
                Dim arrCurrentModuleInAll() As String = strCurrentModuleInAll.Split("_")
                If arrCurrentModuleInAll(0) = "Sending" Then
                    strCurrentModuleInAllMsg = arrCurrentModuleInAll(0) & " " & arrCurrentModuleInAll(1) & " to QuickBooks..."
                Else
                    strCurrentModuleInAllMsg = arrCurrentModuleInAll(0) & " " & arrCurrentModuleInAll(1) & " from QuickBooks..."
                End If
            End If
            If strCurrentModuleInAllMsg <> "" Then
                ' The module line is placed above the counter with HTML line breaks.
                strProgressMsg = strCurrentModuleInAllMsg & "<br/><br/>" & strProgressMsg
            End If
        End If

        ' If either counter is missing, an empty string is written instead of a partial message,
        ' even when a module line was built.
        If (strCurrent = "" Or strMax = "") Then
            Response.Write("")
        Else
            Response.Write(strProgressMsg)
        End If

    End Sub

    Protected Sub fpQBUpdateStopProgressBar(ByVal strQBSyncSessionID As String)
        'When user clicks on Cancel Sync buttono on the progress bar, set the StopButtonPressed_QBSyncSessionID key
        'It will cause the page to wait while cancelling the outstanding queued jobs
        Dim strStopFlagKey As String
        ' For a sync-all cancel, the CancelSyncAll_ flag is written before the stop flag. Both
        ' keys are upper-cased.
        If Request.QueryString("cancelSyncAll") IsNot Nothing AndAlso Request.QueryString("cancelSyncAll").ToString.ToUpper = "TRUE" Then
            'If it is SyncAll, first set the cancellation flag for all the outstanding modules
            'To be handled in UpdateButtonProgressBar in CommonJavaScripts.js
            strStopFlagKey = "CancelSyncAll_" & strQBSyncSessionID
            gf_WriteSettings(Session("cnGlobal"), strStopFlagKey.ToUpper(), True, False, "")
        End If

        strStopFlagKey = "StopButtonPressed_" & strQBSyncSessionID
        gf_WriteSettings(Session("cnGlobal"), strStopFlagKey.ToUpper(), True, False, "")
    End Sub

    Protected Sub fpQInitialSyncCancelled(ByVal strQBSynSessionID As String)
        'Set the stop button pressed flag, so that the sync does not proceed
        Dim strStopFlagKey As String = "StopButtonPressed_" & strQBSynSessionID
        ' Unlike fpQBUpdateStopProgressBar, this writes the key as built, without upper-casing it.
        gf_WriteSettings(Session("cnGlobal"), strStopFlagKey, True, False, "")
    End Sub
#End Region

#Region "Transaction Entry (Tickets, Reports & Transactions tabs) Module Methods"

    'If won't remind me again option is checked on transaction entry dialog
    Protected Sub saveTEDialogSetting(ByVal strUserSetting As Boolean)
        ' Stored per user, keyed by the upper-cased user ID.
        gf_WriteSettings(Session("cnGlobal"), "DONT_SHOW_TE_DIALOG", strUserSetting, True, UCase(Session("gs_UserID")))
    End Sub

    Protected Sub getTEDialogSetting()
        Dim strTESetting As Boolean
        ' Defaults to "False" when nothing is stored, and the Boolean is written back as "True" or
        ' "False".
        strTESetting = CType(gf_GetSettings(Session("cnGlobal"), "DONT_SHOW_TE_DIALOG", "False", True, Session("gs_UserID").ToUpper), Boolean)
        Response.Write(strTESetting)
    End Sub

#End Region

#Region "Transaction Entry Phase Dialog"
    ''' <summary>
    ''' Persists "-1" or "0" for the user and mirrors the flag as a Boolean in Session, so both the
    ''' stored setting and the session value change together.
    ''' </summary>
    Protected Sub fp_SetAutoStartTime(ByVal IsSetAutoTime As Boolean)
        If IsSetAutoTime Then
            gf_WriteSettings(Session("cnGlobal"), "AUTOFILL_START_TIME_FLAG", "-1", True, UCase(Session("gs_UserID")))
            System.Web.HttpContext.Current.Session("AUTOFILL_START_TIME_FLAG") = True
        Else
            gf_WriteSettings(Session("cnGlobal"), "AUTOFILL_START_TIME_FLAG", "0", True, UCase(Session("gs_UserID")))
            System.Web.HttpContext.Current.Session("AUTOFILL_START_TIME_FLAG") = False
        End If
    End Sub

#End Region

#Region "Calculate Contract Amount From Parent Method"

    ''' <summary>
    ''' Writes phasePercent percent of the parent project's ProjectConAmt, rounded to
    ''' gs_DecimalPlacesForAmounts. For example, 12.5 and 1234 give 154.25, which rounds to 154.2
    ''' with one decimal place because Decimal.Round sends midpoints to the even digit. A
    ''' non-numeric percent or a failed lookup ends in the catch, which writes an empty string.
    ''' </summary>
    Protected Sub CalCulateContratAmtFromParent(ByVal parentProjectID As String, ByVal phasePercent As String)
        Try
            Dim strSQL As String = ""
            Dim strContractAmt As String = ""
            strSQL = "SELECT Project.ProjectConAmt FROM Project WHERE ProjectID = '" & Replace(parentProjectID, "'", "''") & "'"
            Dim projConAmt As Double = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"), "Double")
            strContractAmt = Decimal.Round(CDec((CDbl(phasePercent) * projConAmt) / 100), gs_DecimalPlacesForAmounts)
            Response.Write(strContractAmt)
        Catch ex As Exception
            Response.Write("")
        End Try
    End Sub

#End Region

End Class
