Imports System.Data.OleDb
Imports System.IO
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web
Imports System.Web.HttpContext

Partial Public Class FileAttach_FileAttach
  Inherits System.Web.UI.Page

#Region "Page Variables"
  ''' <summary>
  ''' Backing table for the grid. A new one is created with each page instance, so
  ''' fp_DefineGridDataTable must add its columns exactly once per request. Adding a column name
  ''' that already exists would throw.
  ''' </summary>
  Dim dtNew As New DataTable
#End Region
#Region "Page Load"
  ''' <summary>
  ''' Every request first passes the security gate. On the first load the page then does one of two
  ''' things: if an FID is present it streams that stored file, otherwise it loads the attachment
  ''' list for the Type/ID record. On postback it only reloads when the posted event source is the
  ''' refresh command.
  ''' </summary>
  Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    ' ****************************************************************
    ' Check for Security Settings.
    ' ****************************************************************
    If Session("MainSecurity_FileAttach") = False Then
      ' Response.End stops the request here, so no code below runs for a user without this session
      ' flag.
      Me.MaintainScrollPositionOnPostBack = False
      Response.Write(gs_SecurityPermissionMessage)
      Response.End()
    End If

    fp_SetControlAttributes()

    ' Security flags are read into Session only on the first load. Later postbacks reuse them, for
    ' example in RowDataBound.
    If Not Page.IsPostBack Then
      fp_getUserSecurity()
      fp_ImplementSecurities()

      ' Appending "" turns a missing FID into an empty string. A non-empty FID switches the page
      ' into download mode and hides the list controls.
      If (Request("FID") & "") <> "" Then

        'View stored file here
        Dim Context As HttpContext = HttpContext.Current
        Dim strSQL As String
        Dim strFileName As String
        Dim strFilePath As String
        Dim gidLinkedFileID As Guid

        'Set Controls
        pnlTB.Visible = False     'Attachments Toolbar
        gridFileAttach.Visible = False  'Attachments Grid

        'URL passes the guid for FileAttachmentID
        'Compose the Query String retrieve Image to view below
        Guid.TryParse(Request("FID"), gidLinkedFileID)
        ' Looks up the stored path of one LinkedFiles row by its ID.
        strSQL = "SELECT FileURL FROM LinkedFiles "

        ' The GUID literal syntax depends on the provider: SQL gets a quoted braced value, any
        ' other provider gets the {guid {...}} escape. The delete and update statements below use
        ' the same pattern.
        If Session("gs_DataProvider") = "SQL" Then
          strSQL &= "WHERE LinkedFileID = '{" & gidLinkedFileID.ToString & "}';"
        Else
          strSQL &= "WHERE LinkedFileID = {guid {" & gidLinkedFileID.ToString & "}};"
        End If

        strFileName = ""
        ' Without a connection in Session, strFileName stays "" and nothing is sent or shown.
        If Not CType(Session("cnGlobal"), OleDbConnection) Is Nothing Then
          strFileName = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
        End If

        If strFileName <> "" Then

          ' The stored path is used as-is while it exists. Otherwise only its last segment is kept
          ' and looked for under Session("LinkedFilePath"). For example, a missing "C:\Docs\a.pdf"
          ' becomes "a.pdf", and with LinkedFilePath "D:\Store" it is served from
          ' "D:\Store\a.pdf".
          If File.Exists(strFileName) = True Then
            strFilePath = strFileName
          Else

            strFileName = strFileName.Substring(strFileName.LastIndexOf("\") + 1)
            strFilePath = Session("LinkedFilePath")
            If strFilePath.EndsWith("\") = False Then
              strFilePath &= "\"
              ' The trailing backslash is written back to Session, so later downloads in this
              ' session skip the fix-up.
              Session("LinkedFilePath") = strFilePath
            End If
            strFilePath = Session("LinkedFilePath") & strFileName

          End If

          ' The content type comes from the path that is actually served, not from the stored
          ' value.
          Context.Response.ContentType = fp_GetContentType(strFilePath)

          If File.Exists(strFilePath) = True Then
            Context.Response.AppendHeader("content-disposition", "attachment; filename=" & strFileName)
            Response.WriteFile(strFilePath)
            Response.End()
          Else
            ' When the file is not found, the page renders normally and a client-side modal shows
            ' the message instead of a download.
            Page.ClientScript.RegisterClientScriptBlock(GetType(FileAttach_FileAttach), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('File Attachments','The web server cannot locate this file.'); </script>")

          End If

        End If
      Else
        ' List mode: the table columns must exist before fp_GetData fills rows.
        fp_DefineGridDataTable()

        'Set Viewstate data
        ViewState("EntryType") = Request("Type")
        ' Type and ID are kept in ViewState so postback handlers such as refresh, sort and delete
        ' can rebuild the query. The ID is unescaped once and stored in plain form.
        ViewState("LinkedRecordID") = Uri.UnescapeDataString(Request("ID").ToString)
        'Build the Dataset
        If IsNumeric(ViewState("EntryType")) Then
          fp_GetData(ViewState("EntryType"), ViewState("LinkedRecordID"))
        End If

        ' Repeated now that ViewState holds the ID and Type, so the upload and add-link popups
        ' point at this record.
        fp_SetControlAttributes()

        ' Delete for Expense Log and Timesheets based on these security settings
        ' 14 = Delete other user's expense entries; 13 = Delete other user's timesheets
        If ViewState("EntryType") = "1" OrElse ViewState("EntryType") = "2" Then
          Dim blnDeleteOthers As Boolean = False

          If ViewState("EntryType") = "1" Then
            blnDeleteOthers = gf_GetSingleSecuritySetting(SecurityModuleID.ExpenseLog, 14)
          Else
            blnDeleteOthers = gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 13)
          End If

          If (Request("Billed") & "").ToUpper = "P" And blnDeleteOthers = False Then
            gridFileAttach.Columns(10).Visible = False
            gridFileAttach.Columns(9).Visible = False
          End If
        End If

      End If

    Else

      ' Other postbacks do not reload here; their own handlers, such as delete, select, sort and
      ' the refresh link, call fp_Refresh themselves.
      If Request.Form(postEventSourceID).StartsWith("cmdRefresh_Click") Then
        fp_Refresh()
      End If

    End If

  End Sub
#End Region
#Region "Page Functions"
  ''' <summary>
  ''' Maps the text after the last dot, lower-cased, to a MIME type; unlisted extensions fall to
  ''' "text/plain". For example, "Report.XLSX" gives "xlsx", which maps to the Excel type.
  ''' </summary>
  Private Function fp_GetContentType(ByVal pFile As String) As String

    Dim ext As String
    ' With no dot, LastIndexOf returns -1, so the whole path is treated as the extension and
    ' normally falls to Case Else.
    ext = pFile.Substring(pFile.LastIndexOf(".") + 1)

    Dim ContentType As String
    Select Case ext.ToLower()

      ' Microsoft Excel
      Case "xls", "xlsx"
        ContentType = "application/vnd.ms-excel"
      ' Microsoft Word
      Case "doc", "docx"
        ContentType = "application/msword"
      ' Microsoft PowerPoint
      Case "ppt", "pptx"
        ContentType = "application/vnd.ms-powerpoint"
      ' Adobe Portable Document Format (PDF)
      Case "pdf"
        ContentType = "application/pdf"
      ' JPEG image
      Case "jpg", "jpeg"
        ContentType = "image/jpeg"
      ' Graphics Interchange Format (GIF) image
      Case "gif"
        ContentType = "image/gif"
      Case "ico"
        ContentType = "image/vnd.microsoft.icon"
      Case "zip"
        ContentType = "text/plain"
      Case "png"
        ContentType = "image/png"
      Case "bmp"
        ContentType = "image/x-xbitmap"
      Case "rtf"
        ContentType = "image/richtext"
      Case "htm", "html"
        ContentType = "image/html"
      Case "wav"
        ContentType = "audio/wav"
      Case "avi"
        ContentType = "video/avi"
      Case "mpeg", "mp3", "mp4"
        ContentType = "video/mpeg"
      Case "txt"
        ContentType = "text/html"
      Case "rpt"
        ContentType = "application/x-rpt"
      Case Else
        ContentType = "text/plain"
    End Select

    fp_GetContentType = ContentType

  End Function
  ''' <summary>
  ''' Typing LastUpdated as DateTime makes DefaultView sort it by date rather than as text.
  ''' EntryType and IsDirty are Int16.
  ''' </summary>
  Private Sub fp_DefineGridDataTable()

    With dtNew
      .Columns.Add("FileName")                          '0
      .Columns.Add("Location")                          '1
      .Columns.Add("Description")                       '2
      .Columns.Add("LastUpdated", _
          Type.GetType("System.DateTime"))              '3
      .Columns.Add("LinkedFileID")                      '4
      .Columns.Add("LinkedRecordID")                    '5
      .Columns.Add("EntryType", Type.GetType("System.Int16"))            '6
      .Columns.Add("FileURL")                           '7
      .Columns.Add("IsDirty", Type.GetType("System.Int16")) '8
    End With

  End Sub
  ''' <summary>
  ''' Copies the query rows into dtNew, deriving FileName and Location from FileURL. Any earlier
  ''' rows are cleared first, so a refresh replaces the list rather than appending to it.
  ''' </summary>
  Private Sub fp_BuildDataset(ByVal pdt As DataTable)

    'Build the dataset
    If Not dtNew Is Nothing Then
      If dtNew.Rows.Count > 0 Then
        dtNew.Clear()
      End If
    End If

    Dim i As Integer
    Dim pdr As DataRow
    Dim strFileURL As String
    Dim blnIsWebLink As Boolean

    For i = 0 To pdt.Rows.Count - 1
      strFileURL = ""
      pdr = dtNew.NewRow

      ' Each DBNull check leaves the matching dtNew column null rather than copying DBNull text.
      If IsDBNull(pdt.Rows(i)("Description")) = False Then
        pdr("Description") = pdt.Rows(i)("Description") & ""
      End If

      If IsDBNull(pdt.Rows(i)("LastUpdated")) = False Then
        pdr("LastUpdated") = pdt.Rows(i)("LastUpdated")
      End If

      If IsDBNull(pdt.Rows(i)("LinkedFileID")) = False Then
        pdr("LinkedFileID") = pdt.Rows(i)("LinkedFileID").ToString()
      End If

      If IsDBNull(pdt.Rows(i)("LinkedRecordID")) = False Then
        pdr("LinkedRecordID") = pdt.Rows(i)("LinkedRecordID") & ""
      End If

      ' EntryType is taken from ViewState, not from the source row, so every row gets the page's
      ' current type.
      pdr("EntryType") = ViewState("EntryType")

      If IsDBNull(pdt.Rows(i)("FileURL")) = False Then
        strFileURL = pdt.Rows(i)("FileURL") & ""
      End If

      blnIsWebLink = gf_IsWebLink(strFileURL)

      pdr("FileURL") = strFileURL

      ' For a local path, FileName is the text after the last backslash and Location the text
      ' before it. For example, "C:\Docs\a.pdf" gives FileName "a.pdf" and Location "C:\Docs". A
      ' path with no backslash, or one whose only backslash is at index 0, gets no Location.
      If strFileURL <> "" And blnIsWebLink = False Then
        pdr("FileName") = strFileURL.Substring(strFileURL.LastIndexOf("\") + 1)

        If strFileURL.LastIndexOf("\") > 0 Then
          pdr("Location") = strFileURL.Substring(0, strFileURL.LastIndexOf("\"))
        End If
      ElseIf strFileURL <> "" And blnIsWebLink = True Then
        ' For a web link, the description "Web File" is shown as "Linked via URL"; any other
        ' description doubles as the display name. Location holds the URL itself.
        If pdr("Description") = "Web File" Then
          pdr("FileName") = "Linked via URL"
        Else
          pdr("FileName") = pdr("Description")
        End If
        pdr("Location") = strFileURL
      End If

      ' Every freshly loaded row starts as not dirty.
      pdr("IsDirty") = 0

      dtNew.Rows.Add(pdr)
    Next

  End Sub
  ''' <summary>
  ''' Filters LinkedFiles by entry type and by the record ID, which gf_GetFileLinkedRecordIDFormat
  ''' formats per type. It fills dtNew through fp_BuildDataset and binds the grid sorted by
  ''' SortField and SortDirection, newest first by default.
  ''' </summary>
  Private Sub fp_GetData(ByVal pEntryType As Integer, Optional ByVal pLinkedRecordID As String = "", _
    Optional ByVal SortField As String = "LastUpdated", Optional ByVal SortDirection As String = "DESC")
    Dim sSQLCmd As String = "SELECT LinkedFileID, LinkedRecordID, EntryType, "
    sSQLCmd &= "FileURL, Description, LastUpdated "
    sSQLCmd &= "FROM LinkedFiles "

    sSQLCmd &= "WHERE (EntryType = " & pEntryType & ") "
    sSQLCmd &= "AND (LinkedRecordID = " & gf_GetFileLinkedRecordIDFormat(pEntryType, pLinkedRecordID) & ") "

    ' When reading others' attachments is denied, only rows whose EmployeeID equals the current
    ' user are returned.
    If Session("giLF_AllowReadOthers") = False Then
      sSQLCmd += " AND EmployeeID = '" & Session("gs_UserID") & "' "
    End If

    Dim pdt As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQLCmd, 1, 100, Session("MaximumRecords"), True)
    If Not pdt Is Nothing Then
      ' There are three outcomes. Rows found: the grid is shown and the warning hidden. An empty
      ' table: dtNew is emptied, the grid hidden and the hint shown. Nothing returned: the same as
      ' empty, but dtNew is cleared directly.
      If pdt.Rows.Count > 0 Then
        fp_BuildDataset(pdt)

        lblWarning.Style.Add("display", "none")
        lblWarning.Text = ""

        gridFileAttach.Visible = True

        Dim strCount As String = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM LinkedFiles WHERE EntryType=" & CType(10, Int32).ToString & " AND LinkedRecordID=" & gf_GetFileLinkedRecordIDFormat(pEntryType, pLinkedRecordID) & "", HttpContext.Current.Session("cnGlobal"))
        ' IsNumeric guards the CType, so an empty or non-numeric scalar result sets the flag to
        ' False instead of throwing.
        If IsNumeric(strCount) = True AndAlso CType(strCount, Int32) > 0 Then
          Session("HasLinkedFiles") = True
        Else
          Session("HasLinkedFiles") = False
        End If

      Else
        ' An empty result still goes through fp_BuildDataset so that dtNew is cleared before
        ' binding.
        fp_BuildDataset(pdt)

        lblWarning.Style.Add("display", "block")
        lblWarning.Text = "To add files or links, click on the 'Add File/Add Link' button. To view, click on the 'Refresh' button"

        gridFileAttach.Visible = False
      End If
    Else
      If Not dtNew Is Nothing Then
        If dtNew.Rows.Count > 0 Then
          dtNew.Clear()
        End If
      End If

      gridFileAttach.Visible = False

      lblWarning.Style.Add("display", "block")
      lblWarning.Text = "To add files or links, click on the 'Add File/Add Link' button. To view, click on the 'Refresh' button"
    End If

    ' Produces a sort string such as "LastUpdated DESC". SortField must name a dtNew column, which
    ' is why the grid's SortExpression values matter.
    dtNew.DefaultView.Sort = "" & SortField & " " & SortDirection
    gridFileAttach.DataSource = dtNew.DefaultView
    ' A bound column that is hidden during DataBind gets no cell text. Column 4 is therefore shown
    ' for the bind and hidden afterward, and its cells keep the text that RowDataBound,
    ' RowDeleting and SelectedIndexChanged read as the LinkedFileID.
    gridFileAttach.Columns(4).Visible = True                  'Set Filename Column to visible
    gridFileAttach.DataBind()
    gridFileAttach.Columns(4).Visible = False                 'Once its bound... set the Filename column as non-visible

  End Sub
  ''' <summary>
  ''' Runs once per row during DataBind. It enables column 9 by the session update right and points
  ''' the FileLink hyperlink either at a web URL or back to this page in download mode.
  ''' </summary>
  Protected Sub gridFileAttach_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles gridFileAttach.RowDataBound

    Const iCol_Filename As Int16 = 4
    Const iCol_FileURL As Int16 = 7

    If e.Row.RowType = DataControlRowType.DataRow Then
      Dim strLinkedFileID As String = e.Row.Cells(iCol_Filename).Text
      Dim strFileURL As String = e.Row.Cells(iCol_FileURL).Text

      e.Row.Cells(9).Enabled = CType(Session("giLF_AllowUpdate"), Boolean)

      If Not e.Row.FindControl("FileLink") Is Nothing Then
        'The Data Item is set to nothing when the data grid is being populated with data.
        'Once the dataset has been fully populated, the items for both these hyperlinks will be displayed
        'only if the cell is not empty.
        If e.Row.DataItem Is Nothing Then
          'Picture File      
          CType(e.Row.FindControl("FileLink"), HyperLink).NavigateUrl = "FileAttach.aspx?FID=" & Uri.EscapeDataString(strLinkedFileID)
        Else
          ' For a bound row, FileURL decides the target. A null or empty FileURL leaves
          ' NavigateUrl unset, so that row gets no working link.
          Dim drv As DataRowView = e.Row.DataItem

          'If Picture Link is null then Picture File hyperlink is used
          If IsDBNull(drv.Row("FileURL")) = False Then
            If drv.Row("FileURL") <> String.Empty Then
              'set url for web link or to view stored file
              If gf_IsWebLink(drv.Row("FileURL")) = True Then
                'URL
                'Set the NavigateUrl property for FileURL
                CType(e.Row.FindControl("FileLink"), HyperLink).NavigateUrl = drv.Row("FileURL")
              Else
                ' Stored files link to FileAttach.aspx?FID=..., which the download branch of
                ' Page_Load serves. The ID is escaped for the query string.
                CType(e.Row.FindControl("FileLink"), HyperLink).NavigateUrl = "FileAttach.aspx?FID=" & Uri.EscapeDataString(strLinkedFileID)
              End If
            End If
          End If
        End If
      End If

    End If

  End Sub
  ''' <summary>
  ''' Builds onclick scripts that open UploadFile.aspx in a fixed 465x225 popup, with the record ID
  ''' and Type URL-encoded. The add-link version also passes AddLink=True. The trailing "return
  ''' false" stops the link's own navigation or postback.
  ''' </summary>
  Private Sub fp_SetControlAttributes()
    Dim strURL As String

    strURL = "JavaScript:var Nwnd= window.open('UploadFile.aspx?ID=" & Server.UrlEncode(ViewState("LinkedRecordID")) & "&Type=" & Server.UrlEncode(ViewState("EntryType")) & "'"
    strURL = strURL & ",'FileUpload',"
    strURL = strURL & "'status=0,top=200,left=300,toolbar=0,scrollbars=0,resizable=0,width=465, "
    strURL = strURL & "height = 225 '); Nwnd.focus();return false;"
    lnkNew.Attributes.Add("onclick", strURL)
    lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Attachments.htm',false)")

    strURL = "JavaScript:var Nwnd= window.open('UploadFile.aspx?AddLink=True&ID=" & Server.UrlEncode(ViewState("LinkedRecordID")) & "&Type=" & Server.UrlEncode(ViewState("EntryType")) & "'"
    strURL = strURL & ",'Link File',"
    strURL = strURL & "'status=0,top=200,left=300,toolbar=0,scrollbars=0,resizable=0,width=465, "
    strURL = strURL & "height = 225 '); Nwnd.focus();return false;"
    lnkAddLink.Attributes.Add("onclick", strURL)
    lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Attachments.htm',false)")

  End Sub
  ''' <summary>
  ''' Deletes one LinkedFiles row using the ID text from column 4. If the grid held only this row
  ''' and gf_ExecuteQuery returned "1", the record's linked-files flag is updated through
  ''' gp_UpdateHasLinkedFiles. The delete is then logged and the grid rebuilt.
  ''' </summary>
  Protected Sub gridFileAttach_RowDeleting(ByVal sender As Object, ByVal e As GridViewDeleteEventArgs) Handles gridFileAttach.RowDeleting
    Dim strDeleteStatus As String
    Dim strLinkedFileID As String = ""
    Const iCol_Filename As Int16 = 4

    ' An empty cell, for example when column 4 did not render text, skips the delete, the log
    ' entry and the refresh entirely.
    strLinkedFileID = gridFileAttach.Rows(e.RowIndex).Cells(iCol_Filename).Text

    If strLinkedFileID <> "" Then
      'Delete the file selected 
      Dim strSQL As String = "DELETE FROM LinkedFiles "
      If Session("gs_DataProvider") = "SQL" Then
        strSQL += "WHERE LinkedFileID = '{" & strLinkedFileID & "}';"
      Else
        strSQL += "WHERE LinkedFileID = {guid {" & strLinkedFileID & "}};"
      End If

      strDeleteStatus = gf_ExecuteQuery(Session("CnGlobal"), strSQL)

      'Set the Has Linked File flags
      If gridFileAttach.Rows.Count = 1 And strDeleteStatus = "1" Then   'Its the last record in the grid
        Dim sLogType As Object
        sLogType = ViewState("EntryType")

        ' Each entry type selects a table, a key column and a key kind. Types 5 and 6 both use
        ' Employee, and 13 and 14 both use Budget; a type outside 1–20 updates nothing.
        Select Case sLogType
          Case 1
            'Expense Log
            Call gp_UpdateHasLinkedFiles("ExpenseLog", "ELID", "GUID", ViewState("LinkedRecordID"), True)
          Case 2
            'Time Entry
            Call gp_UpdateHasLinkedFiles("TimeEntry", "TEID", "GUID", ViewState("LinkedRecordID"), True)
          Case 3
            Call gp_UpdateHasLinkedFiles("Project", "ProjectID", "String", ViewState("LinkedRecordID"), True)
          Case 4
            Call gp_UpdateHasLinkedFiles("Client", "ClientID", "String", ViewState("LinkedRecordID"), True)
          Case 5
            Call gp_UpdateHasLinkedFiles("Employee", "EmployeeID", "String", ViewState("LinkedRecordID"), True)
          Case 6
            Call gp_UpdateHasLinkedFiles("Employee", "EmployeeID", "String", ViewState("LinkedRecordID"), True)
          Case 7
            Call gp_UpdateHasLinkedFiles("VendorBill", "VendorBillID", "GUID", ViewState("LinkedRecordID"), True)
          Case 8
            Call gp_UpdateHasLinkedFiles("PurchaseOrder", "POID", "GUID", ViewState("LinkedRecordID"), True)
          Case 9
            Call gp_UpdateHasLinkedFiles("TransactionTable", "TransactionInvNum", "String", ViewState("LinkedRecordID"), True)
          Case 10
            Call gp_UpdateHasLinkedFiles("Payment", "PayID", "GUID", ViewState("LinkedRecordID"), True)
          Case 11 'Fee Schedule Time
            Call gp_UpdateHasLinkedFiles("FeeSchedule", "FSID", "String", ViewState("LinkedRecordID"), True)
          Case 12 'Fee Schedule Expense
            Call gp_UpdateHasLinkedFiles("FeeScheduleExp", "FSExpID", "String", ViewState("LinkedRecordID"), True)
          Case 13 'Employee Budget
            Call gp_UpdateHasLinkedFiles("Budget", "BudgetID", "String", ViewState("LinkedRecordID"), True)
          Case 14 'Employee Budget
            Call gp_UpdateHasLinkedFiles("Budget", "BudgetID", "String", ViewState("LinkedRecordID"), True)
          Case 15
            Call gp_UpdateHasLinkedFiles("ClientContact", "CliConID", "String", ViewState("LinkedRecordID"), True)
          Case 16
            Call gp_UpdateHasLinkedFiles("MessageTable", "MessageID", "String", ViewState("LinkedRecordID"), True)
          Case 17
            Call gp_UpdateHasLinkedFiles("ProjectJournal", "JournalID", "String", ViewState("LinkedRecordID"), True)
          Case 18
            Call gp_UpdateHasLinkedFiles("PTORequests", "PTOID", "GUID", ViewState("LinkedRecordID"), True)
          Case 19 'Activity
            Call gp_UpdateHasLinkedFiles("Activity", "ActivityID", "String", ViewState("LinkedRecordID"), True)
          Case 20 'Expense
            Call gp_UpdateHasLinkedFiles("Expense", "ExpID", "String", ViewState("LinkedRecordID"), True)
        End Select
      End If

      ' Reads the row's description before fp_Refresh rebinds the grid; after the rebind the same
      ' row index could refer to a different row or no row at all.
      WriteToEventLogFile(Session("gs_UserID").ToString, "Attachments", "Delete", DirectCast(gridFileAttach.Rows(e.RowIndex).Cells(0).FindControl("txtDescription"), TextBox).Text)

      ' Rebinding drops the deleted row and resets the grid's visibility and warning from the new
      ' query result.
      fp_Refresh()
    End If

  End Sub
  ''' <summary>
  ''' Selecting a row saves that row's description textbox back to LinkedFiles, then reloads the
  ''' grid so the saved value shows.
  ''' </summary>
  Protected Sub gridFileAttach_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gridFileAttach.SelectedIndexChanged

    Const iCol_Filename As Int16 = 4

    If Not (gridFileAttach.SelectedRow Is Nothing) Then
      Dim strLinkedFileID As String
      Dim strDescription As String
      Dim strSQL As String

      strLinkedFileID = gridFileAttach.SelectedRow.Cells(iCol_Filename).Text

      'Update the selected desription textbox
      strDescription = DirectCast(gridFileAttach.SelectedRow.FindControl("txtDescription"), TextBox).Text

      ' The ID again comes from the cell text of the hidden column 4.
      If strLinkedFileID <> "" Then
        'Update the LinkedFiles Table for the Description
        If strDescription = "" Then
          ' Empty text is stored as NULL; other text passes through gf_CleanString first.
          strSQL = "UPDATE LinkedFiles SET Description = NULL "
        Else
          strSQL = "UPDATE LinkedFiles SET Description = '" & gf_CleanString(strDescription) & "' "
        End If

        If Session("gs_DataProvider") = "SQL" Then
          strSQL += "WHERE LinkedFileID = '{" & strLinkedFileID & "}';"
        Else
          strSQL += "WHERE LinkedFileID = {guid {" & strLinkedFileID & "}};"
        End If

        ' Without a connection the update is skipped, but the grid is still refreshed.
        If Not CType(Session("CnGlobal"), OleDbConnection) Is Nothing Then
          gf_ExecuteQuery(Session("CnGlobal"), strSQL)
        End If

        fp_Refresh()
      End If
    End If

  End Sub

  ''' <summary>
  ''' Adds the columns first because dtNew starts with none on each postback, then reloads with the
  ''' given sort.
  ''' </summary>
  Private Sub fp_Refresh(Optional ByVal SortField As String = "LastUpdated", Optional ByVal SortDirection As String = "DESC")
    fp_DefineGridDataTable()
    fp_GetData(ViewState("EntryType"), ViewState("LinkedRecordID"), SortField, SortDirection)
  End Sub
