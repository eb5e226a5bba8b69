Imports WebSuite.Base.BaseClass
Imports BQTC.Timecard.Classes
Imports System.Data.OleDb

Partial Public Class ServiceFeeSchedule
    Inherits BasePage

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        gp_HandleSessionTimeout(ViewState)

        ' A request whose session ID does not match the stored ID gets the timeout message, and
        ' Response.End stops all further processing of the page.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        CheckFindMode()

        '****Add global client side variables to the page to be used in JS.
        gp_AddGlobalClientVar(Page)

        If Not Page.IsPostBack Then
            '****Session parameter for the Criteria form
            If Session("TURN_OFF_AUTOCOMPLETE") Is Nothing Then
                Session("TURN_OFF_AUTOCOMPLETE") = CType(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TURN_OFF_AUTOCOMPLETE", "0", True, Session("gs_UserID").ToUpper), Boolean)
            End If


            '****Empty Datasets when form is loaded
            Session("FSEmp_Table") = Nothing
            Session("FSEmpGrp_Table") = Nothing
            Session("FSActivityGrp_Table") = Nothing


            '****Check Module security
            fp_CheckSecurity(Session("gs_UserID"))


            '----Is this FS assigned to an assignment record
            fp_GetSecurityForAssignModule(52, "SFS", ViewState("SFS_Assign"))


            '-----Assign custom label values
            fp_AssignCustomLabels()


            '----Initialize the AJAX DataTables
            fp_BuildAJAXDataTables()


            '----Fill the Combo for the FS
            If Not ff_FillFeeScheduleCombo("") Then Exit Sub

            ' capture description, status and FS to check for change onchange event
            Session("OrgDesc") = TxtSFSName.Text.Trim
            ' The status and fee schedule lists must have a selected item here; otherwise
            ' SelectedItem is Nothing and reading its Text throws.
            Session("OrgStatus") = SFSStatus.SelectedItem.Text.Trim
            Session("FSID") = FSID.SelectedItem.Text.Trim


            fp_CheckifSFSAssigned()


            fp_AddNewMode()

            '----Hide All Controls until select a SFS Item
            HideControls("Hide Edit Panel")
            ' Attach Ondblclick to Reports ListBox and initiate action
            LstReports.Attributes.Add("ondblclick", "__doPostBack('LstReports',this.value);")

            'fill Classification Combos
            fp_PopulateCmbClassification("")

            'fill the combo box of the priority numbers once and on page load
            fp_PopulatePriorityNoDropdown("")
            '#4103
            If Not Request.QueryString("FSID") Is Nothing AndAlso Request.QueryString("FSID") <> "" AndAlso FSID.Items.FindByValue(Request.QueryString("FSID")) IsNot Nothing Then
                ' The query-string value must exist in the list, or setting SelectedValue throws.
                ' A programmatic selection raises no change event, so the handler is called
                ' directly.
                FSID.SelectedValue = Request.QueryString("FSID")
                FSID_SelectedIndexChanged(Nothing, Nothing)
            End If
            Session("FSEmp_Table") = Nothing
        Else
            '----Is this FS assigned to an assignment record
            If Session("SessionExpired") = "True" Then


                fp_CheckSecurity(Session("gs_UserID"))


                fp_GetSecurityForAssignModule(52, "SFS", ViewState("SFS_Assign"))


                fp_BuildAJAXDataTables()


                ' After an expired session, the state saved in ViewState by Page_PreRender is put
                ' back into Session before any postback logic reads it.
                Session("NoRecords") = ViewState("NoRecords")
                Session("ShowNewInfo") = ViewState("ShowNewInfo")
                Session("FindMode") = ViewState("FindMode")
                Session("AlternateCheck") = ViewState("AlternateCheck")
                Session("OrgDesc") = ViewState("OrgDesc")
                Session("OrgStatus") = ViewState("OrgStatus")
                Session("FSID") = ViewState("FSID")
                Session("RecallIndex") = ViewState("RecallIndex")
                Session("BRvalue") = ViewState("BRvalue")
                Session("CRvalue") = ViewState("CRvalue")
                Session("SFS_LastSortOrder") = ViewState("SFS_LastSortOrder")
                Session("SFS_OrderBySFS") = ViewState("SFS_OrderBySFS")
                Session("SortField") = ViewState("SortField")
                Session("CurrentFSID") = ViewState("CurrentFSID")
                Session("UpdateSFSDetail") = ViewState("UpdateSFSDetail")
            End If

            ' A confirmed client-side prompt only deletes the attached files and returns. The
            ' later reset of FindMode is skipped, so it is cleared here.
            If Request.Form("JSPromptReturnFlag_f") <> Nothing AndAlso Request.Form("JSPromptReturnFlag_f") = "1" Then
                '----Call method to Delete any Attachment files in the Session
                gp_DeleteAttachedFiles(ViewState("sfsid"), "Service Fee Schedule", FileAttachmentEntryType.ServiceFeeSchedule)
                Session("FindMode") = False
                Exit Sub
            End If

            If Session("NoRecords") = False And Session("AlternateCheck") = True Then
                fp_ReverseNoRecordsFound()
            End If

            ' After a new schedule is saved, the combo is refilled and positioned on the new ID
            ' once; the flag is then cleared.
            If Session("ShowNewInfo") = True Then
                ff_FillFeeScheduleCombo(Session("NewSFSID"))
                Session("ShowNewInfo") = False
                fp_CheckifSFSAssigned()
                If SFSGrid.Style("display") <> Nothing AndAlso SFSGrid.Style("display") <> "block" Then
                    fp_AddNewMode()
                End If
            End If

            'Checking if the ListBox is clicked then calling the PrintReport mode.
            If Request.Form(postEventSourceID) IsNot Nothing AndAlso Request.Form(postEventSourceID).Equals("LstReports") Then
                ' The argument is the selected value passed by the list's ondblclick script.
                fp_PrintReport(Request.Form(postEventArgumentID))
            End If

            If Request.Form(Me.postEventSourceID) IsNot Nothing AndAlso Request.Form(Me.postEventSourceID).ToString.ToUpper = "CBONEWEMPGID" Then
                '2301 - FS BREC has initial lookup load of all EGIDs
                cboNewEmpGID_SelectedIndexChanged(Nothing, Nothing)
            End If
        End If

        ' Cleared after loading, so FindMode can only become True through a postback event handler
        ' that runs later in this request, before PreRender saves it.
        Session("FindMode") = False

    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        'Add Attributes
        fp_ControlAttributes()

        If SFSGrid.Visible = False Then
            lnkSave.Enabled = False
            lnkUpdate.Enabled = False
        End If

        ' Disabled links are also hidden, so disabling either link anywhere in the page lifecycle
        ' removes it from the page.
        lnkSave.Visible = lnkSave.Enabled
        lnkUpdate.Visible = lnkUpdate.Enabled



        ' Session values are copied into ViewState after all event handlers have run, so they
        ' travel with the page. The restore block in Page_Load reads back the same keys, and both
        ' lists must be kept in step.
        ViewState("NoRecords") = Session("NoRecords")
        ViewState("ShowNewInfo") = Session("ShowNewInfo")
        ViewState("FindMode") = Session("FindMode")
        ViewState("AlternateCheck") = Session("AlternateCheck")
        ViewState("OrgDesc") = Session("OrgDesc")
        ViewState("OrgStatus") = Session("OrgStatus")
        ViewState("FSID") = Session("FSID")
        ViewState("RecallIndex") = Session("RecallIndex")
        ViewState("BRvalue") = Session("BRvalue")
        ViewState("CRvalue") = Session("CRvalue")
        ViewState("SFS_LastSortOrder") = Session("SFS_LastSortOrder")
        ViewState("SFS_OrderBySFS") = Session("SFS_OrderBySFS")
        ViewState("SortField") = Session("SortField")
        ViewState("CurrentFSID") = Session("CurrentFSID")
        ViewState("UpdateSFSDetail") = Session("UpdateSFSDetail")

    End Sub

End Class
