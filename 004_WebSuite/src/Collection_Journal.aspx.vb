Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.IO
Imports System.data
Imports System.data.OleDb
Imports BQTimeLock2015Netx64

''' <summary>
''' Code-behind for the notes page tied to the invoice number held in session. It has two modes,
''' chosen by whether the query string carries JType. Without it, the page shows a paged grid of
''' type 2 and 3 notes for that invoice, with an edit box under the grid. With it, the page shows a
''' single-note panel that loads or creates one note. Because page fields are rebuilt on every
''' request, state that must last across postbacks is kept in ViewState and Session.
''' </summary>
Public Class Collection_Journal
    Inherits BasePage

    Dim designerPlaceholderDeclaration As System.Object
    ''' <summary>
    ''' Holds the rows fetched by the most recent fp_PopulateProjectJournalGrid call in this
    ''' request. A new page instance starts it empty on every request.
    ''' </summary>
    Dim dt As New DataTable
    ''' <summary>
    ''' Assigned only during the first (non-postback) load. On postbacks it keeps the Integer
    ''' default of 0 when passed to gf_GetDataTable.
    ''' </summary>
    Dim fs_MaxRecords As Integer
    ''' <summary>
    ''' Set only by grdProjectJournal_SortCommand, and only for the current request. When it is
    ''' empty, the grid falls back to its default LastUpdated DESC order.
    ''' </summary>
    Dim sortField As String = String.Empty
    ''' <summary>
    ''' CBool of an absent ViewState entry gives False, so the first click on a column sorts
    ''' ascending and flips this to True. The next click on any column then sorts descending, and so
    ''' on.
    ''' </summary>
    Private Property bToggle As Boolean 'Toggle variable so when user clicks twice on same link, it will toggle with asc and desc
        Get
            Return CBool(ViewState("bToggle"))
        End Get
        Set(value As Boolean)
            ViewState("bToggle") = value
        End Set
    End Property
    ''' <summary>
    ''' True while the single-note panel is creating a note rather than editing a grid row. The save
    ''' handlers read it to choose between insert and update.
    ''' </summary>
    Private Property fb_isNew As Boolean
        Get
            Return CBool(ViewState("fb_isNew"))
        End Get
        Set(value As Boolean)
            ViewState("fb_isNew") = value
        End Set
    End Property
    ''' <summary>
    ''' Becomes True once the panel's note exists in the database, either loaded by fp_open_reader
    ''' or inserted by fp_SaveRecord. A later panel save then updates that note instead of inserting
    ''' a second one.
    ''' </summary>
    Private Property fb_isNewUpdate As Boolean
        Get
            Return CBool(ViewState("fb_isNewUpdate"))
        End Get
        Set(value As Boolean)
            ViewState("fb_isNewUpdate") = value
        End Set
    End Property
    Dim ls_tempdatefrom As String
    Dim ls_tempdateto As String
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' The checks run in order (session, product flavor, screen permission). Each failing check
    ''' ends the response with Response.End, so nothing below it runs for that request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ls_LinkID As String
        Dim ls_ProjectID As String
        Dim lsErrorMessage As String


        'Put user code to initialize the page here
        If Session("ID") <> Session.SessionID Then
            ' A stored session ID that differs from the live one is treated as a timed-out
            ' session.
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        'Allowed only for Mainstream Users
        If TimeLockRegLic.gs_ProdFlavorFullName <> "Enterprise" AndAlso Session("Mode") <> "HOST" Then
            ' The page is refused unless the full product flavor name matches the required value
            ' or the session runs in HOST mode. In that case the response ends with no message
            ' written.
            Me.MaintainScrollPositionOnPostBack = False
            Response.End()
        End If
        'End of above//

        If Session("MainSecurity_PROJECTJOURNAL") = False Then
            ' A False screen permission flag in session stops the page and writes the standard
            ' permission message.
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        'Change the project label as per user's set label name
        Page.Title = CStr(Session("gs_Project_CusLabels_0")) & " Notes"


        ' Register global variable. This will be used in javascript 
        ' function to find appropiate HTML elements in DOM
        gp_AddGlobalClientVar(Page)
        ' One-time setup. Permissions are loaded into ViewState before fp_fillControls, because
        ' fp_fillControls reads them to enable the panel's save link.
        If Not Page.IsPostBack Then

            ' Must run before any grid binding, because fp_PopulateProjectJournalGrid takes its
            ' page size from ddRows.SelectedValue.
            gp_FillNumofGridRowsDropdown(ddRows)


            'Fill up all the combo boxes with Values
            fp_FillDDJournal()

            ' history
            fp_GetProjectJournalSecurity(Session("gs_UserID").ToString)
            ' Sets the session flag giProject_SkipEmployeeControl. fp_FillProjectID reads that
            ' flag when it builds the project query, so this call has to come first.
            fp_GetProjectSecurity(Session("gs_UserID").ToString)
            fp_ImplementProjectJournalSecurity()
            'END: history

            ' Set Custom Labels
            fp_SetCustomLabels()

            ' Reads the MAX_RECORDS setting, with the session MaximumRecords value as the
            ' fallback. The result becomes the record cap for the first grid fetch.
            fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", CStr(Session("MaximumRecords")), False, "")

            ' A project ID in the query string wins over the session hand-off value. The session
            ' value is cleared after it is copied, so it fills the box only once.
            If Request.QueryString.Item("jProjectID") IsNot Nothing Then
                txtProjectID.Text = Server.HtmlDecode(Request.QueryString.Item("jProjectID"))
            ElseIf Not IsNothing(Session("IR_ProjectIDPassedToJournal")) Then
                txtProjectID.Text = Session("IR_ProjectIDPassedToJournal")
                Session("IR_ProjectIDPassedToJournal") = Nothing
            End If


            ' Popup mode. The grid panel is hidden and the note panel takes its place at the same
            ' position. fb_isNew is set from pOperation first, because for JType 2 fp_fillControls
            ' skips loading an existing note when fb_isNew is True. For example,
            ' JType=2&pOperation=New opens an empty type 2 note for jLinkID.
            If Request.QueryString.Item("JType") IsNot Nothing Then
                fb_isNew = (Request.QueryString.Item("pOperation") = "New")
                pnlProjJournal1.Visible = False
                pnlNewProjJoornal.Visible = True
                pnlNewProjJoornal.Style.Item("left") = pnlProjJournal1.Style.Item("left")
                pnlNewProjJoornal.Style.Item("top") = pnlProjJournal1.Style.Item("top")
                fp_fillControls(Server.HtmlDecode(Request.QueryString.Item("jProjectID") & ""), Session("gs_UserID").ToString & "", Request.QueryString.Item("jLinkID") & "", Request.QueryString.Item("JType") & "")
            Else
                ' Grid mode. Fills the session project list used by the client auto-search, then
                ' binds the grid at the current page index, which is 0 on a first load.
                fp_FillProjectID()
                fp_FillProjectID()
                fp_PopulateProjectJournalGrid(grdProjectJournal.CurrentPageIndex)

            End If

            'Display New Note on first note
            If Request.QueryString.Item("pOperation") IsNot Nothing Then

                ' Runs after fp_fillControls, so a New operation always ends in insert mode with
                ' an empty note box. This holds even when the lookup had found a record and set
                ' fb_isNewUpdate.
                If Request.QueryString.Item("pOperation") = "New" Then
                    fb_isNew = True
                    fb_isNewUpdate = False
                    txtNewJournalNote.Text = ""

                End If

            End If

            ' A double click posts back with lstReporttypes as the event target and the selected
            ' value as the argument.
            lstReporttypes.Attributes.Add("ondblclick", "__doPostBack('lstReporttypes',this.value);")


            'Disable Delete And Save button till user makes a selection
            lnkDelete.Enabled = False

        Else
            If Request.Form(postEventSourceID).Equals("lstReporttypes") Then
            End If

        End If

        ' Computed on every request. It produces a client-side date pattern with a two-digit year.
        ' For example, the short pattern M/d/yyyy becomes m/d/yyyy after lowercasing and then
        ' m/d/yy.
        Dim dateFormat As String = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
        currentDateString.Value = dateFormat.Replace("yyyy", "yy")



    End Sub


    ' fp_FillDDJournal() fills the journal type combo box
    Private Sub fp_FillDDJournal()


        ' Binds the journal type dropdown to active types ordered by JType. Its item positions
        ' must line up with JType values, because fp_fillControls selects index JType minus one.
        Dim ldt As DataTable = Nothing, ldr As DataRow = Nothing
        ddJournalType.DataValueField = "JType"
        ddJournalType.DataTextField = "Description"
        ' The rows are addressed by position below, so at least ten active types must come back.
        ' Fewer rows would throw when the code indexes rows 6 to 9.
        ldt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), "Select Description, JType from ProjectJournaltype where isInActive=0 order by JType", 1, 10, Session("MaximumRecords"), True)

        ' Set JournalTypes of as per Collection Custom label
        ldt.Rows(6).Item("Description") = Session("TECustomLabel")
        ' Rows 6 to 9 (the seventh to tenth types in JType order) get the company's custom labels.
        ' grdProjectJournal_ItemDataBound applies the same renaming to the grid's type column by
        ' matching text instead.
        ldt.Rows(7).Item("Description") = Session("ELCustomLabel")
        ldt.Rows(8).Item("Description") = Session("VNDRCustonLabel") & " Bill"
        ldt.Rows(9).Item("Description") = Session("PurchaseOrder_CustomLabel")
        ddJournalType.DataSource = ldt
        ddJournalType.DataBind()

    End Sub

    ' Purpose : FillUpProjectID functionality : this function fills up the Project ID 
    ' text boxes and puts the java script for the multi list box according to the user's
    ' security against the project.
    Private Sub fp_FillProjectID()
        ' Builds the list of selectable projects and stores it in session for the client
        ' auto-complete. It also wires the search-window click on lstNewProjID.
        Dim ls_SQLString As String
        Dim ErrorMessage As String
        Dim ls_whereClause As String = ""
        Dim ldt As DataTable
        Try


            ' The provider decides the concatenation syntax. SQL uses + and coalesces a null name
            ' to an empty string; the other branch uses the ampersand operator.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_SQLString = "SELECT  ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
            Else
                ls_SQLString = "SELECT ProjectID, ProjectID & "" |. "" & ProjectName  as ID "
            End If


            ls_SQLString &= " FROM Project "

            ' The employee-control join limits projects to those assigned to the user. It is
            ' applied only when the skip flag is False, security is on and the user is not
            ' SUPERVISOR.
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
                              And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ls_SQLString += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                ls_SQLString &= " ON Project.ProjectID = EC.ControlID "
            End If

            ' Projects whose status is Main or Inactive are always left out of the list.
            ls_SQLString &= " WHERE (( ProjectStatus <> 'Main') And (ProjectStatus <> 'Inactive')) "

            ' A per-user PROJ_FILTERS setting holds a ready-made IN list. A trailing comma is
            ' trimmed first, for example 'A','B', becomes 'A','B'. An empty setting adds no
            ' filter.
            ls_whereClause = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))

            'Delete , if it present at the end of string
            If ls_whereClause.EndsWith(",") Then
                ls_whereClause = ls_whereClause.Substring(0, ls_whereClause.Length - 1)
            End If

            If ls_whereClause <> "" Then
                ls_SQLString += " AND ProjectID IN(" & ls_whereClause & ") "
            End If


            ls_SQLString += " ORDER BY ProjectID;"

            'Add ClientClick of <Img> tag which will open Search Window
            lstNewProjID.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=1&reqtextbxName=txtProjID&flts=True" & "&SkipEmployeeControl=" & Session("giProject_SkipEmployeeControl") & "&ShowActiveClientsOnly=yes','divFullList','txtProjID');")

            ' The session key used here must match the key named by the GetItems calls that
            ' Page_PreRender attaches to txtProjectID and txtProjID. If the query fails, the
            ' handler logs the exception and the session entry is not replaced.
            ldt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), ls_SQLString, 1, 10, Session("MaximumRecords"), True)
            'The Datatable stored in Session and used in javascript for auto search functionality which is called in property on client side
            Session("NewCProjectJournalTableAjax") = ldt

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Chains each width from the previous control, so the panel, both inner panels and the note
    ''' box all end up 555 pixels wide.
    ''' </summary>
    Private Sub fp_AllignControls()
        pnlNewProjJoornal.Width = Unit.Pixel(555)
        Panel1.Width = pnlNewProjJoornal.Width
        panel2.Width = Panel1.Width
        txtNewJournalNote.Width = panel2.Width
        chkNewJournalActive.Style("left") = "490px"
    End Sub


    ''' <summary>
    ''' Selects today's month, day and year by value. Each dropdown must already contain those
    ''' values.
    ''' </summary>
    Private Sub fp_SetDateToToday(ByVal ddMM As DropDownList, ByVal ddDD As DropDownList, ByVal ddYY As DropDownList)
        ddMM.SelectedValue = Today.Month
        ddDD.SelectedValue = Today.Day
        ddYY.SelectedValue = Today.Year
    End Sub


    ''' <summary>
    ''' Popup-mode loader. It locks the project box and fills the employee box with the current
    ''' user. It then either loads the existing note for the link and type, or prepares a new note
    ''' dated today.
    ''' </summary>
    Private Sub fp_fillControls(ByVal ls_ProjectID As String, ByVal ls_EmployeeID As String, ByVal ls_linkID As String, ByVal Jtype As String)
        ' fp_New
        Dim li_index As Integer
        Dim ldt As DateTime
        Dim ls_SQlstring As String = String.Empty
        Dim ld_TransactionDate As Date

        ' JType must be numeric. This conversion is outside any Try, so a non-numeric value fails
        ' the whole page load.
        li_index = CInt(Jtype)
        txtProjID.Text = ls_ProjectID
        txtProjID.Enabled = False
        lstNewProjID.Enabled = False
        txtEmployee.Text = ls_EmployeeID
        ' Cleared before the lookup, so only a note actually found by fp_open_reader leaves an ID
        ' here for a later panel update.
        ViewState.Item("ls_JournalID") = ""
        ' Single quotes are doubled because the link ID is embedded directly in the query text.
        ls_linkID = ls_linkID.Replace("'", "''")
        ' Types 1, 3 and 5 to 9 always look for an existing note with this LinkID and type. Type 2
        ' looks only when not opened as New. Type 4 never looks and always starts a fresh note
        ' dated today.
        Select Case li_index

            Case 1
                ls_SQlstring = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                ls_SQlstring = ls_SQlstring & " AND jTYPE=1"
                fp_open_reader(ls_SQlstring)

            Case 2
                ls_SQlstring = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                ls_SQlstring = ls_SQlstring & " AND jTYPE=2"
                If Not fb_isNew Then
                    fp_open_reader(ls_SQlstring)
                End If

            Case 3
                ls_SQlstring = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                ls_SQlstring = ls_SQlstring & " AND jTYPE=3"
                fp_open_reader(ls_SQlstring)

            Case 4 'Project Journal (Master Journal)
                fb_isNewUpdate = False
                txtJournalDate.Text = Today

                fb_isNew = True
                fb_isNewUpdate = False
            Case 5
                ls_SQlstring = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                ls_SQlstring = ls_SQlstring & " AND jTYPE=5"
                fp_open_reader(ls_SQlstring)
            Case 6
                ls_SQlstring = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                ls_SQlstring = ls_SQlstring & " AND jTYPE=6"
                fp_open_reader(ls_SQlstring)
            Case 7
                ls_SQlstring = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                ls_SQlstring = ls_SQlstring & " AND jTYPE=7"
                fp_open_reader(ls_SQlstring)

            Case 8
                ls_SQlstring = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                ls_SQlstring = ls_SQlstring & " AND jTYPE=8"
                fp_open_reader(ls_SQlstring)
            Case 9
                ls_SQlstring = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                ls_SQlstring = ls_SQlstring & " AND jTYPE=9"
                fp_open_reader(ls_SQlstring)

        End Select
        ' The dropdown position relies on types being listed in JType order without gaps. For
        ' example, JType 2 selects index 1.
        ddJournalType.SelectedIndex = li_index - 1
        ddJournalType.Enabled = False


        ' When a record was found, the panel save needs update permission. Otherwise it needs
        ' add-new permission.
        If fb_isNewUpdate = True Then
            lnkNewJournalSave.Enabled = CType(ViewState.Item("AllowUpdate_ProjectJournal"), Boolean)
        Else
            lnkNewJournalSave.Enabled = CType(ViewState.Item("AllowAddNew_ProjectJournal"), Boolean)
        End If


    End Sub

    ' Purpose : fp_open_reader : this functino opens the reader and reads all values.
    Private Sub fp_open_reader(ByVal strsql As String)

        ' Reads only the first row returned. If a row exists, it fills the panel and switches to
        ' update mode. If none exists, it switches to insert mode dated today.
        Dim rdoJournal As IDataReader = Nothing
        Try

            rdoJournal = gf_ExecuteReader(strsql, Session("cnGlobal"))
            If rdoJournal.Read Then
                ' Non-empty notes are stored as RTF and converted to plain text for the box. A
                ' null or empty value gives an empty box.
                txtNewJournalNote.Text = IIf(rdoJournal("Notes") & "" = "", "", CRTF2Text(rdoJournal("Notes") & ""))
                ' Status is parsed as an integer and then assigned to a Boolean, so any non-zero
                ' value checks the box.
                chkNewJournalActive.Checked = Integer.Parse(rdoJournal("Status") & "")
                ' A null JDate becomes an empty string here, and converting that to DateTime
                ' throws. The exception is passed to gp_ExceptionHandler, leaving the fields set
                ' up to that point.
                Dim dt As DateTime = rdoJournal("JDate") & ""
                txtJournalDate.Text = dt

                ' Two keys hold the same ID. ls_JournalID is used by the panel update's WHERE
                ' clause in fp_SaveRecord; fo_NewlyAddedUpdatedID is used by fp_AttachFileNew to
                ' link files.
                ViewState.Item("ls_JournalID") = rdoJournal("JournalID").ToString()
                ViewState("fo_NewlyAddedUpdatedID") = rdoJournal("JournalID").ToString
                lnkNewLinkFile.Enabled = True

                fb_isNewUpdate = True
            Else
                fb_isNewUpdate = False
                txtJournalDate.Text = Today
                fb_isNew = True
                fb_isNewUpdate = False
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' Runs after both success and failure, so the reader is always closed.
            gp_CloseReader(rdoJournal)
        End Try

    End Sub

    'Purpose : PROJECT JOURNAL : PLEASE NOTE THAT THIS FUNCTIONALITY IS ONLY AVAILABLE FOR ENTERPRISE AND NOWHERE ELSE. UNLESS YOU ARE CHAGNING THIS FUNCTIONALITY
    '          FOR THE TIMELOCK CLASS: PLEASE DO NOT DO THAT. THIS METHOD ACCORDING TO TYPES SET THE SECURITY VALUES AND HIDES AND UNHIDES THE CONTROLS.
    '          IT DOESNOT HANDLE THE HIDING OF GRID COLUMNS AND DOES NOT HIDE THE LINKS TO ADD OR EDIT DATA. IT IS PURELY MEANT FOR MODIFYING THE
    '          AVAILABLE FIELDS IN THE TABS ITEMS SUCH AS SAVE,ADD NEW, DELETE ETC. THIS METHOD IS CALLED AT THE BAGING OF PAGE AND AT EVERY 
    '          EVENT SUCH AS TAB CLICK AFTER EVERY POSTBACK.
    '          It holds the values of every type of permission of user and keeps on changing with the user interaction
    Private Sub fp_GetProjectJournalSecurity(ByVal UID As String)
        ' Permissions default to allowed, and they stay that way when security is off or the user
        ' is SUPERVISOR. Otherwise they come from a pipe-separated flag string for security module
        ' 42. Slot 0 is use, 1 update, 2 delete, 3 print and 4 add new.
        Dim li_index As Short
        Dim li_LoopCount As Short
        Dim ls_String As String
        Dim lb_LastCharSetFlag As Short
        Dim lb_Access(5) As Byte 'Array of Bytes .. total 6 bytes whoch equas to number of types of operation that can be performed on the web screen
        ' 1. Update, 2.Delete, 3.Print, 4.AddNew, 5.Modify.

        Try

            'Initialise the variales of bytes array to 1
            ViewState.Item("AllowToUse_ProjectJournal") = True
            ViewState.Item("AllowUpdate_ProjectJournal") = True
            ViewState.Item("AllowDelete_ProjectJournal") = True
            ViewState.Item("AllowAddNew_ProjectJournal") = True
            ViewState.Item("AllowPrint_ProjectJournal") = True


            For li_LoopCount = 0 To lb_Access.Length - 1 ' Stores the value of 1 in the positions in lb_Access array
                lb_Access(li_LoopCount) = CByte("1")
            Next

            'let do the work if the security is turned on and it is not supervisor
            If Session("gb_SecurityOn") = True And UID.ToUpper <> "SUPERVISOR" Then
                ls_String = gf_GetSecuritySettings(42, UID, Session("cnGlobal"), True, False)

                ' One Replace pass skips overlapping matches, so adjacent empty slots need
                ' repeated passes. For example, "|||" becomes "|1||" after one pass and "|1|1|"
                ' after two. Every empty slot ends up counting as allowed.
                ls_String = ls_String.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                'if the first charater is "|", trim it off
                If Left(ls_String, 1) = "|" Then
                    ' Mid drops both the first and last characters. For example, "|0|1|1|" becomes
                    ' "0|1|1".
                    ls_String = Mid(ls_String, 2, ls_String.Length - 2)
                End If

                ' Steps over every second character, so each flag is read as a single digit. For
                ' "0|1|1", positions 0, 2 and 4 give slots 0=0, 1=1 and 2=1. A position past slot
                ' 5 throws inside the empty Catch and is ignored.
                For li_index = 0 To Len(Trim(ls_String)) - 1 Step 2

                    Try
                        ' Slot values are reset to 1 first, so a non-digit character that fails
                        ' CByte below leaves that permission allowed.
                        lb_Access(lb_LastCharSetFlag) = CByte("1")
                    Catch
                    End Try
                    Try
                        lb_Access(lb_LastCharSetFlag) = CByte(ls_String.Substring(li_index, 1)) 'It get the one character from the ls_String and stores in the char variable lb_Access.
                    Catch
                    End Try
                    lb_LastCharSetFlag = lb_LastCharSetFlag + 1
                Next

                ' OtherWise data in the variable ls_String will be 1|1| whioch will mark all the
                ' vlaues of the byte array variable to one(1) before going in this for loop
                ' and at the end this loop will make a value of the byte array element to zero(0)
                ' automatically

                If lb_Access(0) = 0 Then
                    ' Denying slot 0 blocks the whole screen. The response ends with the
                    ' permission message just below.
                    ViewState.Item("AllowToUse_ProjectJournal") = False
                End If

                If ViewState.Item("AllowToUse_ProjectJournal") = False Then
                    Me.MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If

                ' Slot 1 controls update and slot 2 controls delete. Slot 4 controls add new and
                ' slot 3 controls print, so the checks below do not run in slot order.
                If lb_Access(1) = 0 Then
                    ViewState.Item("AllowUpdate_ProjectJournal") = False
                End If

                If lb_Access(2) = 0 Then
                    ViewState.Item("AllowDelete_ProjectJournal") = False
                End If

                If lb_Access(4) = 0 Then
                    ViewState.Item("AllowAddNew_ProjectJournal") = False
                End If

                If lb_Access(3) = 0 Then
                    ViewState.Item("AllowPrint_ProjectJournal") = False
                End If

            End If
        Catch ex As Exception
            ' Any failure while reading or parsing the security string denies every permission.
            ViewState.Item("AllowToUse_ProjectJournal") = False
            ViewState.Item("AllowUpdate_ProjectJournal") = False
            ViewState.Item("AllowDelete_ProjectJournal") = False
            ViewState.Item("AllowAddNew_ProjectJournal") = False
            ViewState.Item("AllowPrint_ProjectJournal") = False
        End Try

    End Sub

    'Purpose: This method implements the bytes permission set in the above method and sets the controls accordingly.
    Private Sub fp_ImplementProjectJournalSecurity()

        ' Applies the stored permissions to the new and save links only. Grid columns and other
        ' controls are left as they are.
        Try


            'On page laod set properties of link Buttons according to Authorization
            lnkNew.Enabled = CType(ViewState.Item("AllowAddNew_ProjectJournal"), Boolean)
            lnkSave.Enabled = CType(ViewState.Item("AllowUpdate_ProjectJournal"), Boolean)

            lnkNewJournalSave.Enabled = CType(ViewState.Item("AllowAddNew_ProjectJournal"), Boolean)

        Catch
        End Try

    End Sub

    'Purpose : PROJECT JOURNAL : This method sets the lables accroding to the users set custom labels of the company profile table.
    Private Sub fp_SetCustomLabels()
        'Change the employee label as per user's set label name
        If CStr(Session("gs_Employee_CusLabels_0") & "") <> "" Then
            ' Both the grid's fifth column header and the employee label change only when a custom
            ' employee label exists. The project label is always rebuilt.
            grdProjectJournal.Columns.Item(4).HeaderText = CStr(Session("gs_Employee_CusLabels_0") & " ID:")
            lblEmployee.Text = CStr(Session("gs_Employee_CusLabels_0") & " ID:")
        End If

        'Change the project label as per user's set label name
        lblProjID.Text = CStr(Session("gs_Project_CusLabels_0") & " ID:")

    End Sub

    'Purpose: PROJECT JOURNAL : this method populates the grid
    Public Sub fp_PopulateProjectJournalGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal NotAllRows As Boolean = False)
        ' Binds one page of type 2 and 3 notes whose LinkID equals the session IR_InvNum, newest
        ' LastUpdated first. It also resets the edit box and disables the delete and save links
        ' until a row is selected. Passing 0, the default, returns to the first page.
        Dim ls_SQL As String = ""
        Dim dataView As DataView
        Dim totalCount As Integer

        Try
            If PageNumber = 0 Then
                grdProjectJournal.CurrentPageIndex = 0
            Else
                grdProjectJournal.CurrentPageIndex = PageNumber
            End If

            'Below line set page size according to selected value from drop down
            grdProjectJournal.PageSize = ddRows.SelectedValue
            'Total Count Purpose
            Dim str As String = ""
            ' The total count uses the same filter as the row query below, so the pager can see
            ' every matching note and not only the page that was fetched.
            str = "SELECT COUNT(*) FROM ProjectJournal "
            str &= "WHERE (jTYPE=2 OR jType=3) AND "
            str += "LinkID='" + Session("IR_InvNum") + "' "

            str &= ";"

            ' The scalar is read as a Double and then stored in an Integer.
            totalCount = gf_ExecuteQueryScalar(str, Session("cnGlobal"), "Double")

            ' VirtualItemCount is what the DataGrid uses to size its pager when custom paging is
            ' on.
            grdProjectJournal.VirtualItemCount = totalCount
            'End of code added to fix the problem of Max Records on web

            grdProjectJournal.Visible = True
            txtJournalNotes.Visible = True
            lblJournalNotes.Visible = True
            txtJournalNotes.Text = ""

            'Disable Delete And Save button till user makes a selection
            lnkDelete.Enabled = False
            ' Selection-dependent actions stay off until grdProjectJournal_SelectedIndexChanged
            ' enables them again.
            lnkSave.Enabled = False


            'show Notes for Invoice and Memo both 2,3
            ls_SQL = "SELECT JournalID, jDate, EmployeeID, Notes, jTYPE, LinkID, Status, ProjectID,HasLinkedFiles, LastUpdated FROM ProjectJournal "
            ls_SQL = ls_SQL & "WHERE (jTYPE=2 OR jType=3)" & " AND "
            ls_SQL += "LinkID='" + Session("IR_InvNum") + "' "

            ls_SQL = ls_SQL & " ORDER BY LastUpdated DESC;"


            If Page.IsPostBack = False Then
                ' The page number and ddRows page size are passed through, so only that slice of
                ' rows is requested. The final argument is True only on the first load.
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, PageNumber, ddRows.SelectedValue, fs_MaxRecords, True)
            Else
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, PageNumber, ddRows.SelectedValue, fs_MaxRecords, False)
            End If


            ' The DataView sort re-sorts the fetched page only. It does not change which rows were
            ' fetched.
            dataView = dt.DefaultView
            'By default we need to have this data sort in descending order of lastupdate date.
            dataView.Sort = "LastUpdated DESC"

            ' When a sort column was clicked in this request, its direction comes from bToggle,
            ' which is then flipped. For example, LastUpdated sorts ASC, the next click sorts
            ' DESC.
            If sortField <> "" Then
                dataView.Sort = ""

                If bToggle = True Then
                    dataView.Sort = sortField & " DESC "
                Else
                    dataView.Sort = sortField & " ASC "
                End If

                'Set Toggle variable so for each click event it will change direction of sorting
                bToggle = Not bToggle
            End If

            grdProjectJournal.DataSource = dataView
            grdProjectJournal.DataBind()

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally

            ls_SQL = Nothing
            totalCount = Nothing

        End Try

    End Sub

    ' Function when user click on page number
    Private Sub grdProjectJournal_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdProjectJournal.PageIndexChanged
        Try
            ' Rebinding with the new index fetches that page. Passing 0 resets to the first page.
            grdProjectJournal.CurrentPageIndex = e.NewPageIndex
            fp_PopulateProjectJournalGrid(grdProjectJournal.CurrentPageIndex)
            'if page number is more than one then unselect the index in page number > 1
            'We don't need to show hightlight bar for other pages
            grdProjectJournal.SelectedIndex = -1
        Catch
        End Try

    End Sub

    ' when user change Number of row from drop down
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Try
            ' fp_refresh rebinds from page 0 using the newly chosen page size and clears any
            ' selection.
            fp_refresh(CType(sender, DropDownList).ID.ToString)
        Catch
        End Try

    End Sub


    'Purpose: Sorting the grid with columns...
    Private Sub grdProjectJournal_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdProjectJournal.SortCommand
        Try
            ' The sort applies to the current page and lasts only for this request. Any later
            ' rebind returns to LastUpdated DESC.
            sortField = e.SortExpression
            fp_PopulateProjectJournalGrid(grdProjectJournal.CurrentPageIndex)
            'if page number is more than one then unselect the index in page number >1
            'We don't need to show hightlight bar for other pages
            grdProjectJournal.SelectedIndex = -1
        Catch ex As Exception
        End Try

    End Sub

    ' Purpose : PROJECT JOURNAL : after selection changes on the data grid the text box controls at the bottom 
    '           gets filled with the data which was avaialble in the grid depending on the selected index 
    '           and that controls also gets enabled and disabled acccording to the permissions on the project screen 
    '           per user
    Private Sub grdProjectJournal_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdProjectJournal.SelectedIndexChanged
        Dim lnt_LinkCnt As String
        Dim lnt_Journalid As Integer
        Try
            ' Enables actions according to the user's stored permissions and copies the selected
            ' row into the edit box. Cell 1 holds the JournalID and cell 2 holds the RTF notes; a
            ' cell rendered as &nbsp; is empty.
            lnkDelete.Enabled = CType(ViewState.Item("AllowDelete_ProjectJournal"), Boolean)
            lnkSave.Enabled = CType(ViewState.Item("AllowUpdate_ProjectJournal"), Boolean)
            lnkNew.Enabled = CType(ViewState.Item("AllowAddNew_ProjectJournal"), Boolean)

            txtJournalNotes.Text = IIf(grdProjectJournal.SelectedItem.Cells(2).Text.Trim = "&nbsp;", "", CRTF2Text(grdProjectJournal.SelectedItem.Cells(2).Text.Trim))
            chkEditJournalActive.Checked = CType(grdProjectJournal.SelectedItem.FindControl("chkActive"), CheckBox).Checked
            lnt_Journalid = 17 'fileLinking typecode
            ' The file count for this entry is shown as the link-file tooltip.
            lnt_LinkCnt = gf_GetLinkFilesCount(lnt_Journalid, grdProjectJournal.SelectedItem.Cells(1).Text, 0)
            lnkLinkFile.ToolTip = lnt_LinkCnt
            txtJournalNotes.Focus()
            ' Both flags go False, so a following save takes the update-selected-row path in
            ' fp_SaveRecord.
            fb_isNew = False
            fb_isNewUpdate = False
        Catch ex As Exception
        End Try

    End Sub


    ' Purpose : returns the index of the grid row whose ID column matches CliID
    Public Function fp_setSelectedIndex(ByVal grdpagesize As Integer, ByVal CliID As String) As Integer
        ' Compares cell 1 (JournalID) of rows 0 to grdpagesize-1 with CliID and returns the first
        ' matching index. A page size larger than the bound row count throws. With no match the
        ' function falls through and returns 0.
        Dim iCtr As Integer = 0

        Dim li_index As Integer
        For li_index = iCtr To grdpagesize - 1

            If CliID = grdProjectJournal.Items(li_index).Cells(1).Text Then
                Return li_index
            End If
        Next
    End Function

    ' Click new paragraph 
    Private Sub fp_ClickNew()
        ' Switches the inline view to the note panel. It prefills the project, the current user
        ' and today's date and sets the flags for an insert. Linking files stays disabled until a
        ' save produces an ID.
        Try
            pnlNewProjJoornal.Visible = True
            grdProjectJournal.Visible = False
            pnlProjJournal1.Visible = False
            pnlNewProjJoornal.Style.Item("left") = "8px"
            pnlNewProjJoornal.Style.Item("top") = "5px"
            lnkNewLinkFile.Enabled = False

            lnkSave.Enabled = CType(ViewState.Item("AllowAddNew_ProjectJournal"), Boolean)


            txtProjID.Text = txtProjectID.Text.Trim
            txtNewJournalNote.Text = ""
            txtProjID.Focus()
            txtEmployee.Text = Session("gs_UserID").ToString
            txtJournalDate.Text = Today

            fb_isNew = True
            fb_isNewUpdate = False

            lstReporttypes.Visible = False
        Catch ex As Exception
        End Try


    End Sub

    ' click new buton
    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click

        ' popup window to keep in sublayer
        Dim ls_LinkID As String = String.Empty

        ' Page_PreRender also gives this link a client onclick that returns the result of the
        ' overlay call. This server handler runs only when that script lets the postback happen.
        ' The popup opens this page with JType=2 and pOperation=New for the session's project and
        ' invoice.
        ls_LinkID = Session("IR_InvNum")
        Page.ClientScript.RegisterClientScriptBlock(GetType(CollectionInvoices), "Alert Message", "<script language=Javascript> var Nwnd= window.open('Collection_Journal.aspx?jProjectID=" & Server.UrlEncode(Session("IR_ProjectIDPassedToJournal") & "") & "&jLinkID=" & Server.UrlEncode(ls_LinkID) & "&JType=2&pOperation=New','ProjectJournal','status=0,top=200,left=50,toolbar=0,width=930,height=260,scrollbars=0,resizable=0');Nwnd.focus();</script>")
        txtNewJournalNote.Text = ""

    End Sub

    ' Private functino
    Private Sub fp_DeleteCP()
        Dim ls_ErrorMessage As String
        Dim ln_Ret As Short = 0

        Try
            ' Deletes by the selected row's JournalID in cell 1. A return of 0 counts as success,
            ' which rebinds from page 0 and clears the selection.
            ln_Ret = gf_DeleteRecord(grdProjectJournal.SelectedItem.Cells(1).Text, "JournalID", "ProjectJournal", CStr(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))

            If ln_Ret = 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Collection_Journal), "Alert Message", "<script language=Javascript>window.status='Data Deleted Successfully';</script>")
                fp_PopulateProjectJournalGrid()
                grdProjectJournal.SelectedIndex = -1

            End If

            'Write to event log file....
            WriteToEventLogFile(Session("gs_UserID").ToString, "Project Journal", "Delete", txtProjectID.Text)
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Collection_Journal), "Alert Message", "<script language=Javascript>window.status='Error Occurred while trying to delete  data';</script>")
        End Try

    End Sub

    ' Sub delete function
    Private Sub lnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        ' Does nothing without a selected row. When delete is allowed, the browser has already
        ' asked for confirmation through the script added in Page_PreRender.
        If grdProjectJournal.SelectedIndex = -1 Then
            Exit Sub

        Else
            fp_DeleteCP()

        End If
    End Sub

    ' Saves the journal note
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        ' Requires text in the grid edit box. With fb_isNew False, it updates the selected row and
        ' rebinds. With fb_isNew True, it updates the panel's note if one exists, or inserts one
        ' otherwise.
        Try

            If txtJournalNotes.Text.Trim = "" Then
                Alert.Show("Note is required field", String.Empty, False, String.Empty, Page.Title)
                Exit Sub
            End If

            If fb_isNew = False Then

                'To Update record
                If grdProjectJournal.SelectedIndex <> -1 Then
                    fp_SaveRecord(True)
                    grdProjectJournal.SelectedIndex = -1
                    fp_PopulateProjectJournalGrid()

                End If
            Else

                If fb_isNewUpdate = True Then

                    lnkSave.Enabled = CType(ViewState.Item("AllowUpdate_ProjectJournal"), Boolean)

                    fp_SaveRecord(True)

                Else
                    'To save record
                    fp_SaveRecord(False)

                End If

            End If

            'Set Messages for User
            Page.ClientScript.RegisterClientScriptBlock(GetType(Collection_Journal), "Alert Message", "<script language=Javascript>window.status='Data saved Successfully';</script>")
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Collection_Journal), "Alert Message", "<script language=Javascript>window.status='Error Occurred while trying to save data';</script>")
        End Try

    End Sub

    ' Purpose : funtion after refresh
    Private Sub fp_refresh(Optional ByVal target As String = "")
        ' Returns the page to grid mode on page 0 with nothing selected and the flags cleared. New
        ' stays gated by add-new permission and save stays off until a row is selected.
        Try


            fp_PopulateProjectJournalGrid()

            grdProjectJournal.SelectedIndex = -1
            pnlNewProjJoornal.Visible = False
            txtJournalNotes.Text = ""

            ' The initial top positions are restored only when the pnlInitialTop and grdInitialTop
            ' attributes have been set. Otherwise the current positions are kept.
            If Not String.IsNullOrEmpty(pnlBottom.Attributes.Item("pnlInitialTop")) Then
                pnlBottom.Style.Item("top") = pnlBottom.Attributes.Item("pnlInitialTop")
            End If

            If Not String.IsNullOrEmpty(grdProjectJournal.Attributes.Item("grdInitialTop")) Then
                grdProjectJournal.Style.Item("top") = grdProjectJournal.Attributes.Item("grdInitialTop")
            End If

            lstReporttypes.Visible = False
            fb_isNew = False
            fb_isNewUpdate = False
            lnkNew.Enabled = CType(ViewState.Item("AllowAddNew_ProjectJournal"), Boolean)
            lnkSave.Enabled = False

            lnkLinkFile.ToolTip = ""

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Collection_Journal), "Alert Message", "<script language=Javascript>window.status='Error Occurred!';</script>")
        End Try
    End Sub

    ' Purpose : Save clicked 
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' Applies the same validation and insert-or-update choice as cmdSave_Click.
        Try

            If txtJournalNotes.Text.Trim = "" Then
                Alert.Show("Note is required field", String.Empty, False, String.Empty, Page.Title)
                Exit Sub
            End If

            If fb_isNew = False Then

                'To Update record
                If grdProjectJournal.SelectedIndex <> -1 Then
                    fp_SaveRecord(True)
                    grdProjectJournal.SelectedIndex = -1
                    fp_PopulateProjectJournalGrid()

                End If
            Else

                If fb_isNewUpdate = True Then

                    lnkSave.Enabled = CType(ViewState.Item("AllowUpdate_ProjectJournal"), Boolean)

                    fp_SaveRecord(True)

                Else
                    'To save record
                    fp_SaveRecord(False)

                End If

            End If
            'Set Messages for User
            Page.ClientScript.RegisterClientScriptBlock(GetType(Collection_Journal), "Alert Message", "<script language=Javascript>window.status='Data saved Successfully';</script>")
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Collection_Journal), "Alert Message", "<script language=Javascript>window.status='Error Occurred while trying to save data';</script>")
        End Try
    End Sub

    ''' <summary>
    ''' PreRender runs on every request after the event handlers. The client attributes below are
    ''' therefore applied whatever postback happened.
    ''' </summary>
    Protected Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender

        ' Purpose : lnkNew ...
        If Request.QueryString.Item("JType") IsNot Nothing Then
            If Request.QueryString.Item("JType") = "2" Then
                ' In a JType 2 popup, closing asks the parent window to hide the overlay. The
                ' return value of that script decides whether the link also posts back.
                lnkNewJournalClose.Attributes.Add("onclick", "javascript:return parent.showHideoverlay('','false');")
            End If
        End If
        ' Opens the new-note popup through the grandparent window's overlay. It uses the same
        ' JType=2 and pOperation=New query as lnkNew_Click, with a path relative to the
        ' grandparent.
        lnkNew.Attributes.Add("onclick", "javascript:return parent.parent.showHideoverlay('Collection/Collection_Journal.aspx?jProjectID=" & Server.UrlEncode(Session("IR_ProjectIDPassedToJournal") & "") & "&jLinkID=" & Server.UrlEncode(Session("IR_InvNum") & "") & "&JType=2&pOperation=New','true');")

        If CBool(ViewState.Item("AllowDelete_ProjectJournal")) Then
            ' The confirmation is attached only when delete is permitted.
            lnkDelete.Attributes.Add("onclick", "Javascript:return confirm('Are you sure you want to delete this record?');")
        End If

        '' for multi select list change 
        txtProjectID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'NewCProjectJournalTableAjax',true)")
        ' Each keyup first clears any value containing '['. It then queries the session table
        ' stored by fp_FillProjectID under NewCProjectJournalTableAjax, and blur hides the match
        ' list.
        txtProjectID.Attributes.Add("autocomplete", "off")
        'to hide list on blur
        txtProjectID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjectID')")

        txtProjID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'NewCProjectJournalTableAjax',true)")
        txtProjID.Attributes.Add("autocomplete", "off")
        txtProjID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjID')")


        ' Focusing the project box posts back when the hidden field Hidden2 holds 1. That postback
        ' raises txtProjectID_TextChanged, which refreshes the grid.
        txtProjectID.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('txtProjectID','');")

        lnkNewJournalHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_project_journal.htm',false)")


        ' Both note boxes are cleaned on blur and filtered on each keypress by the client
        ' routines.
        txtJournalNotes.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtJournalNotes.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")

        txtNewJournalNote.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtNewJournalNote.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")

        'Purpose : Task#20121903
        lnkDelete.Visible = True

    End Sub

    ''' <summary>
    ''' Runs once per bound grid item. Header and footer items have no chkActive control, so they
    ''' skip the greying step.
    ''' </summary>
    Protected Sub grdProjectJournal_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdProjectJournal.ItemDataBound

        'Grey out inactive journal rows
        If CType(e.Item.FindControl("chkActive"), CheckBox) IsNot Nothing Then
            If CType(e.Item.FindControl("chkActive"), CheckBox).Checked = False Then
                ' Inactive notes are drawn with red, green and blue all at 128.
                e.Item.ForeColor = System.Drawing.Color.FromArgb(0, 128, 128, 128)

            End If
        End If

        ' Cell 5 shows the type description. Four default names are replaced with the same custom
        ' labels that fp_FillDDJournal applies to the dropdown.
        Select Case e.Item.Cells(5).Text.ToUpper
            Case "TIME ENTRY"
                e.Item.Cells(5).Text = CType(Session("TECustomLabel"), String)
            Case "EXPENSE LOG"
                e.Item.Cells(5).Text = CType(Session("ELCustomLabel"), String)
            Case "VENDOR BILL"
                e.Item.Cells(5).Text = CStr(Session("VNDRCustonLabel") & " Bill")
            Case "PURCHASE ORDER"
                e.Item.Cells(5).Text = CStr(Session("PurchaseOrder_CustomLabel"))
        End Select
    End Sub

    Protected Sub lnkNewJournalClose_Click(sender As Object, e As System.EventArgs) Handles lnkNewJournalClose.Click
        ' Inline mode goes back to the grid and rebinds page 0. Popup mode, marked by a JType
        ' query value, runs the client LogoutNavigator routine instead.
        If Request.QueryString.Item("JType") Is Nothing Then
            pnlNewProjJoornal.Visible = False
            grdProjectJournal.Visible = True
            pnlProjJournal1.Visible = True
            pnlProjJournal1.Style("left") = "8px"
            pnlProjJournal1.Style("top") = "5px"
            fp_PopulateProjectJournalGrid()
            lnkNew.Enabled = CType(ViewState.Item("AllowAddNew_ProjectJournal"), Boolean)
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Collection_Journal), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")

        End If
    End Sub
    'Save does two jobs
    'first> saves record
    'Second > updates the record

    Private Sub fp_SaveRecord(Optional ByVal lb_update As Boolean = False)
        ' Three paths. An update with fb_isNewUpdate False rewrites the selected grid row. An
        ' update with fb_isNewUpdate True rewrites the panel's note. A non-update inserts new
        ' notes. JET gets {guid {...}} keys and #dates#; other providers get quoted values.
        ' LastUpdated always holds the current time converted to UTC.
        Dim ls_sqlstring As String = String.Empty
        Dim rdoEmployee As IDataReader = Nothing
        Dim ls_JournalID As String = String.Empty
        Dim li_existingJournalID As String = String.Empty

        Dim ls_Channel As String = String.Empty
        Dim ldt1 As DateTime
        Dim ldt As String



        ' The jLinkID query value is the link for every path. It is empty in grid mode, and its
        ' quotes are doubled because it is embedded in SQL text.
        ls_Channel = String.Concat(Request.QueryString.Item("jLinkID") & "").Replace("'", "''")
        If txtJournalDate.Text = "" Then
            txtJournalDate.Text = Date.Today
        End If
        Try
            ' The date is rebuilt from its day, month and year through gf_ConvertDateToString. If
            ' the box text cannot be parsed as a date, today's short date string is used instead.
            ldt = gf_ConvertDateToString(CDate(txtJournalDate.Text).Day, CDate(txtJournalDate.Text).Month, CDate(txtJournalDate.Text).Year)
        Catch ex As Exception
            ldt = Now.ToShortDateString
        End Try


        Try

            If lb_update = True Then

                If fb_isNewUpdate = False Then
                    ' The selected row's JournalID (cell 1) identifies the note, and its text
                    ' comes from the grid edit box.
                    ls_JournalID = String.Concat(grdProjectJournal.SelectedItem.Cells(1).Text, "")

                    ls_sqlstring = String.Concat("UPDATE ProjectJournal SET Notes='", gf_CleanString(txtJournalNotes.Text), "',")

                    ls_sqlstring = String.Concat(ls_sqlstring, "Status=", CType(chkEditJournalActive.Checked, Integer))
                    'LastUpdated 
                    If CStr(Session("gs_DataProvider")).ToUpper = "JET" Then
                        ' The two branches differ only in literal syntax. A JET date is wrapped in
                        ' # and its key in {guid {...}}, while other providers quote both.
                        ls_sqlstring = String.Concat(ls_sqlstring, ", LastUpdated =#", MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "#")
                        ls_sqlstring = String.Concat(ls_sqlstring, " WHERE (JournalID = {guid {", ls_JournalID, "}})")
                    Else
                        ls_sqlstring = String.Concat(ls_sqlstring, ", LastUpdated ='", MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "'")
                        ls_sqlstring = String.Concat(ls_sqlstring, " WHERE (JournalID = '{", ls_JournalID, "}')")
                    End If

                    gf_ExecuteQuery(Session("cnGlobal"), ls_sqlstring)
                    ' Remembered so fp_AttachFileNew can link files to the note that was just
                    ' saved.
                    ViewState("fo_NewlyAddedUpdatedID") = ls_JournalID
                Else
                    ' The panel update rewrites the note text, project, type, status, JDate and
                    ' LastUpdated. This branch checks for SQL, so every non-SQL provider gets
                    ' #-delimited dates.
                    ls_sqlstring = String.Concat("UPDATE ProjectJournal Set Notes='", gf_CleanString(txtNewJournalNote.Text), "',")
                    ls_sqlstring = String.Concat(ls_sqlstring, " ProjectID='", txtProjID.Text.Trim.Replace("'", "''"), "', ")
                    ls_sqlstring = String.Concat(ls_sqlstring, " JType=", CInt(ddJournalType.SelectedValue), ", ")
                    ls_sqlstring = String.Concat(ls_sqlstring, "Status = ", CType(chkNewJournalActive.Checked, Integer))
                    'LastUpdated 
                    If CStr(Session("gs_DataProvider")).ToUpper = "SQL" Then
                        ls_sqlstring = String.Concat(ls_sqlstring, ",JDate='", MakeUSDATE(CDate(ldt), False), "'")
                        ls_sqlstring = String.Concat(ls_sqlstring, ", LastUpdated ='", MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "'")
                    Else
                        ls_sqlstring = String.Concat(ls_sqlstring, ",JDate=#", MakeUSDATE(CDate(ldt), False), "#")
                        ls_sqlstring = String.Concat(ls_sqlstring, ", LastUpdated =#", MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "#")
                    End If

                    ' Without a link value, the update targets the single JournalID kept in
                    ' ViewState and stops if none was stored. With a link value, it targets every
                    ' note with that LinkID and the selected type. For example, INV7 and type 2
                    ' gives WHERE LinkID='INV7' AND JType=2.
                    If ls_Channel.Trim = "" Then
                        If ViewState.Item("ls_JournalID") IsNot Nothing Then
                            If CStr(Session("gs_DataProvider")).ToUpper = "JET" Then
                                ls_sqlstring = String.Concat(ls_sqlstring, " WHERE JournalID = {guid {", ViewState.Item("ls_JournalID").ToString(), "}}")
                            Else
                                ls_sqlstring = String.Concat(ls_sqlstring, " WHERE JournalID = '{", ViewState.Item("ls_JournalID").ToString(), "}'")
                            End If

                        Else
                            Exit Sub
                        End If
                    Else
                        ls_sqlstring = String.Concat(ls_sqlstring, " WHERE  LinkID='", ls_Channel, "' AND JType=")
                        ls_sqlstring &= CInt(ddJournalType.SelectedValue).ToString()
                    End If

                    gf_ExecuteQuery(Session("cnGlobal"), ls_sqlstring)

                    ViewState("fo_NewlyAddedUpdatedID") = ViewState.Item("ls_JournalID").ToString()
                End If

                ' Write Event LOG as modified
                WriteToEventLogFile(Session("gs_UserID").ToString, "Project Journal", "Modify", txtProjectID.Text)

            Else

                ' A project is required before inserting. The message is shown through a
                ' client-side modal script.
                If txtProjID.Text.Trim = "" Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Collection_Journal), "AlertMsg", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter a " & Session("gs_Project_CusLabels_0") & " ID.')</script>")
                    Exit Sub
                End If

                ' The special project value JOINT INV inserts one note per ProjectID in
                ' TransactionTable rows for this invoice whose PAYID is null. For example, rows
                ' for projects A and B give two inserts with separate GUIDs.
                If txtProjID.Text.Trim.ToUpper = "JOINT INV" Then
                    ls_sqlstring = "SELECT ProjectID FROM TransactionTable WHERE TransactionInvNum='"
                    ls_sqlstring &= ls_Channel
                    ls_sqlstring &= "' AND (PAYID IS NULL)"

                    rdoEmployee = gf_ExecuteReader(ls_sqlstring, Session("cnGlobal"))

                    Do While rdoEmployee.Read

                        'To insert record
                        li_existingJournalID = Guid.NewGuid.ToString

                        ' The project box is overwritten on each row, so after the loop it shows
                        ' the last project inserted.
                        txtProjID.Text = CStr(rdoEmployee.Item("ProjectID") & "")

                        ' The VALUES pieces must stay in the column order JournalID, ProjectID,
                        ' JDate, EmployeeID, Notes, Status, JType, LinkID, LastUpdated. Each piece
                        ' ends with the opening quote or delimiter of the next value.
                        ls_sqlstring = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
                        ls_sqlstring &= "LinkID,LastUpdated) VALUES("

                        If CStr(Session("gs_DataProvider")).ToUpper = "JET" Then
                            'updating ticket id as guid 
                            ls_sqlstring = String.Concat(ls_sqlstring, " {guid {", li_existingJournalID, "}},'")

                        Else
                            ls_sqlstring = String.Concat(ls_sqlstring, " '{", li_existingJournalID, "}','")
                        End If


                        ls_sqlstring = String.Concat(ls_sqlstring, txtProjID.Text.Trim.Replace("'", "''"), "',")

                        'Journal date column
                        If CStr(Session("gs_DataProvider")).ToUpper = "SQL" Then
                            ls_sqlstring = String.Concat(ls_sqlstring, "'", MakeUSDATE(CDate(ldt), False), "','")
                        Else
                            ls_sqlstring = String.Concat(ls_sqlstring, "#", MakeUSDATE(CDate(ldt), False), "#,'")
                        End If


                        ls_sqlstring = String.Concat(ls_sqlstring, txtEmployee.Text.Trim.Replace("'", "''"), "','")
                        ls_sqlstring = String.Concat(ls_sqlstring, gf_CleanString(txtNewJournalNote.Text), "',")
                        ls_sqlstring = String.Concat(ls_sqlstring, CType(chkNewJournalActive.Checked, Integer), ",")
                        ls_sqlstring = String.Concat(ls_sqlstring, CInt(ddJournalType.SelectedValue), ",'")
                        ls_sqlstring = String.Concat(ls_sqlstring, ls_Channel, "',")


                        'Update LastUpdated column
                        If CStr(Session("gs_DataProvider")).ToUpper = "SQL" Then
                            ls_sqlstring = String.Concat(ls_sqlstring, "'", MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "')")
                        Else
                            ls_sqlstring = String.Concat(ls_sqlstring, "#", MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "#)")
                        End If

                        gf_ExecuteQuery(Session("cnGlobal"), ls_sqlstring)

                    Loop

                    ' A multi-project insert leaves no single ID to remember. The next panel
                    ' update therefore relies on the LinkID path or stops.
                    ViewState("ls_JournalID") = ""
                Else
                    'To insert record
                    li_existingJournalID = Guid.NewGuid.ToString

                    ' A single insert gets a fresh GUID. That GUID is then remembered both for
                    ' file linking and for the next panel update.
                    ls_sqlstring = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
                    ls_sqlstring &= "LinkID,LastUpdated) VALUES("


                    If CStr(Session("gs_DataProvider")).ToUpper = "JET" Then
                        'updating ticket id as guid 
                        ls_sqlstring = String.Concat(ls_sqlstring, " {guid {", li_existingJournalID, "}},'")

                    Else
                        ls_sqlstring = String.Concat(ls_sqlstring, " '{", li_existingJournalID, "}','")
                    End If

                    ls_sqlstring = String.Concat(ls_sqlstring, txtProjID.Text.Trim.Replace("'", "''"), "',")

                    'Journal date column
                    If CStr(Session("gs_DataProvider")).ToUpper = "SQL" Then
                        ls_sqlstring = String.Concat(ls_sqlstring, "'", MakeUSDATE(CDate(ldt), False), "','")
                    Else
                        ls_sqlstring = String.Concat(ls_sqlstring, "#", MakeUSDATE(CDate(ldt), False), "#,'")
                    End If


                    ls_sqlstring = String.Concat(ls_sqlstring, txtEmployee.Text.Trim.Replace("'", "''"), "','")
                    ls_sqlstring = String.Concat(ls_sqlstring, gf_CleanString(txtNewJournalNote.Text), "',")
                    ls_sqlstring = String.Concat(ls_sqlstring, CType(chkNewJournalActive.Checked, Integer), ",")
                    ls_sqlstring = String.Concat(ls_sqlstring, CInt(ddJournalType.SelectedValue), ",'")
                    ls_sqlstring = String.Concat(ls_sqlstring, ls_Channel, "',")

                    'Update LastUpdated column
                    If CStr(Session("gs_DataProvider")).ToUpper = "SQL" Then
                        ls_sqlstring = String.Concat(ls_sqlstring, "'", MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "')")
                    Else
                        ls_sqlstring = String.Concat(ls_sqlstring, "#", MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "#)")
                    End If

                    gf_ExecuteQuery(Session("cnGlobal"), ls_sqlstring)

                    'Write event log.... Database Saved New Record.....
                    WriteToEventLogFile(Session("gs_UserID").ToString, "Project Journal", "New", txtProjectID.Text)

                    ViewState("fo_NewlyAddedUpdatedID") = li_existingJournalID
                    ViewState("ls_JournalID") = li_existingJournalID
                End If
                ' After either insert path, the next panel save becomes an update instead of a
                ' second insert.
                fb_isNewUpdate = True
            End If
        Catch ex As Exception

            gp_ExceptionHandler(ex, False, "")
        Finally
            ' Closes the JOINT INV reader after both success and failure. This includes the early
            ' exit when no project was entered.
            gp_CloseReader(rdoEmployee)

        End Try

    End Sub

    ' purpose :Changed check box for the grid
    Protected Sub chkActiveJournals_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkActiveJournals.CheckedChanged
        ' Rebinds the grid from page 0 and clears the selection whenever the checkbox changes.
        fp_refresh(CType(sender, CheckBox).ID.ToString)
    End Sub

    ''' <summary>
    ''' Saves the single-note panel. It requires a project and note text, updates when the note
    ''' already exists and inserts otherwise. Linking files is enabled afterwards, since a save has
    ''' produced an ID.
    ''' </summary>
    Protected Sub lnkNewJournalSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNewJournalSave.Click
        Try

            If txtProjID.Text.Trim = "" Then
                Alert.Show("Please enter " & Session("gs_Project_CusLabels_0") & " ID.", String.Empty, False, String.Empty, Page.Title)
                Exit Sub
            End If

            If txtNewJournalNote.Text.Trim = "" Then

                Alert.Show("Note is required field", String.Empty, False, String.Empty, Page.Title)
                Exit Sub
            End If

            If fb_isNewUpdate = True Then
                'to update Record
                fp_SaveRecord(True)
            Else
                'To save record
                fp_SaveRecord(False)
            End If
            lnkNewLinkFile.Enabled = True
            'Set Messages for User
            Page.ClientScript.RegisterClientScriptBlock(GetType(Collection_Journal), "Alert Message", "<script language=Javascript>window.status='Data saved Successfully';</script>")
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Collection_Journal), "Alert Message", "<script language=Javascript>window.status='Error Occurred while trying to save data';</script>")
        End Try
    End Sub

    Protected Sub chkNewJournalActive_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkNewJournalActive.CheckedChanged
    End Sub

    Protected Sub txtProjectID_TextChanged(sender As Object, e As System.EventArgs) Handles txtProjectID.TextChanged
        ' The project box's value changed, so the grid is rebound from page 0 and focus goes back
        ' to the box.
        fp_refresh()
        txtProjectID.Focus()
    End Sub

    Protected Sub ddJournalType_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ddJournalType.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Runs the same reset as the other refresh triggers.
    ''' </summary>
    Protected Sub lnkRefresh_Click(sender As Object, e As System.EventArgs) Handles lnkRefresh.Click
        fp_refresh(CType(sender, LinkButton).ID.ToString)
    End Sub

    ' Purpose : sets whether the employee control filter is skipped when listing projects
    Private Sub fp_GetProjectSecurity(ByVal UID As String)

        ' Starts as True, meaning projects are not filtered by employee assignment. It changes
        ' only when security is on and the user is not SUPERVISOR. BAS and LITE flavors then keep
        ' True, and every other flavor reads setting 14 of the Project security module.
        Session("giProject_SkipEmployeeControl") = True
        Try
            If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                    Session("giProject_SkipEmployeeControl") = True
                Else
                    Session("giProject_SkipEmployeeControl") = gf_GetSingleSecuritySetting(SecurityModuleID.Project, 14)
                End If
            End If
        Catch ex As Exception
            ' A failure is re-raised only when security is on. With security off, the True default
            ' stands.
            If Session("gb_SecurityOn") = True Then Throw
        End Try

    End Sub
    Protected Sub lnkLinkFile_Click(sender As Object, e As System.EventArgs) Handles lnkLinkFile.Click
        fp_AttachFile()
    End Sub


    Private Sub fp_AttachFile()
        ' Needs a selected grid row. It opens the attachment window for that row's JournalID,
        ' escaped for the URL, with type code 17 and window options taken from session.
        If grdProjectJournal.SelectedIndex <> -1 Then


            Dim lnt_jid As String = String.Empty
            lnt_jid = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & System.Uri.EscapeDataString(grdProjectJournal.SelectedItem.Cells(1).Text)
            lnt_jid += "&Type=" & 17 & "'" ' file linking type code

            ' The script is registered only when the page's ID property is not empty.
            If ID <> "" Then
                ClientScript.RegisterClientScriptBlock(GetType(Collection_Journal), "MyWin", lnt_jid + ",'FileAttach'," & Session("FileLinkingWindowsOpenParams") & ");Wnd.focus()</script>")
            End If
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Collection_Journal), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Please select an entry prior to linking file.'); </script>")
        End If

    End Sub

    Private Sub fp_AttachFileNew()
        ' Uses the ID saved by fp_open_reader or fp_SaveRecord. An empty string compares equal to
        ' Nothing in this late-bound test, so an empty ID also shows the save-first alert.
        If ViewState("fo_NewlyAddedUpdatedID") <> Nothing Then

            Dim lnt_jid As String = String.Empty
            lnt_jid = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & System.Uri.EscapeDataString(ViewState("fo_NewlyAddedUpdatedID") & "")
            lnt_jid += "&Type=" & 17 & "'" ' file linking type code

            If ID <> "" Then
                ClientScript.RegisterClientScriptBlock(GetType(Collection_Journal), "MyWin", lnt_jid + ",'FileAttach'," & Session("FileLinkingWindowsOpenParams") & ");Wnd.focus()</script>")
            End If

        Else
            Alert.Show("Please save the note prior to linking files", String.Empty, False, String.Empty, Page.Title)
        End If

    End Sub

    Protected Sub lnkNewLinkFile_Click(sender As Object, e As System.EventArgs) Handles lnkNewLinkFile.Click
        fp_AttachFileNew()
    End Sub

    Protected Sub txtProjID_TextChanged(sender As Object, e As System.EventArgs) Handles txtProjID.TextChanged
        ' Keeps focus in the panel's project box after its change posts back.
        txtProjID.Focus()
    End Sub
End Class