#End Region
#Region " Button Click Events "
  Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkRefresh.Click
    fp_Refresh()
  End Sub
  ''' <summary>
  ''' The direction alternates on each sort request, whatever the column, and is kept in ViewState.
  ''' The first click gives ASC; for example, clicking Description gives ASC, and then clicking
  ''' LastUpdated gives DESC.
  ''' </summary>
  Protected Sub gridFileAttach_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles gridFileAttach.Sorting

    Dim strSortDirection As String
    If ViewState("LastSortDirection") = "ASC" Then
      strSortDirection = "DESC"
      ViewState("LastSortDirection") = "DESC"
    Else
      strSortDirection = "ASC"
      ViewState("LastSortDirection") = "ASC"
    End If

    Dim strSortField As String = e.SortExpression
    fp_Refresh(strSortField, strSortDirection)

  End Sub
  Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkClose.Click
    fp_Close()
  End Sub
  ''' <summary>
  ''' The script is registered and runs when the response renders, closing the browser window.
  ''' </summary>
  Private Sub fp_Close()
    Page.ClientScript.RegisterClientScriptBlock(GetType(FileAttach_FileAttach), "Alert Message", "<script language=Javascript> window.close(); </script>")
  End Sub
  ''' <summary>
  ''' All four flags default to True and the array to 1, then the security string is parsed. Digits
  ''' sit at even positions of a pipe-delimited string, so "1|0|1|1" yields 1,0,1,1 and only update
  ''' is denied.
  ''' </summary>
  Private Function fp_getUserSecurity() As Boolean
    Dim strUserSecurity As String
    Dim bytPageSecurity(4) As Byte
    Dim intCounter As Int16
    Dim intCount As Int16

    Session("giLF_AllowRead") = True
    Session("giLF_AllowUpdate") = True
    Session("giLF_AllowDelete") = True
    Session("giLF_AllowReadOthers") = True

    For intCounter = 0 To 4
      bytPageSecurity(intCounter) = CType("1", Byte)
    Next

    strUserSecurity = gf_GetSecuritySettings(51, Session("gs_UserID"), CType(Session("cnGlobal"), OleDbConnection), True, False)

    ' A single Replace pass skips overlapping matches. "1|||0" becomes "1|1||0" after one pass and
    ' "1|1|1|0" after two, so repeating fills runs of empty fields with "1".
    strUserSecurity = strUserSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

    intCount = 0

    ' A non-digit character, or a fifth field beyond index 4, throws inside the Try. That element
    ' then keeps its default of 1.
    For intCounter = 0 To Len(Trim(strUserSecurity)) - 1 Step 2
      Try
        bytPageSecurity(intCount) = CType(strUserSecurity.Substring(intCounter, 1), Byte)
      Catch ex As Exception

      End Try
      intCount = intCount + 1
    Next

    ' Flags are lowered only when security is on and the user ID is not SUPERVISOR, compared
    ' case-insensitively; otherwise all stay True. Element 4 is never consulted.
    If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
      If bytPageSecurity(0) = 0 Then
        Session("giLF_AllowRead") = False
      End If
      If bytPageSecurity(1) = 0 Then
        Session("giLF_AllowUpdate") = False
      End If
      If bytPageSecurity(2) = 0 Then
        Session("giLF_AllowDelete") = False
      End If
      If bytPageSecurity(3) = 0 Then
        Session("giLF_AllowReadOthers") = False
      End If
    End If

  End Function
  ''' <summary>
  ''' Must run after fp_getUserSecurity has set the Session flags. Denied read ends the response,
  ''' and denied delete hides grid column 10.
  ''' </summary>
  Private Sub fp_ImplementSecurities()
    '  ****************************************************************
    '  Get user settings 
    '  ****************************************************************

    '  See if current user is allowed to view, update, and delete
    If Session("giLF_AllowRead") = False Then
      Me.MaintainScrollPositionOnPostBack = False
      Response.Write(gs_SecurityPermissionMessage)
      Response.End()
    End If

    'Disable delete button if the user is not allowed to modify
    If Session("giLF_AllowDelete") = False Then
      gridFileAttach.Columns(10).Visible = False
    End If

  End Sub
#End Region

End Class
