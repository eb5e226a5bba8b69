Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.IO
Imports GaltaRo.mdlGProc

Partial Public Class FileAttach_UploadFile
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page_Load runs on every request, including the postbacks raised by the attach and link
    ''' buttons. So before any click handler reads them, it rechecks the permission flag, works out
    ''' which panel to show and copies Type, ID and Source from the query string into ViewState
    ''' again. When the flag is False, the message is written and Response.End stops the request, so
    ''' no handler runs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("MainSecurity_FileAttach") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        'Set the default mode to AttachFile Panel
        Session("AddLinkMode") = False
        ' The attach-file panel is the default. Session("AddLinkMode") is reset to False on each
        ' load, so link mode from an earlier request never carries over.
        pnlAddLink.Style.Add("display", "none")
        pnlAttachFile.Style.Add("display", "block")
        If Request("AddLink") IsNot Nothing Then
            ' Link mode is switched on only when AddLink equals "TRUE" in any letter case, e.g.
            ' AddLink=true. An empty, absent or other value leaves the page in file mode.
            If Request("AddLink") <> "" AndAlso Request("AddLink").ToUpper = "TRUE" Then
                Session("AddLinkMode") = True
            End If
        End If

        ' The panels are set again from the flag decided above in this same request, so the query
        ' string of the current URL alone picks the visible panel.
        If Session("AddLinkMode") = True Then
            pnlAddLink.Style.Add("display", "block")
            pnlAttachFile.Style.Add("display", "none")
        Else
            pnlAddLink.Style.Add("display", "none")
            pnlAttachFile.Style.Add("display", "block")
        End If

        ' These are re-read on every load, not only the first, so a postback to the same URL keeps
        ' them. If Type is missing from the query, EntryType becomes Nothing, which
        ' fp_SaveURLLinkedFiles rejects.
        ViewState("EntryType") = Request("Type")
        ViewState("LinkedRecordID") = Request("ID")
        ViewState("Source") = Request("Source")
        ' The wait label is hidden on first display and shown on a file-mode postback. The upload
        ' routines hide it again on their alert, failure and completion paths.
        If Me.Page.IsPostBack = False Then
            lblWaitStatus.Style("display") = "none"
        Else
            If Session("AddLinkMode") = False Then
                lblWaitStatus.Style("display") = "block"
            End If
        End If
    End Sub

    Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Registers a script that closes this popup and asks the opener to post back with
        ' cmdRefresh_Click as the event target, so it can reload its list. If the opener is gone
        ' or has no __doPostBack, the catch just closes the window.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(FileAttach_UploadFile), "MyWin", "<script language=Javascript>window.close(); try{window.opener.__doPostBack('cmdRefresh_Click','');}catch(e){window.close();};</script>")
    End Sub
    Protected Sub fp_UploadFile()
        ' In HOST mode the upload goes to the report/invoice routine, which itself falls back to
        ' fp_SaveUploadedFile when Source is neither ReportCenter nor GlobalSettings. In other
        ' modes a file is saved only when the control posted one.
        If Session("Mode") = "HOST" Then
            fp_UploadCustomReportsAndInvoices()
        Else
            ' With no posted file nothing is saved and the status label is left as it was.
            If myFile.PostedFile Is Nothing Then
            Else
                fp_SaveUploadedFile()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Stores an uploaded report or invoice template under a per-database folder and, for reports,
    ''' registers it in ReportList. The target folder and required extension are chosen from
    ''' EntryType ("21" gives .RPT, "22" gives .RPC). The folder is created on first use, and a
    ''' numeric suffix is added to the name to avoid overwriting an existing file.
    ''' </summary>
    Private Sub fp_UploadCustomReportsAndInvoices()

        lblUploadStatus.Text = ""
        Dim sPath As String
        Dim sExt As String
        If myFile.PostedFile IsNot Nothing Then
            sPath = ""
            sExt = ""
            If ViewState("Source") = "ReportCenter" OrElse ViewState("Source") = "GlobalSettings" Then
                If ViewState("EntryType") = "21" Then 'Reports
                    ' For example, with gs_CustomReportsPath set to <root> and DBID 5, report
                    ' files go to <root>\Custom Reports\5.
                    sPath = Session("gs_CustomReportsPath") & "\Custom Reports\" & Session("DBID")
                    sExt = ".RPT"
                ElseIf ViewState("EntryType") = "22" Then 'Invoices
                    sPath = Session("gs_CustomInvoicesPath") & "\Custom Invoices\" & Session("DBID")
                    sExt = ".RPC"
                End If

                Dim file As HttpPostedFile = myFile.PostedFile

                ' An empty FileName means the form was submitted without a chosen file; then
                ' nothing is written and only the wait label is hidden.
                If file.FileName <> "" Then

                    'Check if the Directory is Present or not .
                    If Not Directory.Exists(sPath) Then
                        ' The folder is created and given permissions through
                        ' gp_ApplyFolderPermission. A failure in either step shows the alert and
                        ' leaves before any file is written.
                        Try
                            Dim oDI As DirectoryInfo = Directory.CreateDirectory(sPath)
                            gp_ApplyFolderPermission(oDI)
                        Catch ex As Exception
                            Dim msg As String = ""
                            lblWaitStatus.Style("display") = "none"
                            msg = "Unable to locate the Custom Reports\Custom Invoices folder\n"
                            msg += "\nEither the folder does not exist or you do not have proper permissions\n"
                            msg += "to access this folder.\n"
                            Alert.Show(msg, "alert", False, "MID", "Alert Panel")
                            Exit Sub
                        End Try
                    End If

                    ' The trailing backslash lets the file name be appended directly.
                    ' Session("CustomRepInv_filePath") is written only in this branch, i.e. when
                    ' the backslash had to be added.
                    If Not sPath.EndsWith("\") Then
                        sPath += "\"
                        Session("CustomRepInv_filePath") = sPath
                    End If

                    ' Path.GetFileName drops any client-side directory part of the posted name, so
                    ' only the bare name is placed under sPath.
                    Dim strFileName As String = System.IO.Path.GetFileName(file.FileName)
                    Dim strFileNameFullPath As String = sPath & strFileName
                    Dim sNewFileName As String = ""
                    Dim sTempFileName As String = ""
                    Dim strFileExt As String = ""
                    strFileExt = System.IO.Path.GetExtension(strFileName)
                    ' A file with no extension is refused before the template-type check.
                    If strFileExt = "" Then
                        lblWaitStatus.Style("display") = "none"
                        Alert.Show("This file does not have a program associated with it and therefore cannot be attached.", "alert", False, "MID", "Alert Panel")
                        Exit Sub
                    Else
                        ' The extension must match the template type regardless of case. An
                        ' invoice upload needs .rpc and a report upload needs .rpt, so "Sales.rpt"
                        ' sent as an invoice is rejected.
                        If sExt.ToUpper = ".RPC" Then
                            If strFileExt.ToUpper <> ".RPC" Then
                                lblWaitStatus.Style("display") = "none"
                                Alert.Show("Please choose a valid Invoice Template.", "alert", False, "MID", "Alert Panel")
                                Exit Sub
                            End If
                        Else
                            If sExt = ".RPT" Then
                                If strFileExt.ToUpper <> ".RPT" Then
                                    lblWaitStatus.Style("display") = "none"
                                    Alert.Show("Please choose a valid Report Template.", "alert", False, "MID", "Alert Panel")
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                    ' define the difference (addition) between filenames, adding next sequence number of a file when getting a files with the same filenames.
                    Dim iDifference As Integer
                    ' Each pass appends the next counter to the original base name, not to the
                    ' previous try. If Sales.rpt and Sales1.rpt exist, the file is saved as
                    ' Sales2.rpt. iDifference starts at 0 as a default Integer.
                    sNewFileName = System.IO.Path.GetFileNameWithoutExtension(strFileName)
                    Do While System.IO.File.Exists(strFileNameFullPath)
                        sTempFileName = sNewFileName
                        strFileExt = System.IO.Path.GetExtension(strFileName)
                        iDifference += 1
                        sTempFileName = sTempFileName & iDifference

                        strFileName = sTempFileName & strFileExt
                        strFileNameFullPath = sPath & strFileName
                    Loop
                    Try
                        ' Permissions are applied to the target path, the file is written and, for
                        ' reports, the ReportList row is inserted. An exception from any of these
                        ' shows the same save alert, so a failed insert still leaves the written
                        ' file on disk.
                        gp_ApplyFolderFilePermission(strFileNameFullPath)
                        file.SaveAs(strFileNameFullPath)

                        Dim strSQL As String
                        If ViewState("EntryType") = "21" Then

                            'Add the File in the Report list Table.
                            strSQL = "INSERT INTO ReportList (ReportID,ReportName,ReportFileName,isSystemReport,ReportGroup,LastUpdated,Industry,Description) VALUES("
                            ' ReportName takes the base name without the counter suffix, while
                            ' ReportFileName takes the name actually written, e.g. Sales and
                            ' Sales2.rpt. Single quotes are doubled so they survive inside the SQL
                            ' literals.
                            strSQL = strSQL & gf_AppendSQLInsertString(Guid.NewGuid.ToString, "GUID", CStr(Session("gs_DataProvider"))) & ",'" & sNewFileName.Replace("'", "''") & "','" & strFileName.Replace("'", "''") & "',0,'Custom Reports',"
                            ' LastUpdated is the current local time converted to UTC, formatted by
                            ' MakeUSDATE and wrapped by gf_AppendSQLInsertString for the session's
                            ' data provider.
                            strSQL = strSQL & gf_AppendSQLInsertString((MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True)), "date", CStr(Session("gs_DataProvider"))) & ",'ALL','Custom Reports');"

                            ' Only entry type "21" gets a table row; an invoice upload ends with
                            ' just the stored file.
                            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQL)
                        End If
                    Catch ex As Exception
                        Dim msg As String = ""
                        msg = "Unable to save the selected file\n"
                        msg += "\nEither the folder does not exist or you do not have proper permissions\n"
                        msg += "to access this folder.\n"
                        lblWaitStatus.Style("display") = "none"
                        Alert.Show(msg, "alert", False, "MID", "Alert Panel")
                        Exit Sub
                    End Try
                    lblWaitStatus.Style("display") = "none"
                    ' The status shows the final stored name, which may carry the counter suffix.
                    Dim strFullFileName As String = System.IO.Path.GetFileName(strFileNameFullPath)
                    lblUploadStatus.Text = "File uploaded successfully = " & strFullFileName
                End If
                lblWaitStatus.Style("display") = "none"
            Else
                fp_SaveUploadedFile()
            End If
            lblWaitStatus.Style("display") = "none"
        End If

    End Sub
    ''' <summary>
    ''' Saves an ordinary attachment into the configured attachment folder. Unless the entry is an
    ''' e-mail, it then records the stored path in LinkedFiles. The folder is read from settings
    ''' through TimeLockRegLic.ff_GetSettings on first use and cached in the session with a trailing
    ''' backslash.
    ''' </summary>
    Private Sub fp_SaveUploadedFile()
        lblUploadStatus.Text = ""
        Dim file As HttpPostedFile = myFile.PostedFile

        If file IsNot Nothing AndAlso file.FileName <> "" Then
            If Session("LinkedFilePath") Is Nothing Then
                Session("LinkedFilePath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "FileAttachmentPath", CStr(System.Web.HttpContext.Current.Session("gs_SettingPath")))
            End If

            Dim sPath As String = CStr(Session("LinkedFilePath"))

            If sPath IsNot Nothing Then
                If Not sPath.EndsWith("\") Then
                    sPath += "\"
                    Session("LinkedFilePath") = sPath
                End If
            End If
            ' Only the bare client file name is kept; it is then joined to the cached folder.
            Dim strFileName As String = System.IO.Path.GetFileName(file.FileName)
            Dim strFileNameFullPath As String = sPath & strFileName

            Dim strFileExt As String
            strFileExt = System.IO.Path.GetExtension(strFileName)
            ' Extensionless files are refused. The leading dot is trimmed because fp_checkExtType
            ' compares bare extensions, and a True result there means the type is blocked.
            If strFileExt = "" Then
                lblWaitStatus.Style("display") = "none"
                Alert.Show("This file does not have a program associated with it and therefore cannot be attached.", "alert", False, "MID", "Alert Panel")
                Exit Sub
            ElseIf fp_checkExtType(strFileExt.TrimStart("."c)) Then
                lblWaitStatus.Style("display") = "none"
                Alert.Show("This type of file cannot be attached.", "alert", False, "MID", "Alert Panel")
                Exit Sub
            End If
            Dim sNewFileName As String
            Dim sTempFileName As String
            ' define the difference (addition) between filenames, adding next sequence number of a file when getting a files with the same filenames.
            Dim iDifference As Integer
            ' This uses the same collision scheme as the report upload: report.pdf, then
            ' report1.pdf, report2.pdf and so on, until no file exists at that path.
            sNewFileName = System.IO.Path.GetFileNameWithoutExtension(strFileName)
            Do While System.IO.File.Exists(strFileNameFullPath)
                sTempFileName = sNewFileName
                strFileExt = System.IO.Path.GetExtension(strFileName)
                iDifference += 1
                sTempFileName = sTempFileName & iDifference

                strFileName = sTempFileName & strFileExt
                strFileNameFullPath = sPath & strFileName
            Loop
            Try
                ' The success text is set right after SaveAs and before the database insert. A
                ' later insert failure therefore goes to gp_ExceptionHandler while the label still
                ' reports the upload.
                file.SaveAs(strFileNameFullPath)
                Dim strFullFileName As String = System.IO.Path.GetFileName(strFileNameFullPath)
                lblWaitStatus.Style("display") = "none"
                lblUploadStatus.Text = "File uploaded successfully = " & strFullFileName

                ' Non-e-mail entries get a LinkedFiles row pointing at the stored server path.
                ' E-mail entries instead hand the path back to the opener window.
                If ViewState("EntryType") <> "EMAIL" Then
                    Const SQL_DATEV As String = "#"
                    Const SQL_DATE As String = "'"
                    Dim strFileURL As String
                    Dim strFileDate As String
                    Dim strCommand As String
                    Dim sLinkedFileID As String = Guid.NewGuid.ToString
                    Dim sDataProvider As String = CStr(Session("gs_DataProvider"))
                    Dim sLinkedRecordID As String = CStr(ViewState("LinkedRecordID"))
                    Dim sEntryType As String = CStr(ViewState("EntryType"))
                    strFileURL = strFileNameFullPath
                    Dim sDescription As String = "File: " & strFileName

                    ' The date literal is delimited by single quotes for the SQL provider and by #
                    ' marks for any other provider, with spaces around it.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        strFileDate = SQL_DATE & MakeUSDATE(System.DateTime.UtcNow, True) & SQL_DATE
                    Else
                        strFileDate = " " & SQL_DATEV & MakeUSDATE(System.DateTime.UtcNow, True) & SQL_DATEV & " "
                    End If

                    strCommand = "INSERT INTO LinkedFiles (LinkedFileID,LinkedRecordID,EntryType,FileURL,Description,LastUpdated,EmployeeID) "
                    strCommand &= "VALUES ("
                    strCommand &= gf_AppendSQLInsertString(sLinkedFileID, "GUID", sDataProvider) & ","

                    ' A payment attachment whose record is not saved yet (type "10" with the
                    ' placeholder ID) always stores the ID as a string. Otherwise the listed entry
                    ' types store it as a GUID and all others as a string.
                    If sEntryType = "10" And sLinkedRecordID = "{}UnSavedPaymentAttachments{}" Then
                        'Conditional Insert
                        strCommand &= gf_AppendSQLInsertString(sLinkedRecordID, "String", sDataProvider) & ","
                    Else
                        Select Case ViewState("EntryType")
                            Case 1, 2, 7, 8, 16, 17, 18
                                strCommand &= gf_AppendSQLInsertString(sLinkedRecordID, "GUID", sDataProvider) & ","
                            Case Else
                                strCommand &= gf_AppendSQLInsertString(sLinkedRecordID, "String", sDataProvider) & ","
                        End Select
                    End If

                    ' The values must follow the column order above: file ID, record ID, entry
                    ' type, path, description, date, user.
                    strCommand &= gf_AppendSQLInsertString(sEntryType, "Number", sDataProvider) & ","
                    strCommand &= gf_AppendSQLInsertString(strFileURL, "String", sDataProvider) & ","
                    strCommand &= gf_AppendSQLInsertString(sDescription, "String", sDataProvider) & ","
                    strCommand &= strFileDate & ","
                    strCommand &= gf_AppendSQLInsertString(CStr(Session("gs_UserID")), "String", sDataProvider)
                    strCommand &= ");"

                    Dim sTempStr As String
                    Try
                        sTempStr = gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), strCommand)
                        ' An event-log line is written only when gf_ExecuteQuery returns something
                        ' other than "0".
                        If sTempStr <> "0" Then
                            Select Case ViewState("EntryType")
                                Case 1
                                    WriteToEventLogFile(Session("gs_UserID").ToString, "Attachments", "New", strFileName)
                                Case Else
                                    WriteToEventLogFile(Session("gs_UserID").ToString, "Attachments", "New", strFileName)
                            End Select
                        End If

                    Catch ex As Exception
                        gp_ExceptionHandler(ex, False)
                    End Try
                Else
                    ' Backslashes become %2F, so X:\Att\a.txt becomes X:%2FAtt%2Fa.txt.
                    ' JavaScriptStringEncode then escapes the result for use inside the quoted
                    ' script string.
                    Dim strFileNameFullPathurl As String = strFileNameFullPath.Replace("\", "%2F")

                    ' The opener's AttachmentTempName field receives the path and RefreshOpener is
                    ' called. If that fails, the popup simply closes.
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(FileAttach_UploadFile), "MyWin", "<script language=Javascript>window.close(); try{ window.opener.document.getElementById('AttachmentTempName').value='" & HttpUtility.JavaScriptStringEncode(strFileNameFullPathurl) & "';window.opener.RefreshOpener()}catch(e){window.close();};</script>")
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False)

            End Try
        End If
        ' This is reached after a save attempt or when no file was chosen. The early exits for
        ' rejected extensions hide the label themselves.
        lblWaitStatus.Style("display") = "none"
    End Sub

    ''' <summary>
    ''' Records a user-entered web link in LinkedFiles, using the same column layout, date handling
    ''' and ID typing as the file attachment insert. The link text goes into FileURL in place of a
    ''' server path.
    ''' </summary>
    Private Sub fp_SaveURLLinkedFiles(ByVal pFileURL As String, ByVal pDescription As String)
        Const SQL_DATEV As String = "#"
        Const SQL_DATE As String = "'"

        Dim strFileURL As String
        Dim strFileDate As String
        Dim strCommand As String
        Dim sLinkedFileID As String = Guid.NewGuid.ToString
        Dim sDataProvider As String = CStr(Session("gs_DataProvider"))
        Dim sLinkedRecordID As String = CStr(ViewState("LinkedRecordID"))
        Dim sEntryType As String = CStr(ViewState("EntryType"))
        strFileURL = pFileURL
        Dim sDescription As String = pDescription

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            strFileDate = SQL_DATE & MakeUSDATE(System.DateTime.UtcNow, True) & SQL_DATE
        Else
            strFileDate = " " & SQL_DATEV & MakeUSDATE(System.DateTime.UtcNow, True) & SQL_DATEV & " "
        End If

        ' An empty EntryType (no Type in the query) stops here with an alert, before any SQL is
        ' built.
        If String.IsNullOrEmpty(ViewState("EntryType")) Then
            Alert.Show("Your attachment cannot be saved because the URL may have some invalid characters and should be properly encoded.", "alert", False, "MID", "Alert Panel")
            Exit Sub
        End If

        strCommand = "INSERT INTO LinkedFiles (LinkedFileID,LinkedRecordID,EntryType,FileURL,Description,LastUpdated,EmployeeID) "
        strCommand &= "VALUES ("
        strCommand &= gf_AppendSQLInsertString(sLinkedFileID, "GUID", sDataProvider) & ","

        If sEntryType = "10" And sLinkedRecordID = "{}UnSavedPaymentAttachments{}" Then
            'Conditional Insert
            strCommand &= gf_AppendSQLInsertString(sLinkedRecordID, "String", sDataProvider) & ","
        Else
            Select Case ViewState("EntryType")
                ' Here the cases are strings, while fp_SaveUploadedFile lists them as numbers;
                ' both are matched against the query-string text held in ViewState.
                Case "1", "2", "7", "8", "16", "17", "18"
                    strCommand &= gf_AppendSQLInsertString(sLinkedRecordID, "GUID", sDataProvider) & ","
                Case Else
                    strCommand &= gf_AppendSQLInsertString(sLinkedRecordID, "String", sDataProvider) & ","
            End Select
        End If

        strCommand &= gf_AppendSQLInsertString(sEntryType, "Number", sDataProvider) & ","
        strCommand &= gf_AppendSQLInsertString(strFileURL, "String", sDataProvider) & ","
        strCommand &= gf_AppendSQLInsertString(sDescription, "String", sDataProvider) & ","
        strCommand &= strFileDate & ","
        strCommand &= gf_AppendSQLInsertString(CStr(Session("gs_UserID")), "String", sDataProvider)
        strCommand &= ");"

        Dim sTempStr As String
        Try
            sTempStr = gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), strCommand)
            ' As with file attachments, the link text is logged only when the query result is not
            ' "0".
            If sTempStr <> "0" Then
                Select Case ViewState("EntryType")
                    Case 1
                        WriteToEventLogFile(Session("gs_UserID").ToString, "Attachments", "New", strFileURL)
                    Case Else
                        WriteToEventLogFile(Session("gs_UserID").ToString, "Attachments", "New", strFileURL)
                End Select
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        End Try
    End Sub
    Protected Sub cmdAttach_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAttach.Click
        ' Every attach click goes through the HOST/non-HOST dispatch in fp_UploadFile.
        fp_UploadFile()

    End Sub
    ''' <summary>
    ''' Returns True for extensions that must be rejected. The check is case-insensitive and covers
    ''' only exe and dll, e.g. "EXE" becomes "exe" and returns True.
    ''' </summary>
    Private Function fp_checkExtType(ByVal pfileExt As String) As Boolean
        Dim sFileExt As String = pfileExt.ToLower


        If sFileExt = "exe" OrElse sFileExt = "dll" Then
            Return True
        Else
            Return False
        End If
    End Function

    Protected Sub btnSaveLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveLink.Click
        fp_SaveURLLink()
        ' The popup is closed only when the same trim and length test used in fp_SaveURLLink
        ' passes, so it stays open to show the empty or too-long alert.
        If txtAddLink.Text.Trim <> "" AndAlso Len(txtAddLink.Text.Trim) <= 255 Then
            btnCloseLink_Click(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Validates the link text and chooses a description before handing both to
    ''' fp_SaveURLLinkedFiles. An empty description defaults to "Web File".
    ''' </summary>
    Protected Sub fp_SaveURLLink()
        Dim sFileURL As String = txtAddLink.Text.Trim

        If sFileURL = "" Then
            Alert.Show("Please enter link data", "alert", False, "MID", "Alert Panel")
            Exit Sub
        Else
            'only 255 characters are allowed, because the table is hidden and the field length cannot be changed.

            If Len(sFileURL) > 255 Then

                Alert.Show("The length of link cannot be greater than 255 characters. Please provide short links", "alert", False, "MID", "Alert Panel")
                Exit Sub
            Else
                Dim sDescription As String
                If txtDescription.Text.Trim = "" Then
                    sDescription = "Web File"

                Else
                    sDescription = txtDescription.Text.Trim
                End If
                fp_SaveURLLinkedFiles(txtAddLink.Text.Trim, sDescription)
            End If
        End If
    End Sub

    Protected Sub btnCloseLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCloseLink.Click
        ' This uses the same close-and-refresh script as cmdCancel, so the opener reloads and
        ' shows the newly saved link.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(FileAttach_UploadFile), "MyWin", "<script language=Javascript>window.close(); try{window.opener.__doPostBack('cmdRefresh_Click','');}catch(e){window.close();};</script>")
    End Sub

End Class
