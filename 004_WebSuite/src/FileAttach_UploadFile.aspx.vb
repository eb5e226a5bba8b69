Imports System.Diagnostics
Imports System.IO
Imports System.Data.OleDb
Imports System.Web.HttpUtility
Imports System.Web.UI
Partial Public Class FileAttach_UploadFile
    Inherits System.Web.UI.Page


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A False session flag writes the permission message and calls Response.End, which stops
        ' the page, so none of the panel setup, ViewState capture or drag-and-drop upload below
        ' runs for that request.
        If Session("MainSecurity_FileAttach") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Link mode is reset to False on every request, so only the current query string can turn
        ' it on, and the file panel is shown by default.
        Session("AddLinkMode") = False
        pnlAddLink.Style.Add("display", "none")
        pnlAttachFile.Style.Add("display", "block")

        ' The three nested checks require AddLink to be present, non-empty and equal to "TRUE" in
        ' any letter case. For example, AddLink=true enables link mode, while AddLink=yes or a
        ' missing AddLink leaves the file upload panel showing.
        If Request("AddLink") IsNot Nothing Then
            If Request("AddLink") <> "" Then
                If Request("AddLink").ToUpper = "TRUE" Then
                    Session("AddLinkMode") = True
                End If
            End If
        End If
        ' Only the inline display style is switched; both panels stay in the rendered markup, and
        ' the one that is hidden is just not visible.
        If Session("AddLinkMode") = True Then
            pnlAddLink.Style.Add("display", "block")
            pnlAttachFile.Style.Add("display", "none")
        Else
            pnlAddLink.Style.Add("display", "none")
            pnlAttachFile.Style.Add("display", "block")
        End If
        ' These three ViewState values are reassigned from the current request on every load,
        ' including postbacks. The upload and link methods read them later in the same request to
        ' choose the folder, the key type and the parent record to flag.
        ViewState("EntryType") = Request("Type")
        ' The ID is URL-decoded before it is stored, so an encoded value such as a GUID with %7B
        ' and %7D becomes the plain text that is later inserted as LinkedRecordID.
        ViewState("LinkedRecordID") = UrlDecode(Request("ID"))
        ViewState("Source") = Request("Source")
        ' On the first load the wait label is hidden. On a postback in file mode it is shown
        ' again, and each upload path hides it once it finishes or fails.
        If Page.IsPostBack = False Then
            'Reset the wait status label;
            lblWaitStatus.Style.Item("display") = "none"
        Else

            If Session("AddLinkMode") = False Then
                'reshow this to display the status
                lblWaitStatus.Style("display") = "block"
            End If
        End If

        ' The drag-and-drop upload runs during Page_Load without a button click. CBool must be
        ' able to convert the value, for example True or False; other text such as "yes" makes
        ' CBool throw.
        If Not Request.QueryString("DragNDrop") Is Nothing AndAlso CBool(Request.QueryString("DragNDrop")) = True Then
            fp_UploadFile()
        End If
    End Sub
    ''' <summary>
    ''' The script closes the popup and asks the opener window to post back with cmdRefresh_Click so
    ''' its attachment list reloads; if the opener cannot be reached, the catch just closes the
    ''' window.
    ''' </summary>
    Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        '''''''''''''''''''''''''''''''''''''''''''''''''
        'Purpose:   To cancel transfer and close window;
        'Inputs:    None;
        'Outputs:   None;
        ''''''''''''''''''''''''''''''''''''''''''''''''''
        Page.ClientScript.RegisterClientScriptBlock(GetType(FileAttach_UploadFile), "MyWin", "<script language=Javascript>window.close(); try{window.opener.__doPostBack('cmdRefresh_Click','');}catch(e){window.close();};</script>")
    End Sub


    ''' <summary>
    ''' In HOST mode the custom report and invoice path is taken, and that method itself falls back
    ''' to fp_SaveUploadedFile when the Source is not one of its two sources; in other modes the
    ''' linked-files upload runs directly.
    ''' </summary>
    Protected Sub fp_UploadFile()
        ''''''''''''''''''''''''''''''''''''''''''''
        'purpose: Uploads the entered file;
        'Inputs:   None;
        'Outputs:  Status of attach;
        ''''''''''''''''''''''''''''''''''''''''''''
        If Session("Mode") = "HOST" Then
            'Both Custom Reports and Custom Invoices can be uploaded in to WSII from HOST
            fp_UploadCustomReportsAndInvoices()
        Else
            If myFile.PostedFile Is Nothing Then
                Exit Sub
            Else
                fp_SaveUploadedFile()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds a per-database folder from the entry type, creates it if needed, checks the file's
    ''' extension against the expected template type, and picks a free file name by appending a
    ''' counter. It then saves the file and, for reports only, adds a ReportList row. No LinkedFiles
    ''' row is written on this path.
    ''' </summary>
    Private Sub fp_UploadCustomReportsAndInvoices()
        Dim lsFileExtension As String
        Dim lobjUploadFile As HttpPostedFile
        Dim lsUserCustomPath As String
        Dim lobjDirUserCustom As DirectoryInfo
        Dim lsCreateDirMessage As String
        Dim lsFileName As String
        Dim lsTargetFilePath As String
        Dim lsExistFileName As String
        Dim lsExistFileExt As String
        Dim liCounter As Integer
        Dim lsFileNameWithoutExt As String
        'Set the path; 'if not exists, create; Check if the file already exists, then append number;

        'Check if file exists;
        lblUploadStatus.Text = ""
        If myFile.PostedFile Is Nothing Then
            Exit Sub
        End If
        lsUserCustomPath = ""
        lsFileExtension = ""

        ' Only uploads opened from these two sources use the custom folders. Any other Source goes
        ' through the normal linked-file save in the Else branch.
        If ViewState("Source") = "ReportCenter" OrElse ViewState("Source") = "GlobalSettings" Then

            ' Type 21 selects the reports folder and .RPT; type 22 selects the invoices folder and
            ' .RPC. For any other type the path stays empty, CreateDirectory("") throws, and the
            ' catch shows the folder alert and exits because "" never exists.
            If ViewState("EntryType") = "21" Then
                ' For example, a session path of D:\Data and a DBID of 5 give D:\Data\Custom
                ' Reports\5, and the trailing backslash is added further down.
                lsUserCustomPath = Session("gs_CustomReportsPath") & "\Custom Reports\" & Session("DBID")
                lsFileExtension = ".RPT"
            ElseIf ViewState("EntryType") = "22" Then
                lsUserCustomPath = Session("gs_CustomInvoicesPath") & "\Custom Invoices\" & Session("DBID")
                lsFileExtension = ".RPC"
            End If


            lobjUploadFile = myFile.PostedFile
            ' An empty file name means no file was chosen, so everything down to hiding the wait
            ' label is skipped and no message is shown.
            If lobjUploadFile.FileName <> "" Then
                'Above condition checked if the filename is not empty and hence the record is inserted
                If Not System.IO.Directory.Exists(lsUserCustomPath) Then
                    Try
                        ' Creating the folder and applying the folder permission share one Try, so
                        ' a failure in either step shows the alert. The method exits only if the
                        ' folder still does not exist, so a created folder whose permission step
                        ' failed still receives the file.
                        lobjDirUserCustom = System.IO.Directory.CreateDirectory(lsUserCustomPath)
                        gp_ApplyFolderPermission(lobjDirUserCustom)
                    Catch ex As Exception
                        lsCreateDirMessage = ""
                        lblWaitStatus.Style.Item("display") = "none"
                        'This condition occurs when there is no add-file permission for the current user where the "webdocs" folder is present
                        lsCreateDirMessage = "Unable to locate the Custom Reports\Custom Invoices folder\n"
                        lsCreateDirMessage += "\nEither the folder does not exist or you do not have proper permissions\n"
                        lsCreateDirMessage += "to access this folder.\n"
                        Alert.Show(lsCreateDirMessage, "", False, "", Me.Page.Title)
                        If Not System.IO.Directory.Exists(lsUserCustomPath) Then Exit Sub
                    End Try
                End If

                '5/3/10 - #6867, fixing check for "\" that wasn't working for path stored in default Global Settings
                If Not lsUserCustomPath.EndsWith("\") Then
                    lsUserCustomPath += "\"
                    Session("CustomRepInv_filePath") = lsUserCustomPath
                End If


                ' GetFileName keeps only the last path segment, so a client that sends a full
                ' local path still yields just the bare file name.
                lsFileName = System.IO.Path.GetFileName(lobjUploadFile.FileName)
                lsTargetFilePath = lsUserCustomPath & lsFileName
                lsFileNameWithoutExt = ""
                lsExistFileName = ""
                lsExistFileExt = ""

                lsExistFileExt = System.IO.Path.GetExtension(lsFileName)

                ' A file with no extension at all is rejected before any type check or save
                ' happens.
                If lsExistFileExt = "" Then
                    lblWaitStatus.Style.Item("display") = "none"
                    Alert.Show("This file does not have a program associated with it and therefore cannot be attached.", "", False, "", Me.Page.Title)
                    Exit Sub
                End If
                'Check if the file with same name exists in the "WebDocs" folder.
                '4/7/11 - #7508, .RPT extension can show up in the custom invoices folder if it is 
                'used for reports; validate and allow .RPC only for invoice extension;
                If lsFileExtension.ToUpper = ".RPC" Then
                    If lsExistFileExt.ToUpper <> ".RPC" Then
                        lblWaitStatus.Style.Item("display") = "none"
                        Alert.Show("Please choose a valid Invoice Template.", "", False, "", Me.Page.Title)
                        Exit Sub
                    End If
                ElseIf lsFileExtension = ".RPT" Then
                    If lsExistFileExt.ToUpper <> ".RPT" Then
                        lblWaitStatus.Style.Item("display") = "none"
                        Alert.Show("Please choose a valid Report Template.", "", False, "", Me.Page.Title)
                        Exit Sub
                    End If
                End If

                lsFileNameWithoutExt = System.IO.Path.GetFileNameWithoutExtension(lsFileName)

                ' The base name never changes inside the loop, so suffixes do not stack. For
                ' example, if Sales.rpt and Sales1.rpt both exist, the loop tries Sales1.rpt and
                ' then settles on Sales2.rpt. The counter starts at 0 on each call.
                While IO.File.Exists(lsTargetFilePath)
                    lsExistFileName = lsFileNameWithoutExt
                    lsExistFileExt = System.IO.Path.GetExtension(lsFileName)
                    liCounter = liCounter + 1
                    lsExistFileName &= liCounter
                    lsFileName = lsExistFileName & lsExistFileExt
                    lsTargetFilePath = lsUserCustomPath & lsFileName
                End While

                '4/14/11 - #7508, attached files need to be save to its appropriate path              

                Try
                    ' The file permission is applied to the target path before SaveAs writes the
                    ' file there.
                    gp_ApplyFolderFilePermission(lsTargetFilePath)
                    lobjUploadFile.SaveAs(lsTargetFilePath)
                    If ViewState("EntryType") = "21" Then
                        ' Only report uploads get a ReportList row. ReportName uses the original
                        ' base name, while ReportFileName uses the possibly counter-suffixed name.
                        ' Single quotes are doubled, so O'Brien.rpt is written as 'O''Brien'.
                        Dim lsInsert_CustomRepRecord As String = "INSERT INTO ReportList (ReportID,ReportName,ReportFileName,isSystemReport,ReportGroup,LastUpdated,Industry,Description) VALUES("
                        lsInsert_CustomRepRecord &= gf_AppendSQLInsertString(System.Guid.NewGuid.ToString, "GUID", Session("gs_DataProvider")) & ",'" & lsFileNameWithoutExt.Replace("'", "''") & "','" & lsFileName.Replace("'", "''") & "',0,'Custom Reports',"
                        ' LastUpdated converts local Now to UTC, formats it with MakeUSDATE, and
                        ' passes it through gf_AppendSQLInsertString with the session's data
                        ' provider, so the date literal follows that provider's syntax.
                        lsInsert_CustomRepRecord += gf_AppendSQLInsertString(MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "date", Session("gs_DataProvider")) & ",'ALL','Custom Reports');"
                        gf_ExecuteQuery(Session("cnGlobal"), lsInsert_CustomRepRecord)
                    End If

                Catch ex As Exception
                    ' A failure in the permission step, the save or the ReportList insert all
                    ' produce this same folder message. If the insert fails after SaveAs
                    ' succeeded, the saved file stays in the folder.
                    Dim lsMessage As String = ""
                    'This condition occurs when there is no read-only permission for the current user where the "webdocs" folder is present
                    lsMessage = "Unable to save the selected file\n"
                    lsMessage += "\nEither the folder does not exist or you do not have proper permissions\n"
                    lsMessage += "to access this folder.\n"
                    lblWaitStatus.Style.Item("display") = "none"
                    Alert.Show(lsMessage, "", False, "", Me.Page.Title)
                    Exit Sub
                End Try
                ' On success the status label shows the final stored name, which can carry a
                ' counter suffix that differs from the name the user chose.
                lblWaitStatus.Style.Item("display") = "none"
                Dim lsShowFileName As String
                lsShowFileName = System.IO.Path.GetFileName(lsTargetFilePath)
                'We are NOT going to insert code into linked files table here;
                lblUploadStatus.Text = "File uploaded successfully = " & lsShowFileName
            End If
            lblWaitStatus.Style.Item("display") = "none"
        Else
            fp_SaveUploadedFile()

        End If
        ' The wait label is hidden again at the end, so it is also hidden on the fallback path
        ' through fp_SaveUploadedFile.
        lblWaitStatus.Style.Item("display") = "none"
    End Sub
    ''' <summary>
    ''' Saves the posted file into the session's linked-files folder, rejecting files with no
    ''' extension and exe or dll files, and renames on name clashes. For non-EMAIL types it then
    ''' inserts a LinkedFiles row, flags the parent record and logs the event. For EMAIL it only
    ''' hands the saved path back to the opener window.
    ''' </summary>
    Private Sub fp_SaveUploadedFile()
        Dim lsFileExtension As String
        Dim lobjUploadFile As HttpPostedFile
        Dim lsFileName As String
        Dim lsTargetFilePath As String
        Dim lsExistFileName As String
        Dim liCounter As Int32
        Dim lsNewFileName As String
        Dim lsLinkedFilesPath As String

        lblUploadStatus.Text = ""
        'Check if file exists;
        lobjUploadFile = myFile.PostedFile
        If lobjUploadFile IsNot Nothing AndAlso lobjUploadFile.FileName <> "" Then
            ' Session("LinkedFilePath") must hold a value before this point, because EndsWith is
            ' called on it directly outside any Try.
            lsLinkedFilesPath = Session("LinkedFilePath")

            If lsLinkedFilesPath.EndsWith("\") = False Then
                lsLinkedFilesPath = lsLinkedFilesPath & "\"
                Session("LinkedFilePath") = lsLinkedFilesPath
            End If

            lsFileName = System.IO.Path.GetFileName(lobjUploadFile.FileName)
            lsTargetFilePath = lsLinkedFilesPath & lsFileName
            lsFileExtension = System.IO.Path.GetExtension(lsFileName)
            If lsFileExtension = "" Then
                lblWaitStatus.Style.Item("display") = "none"
                Alert.Show("This file does not have a program associated with it and therefore cannot be attached.", "", False, "", Me.Page.Title)
                Exit Sub
            ElseIf fp_checkExtType(lsFileExtension.TrimStart("."c)) Then
                lblWaitStatus.Style.Item("display") = "none"
                Alert.Show("This type of file cannot be attached.", "", False, "", Me.Page.Title)
                Exit Sub
            End If
            Dim lsShowFileName As String

            lsNewFileName = System.IO.Path.GetFileNameWithoutExtension(lsFileName)

            'Check if the file with same name exists in the "WebDocs" folder.

            'Task #4064 - There was a problem with having two files, with the same name
            'but different extensions, uploaded at the same time. Needed to add a check to 
            'increment a number to the filename with a different extension;
            While IO.File.Exists(lsTargetFilePath)
                lsExistFileName = lsNewFileName
                lsFileExtension = System.IO.Path.GetExtension(lsFileName)
                liCounter = liCounter + 1
                lsExistFileName &= liCounter
                lsFileName = lsExistFileName & lsFileExtension
                lsTargetFilePath = lsLinkedFilesPath & lsFileName
            End While

            ' The outer Try covers the save and the database work. The insert has its own inner
            ' Try, so a database error is passed to gp_ExceptionHandler after the file is already
            ' saved.
            Try
                lobjUploadFile.SaveAs(lsTargetFilePath)
                lsShowFileName = System.IO.Path.GetFileName(lsTargetFilePath)
                lblWaitStatus.Style.Item("display") = "none"
                ' The success text is set before the LinkedFiles insert, so the label reports
                ' success even when the insert later fails.
                lblUploadStatus.Text = "File uploaded successfully = " & lsShowFileName
                ' EMAIL attachments skip the database entirely here; the Else branch only passes
                ' the saved path to the opener window.
                If ViewState("EntryType") <> "EMAIL" Then  'Else insert will occur during email log;
                    Dim lsLinkedFileID As String
                    Dim lsEntryType As String
                    Dim lsFilePath As String
                    Dim lsDescription As String
                    Dim lsLastUpdated As String
                    Dim lsIns_LinkedFile As String
                    Dim lsCommand As String
                    Dim lsLinkedRecordID As String
                    Dim lsDataProvider As String

                    ' A fresh GUID is generated for each attachment and becomes the new row's
                    ' LinkedFileID.
                    lsLinkedFileID = System.Guid.NewGuid.ToString
                    lsDataProvider = Session("gs_DataProvider")
                    lsLinkedRecordID = ViewState("LinkedRecordID")
                    lsEntryType = ViewState("EntryType")
                    lsFilePath = lsTargetFilePath
                    lsDescription = "File: " & lsFileName


                    ' The date delimiter depends on the provider: single quotes for SQL, and #
                    ' delimiters for any other provider, as in Access date literals.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsLastUpdated = "'" & MakeUSDATE(DateTime.UtcNow, True) & "'"

                    Else
                        lsLastUpdated = " #" & MakeUSDATE(DateTime.UtcNow, True) & "# "
                    End If
                    lsIns_LinkedFile = "INSERT INTO LinkedFiles (LinkedFileID,LinkedRecordID,EntryType,FileURL,Description,LastUpdated,EmployeeID) "
                    lsIns_LinkedFile += "VALUES ("
                    lsIns_LinkedFile += gf_AppendSQLInsertString(lsLinkedFileID, "GUID", lsDataProvider) & ","
                    ' The unsaved-payment placeholder is not a GUID, so it is always inserted as a
                    ' String. Because And evaluates both sides, both comparisons run, but the
                    ' result is the same as with AndAlso.
                    If (lsEntryType = "10" And lsLinkedRecordID = "{}UnSavedPaymentAttachments{}") Then
                        lsIns_LinkedFile += gf_AppendSQLInsertString(lsLinkedRecordID, "String", lsDataProvider) & ","
                    Else
                        ' The integer case labels are compared against the ViewState text through
                        ' late binding, so "7" matches Case 7. Types 1, 2, 7, 8, 16, 17 and 18
                        ' insert the record ID as a GUID; every other type inserts it as a String.
                        Select Case ViewState("EntryType")
                            Case 1, 2, 7, 8, 16, 17, 18

                                lsIns_LinkedFile += gf_AppendSQLInsertString(lsLinkedRecordID, "GUID", lsDataProvider) & ","

                            Case Else
                                lsIns_LinkedFile += gf_AppendSQLInsertString(lsLinkedRecordID, "String", lsDataProvider) & ","
                        End Select
                    End If

                    ' EntryType is written as a number, and the FileURL column receives the full
                    ' server-side path of the saved file.
                    lsIns_LinkedFile += gf_AppendSQLInsertString(lsEntryType, "Number", lsDataProvider) & ","
                    lsIns_LinkedFile += gf_AppendSQLInsertString(lsFilePath, "String", lsDataProvider) & ","
                    lsIns_LinkedFile += gf_AppendSQLInsertString(lsDescription, "String", lsDataProvider) & ","
                    lsIns_LinkedFile += lsLastUpdated & ","
                    ' The EmployeeID column is filled from the session's gs_UserID.
                    lsIns_LinkedFile += gf_AppendSQLInsertString(Session("gs_UserID"), "String", lsDataProvider)
                    lsIns_LinkedFile += ");"
                    Try
                        ' Any result other than "0" from gf_ExecuteQuery counts as success, and
                        ' only then is the parent record flagged and the event logged.
                        lsCommand = gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), lsIns_LinkedFile)
                        If lsCommand <> "0" Then
                            ' Each entry type maps to a table, a key column, a key type and the
                            ' record ID for gp_UpdateHasLinkedFiles. Types 5 and 6 both map to
                            ' Employee, and 13 and 14 both map to Budget. A type with no case here
                            ' flags nothing, but the event log entry is still written.
                            Select Case ViewState("EntryType")
                                Case 1
                                    gp_UpdateHasLinkedFiles("ExpenseLog", "ELID", "GUID", ViewState("LinkedRecordID"))
                                Case 2
                                    gp_UpdateHasLinkedFiles("TimeEntry", "TEID", "GUID", ViewState("LinkedRecordID"))
                                Case 3
                                    gp_UpdateHasLinkedFiles("Project", "ProjectID", "String", ViewState("LinkedRecordID"))
                                Case 4
                                    gp_UpdateHasLinkedFiles("Client", "ClientID", "String", ViewState("LinkedRecordID"))
                                Case 5
                                    gp_UpdateHasLinkedFiles("Employee", "EmployeeID", "String", ViewState("LinkedRecordID"))
                                Case 6
                                    gp_UpdateHasLinkedFiles("Employee", "EmployeeID", "String", ViewState("LinkedRecordID"))
                                Case 7
                                    gp_UpdateHasLinkedFiles("VendorBill", "VendorBillID", "GUID", ViewState("LinkedRecordID"))
                                Case 8
                                    gp_UpdateHasLinkedFiles("PurchaseOrder", "POID", "GUID", ViewState("LinkedRecordID"))
                                Case 9
                                    gp_UpdateHasLinkedFiles("TransactionTable", "TransactionInvNum", "String", ViewState("LinkedRecordID"))
                                Case 10
                                    ' The placeholder test is repeated so that an attachment on an
                                    ' unsaved payment never calls gp_UpdateHasLinkedFiles for the
                                    ' Payment table.
                                    If (lsEntryType = "10" And lsLinkedRecordID = "{}UnSavedPaymentAttachments{}") Then
                                        ' Donot update the HasLinkedFile column in the payment table for unsaved payment
                                    Else
                                        gp_UpdateHasLinkedFiles("Payment", "PayID", "GUID", ViewState("LinkedRecordID"))
                                    End If
                                Case 11
                                    gp_UpdateHasLinkedFiles("FeeSchedule", "FSID", "String", ViewState("LinkedRecordID"))
                                Case 12
                                    gp_UpdateHasLinkedFiles("FeeScheduleExp", "FSExpID", "String", ViewState("LinkedRecordID"))
                                Case 13
                                    gp_UpdateHasLinkedFiles("Budget", "BudgetID", "String", ViewState("LinkedRecordID"))
                                Case 14
                                    gp_UpdateHasLinkedFiles("Budget", "BudgetID", "String", ViewState("LinkedRecordID"))
                                Case 15
                                    gp_UpdateHasLinkedFiles("ClientContact", "CliConID", "String", ViewState("LinkedRecordID"))
                                Case 16
                                    gp_UpdateHasLinkedFiles("MessageTable", "MessageID", "GUID", ViewState("LinkedRecordID"))
                                Case 17
                                    gp_UpdateHasLinkedFiles("ProjectJournal", "JournalID", "String", ViewState("LinkedRecordID"))
                                Case 18
                                    gp_UpdateHasLinkedFiles("PTORequests", "PTOID", "GUID", ViewState("LinkedRecordID"))
                                Case 19
                                    gp_UpdateHasLinkedFiles("Activity", "ActivityID", "String", ViewState("LinkedRecordID"))
                                Case 20
                                    gp_UpdateHasLinkedFiles("Expense", "ExpID", "String", ViewState("LinkedRecordID"))
                            End Select
                            ' The log entry records the final, possibly counter-suffixed file
                            ' name, not the full path.
                            WriteToEventLogFile(Session("gs_UserID").ToString, "Attachments", "New", lsFileName)
                        End If
                    Catch ex As Exception
                        gp_ExceptionHandler(ex)
                    End Try
                Else
                    Dim lsNewCallBack As String
                    ' Each backslash becomes "%2F" before JavaScript string encoding. For example,
                    ' C:\Files\a.pdf becomes C:%2FFiles%2Fa.pdf, which the opener receives in
                    ' AttachmentTempName before RefreshOpener is called.
                    lsNewCallBack = JavaScriptStringEncode(lsTargetFilePath.Replace("\", "%2F"))
                    Page.ClientScript.RegisterClientScriptBlock(GetType(FileAttach_UploadFile), "MyWin", "<script language=Javascript>window.close(); try{ window.opener.document.getElementById('AttachmentTempName').value='" & lsNewCallBack & "';window.opener.RefreshOpener()}catch(e){window.close();};</script>")
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex)
            End Try
        End If
        lblWaitStatus.Style.Item("display") = "none"
    End Sub
    ''' <summary>
    ''' Records a web link as a LinkedFiles row, using the link text as FileURL and the caller's
    ''' description. The key typing, the parent-record flagging and the event logging follow the
    ''' same rules as the file upload path; no file is written.
    ''' </summary>
    Private Sub fp_SaveURLLinkedFiles(ByVal pFileURL As String, ByVal pDescription As String)

        Dim lsLinkedFileID As String
        Dim lsEntryType As String
        Dim lsFilePath As String
        Dim lsDescription As String
        Dim lsLastUpdated As String
        Dim lsIns_LinkedFile As String
        Dim lsCommand As String
        Dim lsLinkedRecordID As String
        Dim lsDataProvider As String

        lsLinkedFileID = System.Guid.NewGuid.ToString
        lsDataProvider = Session("gs_DataProvider")

        lsLinkedRecordID = ViewState("LinkedRecordID")
        lsEntryType = ViewState("EntryType")
        lsFilePath = pFileURL
        lsDescription = pDescription

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            lsLastUpdated = "'" & MakeUSDATE(DateTime.UtcNow, True) & "'"

        Else
            lsLastUpdated = " #" & MakeUSDATE(DateTime.UtcNow, True) & "# "
        End If

        ' This check runs after the date text is built but before any SQL is put together. When
        ' there is no entry type, an alert is shown and no row is inserted.
        If String.IsNullOrEmpty(ViewState("EntryType")) Then
            Alert.Show("Your attachment cannot be saved because the URL may have some invalid characters and should be properly encoded.", "", False, "", Page.Title)
            Exit Sub
        End If
        lsIns_LinkedFile = "INSERT INTO LinkedFiles (LinkedFileID,LinkedRecordID,EntryType,FileURL,Description,LastUpdated,EmployeeID) "
        lsIns_LinkedFile += "VALUES ("
        lsIns_LinkedFile += gf_AppendSQLInsertString(lsLinkedFileID, "GUID", lsDataProvider) & ","
        If (lsEntryType = "10" And lsLinkedRecordID = "{}UnSavedPaymentAttachments{}") Then
            lsIns_LinkedFile += gf_AppendSQLInsertString(lsLinkedRecordID, "String", lsDataProvider) & ","
        Else
            Select Case ViewState("EntryType")
                ' String case labels are used here, whereas the file path uses integers, but the
                ' set of types inserted as a GUID is the same: 1, 2, 7, 8, 16, 17 and 18.
                Case "1", "2", "7", "8", "16", "17", "18"

                    lsIns_LinkedFile += gf_AppendSQLInsertString(lsLinkedRecordID, "GUID", lsDataProvider) & ","

                Case Else
                    lsIns_LinkedFile += gf_AppendSQLInsertString(lsLinkedRecordID, "String", lsDataProvider) & ","
            End Select
        End If
        lsIns_LinkedFile += gf_AppendSQLInsertString(lsEntryType, "Number", lsDataProvider) & ","
        lsIns_LinkedFile += gf_AppendSQLInsertString(lsFilePath, "String", lsDataProvider) & ","
        lsIns_LinkedFile += gf_AppendSQLInsertString(lsDescription, "String", lsDataProvider) & ","
        lsIns_LinkedFile += lsLastUpdated & ","
        lsIns_LinkedFile += gf_AppendSQLInsertString(Session("gs_UserID"), "String", lsDataProvider)
        lsIns_LinkedFile += ");"
        Try
            lsCommand = gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), lsIns_LinkedFile)
            ' As in the file path, any result other than "0" means the insert succeeded. The same
            ' type-to-table mapping then decides which parent record is flagged.
            If lsCommand <> "0" Then
                Select Case ViewState("EntryType")
                    Case 1
                        gp_UpdateHasLinkedFiles("ExpenseLog", "ELID", "GUID", ViewState("LinkedRecordID"))
                    Case 2
                        gp_UpdateHasLinkedFiles("TimeEntry", "TEID", "GUID", ViewState("LinkedRecordID"))
                    Case 3
                        gp_UpdateHasLinkedFiles("Project", "ProjectID", "String", ViewState("LinkedRecordID"))
                    Case 4
                        gp_UpdateHasLinkedFiles("Client", "ClientID", "String", ViewState("LinkedRecordID"))
                    Case 5
                        gp_UpdateHasLinkedFiles("Employee", "EmployeeID", "String", ViewState("LinkedRecordID"))
                    Case 6
                        gp_UpdateHasLinkedFiles("Employee", "EmployeeID", "String", ViewState("LinkedRecordID"))
                    Case 7
                        gp_UpdateHasLinkedFiles("VendorBill", "VendorBillID", "GUID", ViewState("LinkedRecordID"))
                    Case 8
                        gp_UpdateHasLinkedFiles("PurchaseOrder", "POID", "GUID", ViewState("LinkedRecordID"))
                    Case 9
                        gp_UpdateHasLinkedFiles("TransactionTable", "TransactionInvNum", "String", ViewState("LinkedRecordID"))
                    Case 10
                        If (lsEntryType = "10" And lsLinkedRecordID = "{}UnSavedPaymentAttachments{}") Then
                            ' Donot update the HasLinkedFile column in the payment table for unsaved payment
                        Else
                            gp_UpdateHasLinkedFiles("Payment", "PayID", "GUID", ViewState("LinkedRecordID"))
                        End If
                    Case 11
                        gp_UpdateHasLinkedFiles("FeeSchedule", "FSID", "String", ViewState("LinkedRecordID"))
                    Case 12
                        gp_UpdateHasLinkedFiles("FeeScheduleExp", "FSExpID", "String", ViewState("LinkedRecordID"))
                    Case 13
                        gp_UpdateHasLinkedFiles("Budget", "BudgetID", "String", ViewState("LinkedRecordID"))
                    Case 14
                        gp_UpdateHasLinkedFiles("Budget", "BudgetID", "String", ViewState("LinkedRecordID"))
                    Case 15
                        gp_UpdateHasLinkedFiles("ClientContact", "CliConID", "String", ViewState("LinkedRecordID"))
                    Case 16
                        gp_UpdateHasLinkedFiles("MessageTable", "MessageID", "GUID", ViewState("LinkedRecordID"))
                    Case 17
                        gp_UpdateHasLinkedFiles("ProjectJournal", "JournalID", "String", ViewState("LinkedRecordID"))
                    Case 18
                        gp_UpdateHasLinkedFiles("PTORequests", "PTOID", "GUID", ViewState("LinkedRecordID"))
                    Case 19
                        gp_UpdateHasLinkedFiles("Activity", "ActivityID", "String", ViewState("LinkedRecordID"))
                    Case 20
                        gp_UpdateHasLinkedFiles("Expense", "ExpID", "String", ViewState("LinkedRecordID"))
                End Select
                ' For links, the logged value is the URL itself rather than a file name.
                WriteToEventLogFile(Session("gs_UserID").ToString, "Attachments", "New", lsFilePath)
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try

    End Sub
    ''' <summary>
    ''' The Attach button runs the same upload routine that a drag-and-drop request triggers from
    ''' Page_Load.
    ''' </summary>
    Protected Sub cmdAttach_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAttach.Click
        fp_UploadFile()
    End Sub

    'This function compares the pFileExt passed to it and returns true if it is prohibited file type.
    Private Function fp_checkExtType(ByVal pfileExt As String) As Boolean
        ' The comparison is case-insensitive, and only exe and dll are blocked; every other
        ' non-empty extension is allowed.
        Select Case pfileExt.ToLower()
            Case "exe", "dll"
                fp_checkExtType = True
            Case Else
                fp_checkExtType = False
        End Select
    End Function


    ''' <summary>
    ''' The window closes only if the trimmed text is non-empty and at most 255 characters. That is
    ''' decided by these text checks alone, not by whether fp_SaveURLLinkedFiles actually inserted a
    ''' row.
    ''' </summary>
    Protected Sub btnSaveLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveLink.Click

        fp_SaveURLLink()
        If txtAddLink.Text.Trim <> "" AndAlso Len(txtAddLink.Text.Trim) <= 255 Then
            btnCloseLink_Click(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' The link is checked after trimming, so the 255-character limit counts no leading or trailing
    ''' spaces. An empty description is stored as "Web File".
    ''' </summary>
    Protected Sub fp_SaveURLLink()
        Dim lsTextLink As String
        Dim lsDescription As String

        lsTextLink = txtAddLink.Text.Trim
        'check if the link name is Nothing;
        If lsTextLink = "" Then
            Alert.Show("Please enter link data", "", False, "", Me.Page.Title)
            Exit Sub
        End If
        If Len(lsTextLink) > 255 Then
            Alert.Show("The length of link cannot be greater than 255 characters. Please provide short links", "", False, "", Me.Page.Title)
            Exit Sub
        End If
        If txtDescription.Text.Trim = "" Then
            lsDescription = "Web File"
        Else
            lsDescription = txtDescription.Text.Trim
        End If
        ' The trimmed text is read again from the text box here; it matches lsTextLink, which was
        ' already checked above.
        fp_SaveURLLinkedFiles(txtAddLink.Text.Trim, lsDescription)
    End Sub

    Protected Sub btnCloseLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCloseLink.Click
        ' This registers the same close-and-refresh script as cmdCancel_Click under the same
        ' "MyWin" key, so the opener reloads after a link is saved.
        Page.ClientScript.RegisterClientScriptBlock(GetType(FileAttach_UploadFile), "MyWin", "<script language=Javascript>window.close(); try{window.opener.__doPostBack('cmdRefresh_Click','');}catch(e){window.close();};</script>")

    End Sub

    'To validate url
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' The onblur handler is added on every render, so the URL check in the browser stays
        ' attached after postbacks as well as on the first load.
        txtAddLink.Attributes.Add("onblur", "javascript:ValidateUrlOnly(this,true)")
    End Sub

End Class
