Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports System.IO
Imports System.Security.Permissions
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.ReportAppServer
Imports System.Data.SqlClient
Imports System.Text
Partial Class Report_View
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Running record-selection formula shared by the filter functions below. The first function to
    ''' run sets it, and each later one appends ' and ' plus its own clause, so the order of calls
    ''' decides the clause order. It belongs to the page instance, so it starts empty on every
    ''' request.
    ''' </summary>
    Dim Selection_Formula As String = String.Empty
    Dim Record_Selection As String = String.Empty
    Dim s_RName As String = String.Empty
    ''' <summary>
    ''' Bound values for the two date ranges. filterDate1 writes date1a/date1b and filterDate2
    ''' writes date2a/date2b, each between hash delimiters. The session DateFilter keys only decide
    ''' whether a range clause is written at all.
    ''' </summary>
    Dim date1a As String = String.Empty
    Dim date1b As String = String.Empty
    Dim date2a As String = String.Empty
    Dim date2b As String = String.Empty
    Dim hash As String = String.Empty
    ''' <summary>
    ''' Declared Shared, so one value is held for the whole application and seen by every user's
    ''' page, not kept per session. Page_Load resets it to 0 on each first (non-postback) load.
    ''' </summary>
    Shared LastPageNumber As Integer
    Protected WithEvents Panel1 As System.Web.UI.WebControls.Panel
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region
    ''' <summary>
    ''' Page-level report document, created new for every request. The sort, record-count and
    ''' Excel-option helpers use it only when its FileName is non-empty; otherwise they fall back to
    ''' Session("currentReport").
    ''' </summary>
    Public crReportDocument As New Global.CrystalDecisions.CrystalReports.Engine.ReportDocument

    Protected Sub Page_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()

    End Sub


    ''' <summary>
    ''' Takes one of two paths. An IsClosing query string disposes the report held at index ID in
    ''' Session("ReportObjects") and closes the window. Otherwise, on the first load, the page picks
    ''' the invoice-review (IR) or bill-review (BR) report file, binds Session("currentReport"),
    ''' checks employee control, registers the document in the session list and wires the client
    ''' toolbar. fp_NoToolbarForParamCheck runs on every non-closing request, postbacks included,
    ''' unless the method exits early.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' On a first load, a TempCalledFrom value marks the request as coming from invoice review.
        ' The same assignment is repeated further down, after CalledFrom has been cleared.
        If Not Page.IsPostBack Then
            If Not Session("TempCalledFrom") Is Nothing Then
                Session("CalledFrom") = "Billing\InvReview.aspx"
            End If
        End If

        ' The viewer DPI comes from the session only when the stored value is non-empty and
        ' numeric; for example '120' sets RenderingDPI to 120. Any other value leaves the viewer
        ' default in place.
        If Session("ClientDPI") <> "" Then
            If IsNumeric(Session("ClientDPI")) Then
                Me.CrystalReportViewer1.RenderingDPI = CInt(Session("ClientDPI"))
            End If
        End If
        '---The following will Close the Report if its called by the External Window
        If Not Request.QueryString("IsClosing") Is Nothing Then
            Try
                Dim index1 As String
                Dim objReport1 As New ReportDocument
                Dim ReportObjects1 As New ArrayList
                Page.ClientScript.RegisterClientScriptBlock(GetType(Report_View), "ExpWinScript", "<script language=Javascript> window.close();</script>")
                ' ID is the list index this window was given by fp_AddSessionArray and kept in
                ' lblReportIndex. A missing, non-numeric or out-of-range ID throws and lands in
                ' the Catch, which still disposes the viewer.
                index1 = Request("ID")
                ReportObjects1 = CType(Session("ReportObjects"), ArrayList)
                objReport1 = CType(ReportObjects1(CInt(index1)), ReportDocument)
                If Not objReport1 Is Nothing Then
                    objReport1.Close()
                    objReport1.Dispose()
                End If
                ' The slot is set to Nothing rather than removed, so every other open window's
                ' stored index still points at its own document. Removing the entry would shift
                ' all later entries down by one.
                ReportObjects1(CInt(index1)) = Nothing
                Session.Item("ReportObjects") = ReportObjects1
                CrystalReportViewer1.Dispose()
            Catch ex As Exception
                CrystalReportViewer1.Dispose()
            End Try
        Else
            ' Label1 carries error text only. It is hidden here and shown again by the early exits
            ' below.
            Label1.Visible = False
            ' Reports opened from the navigator start without carried-over filters. All ten date
            ' and other filter keys are cleared on every request, postbacks included, so
            ' filterProjectID and the other filter functions find no bounds.
            If Session("ReportFromNavigator") = True Then
                Session("DateFilter1a") = Nothing
                Session("DateFilter1b") = Nothing
                Session("DateFilter2a") = Nothing
                Session("DateFilter2b") = Nothing
                Session("OtherFilter1a") = Nothing
                Session("OtherFilter1b") = Nothing
                Session("OtherFilter2a") = Nothing
                Session("OtherFilter2b") = Nothing
                Session("OtherFilter3a") = Nothing
                Session("OtherFilter3b") = Nothing
            End If
            If Page.IsPostBack = False Then
                LastPageNumber = 0
                ' CalledFrom is cleared and then set again for each report type below.
                ' ff_SetReportFile picks an invoice template only when it is exactly
                ' 'Billing\InvReview.aspx'.
                Session("CalledFrom") = ""
                If Not Session("TempCalledFrom") Is Nothing Then
                    Session("CalledFrom") = "Billing\InvReview.aspx"
                End If


                ' A session report whose ReportSource is gone cannot be shown. The page alerts the
                ' user, disposes the viewer and stops before any binding or list registration.
                If Not Session("currentReport") Is Nothing Then
                    If CType(HttpContext.Current.Session("currentReport"), ReportDocument).ReportSource Is Nothing Then
                        Dim St_MSG As String
                        St_MSG = "This Page has lost the report connection.Please enable downloads in your browser\'s security settings and try again."
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Report_View), "InfoAlert", "<script language=Javascript> alert('" + St_MSG & "');</script>")

                        CrystalReportViewer1.Dispose()
                        Exit Sub
                    End If
                End If

                ' On entry, Report_Name holds the short code 'IR' or 'BR'. ff_SetReportFile
                ' overwrites it with the full path of the chosen report file, so after that call
                ' it no longer holds either code.
                If Session("Report_Name") = "IR" Then
                    ' Emailing stays available only when the invoice-review email permission is
                    ' set; otherwise the email button is disabled.
                    If Not Session("AllowEmailInvoices_IR") Then
                        cmdEmail.Enabled = False
                    End If
                    Session("CalledFrom") = "Billing\InvReview.aspx"

                    ' Without a contract type no invoice template can be chosen. A message
                    ' replaces the viewer and the toolbar, and the method returns.
                    If Session("IR_ContractType") & "".Trim = "" Then
                        Label1.Visible = True
                        pnlToolBar.Visible = False
                        Label1.Text = "Please select an Invoice before printing"
                        CrystalReportViewer1.Visible = False
                        Exit Sub
                    End If

                    ' When the collection flow has stored its own print permission, that value
                    ' replaces the invoice-review one before the check below.
                    If Not IsNothing(Session("Collection_AllowtoPrintPrevInvs_IR")) Then
                        Session("AllowtoPrintPrevInvs_IR") = Session("Collection_AllowtoPrintPrevInvs_IR")
                    End If

                    ' Users without print permission are sent to default.aspx. Scroll-position
                    ' maintenance is switched off first, and Response.End stops the rest of the
                    ' page.
                    If Session("AllowtoPrintPrevInvs_IR") = False Then
                        'maintainScrollPositionOnPostback first changed to false
                        Me.MaintainScrollPositionOnPostBack = False
                        Me.Response.Redirect("default.aspx")
                        Response.End()
                    End If

                    ' Provider swap. A session set to 'SQL' is switched to 'JET' while
                    ' ff_SetReportFile runs, and gs_DataProvider_Original = 'SQL' records that a
                    ' restore is owed. Both outcomes below restore 'SQL' and clear the marker.
                    Session("gs_DataProvider_Original") = ""

                    If Session("gs_DataProvider") = "SQL" Then
                        Session("gs_DataProvider_Original") = "SQL"
                        Session("gs_DataProvider") = "JET"
                    End If

                    ' The lookup result decides only whether the method returns early; the
                    ' provider is restored in either case.
                    If ff_SetReportFile() = False Then
                        If Session("gs_DataProvider_Original") = "SQL" Then
                            Session("gs_DataProvider_Original") = ""
                            Session("gs_DataProvider") = "SQL"
                        End If
                        Exit Sub
                    Else
                        If Session("gs_DataProvider_Original") = "SQL" Then
                            Session("gs_DataProvider_Original") = ""
                            Session("gs_DataProvider") = "SQL"
                        End If
                    End If

                ElseIf Session("Report_Name") = "BR" Then 'Call the Bill Review Report'
                    ' 'Billing\BR.aspx' is not the invoice-review value, so ff_SetReportFile takes
                    ' its bill-review branch for this report.
                    Session("CalledFrom") = "Billing\BR.aspx"
                    ' Without AllowPrint_BR the user is redirected in the same way as in the
                    ' invoice branch.
                    If Session("AllowPrint_BR") = False Then
                        'maintainScrollPositionOnPostback first changed to false
                        Me.MaintainScrollPositionOnPostBack = False
                        Me.Response.Redirect("default.aspx")
                        Response.End()
                    End If

                    ' Same provider swap as in the invoice branch, wrapped around the same lookup.
                    Session("gs_DataProvider_Original") = ""

                    If Session("gs_DataProvider") = "SQL" Then
                        Session("gs_DataProvider_Original") = "SQL"
                        Session("gs_DataProvider") = "JET"
                    End If

                    If ff_SetReportFile() = False Then
                        If Session("gs_DataProvider_Original") = "SQL" Then
                            Session("gs_DataProvider_Original") = ""
                            Session("gs_DataProvider") = "SQL"
                        End If
                        Exit Sub
                    Else
                        If Session("gs_DataProvider_Original") = "SQL" Then
                            Session("gs_DataProvider_Original") = ""
                            Session("gs_DataProvider") = "SQL"
                        End If
                    End If

                End If
                ' Both the print link and the print button run the client-side PrintReport
                ' function instead of posting back.
                lnkPrint.Attributes.Add("href", "javascript:PrintReport()")
                cmdPrint.Attributes.Add("onclick", "javascript:PrintReport()")

                'To accomodate Billing Report
                Session("gs_DataProvider_Original") = ""

                ' A second provider swap covers the employee-control check and the list
                ' registration below. It applies to every report, not only IR and BR.
                If Session("gs_DataProvider") = "SQL" Then
                    Session("gs_DataProvider_Original") = "SQL"
                    Session("gs_DataProvider") = "JET"
                End If

                ' The session report is bound to the viewer before the access check. If
                ' gp_CheckEmployeeControl returns False, including when it throws, the viewer is
                ' disposed, the access-limit message is shown and nothing is registered.
                If Not Session("currentReport") Is Nothing Then
                    Me.CrystalReportViewer1.ReportSource = CType(Session("currentReport"), ReportDocument)

                    If Not gp_CheckEmployeeControl(CType(Session("currentReport"), ReportDocument)) Then
                        fp_HandleRASAPIFilterLimit_Access()
                        Return
                    End If

                End If

                ' Registration prefers Session("currentReport"); Session("crReportDocument") is
                ' used only when there is no current report. The chosen document is appended to
                ' the session list, and its index is written to lblReportIndex.
                If Not Session("currentReport") Is Nothing Then
                    fp_AddSessionArray("currentReport")
                ElseIf Not Session("crReportDocument") Is Nothing Then
                    fp_AddSessionArray("crReportDocument")
                End If


                If Session("gs_DataProvider_Original") = "SQL" Then
                    Session("gs_DataProvider_Original") = ""
                    Session("gs_DataProvider") = "SQL"
                End If

                Dim Path As String = String.Empty
                ' Per-session export folder. With PhysicalApplicationPath 'C:\site\' and session
                ' ID 'x1' the value is 'C:\site\ReportExports\x1'; it is stored in
                ' Session("Path").
                Path = Request.PhysicalApplicationPath & "ReportExports\" & Session.SessionID
                Session("Path") = Path
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Report_Center.htm','false')")
                lnkClose.Attributes.Add("href", "javascript:window.close();")
                cmdClose.Attributes.Add("onclick", "javascript:window.close();")
                Dim ReportName As String = ""
                Dim FileName As String = ""
                Dim ReportFileName As String = ""
                'Email Reports----
                If crReportDocument.FileName <> "" Then
                    FileName = crReportDocument.FileName.Substring(crReportDocument.FileName.LastIndexOf("\") + 1)
                    Session("RptInEmail") = crReportDocument
                ElseIf Not Session("currentReport") Is Nothing Then
                    FileName = CType(HttpContext.Current.Session("currentReport"), ReportDocument).FileName.Substring(CType(HttpContext.Current.Session("currentReport"), ReportDocument).FileName.LastIndexOf("\") + 1)
                    Session("RptInEmail") = CType(HttpContext.Current.Session("currentReport"), ReportDocument)
                End If


                Dim SQLStmt As String = ""
                ' ReportList maps a stored file name to its display name. Single quotes in the
                ' name are doubled so the name stays inside the SQL string literal.
                SQLStmt = "SELECT ReportName FROM ReportList WHERE ReportFileName='" & FileName.Replace("'", "''") & "';"

                ReportFileName = FileName
                ReportName = gf_ExecuteQueryScalar(SQLStmt, CType(Session("cnGlobal"), OleDbConnection))

                ' The extension is removed by replacing the text from the last dot onward, so
                ' 'Invoice.rpc' becomes 'Invoice'.
                If FileName <> "" Then
                    FileName = FileName.Replace(FileName.Substring(FileName.LastIndexOf(".")), "")
                End If
                ' When a choice is made, the email list passes the display name, the file name
                ' without extension and the full file name to the client OpenEmail function.
                ' Losing focus hides and clears the list. The email button only shows the list,
                ' and its return false cancels the postback.
                ListEmail.Attributes.Add("onchange", "javascript:OpenEmail('" & "ListEmail" & "','" & ReportName & "','" & FileName & "','" & ReportFileName & "');")
                ListEmail.Attributes.Add("onblur", "javascript:HideObject('" & "ListEmail" & "'); javascript:clearSelectionList('" & "ListEmail" & "');")
                cmdEmail.Attributes.Add("onclick", "javascript:ShowObject('" & "ListEmail" & "');return false")
                ' Changing the sort field only resets the client sort buttons; it does not post
                ' back.
                cmbSort.Attributes.Add("onchange", "javascript:resetbuttons();return false")


            End If
            fp_NoToolbarForParamCheck()


        End If


    End Sub

    ''' <summary>
    ''' Appends the document stored under session key pSession to Session("ReportObjects") and
    ''' records its position. Later requests from this window use that position to find the document
    ''' again: fp_ReLinkReport, fp_NoToolbarForParamCheck and the IsClosing path. The list only
    ''' grows, and closed documents leave Nothing in their slot.
    ''' </summary>
    Private Sub fp_AddSessionArray(ByRef pSession As String)
        Dim ReportObjects As New ArrayList
        Dim index As Integer
        If Not Session("ReportObjects") Is Nothing Then
            ReportObjects = CType(Session("ReportObjects"), ArrayList)
        Else
            ReportObjects = New ArrayList
        End If

        ' Only live (non-Nothing) entries count toward the cap. When exactly 10 are live,
        ' fp_RemoveSessionArray closes the first 5 live ones in list order. For example, live
        ' entries at indexes 0-9 leave 5-9 open, and the new report is added at index 10.
        Dim cntPage As Integer = 0
        For index = 0 To ReportObjects.Count - 1
            If Not ReportObjects(index) Is Nothing Then
                cntPage = cntPage + 1
            End If
        Next
        If cntPage = 10 Then
            fp_RemoveSessionArray(ReportObjects, 5)
        End If


        ' The new index is the list count before the add, which is the position Add uses. This
        ' number, stored as text in lblReportIndex, is how the page finds its document on
        ' postback.
        index = ReportObjects.Count
        ReportObjects.Add(CType(Session(pSession), ReportDocument))
        Me.lblReportIndex.Text = CStr(index)
        index = index + 1

        Session("ReportObjects") = ReportObjects
        ' The browser title shows the product name and the report file name after the last
        ' backslash. A failure here only leaves the title unchanged.
        Try
            Dim ReportName As String = CType(Session(pSession), ReportDocument).FileName
            If ReportName <> "" Then
                Me.Title = Session("gs_MyProductName") + " Reports - " & ReportName.Substring(ReportName.LastIndexOf("\") + 1)
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Walks the list from index 0, closing, disposing and nulling live entries until pLimit of
    ''' them are done. Nothing slots are skipped and not counted. Slots are nulled, never removed,
    ''' so indexes stored elsewhere stay valid.
    ''' </summary>
    Private Sub fp_RemoveSessionArray(ByRef sArray As ArrayList, ByRef pLimit As Integer)
        Dim i As Integer
        For i = 0 To sArray.Count - 1
            If pLimit <> 0 Then
                Dim objReport As New ReportDocument
                objReport = CType(sArray(i), ReportDocument)
                If Not objReport Is Nothing Then
                    objReport.Close()
                    objReport.Dispose()
                    sArray(i) = Nothing
                    pLimit = pLimit - 1
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' Shown when the employee-control check fails. The viewer is disposed and unbound, the toolbar
    ''' is hidden, and Label1 shows the message wrapped by gf_BuildHTMLErrMsg. The text uses the
    ''' custom employee label from gs_Employee_CusLabels_0.
    ''' </summary>
    Public Sub fp_HandleRASAPIFilterLimit_Access()
        CrystalReportViewer1.Dispose()
        CrystalReportViewer1.ReportSource = Nothing
        Dim msg As String = Session("gs_Employee_CusLabels_0") & " Control set for the logged user exceeds the maximum number of 250 items on a MS Access database." & vbNewLine
        msg += "To view this report, either decrease the number of items assigned in " & Session("gs_Employee_CusLabels_0") & " Control or upsize to a MS SQL Server database." & vbNewLine & vbNewLine
        msg += "For futher information on how to upsize to a SQL Server database, please call (555) 010-0199 or send an email to support@vendor.example"
        Label1.Visible = True
        pnlToolBar.Visible = False
        Label1.Text = gf_BuildHTMLErrMsg(msg)
        lblTotalRecords.Text = "No Data"
    End Sub

#Region "Filter Report"

    ''' <summary>
    ''' Adds a project range clause when both OtherFilter1a and OtherFilter1b are set. With
    ''' tblProject 'Project.ProjectID', bounds 'A100' and 'A200', and an empty formula, the result
    ''' is {Project.ProjectID} in 'A100' to 'A200'. If another filter ran first, ' and ' plus this
    ''' clause is appended instead. When either bound is missing it returns an empty string and
    ''' leaves Selection_Formula as it was.
    ''' </summary>
    Public Function filterProjectID(ByVal tblProject As String) As String
        If Not Session("OtherFilter1a") = Nothing And Not Session("OtherFilter1b") = Nothing Then
            If Selection_Formula = "" Then
                Selection_Formula = "{" + tblProject + "} in " + "'" & Session("OtherFilter1a") & "'" & " to " & "'" & Session("OtherFilter1b") & "'"
            Else
                Selection_Formula = Selection_Formula + " and " + "{" + tblProject + "} in " + "'" & Session("OtherFilter1a") & "'" & " to " & "'" & Session("OtherFilter1b") & "'"
            End If
            Return Selection_Formula
        Else : Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Same pattern as filterProjectID for the client range held in OtherFilter2a/OtherFilter2b.
    ''' The bound values go into the formula between single quotes exactly as stored.
    ''' </summary>
    Public Function filterClientID(ByVal tblClient As String) As String
        If Not Session("OtherFilter2a") = Nothing And Not Session("OtherFilter2b") = Nothing Then
            If Selection_Formula = "" Then
                Selection_Formula = "{" + tblClient + "} in " + "'" & Session("OtherFilter2a") & "'" & " to " & "'" & Session("OtherFilter2b") & "'"
            Else
                Selection_Formula = Selection_Formula + " and " + "{" + tblClient + "} in " + "'" & Session("OtherFilter2a") & "'" & " to " & "'" & Session("OtherFilter2b") & "'"
            End If
            Return Selection_Formula
        Else : Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Same pattern again for the employee range held in OtherFilter3a/OtherFilter3b.
    ''' </summary>
    Public Function filterEmployeeID(ByVal tblEmployeeID As String) As String
        If Not Session("OtherFilter3a") = Nothing And Not Session("OtherFilter3b") = Nothing Then
            If Selection_Formula = "" Then
                Selection_Formula = "{" + tblEmployeeID + "} in " + "'" & Session("OtherFilter3a") & "'" & " to " & "'" & Session("OtherFilter3b") & "'"
            Else
                Selection_Formula = Selection_Formula + " and " + "{" + tblEmployeeID + "} in " + "'" & Session("OtherFilter3a") & "'" & " to " & "'" & Session("OtherFilter3b") & "'"
            End If
            Return Selection_Formula
        Else
            Return String.Empty
        End If
    End Function


    ''' <summary>
    ''' Builds a date range clause. The session keys DateFilter1a/DateFilter1b only gate it; the
    ''' bounds written are the page fields date1a and date1b, each wrapped in the hash delimiter and
    ''' joined with ' to '.
    ''' </summary>
    Public Function filterDate1(ByVal tblDate1 As String) As String
        If Not Session("DateFilter1a") = Nothing And Not Session("DateFilter1b") = Nothing Then
            If Selection_Formula = "" Then
                Selection_Formula = "{" + tblDate1 + "} in " + hash + date1a + hash + " to " + hash + date1b + hash
            Else
                Selection_Formula = Selection_Formula + " and {" + tblDate1 + "} in " + hash + date1a + hash + " to " + hash + date1b + hash
            End If
            Return Selection_Formula
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Second date range with the same structure: DateFilter2a/DateFilter2b are the gate and
    ''' date2a/date2b are the bounds.
    ''' </summary>
    Public Function filterDate2(ByVal tblDate2 As String) As String
        If Not Session("DateFilter2a") = Nothing And Not Session("DateFilter2b") = Nothing Then
            If Selection_Formula = "" Then
                Selection_Formula = "{" + tblDate2 + "} in " + hash + date2a + hash + " to " + hash + date2b + hash
            Else
                Selection_Formula = Selection_Formula + " and {" + tblDate2 + "} in " + hash + date2a + hash + " to " + hash + date2b + hash
            End If
            Return Selection_Formula
        Else
            Return String.Empty
        End If
    End Function

#End Region

    ''' <summary>
    ''' Hides the viewer and its page navigation links.
    ''' </summary>
    Private Sub Hide_Controls()
        CrystalReportViewer1.Visible = False
        lnkfirst.Visible = False
        lnkfirst.Visible = False
        lnknext.Visible = False
        lnkprev.Visible = False
        lnklnklast.Visible = False
    End Sub

    ''' <summary>
    ''' Writes the not-authorized message straight into the response stream, so it appears ahead of
    ''' the page's own rendered markup.
    ''' </summary>
    Private Sub message_SecurityOn()
        Response.Write("<CENTER><br><br><br><br><br><br><br><br><br><FONT Face= 'Verdana' Color ='Red'>You are not Authorized to view this Report...</B></FONT><br><P><P><FONT Face= 'Verdana'  size='2'>Contact your administrator.<BR></FONT></CENTER>")
    End Sub

    ''' <summary>
    ''' Points every database connection in the report at the SQL Server named in the session,
    ''' working through the report's RAS client document. For each connection, the original is first
    ''' copied into oCRDataDefConnectionInfo_New to serve as the old connection. The original's
    ''' logon property bag is then rewritten, and ReplaceConnection swaps the copy for the edited
    ''' info, passing the report's parameter fields along. A non-empty fs_ArchiveConnectString
    ''' selects the archive catalog, for example 'Billing' becomes 'BillingARK'; only whether it is
    ''' empty matters.
    ''' </summary>
    Public Sub Use_in_proc_RAS(ByRef m_crNetDoc As ReportDocument, ByRef fs_ArchiveConnectString As String)

        Dim oDataDefFields As CrystalDecisions.ReportAppServer.DataDefModel.Fields = New CrystalDecisions.ReportAppServer.DataDefModel.Fields
        Dim oConnInfos_new As New CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfos
        Dim oCRDataDefConnectionInfo As New CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo
        Dim oCRDataDefConnectionInfo_New As New CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo
        Dim oPropertyBag As New CrystalDecisions.ReportAppServer.DataDefModel.PropertyBag
        Dim oreportClientDoc As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument
        Dim oConnInfos As CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfos

        Dim iConnCount As Int16

        oreportClientDoc = m_crNetDoc.ReportClientDocument

        oConnInfos = oreportClientDoc.DatabaseController.GetConnectionInfos(Nothing)

        For iConnCount = 0 To oConnInfos.Count - 1

            'Get Connection information object. 
            oCRDataDefConnectionInfo = oConnInfos(iConnCount)

            ' The unedited copy is taken before any change, so ReplaceConnection below can still
            ' match the connection as it was.
            CType(oConnInfos(iConnCount), CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo).CopyTo(oCRDataDefConnectionInfo_New, True)

            ' QE_LogonProperties holds the OLE DB logon settings. The edits below go into this
            ' bag, and it is written back near the end of the loop.
            oPropertyBag = CType(oCRDataDefConnectionInfo.Attributes.ObjectValue("QE_LogonProperties"), Global.CrystalDecisions.ReportAppServer.DataDefModel.PropertyBag)

            ' The Add calls seed each key that the With block assigns, and 'Database Type' is
            ' removed, before any value is set.
            oPropertyBag.Add("Connect Timeout", "0")
            oPropertyBag.Add("General Timeout", "0")
            oPropertyBag.Add("Initial Catalog", "0")
            oPropertyBag.Add("Integrated Security", "0")
            oPropertyBag.Add("Tag with column collation when possible", "0")
            oPropertyBag.Add("Use Encryption for Data", "0")
            oPropertyBag.Remove("Database Type")
            With oPropertyBag

                ' Server, provider and timeouts come from fixed values and the session. The
                ' catalog and the security mode are chosen just below.
                .Item("Data Source") = Session("gs_ServerName")
                .Item("Locale Identifier") = "1033"
                .Item("OLE DB Services") = "-5"
                .Item("Provider") = "SQLOLEDB"
                .Item("Connect Timeout") = "15"
                .Item("General Timeout") = "0"

                'Changing the Database for Export Utility, if not blank.
                If fs_ArchiveConnectString = "" Then
                    .Item("Initial Catalog") = Session("gs_InitialCatalog")
                Else
                    .Item("Initial Catalog") = Session("gs_InitialCatalog") & "ARK"

                End If

                ' UseWinAuth = 0 means SQL logins: Integrated Security is '0', and the user name
                ' and password are set from gs_saUID/gs_saPWD further down. Any other value sets
                ' Integrated Security to '1' and leaves the credentials unset.
                If Session("UseWinAuth") = 0 Then
                    .Item("Integrated Security") = "0"
                Else
                    .Item("Integrated Security") = "1"
                End If

                .Item("Tag with column collation when possible") = "0"
                .Item("Use Encryption for Data") = "0"

            End With

            ' The connection's own attributes get the same database and server, so they match the
            ' property bag.
            With oConnInfos.Item(iConnCount).Attributes

                If fs_ArchiveConnectString = "" Then
                    .Item("QE_DatabaseName") = Session("gs_InitialCatalog")
                Else
                    .Item("QE_DatabaseName") = Session("gs_InitialCatalog") & "ARK"
                End If

                .Item("QE_ServerDescription") = Session("gs_ServerName")
            End With

            If Session("UseWinAuth") = 0 Then
                oConnInfos.Item(iConnCount).UserName = Session("gs_saUID")
                oConnInfos.Item(iConnCount).Password = Session("gs_saPWD")
            End If
            ' The edited bag is written back onto the connection info before the replace.
            oCRDataDefConnectionInfo.Attributes.ObjectValue("QE_LogonProperties") = oPropertyBag

            oConnInfos_new.Add(oCRDataDefConnectionInfo)
            oConnInfos_new.Item(iConnCount) = oCRDataDefConnectionInfo
            oConnInfos_new = oConnInfos
            oCRDataDefConnectionInfo = oConnInfos_new.Item(iConnCount)
            oDataDefFields = oreportClientDoc.DataDefController.DataDefinition.ParameterFields
            ' Replaces the unedited copy with the edited connection, carrying the current
            ' parameter fields along.
            oreportClientDoc.DatabaseController.ReplaceConnection(oCRDataDefConnectionInfo_New, oCRDataDefConnectionInfo, oDataDefFields, 4)

        Next

    End Sub
    ''' <summary>
    ''' Picks the report file for the request and stores its full path in Session("Report_Name").
    ''' For invoice review, the contract type is mapped to a template under InvoicesPath. A 'Custom'
    ''' project invoice first tries the project's own file through CheckFileExists and falls back to
    ''' the type's default template when that returns empty. Any other caller gets the bill review
    ''' details report under ReportsPath. The only Return is True.
    ''' </summary>
    Private Function ff_SetReportFile() As Boolean
        Dim s_DefaultCostPlus As String

        ' Cost-plus invoices use a template path from the setting REPORTS_COSTPLUSINV, taken
        ' relative to InvoicesPath. 'Cost Plus Invoices\Cost Plus(by emp title).rpc' is the
        ' default passed to gf_GetSettings.
        s_DefaultCostPlus = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_COSTPLUSINV", "Cost Plus Invoices\Cost Plus(by emp title).rpc", False, "")

        'Checked if the report being called is from the InvReview.aspx page, set  Session("s_ReportFile") = actual file path with name of the invoice being pulled.
        If Session("CalledFrom") = "Billing\InvReview.aspx" Then

            ' The joint, manual and void flags override the stored contract type, in that order of
            ' precedence. An invoice flagged as both joint and void is treated as JOINT.
            If Session("IR_IsJointInv") = True Then
                Session("IR_ContractType") = "JOINT"
            ElseIf Session("IR_IsManualInv") = True Then
                Session("IR_ContractType") = "MANUAL"
            ElseIf Session("IsVoidInv") = True Then
                Session("IR_ContractType") = "VOID"
            End If

            ' These contract-type tests are exact, case-sensitive matches, unlike the cost-plus
            ' and marketing tests below, which compare upper-cased text. For example, type 'Fixed'
            ' with a non-custom invoice and InvoicesPath 'D:\Inv' gives 'D:\Inv\Fixed
            ' Invoices\Fixed Invoice.rpc'.
            If Session("IR_ContractType") = "Hourly" Or Session("IR_ContractType") = "Hourly Not to Exceed" Then
                If Session("IR_ProjectInvoiceType") = "Custom" Then
                    ' CheckFileExists returns one of three things: the path as given when the file
                    ' exists, a match found in a subfolder of Reports or Invoices, or an empty
                    ' string. In the empty case the hourly default is used.
                    Session("Report_Name") = CheckFileExists(Session("InvoicesPath") & "\" & Session("IR_ProjectInvoiceFile"))
                    If Session("Report_Name") = "" Then
                        Session("Report_Name") = Session("InvoicesPath") & "\Hourly Invoices\Hourly Invoice.rpc"
                    End If
                Else
                    Session("Report_Name") = Session("InvoicesPath") & "\Hourly Invoices\Hourly Invoice.rpc"
                End If
            ElseIf Session("IR_ContractType") = "Fixed" Or _
                Session("IR_ContractType") = "Recurring" Or _
                Session("IR_ContractType") = "Recurring With Cap" Or _
                Session("IR_ContractType") = "Recurring + Expense" Then
                If Session("IR_ProjectInvoiceType") = "Custom" Then
                    Session("Report_Name") = CheckFileExists(Session("InvoicesPath") & "\" & Session("IR_ProjectInvoiceFile"))
                    If Session("Report_Name") = "" Then
                        Session("Report_Name") = Session("InvoicesPath") & "\Fixed Invoices\Fixed Invoice.rpc"
                    End If
                Else
                    Session("Report_Name") = Session("InvoicesPath") & "\Fixed Invoices\Fixed Invoice.rpc"
                End If
            ElseIf Session("IR_ContractType") = "JOINT" Then
                If Session("IR_ProjectInvoiceType") = "Custom" Then
                    Session("Report_Name") = CheckFileExists(Session("InvoicesPath") & "\" & Session("IR_ProjectInvoiceFile"))
                    If Session("Report_Name") = "" Then
                        Session("Report_Name") = Session("InvoicesPath") & "\Joint Invoices\Joint Invoice.rpc"
                    End If
                Else
                    Session("Report_Name") = Session("InvoicesPath") & "\Joint Invoices\Joint Invoice.rpc"
                End If
            ElseIf Session("IR_ContractType") = "MANUAL" Then
                If Session("IR_ProjectInvoiceType") = "Custom" Then
                    Session("Report_Name") = CheckFileExists(Session("InvoicesPath") & "\" & Session("IR_ProjectInvoiceFile"))
                    If Session("Report_Name") = "" Then
                        Session("Report_Name") = Session("InvoicesPath") & "\Manual Invoices\Manual Invoice.rpc"
                    End If
                Else
                    Session("Report_Name") = Session("InvoicesPath") & "\Manual Invoices\Manual Invoice.rpc"
                End If
            ElseIf Session("IR_ContractType") = "VOID" Then
                ' Void invoices use the hourly void template in every case, custom or not.
                If Session("IR_ProjectInvoiceType") = "Custom" Then
                    Session("Report_Name") = Session("InvoicesPath") & "\Hourly Invoices\Hourly Void Invoice.rpc"
                    If File.Exists(CType(Session("Report_Name"), String)) = False Then
                        Session("Report_Name") = Session("InvoicesPath") & "\Hourly Invoices\Hourly Void Invoice.rpc"
                    End If
                Else
                    Session("Report_Name") = Session("InvoicesPath") & "\Hourly Invoices\Hourly Void Invoice.rpc"
                End If

            ElseIf Session("IR_ContractType").ToString.ToUpper = "COST + FIXED FEE" Or Session("IR_ContractType").ToString.ToUpper = "COST + PERCENTAGE" Then

                If Session("IR_ProjectInvoiceType") = "Custom" Then
                    Session("Report_Name") = CheckFileExists(Session("InvoicesPath") & "\" & Session("IR_ProjectInvoiceFile"))
                    If Session("Report_Name") = "" Then
                        Session("Report_Name") = Session("InvoicesPath") & "\" & s_DefaultCostPlus
                    End If
                Else
                    Session("Report_Name") = Session("InvoicesPath") & "\" & s_DefaultCostPlus
                End If

            ElseIf Session("IR_ContractType").ToString.ToUpper = "MARKETING" Then
                If Session("IR_ProjectInvoiceType") = "Custom" Then
                    Session("Report_Name") = CheckFileExists(Session("InvoicesPath") & "\" & Session("IR_ProjectInvoiceFile"))
                    If Session("Report_Name") = "" Then
                        Session("Report_Name") = Session("InvoicesPath") & "\Hourly Invoices\Hourly Invoice(acc sum).rpc"
                    End If
                Else
                    Session("Report_Name") = Session("InvoicesPath") & "\Hourly Invoices\Hourly Invoice(acc sum).rpc"
                End If

            Else
                If Session("IR_ProjectInvoiceType") = "Custom" Then
                    Session("Report_Name") = CheckFileExists(Session("InvoicesPath") & "\" & Session("IR_ProjectInvoiceFile"))
                    If Session("Report_Name") = "" Then
                        Session("Report_Name") = Session("InvoicesPath") & "\Manual Invoices\Manual Invoice.rpc"
                    End If
                Else
                    Session("Report_Name") = Session("InvoicesPath") & "\Manual Invoices\Manual Invoice.rpc"
                End If
            End If

        Else
            ' Non-invoice callers, including the bill review page, always get this report.
            ' s_FileName is set only on this path.
            Session("Report_Name") = Session("ReportsPath") & "\Billing\Bill Review Details.rpl"
            Session("s_FileName") = Session("Report_Name")

        End If

        Return True

    End Function
    ''' <summary>
    ''' Reports whether crReportDocument defines a formula field whose name equals FormulaName
    ''' exactly. The comparison is case-sensitive, the search stops at the first hit, and only the
    ''' page-level document is searched, not the session report.
    ''' </summary>
    Private Function ChkFieldinReport(ByVal FormulaName As String) As Boolean
        Dim FsObject As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition
        Dim sFound As String = String.Empty
        Dim bFound As Boolean

        For Each FsObject In crReportDocument.DataDefinition.FormulaFields

            sFound = FsObject.Name
            If sFound = FormulaName Then
                bFound = True
                Exit For
            End If
        Next

        If bFound = True Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Looks for FileName in each immediate subdirectory of RootDir, one level only, and returns
    ''' the first match in the order Directory.GetDirectories yields them. FileName must start with
    ''' a backslash because it is appended directly: 'C:\site\Reports\Custom' plus '\Inv.rpc' gives
    ''' 'C:\site\Reports\Custom\Inv.rpc'. Returns empty when RootDir does not exist or nothing
    ''' matches.
    ''' </summary>
    Private Function GetCorrectPath(ByVal RootDir As String, ByVal FileName As String) As String
        Dim TheFile As String = ""
        If Directory.Exists(RootDir) Then
            Dim IsExisting As Boolean = False
            For Each custSubdir As String In Directory.GetDirectories(RootDir)
                TheFile = custSubdir + FileName
                IsExisting = File.Exists(TheFile)
                If IsExisting Then
                    Exit For
                End If
            Next
            If IsExisting Then
                Return TheFile
            Else
                Return String.Empty
            End If
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Returns the given path when the file exists. Otherwise it searches subfolders of the
    ''' application's Reports folder, then its Invoices folder, for the same file name, taken from
    ''' the last backslash with the backslash kept. It returns the first hit, or an empty string
    ''' when nothing is found. Empty input returns empty at once.
    ''' </summary>
    Private Function CheckFileExists(ByVal pReportFileWithPath As String) As String

        If pReportFileWithPath = "" Then Return ""

        Dim TheFile As String = ""
        TheFile = pReportFileWithPath

        If File.Exists(TheFile) = False Then
            Dim strRes1 As String = GetCorrectPath(Request.PhysicalApplicationPath + "\Reports\", TheFile.Substring(TheFile.LastIndexOf("\")))
            If strRes1 <> "" Then
                TheFile = strRes1
            Else
                strRes1 = GetCorrectPath(Request.PhysicalApplicationPath + "\Invoices\", TheFile.Substring(TheFile.LastIndexOf("\")))
                If strRes1 <> "" Then
                    TheFile = strRes1
                Else
                    Return ""

                End If
            End If
        End If

        Return TheFile
    End Function
    ''' <summary>
    ''' Builds the '(SQL)' variant of a report path: 'D:\Inv\Fixed Invoice.rpc' becomes
    ''' 'D:\Inv\Fixed Invoice(SQL).rpc'. A name already ending in '(SQL)' is returned unchanged, so
    ''' repeated calls do not stack the suffix. Empty input, or any path error, gives an empty
    ''' string.
    ''' </summary>
    Private Function AppendSQLToFile(ByVal pReportFileWithPath As String) As String

        If pReportFileWithPath = "" Then Return ""

        Try
            Dim strFile As String

            If Path.GetFileNameWithoutExtension(pReportFileWithPath).EndsWith("(SQL)") = False Then
                strFile = Path.GetDirectoryName(pReportFileWithPath) + "\" + Path.GetFileNameWithoutExtension(pReportFileWithPath) + "(SQL)" + Path.GetExtension(pReportFileWithPath)
            Else
                strFile = pReportFileWithPath
            End If

            Return strFile

        Catch ex As Exception
            Return ""
        End Try

    End Function

#Region "WEB PAGE STYLE"

    ''' <summary>
    ''' Wraps a message in a styled HTML table that also lists the client IP, user agent, requested
    ''' URL and server time. The message is inserted as is, so it may carry markup of its own.
    ''' </summary>
    Function gf_BuildHTMLErrMsg(ByVal pErrMessage As String) As String

        Dim sbHTML As New StringBuilder()

        sbHTML.Append("<style type=""text/css"">")
        sbHTML.Append("<!--")
        sbHTML.Append(".basix {")
        sbHTML.Append("font-family: Verdana, Arial, Helvetica, sans-serif;")
        sbHTML.Append("font-size: 12px;")
        sbHTML.Append("}")
        sbHTML.Append(".header1 {")
        sbHTML.Append("font-family: Verdana, Arial, Helvetica, sans-serif;")
        sbHTML.Append("font-size: 12px;")
        sbHTML.Append("font-weight: bold;")
        sbHTML.Append("color: #000099;")
        sbHTML.Append("}")
        sbHTML.Append(".tlbbkground1 {")
        sbHTML.Append("background-color: #000099;")
        sbHTML.Append("}")
        sbHTML.Append("-->")
        sbHTML.Append("</style>")

        sbHTML.Append("<table width=""85%"" border=""0"" align=""center"" cellpadding=""5"" cellspacing=""1"" class=""tlbbkground1"">")

        sbHTML.Append("<tr bgcolor=""#eeeeee"">")
        sbHTML.Append("<td colspan=""2"" class=""header1"">Page Error</td>")
        sbHTML.Append("</tr>")

        sbHTML.Append("<tr>")
        sbHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>IP Address</td>")
        sbHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Request.ServerVariables("REMOTE_ADDR") & "</td>")
        sbHTML.Append("</tr>")

        sbHTML.Append("<tr>")
        sbHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>User Agent</td>")
        sbHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Request.ServerVariables("HTTP_USER_AGENT") & "</td>")
        sbHTML.Append("</tr>")

        sbHTML.Append("<tr>")
        sbHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Page</td>")
        sbHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Request.Url.AbsoluteUri & "</td>")
        sbHTML.Append("</tr>")

        sbHTML.Append("<tr>")
        sbHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Time</td>")
        sbHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Date.Now & " EST</td>")
        sbHTML.Append("</tr>")

        sbHTML.Append("<tr>")
        sbHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Details</td>")
        sbHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & pErrMessage & "</td>")
        sbHTML.Append("</tr>")

        sbHTML.Append("</table>")

        Return sbHTML.ToString()

    End Function

#End Region

    ''' <summary>
    ''' Turns a Crystal record selection formula into a readable filter list, with entries of the
    ''' form 'label:   from  to  to' joined by '^'. The text is normalised in stages: keyword case,
    ''' spacing, then one bracketed group per field. Each group is parsed for its table, field and
    ''' bounds, and names and values are passed through the easy-name helpers. Any exception returns
    ''' an empty string; this includes an empty formula, which yields no groups.
    ''' </summary>
    Public Function fp_MakeFilterString(ByVal Sel_Formula As String) As String
        Dim iPos As Integer
        Dim iPosto As Integer
        Dim sArr() As String
        Dim sArr2() As String
        Dim ii As Integer = 0
        Dim sFilterString As String
        Dim sArrTbl() As String
        Dim sArrFld() As String
        Dim sArrFrom() As String
        Dim sArrTo() As String
        Dim s As String
        Dim scolName As String
        Dim dDateF As DateTime
        Dim dDateT As DateTime

        Try

            iPos = 0                                    'For " and " location
            iPosto = 0                                  'For " to " location

            ' Moving NOT inside the bracket keeps the field group intact. 'NOT ({T.A} = 1)'
            ' becomes '(NOT {T.A} = 1)', which is later listed with a '!= ' prefix.
            Sel_Formula = Sel_Formula.Replace("NOT ({", "(NOT {")
            If Sel_Formula <> "" Then
                Sel_Formula = Sel_Formula.Trim()
                ' The formula is made to start with '(' because groups are later extracted from
                ' each '(' to the next ')'.
                If Not Sel_Formula.StartsWith("(") Then     'Added brackets
                    Sel_Formula = "(" & Sel_Formula & ")"
                End If
            End If


            ' Quotes are dropped so string bounds read as plain values: {C.ID} in 'A' to 'M'
            ' becomes {C.ID} in A to M.
            Sel_Formula = Sel_Formula.Replace("'", "")

            ' Keywords are upper-cased, so the later searches for ' AND ', ' OR ', ' IN ', ' DATE
            ' ' and ' TO ' need only one spelling.
            Sel_Formula = Sel_Formula.Replace(" and ", " AND ")
            Sel_Formula = Sel_Formula.Replace(" And ", " AND ")
            Sel_Formula = Sel_Formula.Replace(")and ", ") AND ")
            Sel_Formula = Sel_Formula.Replace(")And ", ") AND ")


            Sel_Formula = Sel_Formula.Replace(" or ", " OR ")
            Sel_Formula = Sel_Formula.Replace(" Or ", " OR ")
            Sel_Formula = Sel_Formula.Replace(")or ", ") OR ")
            Sel_Formula = Sel_Formula.Replace(")Or ", ") OR ")

            Sel_Formula = Sel_Formula.Replace(" in ", " IN ")
            Sel_Formula = Sel_Formula.Replace(" In ", " IN ")
            Sel_Formula = Sel_Formula.Replace(")in ", " IN ")
            Sel_Formula = Sel_Formula.Replace(")In ", " IN ")
            Sel_Formula = Sel_Formula.Replace("}in ", "} IN ")

            Sel_Formula = Sel_Formula.Replace(" date ", " DATE ")
            Sel_Formula = Sel_Formula.Replace(" Date ", " DATE ")
            Sel_Formula = Sel_Formula.Replace("Date(", " DATE(")
            Sel_Formula = Sel_Formula.Replace(" to ", " TO ")
            Sel_Formula = Sel_Formula.Replace(" To ", " TO ")
            Sel_Formula = Sel_Formula.Replace(")to ", ") AND ")
            Sel_Formula = Sel_Formula.Replace(")To ", ") AND ")

            Sel_Formula = Sel_Formula.Replace("   AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND ", " AND ")
            Sel_Formula = Sel_Formula.Replace(" AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace(")AND ", ") AND ")

            ' Splits conditions on different fields into separate groups. At each ' AND ' not
            ' already written as ') AND (', the nearest field before it and the nearest field
            ' after it are compared; if they differ, the ' AND ' becomes ' ) AND ('. For ({T.A} >=
            ' 1 AND {T.A} <= 5 AND {T.B} = 3), the first AND joins T.A to T.A and stays, while the
            ' second joins T.A to T.B and is split.
            If Sel_Formula.Contains(" AND ") Then
                'To make sure there is a space before and after each "AND".
                'HCLIG-710, skip adding bracket when there exists more than one condition in parenthesis.
                For iPos = 0 To Sel_Formula.Length - 1
                    ' The bound iPos + 7 keeps both Substring calls inside the string. iPos is the
                    ' character just before the leading space of ' AND '.
                    If ((iPos + 7 <= (Sel_Formula.Length - 1)) _
                        AndAlso (Sel_Formula.Substring(iPos + 1, 5) = " AND ") _
                        AndAlso (Sel_Formula.Substring(iPos, 7) <> ") AND (")) Then

                        iPosto = iPos
                        ' Scans back from iPos to the nearest '{' and takes the whole
                        ' '{Table.Field}' token as the left-hand field.
                        Do
                            If (Sel_Formula.Substring(iPosto, 1) = "{") Then
                                s = Sel_Formula.Substring(iPosto, Sel_Formula.IndexOf("}", iPosto) - Sel_Formula.IndexOf("{", iPosto) + 1)
                                Exit Do
                            End If
                            iPosto = iPosto - 1
                        Loop

                        iPosto = iPos
                        ' Scans forward from iPos to the next '{' for the right-hand field token.
                        Do
                            If (Sel_Formula.Substring(iPosto, 1) = "{") Then
                                scolName = Sel_Formula.Substring(iPosto, Sel_Formula.IndexOf("}", iPosto) - Sel_Formula.IndexOf("{", iPosto) + 1)
                                Exit Do
                            End If
                            iPosto = iPosto + 1
                        Loop

                        If (s <> scolName) Then
                            Sel_Formula = Sel_Formula.Remove(iPos + 1, 5)
                            Sel_Formula = Sel_Formula.Insert(iPos + 1, " ) AND (")
                        End If

                    End If
                Next
            End If

            s = ""
            scolName = ""
            iPos = 0
            iPosto = 0

            ' Every ' OR ' not already written as ') OR (' is split into separate groups, whatever
            ' fields it joins, so each side is listed as its own entry.
            If Sel_Formula.Contains(" OR ") Then

                For iPos = 0 To Sel_Formula.Length - 1
                    If ((iPos + 6 <= (Sel_Formula.Length - 1)) AndAlso (Sel_Formula.Substring(iPos + 1, 4) = " OR ") AndAlso (Sel_Formula.Substring(iPos, 6) <> ") OR (")) Then
                        Sel_Formula = Sel_Formula.Remove(iPos + 1, 4)
                        Sel_Formula = Sel_Formula.Insert(iPos + 1, " ) OR (")
                    End If
                Next
            End If

            ' Blanks brackets that are not group delimiters. A '(' directly after a non-space
            ' character, as in DATE(2020,01,01), becomes a space. A ')' not followed by ' AND ' or
            ' ' OR ', or followed by ' AND {' or ' OR {', also becomes a space. Each change swaps
            ' one character for one, so positions stay aligned during the loop.
            For iPos = 0 To Sel_Formula.Length - 1
                If Sel_Formula.Substring(iPos, 1) = "(" And iPos <> 0 Then
                    If Sel_Formula.Substring(iPos - 1, 1) <> " " Then
                        Sel_Formula = Sel_Formula.Remove(iPos, 1)
                        Sel_Formula = Sel_Formula.Insert(iPos, " ")
                    End If
                End If

                If Sel_Formula.Substring(iPos, 1) = ")" And iPos <> Sel_Formula.Length - 1 Then
                    If iPos + 6 <= Sel_Formula.Length - 1 Then
                        If Sel_Formula.Substring(iPos + 1, 5) <> " AND " And Sel_Formula.Substring(iPos + 1, 4) <> " OR " Then
                            '13968 removed -1, Else Ex.....Last day of the Month
                            Sel_Formula = Sel_Formula.Remove(iPos, 1)
                            Sel_Formula = Sel_Formula.Insert(iPos, " ")
                        ElseIf Sel_Formula.Substring(iPos + 1, 6) = " AND {" Or Sel_Formula.Substring(iPos + 1, 5) = " OR {" Then
                            '13968 removed -1, Else Ex.....Last day of the Month
                            Sel_Formula = Sel_Formula.Remove(iPos, 1)
                            Sel_Formula = Sel_Formula.Insert(iPos, " ")
                        End If
                    End If
                End If

            Next

            '13968 Removed extra space, Else Ex.....Last day of the Month
            Sel_Formula = Sel_Formula.Replace("   AND  ", " AND ")
            ' The blanking above leaves runs of spaces around keywords and operators. These are
            ' collapsed to single spaces so fixed-width markers such as ' DATE ', ' TO ' and ' <=
            ' DATE ' match during parsing.
            Sel_Formula = Sel_Formula.Replace("  AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND ", " AND ")
            Sel_Formula = Sel_Formula.Replace(" AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace("   OR  ", " OR ")
            Sel_Formula = Sel_Formula.Replace("  OR  ", " OR ")
            Sel_Formula = Sel_Formula.Replace("  OR ", " OR ")
            Sel_Formula = Sel_Formula.Replace(" OR  ", " OR ")
            Sel_Formula = Sel_Formula.Replace("   IN  ", " IN ")
            Sel_Formula = Sel_Formula.Replace("  IN  ", " IN ")
            Sel_Formula = Sel_Formula.Replace("  IN ", " IN ")
            Sel_Formula = Sel_Formula.Replace(" IN  ", " IN ")
            Sel_Formula = Sel_Formula.Replace("}IN ", "} IN ")
            Sel_Formula = Sel_Formula.Replace("   DATE ", " DATE ")
            Sel_Formula = Sel_Formula.Replace("  DATE  ", " DATE ")
            Sel_Formula = Sel_Formula.Replace("  DATE ", " DATE ")
            Sel_Formula = Sel_Formula.Replace(" DATE  ", " DATE ")
            Sel_Formula = Sel_Formula.Replace("   TO ", " TO ")
            Sel_Formula = Sel_Formula.Replace("  TO  ", " TO ")
            Sel_Formula = Sel_Formula.Replace("  TO ", " TO ")
            Sel_Formula = Sel_Formula.Replace(" TO  ", " TO ")
            Sel_Formula = Sel_Formula.Replace("   >= ", " >= ")
            Sel_Formula = Sel_Formula.Replace("  >=  ", " >= ")
            Sel_Formula = Sel_Formula.Replace("  >= ", " >= ")
            Sel_Formula = Sel_Formula.Replace(" >=  ", " >= ")
            Sel_Formula = Sel_Formula.Replace("   >= ", " >= ")
            Sel_Formula = Sel_Formula.Replace("  >=  ", " >= ")
            Sel_Formula = Sel_Formula.Replace("  >= ", " >= ")
            Sel_Formula = Sel_Formula.Replace(" >=  ", " >= ")
            Sel_Formula = Sel_Formula.Replace("   <= ", " <= ")
            Sel_Formula = Sel_Formula.Replace("  <=  ", " <= ")
            Sel_Formula = Sel_Formula.Replace("  <= ", " <= ")
            Sel_Formula = Sel_Formula.Replace(" <=  ", " <= ")

            'To ADD Space before and after ">=" and "<="
            iPosto = 0
            ' Inserts a space before and after each '>=' or '<=' that lacks one, so 'x>=5' becomes
            ' 'x >= 5'. The index moves past an inserted space so the same operator is not visited
            ' twice.
            Do While iPosto < Sel_Formula.Length - 1
                If (Sel_Formula.Substring(iPosto, 2) = ">=" Or Sel_Formula.Substring(iPosto, 2) = "<=") Then
                    If Sel_Formula.Substring(iPosto - 1, 1) <> " " Then
                        Sel_Formula = Sel_Formula.Insert(iPosto, " ")
                        iPosto = iPosto + 1
                    End If
                    If Sel_Formula.Substring(iPosto + 2, 1) <> " " Then
                        Sel_Formula = Sel_Formula.Insert(iPosto + 2, " ")
                    End If
                End If
                iPosto = iPosto + 1
            Loop
            iPosto = 0

            ' Each '(' starts a group that runs to the next ')'. Some groups are dropped at once
            ' by shrinking the array back, or erasing it when the group was the first: those
            ' comparing formulas ({@), or using <>, ISNULL or LIKE. Groups testing the payment,
            ' transaction or vendor bill ID fields are dropped as well. Dropped groups never reach
            ' the output.
            For iPos = 0 To Sel_Formula.Length - 1

                If Sel_Formula.Substring(iPos, 1) = "(" Then    'Getting inside each fieldname tables. Example. {tblClient.ClientID}>='AA' and {tblClient.ClientID}<='aa'
                    ReDim Preserve sArr(0 To ii)
                    sArr(ii) = (Sel_Formula.Substring(iPos + 1, Sel_Formula.IndexOf(")", iPos) - 1 - iPos))
                    If sArr(ii).Contains("{@") _
                        Or sArr(ii).Contains("<>") _
                        Or sArr(ii).ToUpper.Contains("ISNULL") _
                        Or sArr(ii).ToUpper.Contains(" LIKE ") _
                        Or sArr(ii).ToUpper.Contains("PAYMENT.PAYID") _
                        Or sArr(ii).ToUpper.Contains("TRANSACTIONTABLE.TRANSACTIONID") _
                        Or sArr(ii).ToUpper.Contains("VENDORBILL.VENDORBILLID") Then
                        If ii <> 0 Then
                            ReDim Preserve sArr(0 To ii - 1)
                        Else
                            Erase sArr
                        End If
                    Else
                        ii = ii + 1
                    End If
                End If
            Next
            iPos = 0
            ii = 0
            ' For each kept group, the table is the text between '{' and the first '.', and the
            ' field is the text between that '.' and '}'. From and To start as three spaces, so a
            ' side with no bound still prints. '{Client.ClientID} IN A TO M' gives table Client,
            ' field ClientID, From 'A' and To 'M'.
            For iPosto = 0 To sArr.Length - 1
                ReDim Preserve sArr2(0 To ii)
                ReDim Preserve sArrTbl(0 To ii)
                ReDim Preserve sArrFld(0 To ii)
                ReDim Preserve sArrFrom(0 To ii)
                ReDim Preserve sArrTo(0 To ii)
                sArrFrom(ii) = "   "
                sArrTo(ii) = "   "
                sArrTbl(ii) = sArr(iPosto).Substring(sArr(iPosto).IndexOf("{") + 1, sArr(iPosto).IndexOf(".") - sArr(iPosto).IndexOf("{") - 1)
                sArrFld(ii) = sArr(iPosto).Substring(sArr(iPosto).IndexOf(".") + 1, sArr(iPosto).IndexOf("}") - sArr(iPosto).IndexOf(".") - 1)

                ' For '>=' groups with ' DATE ', the From date is read between ' DATE ' and ' AND
                ' ', and the To date after ' <= DATE ', both converted with the current culture.
                ' Without DATE, From is the text three characters past '>=' up to ' AND ', and To
                ' is the text three past '<=' to the end. '{T.Amt} >= 10 AND {T.Amt} <= 50' gives
                ' From '10' and To '50'.
                If (sArr(iPosto).Contains(">=")) Then           'Getting From and To values from each field formula. TBPA Account Sum
                    If (sArr(iPosto).Contains(" DATE ")) Then

                        If sArr(iPosto).IndexOf(" AND ") - sArr(iPosto).IndexOf(" DATE ") - 6 > 0 Then
                            dDateF = CType((sArr(iPosto).Substring(sArr(iPosto).IndexOf(" DATE ") + 6 _
                                                     , sArr(iPosto).IndexOf(" AND ") - sArr(iPosto).IndexOf(" DATE ") - 6)), Date)
                        End If
                        If sArr(iPosto).IndexOf(" <= DATE ") >= 0 AndAlso sArr(iPosto).Length - sArr(iPosto).IndexOf(" <= DATE ") - 9 <> 0 Then
                            dDateT = CType((sArr(iPosto).Substring(sArr(iPosto).IndexOf(" <= DATE ") + 9 _
                                                                 , sArr(iPosto).Length - sArr(iPosto).IndexOf(" <= DATE ") - 9)), Date)
                        End If
                        sArrFrom(ii) = dDateF
                        sArrTo(ii) = dDateT
                    Else
                        If sArr(iPosto).IndexOf(" AND ") - sArr(iPosto).IndexOf(">=") - 3 > 0 Then
                            sArrFrom(ii) = sArr(iPosto).Substring(sArr(iPosto).IndexOf(">=") + 3 _
                                                        , sArr(iPosto).IndexOf(" AND ") - sArr(iPosto).IndexOf(">=") - 3)


                        End If
                        If sArr(iPosto).IndexOf("<=") >= 0 AndAlso sArr(iPosto).Length - sArr(iPosto).IndexOf("<=") - 3 > 0 Then
                            sArrTo(ii) = sArr(iPosto).Substring(sArr(iPosto).IndexOf("<=") + 3 _
                                                                , sArr(iPosto).Length - sArr(iPosto).IndexOf("<=") - 3)
                        End If
                    End If

                ElseIf (sArr(iPosto).Contains("<")) Then        'Getting From and To values from each field formula. TBPA Account Sum

                    ' For upper-bound-only groups with ' DATE ', From is fixed at 1/1/1900 and To
                    ' is the date after ' DATE '. Other values show ' --- ' as From, and as To the
                    ' text after '<' with leading '=' and spaces trimmed, so '{T.Amt} <= 50' gives
                    ' To '50'.
                    If sArr(iPosto).Contains(" DATE ") Then
                        If (sArr(iPosto).Length - sArr(iPosto).IndexOf(" DATE ") - 6 > 0) Then
                            dDateF = #1/1/1900#
                            dDateT = CType((sArr(iPosto).Substring(sArr(iPosto).IndexOf(" DATE ") + 6 _
                                                                 , sArr(iPosto).Length - sArr(iPosto).IndexOf(" DATE ") - 6)), Date)
                        End If
                        sArrFrom(ii) = dDateF
                        sArrTo(ii) = dDateT
                    Else
                        If sArr(iPosto).Length - sArr(iPosto).IndexOf("<") - 1 > 0 Then
                            sArrFrom(ii) = " --- "
                            sArrTo(ii) = sArr(iPosto).Substring(sArr(iPosto).IndexOf("<") + 1).TrimStart("="c, " "c)

                        End If

                    End If

                ElseIf (sArr(iPosto).Contains("=")) Then        'Getting From and To values from each field formula. TBPA Account Sum
                    sArr(ii) = sArr(iPosto).Replace("= ", "=")
                    sArr(ii) = sArr(iPosto).Replace(" =", "=")
                    If (sArr(iPosto).Length - sArr(iPosto).IndexOf("=") - 1 > 0) Then
                        sArrFrom(ii) = sArr(iPosto).Substring(sArr(iPosto).IndexOf("=") + 1, sArr(iPosto).Length - sArr(iPosto).IndexOf("=") - 1)
                        sArrTo(ii) = sArrFrom(ii)

                    End If


                ElseIf (sArr(iPosto).Contains(" IN ")) Then        'Getting From and To values from each field formula. TBPA Account Sum
                    If (sArr(iPosto).Contains(" IN DATE ")) Then

                        If sArr(iPosto).IndexOf(" TO ") - sArr(iPosto).IndexOf(" DATE ") - 6 > 0 Then
                            dDateF = CType((sArr(iPosto).Substring(sArr(iPosto).IndexOf(" DATE ") + 6 _
                                                     , sArr(iPosto).IndexOf(" TO ") - sArr(iPosto).IndexOf(" DATE ") - 6)), Date)
                        End If
                        If sArr(iPosto).Length - sArr(iPosto).IndexOf(" TO DATE ") - 9 > 0 Then
                            dDateT = CType((sArr(iPosto).Substring(sArr(iPosto).IndexOf(" TO DATE ") + 9 _
                                                     , sArr(iPosto).Length - sArr(iPosto).IndexOf(" TO DATE ") - 9)), Date)
                        End If
                        sArrFrom(ii) = dDateF
                        sArrTo(ii) = dDateT

                    Else
                        If (sArr(iPosto).IndexOf(" TO ") - sArr(iPosto).IndexOf(" IN ") - 4) > 0 Then
                            sArrFrom(ii) = sArr(iPosto).Substring(sArr(iPosto).IndexOf(" IN ") + 4 _
                                                        , sArr(iPosto).IndexOf(" TO ") - sArr(iPosto).IndexOf(" IN ") - 4)
                        End If
                        If (sArr(iPosto).Length - sArr(iPosto).IndexOf(" TO ") - 4) > 0 Then
                            sArrTo(ii) = sArr(iPosto).Substring(sArr(iPosto).IndexOf(" TO ") + 4 _
                                                        , sArr(iPosto).Length - sArr(iPosto).IndexOf(" TO ") - 4)
                        End If


                    End If

                End If
                ' Groups that reference a runtime parameter ({?PARAM...}) keep their raw bounds.
                ' Other groups have their values turned into labels by fp_MakeEasyFieldValue; for
                ' example, TEBill '-1' shows 'Billable'. In both cases the field label comes from
                ' gf_GetReportFieldEasyName.
                If Not sArr(iPosto).Contains(" {?PARAM") Then
                    sArrFrom(ii) = fp_MakeEasyFieldValue(sArrFld(iPosto), sArrFrom(ii))
                    sArrTo(ii) = fp_MakeEasyFieldValue(sArrFld(iPosto), sArrTo(ii))
                    sArrFld(ii) = gf_GetReportFieldEasyName("{" & sArrTbl(iPosto) & "." & sArrFld(iPosto) & "}", "")
                Else
                    sArrFld(ii) = gf_GetReportFieldEasyName("{" & sArrTbl(iPosto) & "." & sArrFld(iPosto) & "}", "")
                End If

                If sArrFld(ii).Length > 14 Then                'Formatting filter text. Here Field name will displayed on the List.
                    sArr2(ii) = sArrFld(ii) & ": " & (vbTab) & sArrFrom(ii) & "  to  " & sArrTo(ii)
                Else
                    sArr2(ii) = sArrFld(ii) & ": " & (vbTab) & (vbTab) & sArrFrom(ii) & "  to  " & sArrTo(ii)
                End If

                ' The entry kept is the label with ': ', three spaces, From, '  to  ' and To. With
                ' label 'Client ID' that is 'Client ID:    A  to  M'.
                sArrFld(ii) = sArrFld(ii) & ": "
                sArr2(ii) = sArrFld(ii) & "   " & sArrFrom(ii) & "  to  " & sArrTo(ii)

                'If value is related to "NOT" keyword. HCLIG-647
                If (sArr(iPosto).Contains("NOT {")) Then
                    sArr2(ii) = "!= " & sArr2(ii)
                End If

                ii = ii + 1
            Next

            iPosto = 0
            ' Entries are joined with '^' between them and none after the last, so three entries
            ' give 'a^b^c'.
            For iPos = 0 To sArr2.Length - 1
                'HCBK-1381, handling last item.
                If iPos <> sArr2.Length - 1 Then
                    sFilterString = sFilterString & sArr2(iPos) & "^"
                Else
                    sFilterString = sFilterString & sArr2(iPos)
                End If
            Next

            Return sFilterString
        Catch ex As Exception
            Return String.Empty
        End Try

    End Function


    ''' <summary>
    ''' Maps a column name, trimmed and compared case-insensitively, to a display label. Unknown
    ''' names and any error return the input unchanged. Some labels depend on TableName, compared as
    ''' an exact upper-case string such as 'TIMEENTRY'. A caller that passes an empty table name, as
    ''' fp_SetSortCombo does, therefore gets the alternative label.
    ''' </summary>
    Public Function fp_MakeEasyFieldName(ByRef FilterName As String, ByRef TableName As String)
        'Change all filter name to Easy Name.
        Try
            Select Case FilterName.Trim().ToUpper

                Case "ClientSince".ToUpper
                    Return "Client Since"
                Case "EmpDateHired".ToUpper
                    Return "Date Hired"
                Case "Status".ToUpper
                    Return "Client Status"
                Case "EmpManager".ToUpper
                    Return "Employee Manager"
                Case "ELDate".ToUpper
                    Return "Expense Date"
                Case "PayDate".ToUpper
                    Return "Payment Date"
                Case "ProjectStartDate".ToUpper
                    Return "Project Start Date"
                Case "TEDate".ToUpper
                    If TableName = "TIMEEXPENSE" Then
                        Return "Time & ExpenseLog Date"
                    Else
                        Return "Time Entry Date"
                    End If
                Case "TransactionDate".ToUpper
                    Return "Transaction Date"
                Case "InvoiceDate".ToUpper
                    Return "Invoice Date"
                Case "ActivityID".ToUpper
                    Return "Activity ID"
                Case "ActivityBillable".ToUpper
                    Return "Activity Billable"
                Case "AGID".ToUpper
                    Return "Activity Group"
                Case "BudgetID".ToUpper
                    Return "Budget ID"
                Case "ClientID".ToUpper
                    Return "Client ID"
                Case "ClientZip".ToUpper
                    Return "Client Zip Code"
                Case "CGID".ToUpper
                    Return "Client Group"
                Case "EmpDepartment".ToUpper
                    Return "Employee Department"
                Case "EmpTitle".ToUpper
                    Return "Employee Title"
                Case "EGID".ToUpper
                    Return "Employee Group"
                Case "ExpID".ToUpper
                    Return "Expense ID"
                Case "XGID".ToUpper
                    Return "Expense Group"
                Case "ELBillable".ToUpper
                    Return "Expense Billable"
                Case "ELBilled".ToUpper
                    Return "Expense Billed Status"
                Case "ExpID".ToUpper
                    Return "Expense ID"
                Case "ELFlag1".ToUpper
                    Return "Expense Log Flag 1"
                Case "ELFlag2".ToUpper
                    Return "Expense Log Flag 2"
                Case "ELFlag3".ToUpper
                    Return "Expense Log Flag 3"
                Case "ELPosted".ToUpper
                    Return "Expense Approved"
                Case "ProjectID".ToUpper
                    Return "Project ID"
                Case "FSID".ToUpper
                    Return "Fee Schedule ID"
                Case "PayID".ToUpper
                    Return "Payment ID"
                Case "PayRetainer".ToUpper
                    Return "Payment Retainer"
                Case "BudgetID".ToUpper
                    Return "Budget ID"
                Case "ProjectConType".ToUpper
                    Return "Contract Type"
                Case "ProjectStatus".ToUpper
                    Return "Project Status"
                Case "PGID".ToUpper
                    Return "Project Group"
                Case "ActivityID".ToUpper
                    Return "Activity ID"
                Case "TEBill".ToUpper
                    If TableName = "TIMEENTRY" Then
                        Return "Time Entry Billable"
                    Else
                        Return "Time/Expense Billable"
                    End If
                Case "TEBillStatus".ToUpper
                    If TableName = "TIMEENTRY" Then
                        Return "Time Entry Bill Status"
                    Else
                        Return "Time/Expense Bill Status"
                    End If
                Case "EmployeeID".ToUpper
                    If TableName = "PROJECT" Then
                        Return "Project Manager"
                    Else
                        Return "Employee ID"
                    End If
                Case "TEXtraWork".ToUpper
                    Return "Extra Work"
                Case "TEPosted".ToUpper
                    If TableName = "TIMEENTRY" Then
                        Return "Time Entry Approved"
                    Else
                        Return "Time/Expense Approved"
                    End If
                Case "TEFlag1".ToUpper
                    If TableName = "TIMEENTRY" Then
                        Return "Time Entry Flag 1"
                    Else
                        Return "Time/Expense Flag 1"
                    End If
                Case "TEFlag2".ToUpper
                    If TableName = "TIMEENTRY" Then
                        Return "Time Entry Flag 2"
                    Else
                        Return "Time/Expense Flag 2"
                    End If
                Case "TEFlag3".ToUpper
                    If TableName = "TIMEENTRY" Then
                        Return "Time Entry Flag 3"
                    Else
                        Return "Time/Expense Flag 3"
                    End If
                Case "TEOT".ToUpper
                    Return "Overtime"
                Case "TransactionInvNum".ToUpper
                    Return "Invoice Number"
                Case "PayID".ToUpper
                    Return "Transaction Pay ID"
                Case "ParentProjectID".ToUpper
                    Return "Parent Project ID"
                ' Numbered 'other' fields take their digit from the last character of the trimmed
                ' name, so 'EmpOther3' gives 'Employee Other 3'.
                Case "EmpOther1".ToUpper, "EmpOther2".ToUpper, _
                    "EmpOther3".ToUpper, "EmpOther4".ToUpper, _
                        "EmpOther5".ToUpper
                    Return "Employee Other " & FilterName.Trim.Substring(FilterName.Trim.Length - 1, 1)
                Case "ClientOther1".ToUpper, "ClientOther2".ToUpper, _
                    "ClientOther3".ToUpper, "ClientOther4".ToUpper, _
                        "ClientOther5".ToUpper
                    Return "Client Other " & FilterName.Trim.Substring(FilterName.Trim.Length - 1, 1)
                Case "ProjectOther1".ToUpper, "ProjectOther2".ToUpper, _
                    "ProjectOther3".ToUpper, "ProjectOther4".ToUpper, _
                     "ProjectOther5".ToUpper, "ProjectOther6".ToUpper, _
                       "ProjectOther7".ToUpper
                    Return "Project Other " & FilterName.Trim.Substring(FilterName.Trim.Length - 1, 1)
                Case "PayMethod".ToUpper
                    Return "Payment Method"
                Case "IsInActive".ToUpper
                    If TableName.ToUpper = "ACTIVITY" Then
                        Return "Activity Is Inactive"
                    Else
                        Return "Expense Is Inactive"
                    End If
                ' Summary and group expressions used as sort fields are matched by their full
                ' upper-cased text. Any difference in spacing or argument order falls through to
                ' Case Else.
                Case "Sum ({TransactionTable.TransactionInvBillAmt}, {TransactionTable.ClientID})".ToUpper
                    Return "Amount Billed"
                Case "Sum ({TransactionTable.TransactionInvBillAmt}, {TransactionTable.ProjectID})".ToUpper
                    Return "Amount Billed"
                Case "Sum ({@Amount}, {TimeEntry.EmployeeID})".ToUpper
                    Return "Billable Amount"
                Case "DataTbl".ToUpper
                    Return "Entry Type"
                Case "LineNumber".ToUpper
                    Return "Entry Line Number"
                Case "Maximum ({VendorBill.BillNumber}, {TimeExpense.VendorBillID})".ToUpper
                    Return "Vendor Bill Number"
                Case "MAXIMUM ({TRANSACTIONTABLE.INVOICEDATE}, {TRANSACTIONTABLE.INVOICEDATE}, ""MONTHLY"")".ToUpper
                    Return "Invoice Date Month"
                Case "Maximum ({TransactionTable.ProjectID}, {TransactionTable.TransactionInvNum})".ToUpper
                    Return "Project ID On Invoice"
                Case "Maximum ({@Emp_Name}, {@Emp_Name})".ToUpper
                    Return "Employee Name"
                Case Else
                    Return FilterName
            End Select
        Catch ex As Exception
            Return FilterName
        End Try
    End Function
    ''' <summary>
    ''' Turns a stored code into a display value for the filter list. PAYMETHOD codes map to payment
    ''' method names: code '1' uses the session label CMainCheck, and '13' is 'E-' plus that label.
    ''' Yes/no fields treat '-1' as true and every other value as false, and billed-status fields
    ''' treat only 'P' as billed. Unknown fields and errors return the value unchanged.
    ''' </summary>
    Public Function fp_MakeEasyFieldValue(ByRef FieldName As String, ByRef Value As String)

        Try
            Dim pMethodDesc As String
            Select Case FieldName.Trim().ToUpper
                Case "PAYMETHOD"
                    Select Case Value
                        Case "1"
                            pMethodDesc = CType(HttpContext.Current.Session("CMainCheck"), String)

                        Case "2"
                            pMethodDesc = "Cash"
                        Case "3"
                            pMethodDesc = "Credit"
                        Case "4"
                            pMethodDesc = "Writeoff"
                        Case "5"
                            pMethodDesc = "Other"
                        Case "6"
                            pMethodDesc = "Debit"
                        Case "7"
                            pMethodDesc = "Credit Card"
                        Case "8"
                            pMethodDesc = "EFT"
                        Case "9"
                            pMethodDesc = "Money Order"
                        Case "A"
                            pMethodDesc = "Use Retainer"
                        Case "12"
                            pMethodDesc = "PayPal"
                        Case "13"
                            pMethodDesc = "E-" & Session("CMainCheck")
                        Case "14"
                            pMethodDesc = "Wire Transfer"
                        Case Else
                            pMethodDesc = Value
                    End Select
                    Return pMethodDesc
                ' For example, TEBill '-1' gives 'Billable', while '0' or any other text gives
                ' 'Non-Billable'.
                Case "TEBILL"
                    If Value = "-1" Then
                        Return "Billable"
                    Else
                        Return "Non-Billable"
                    End If
                Case "ActivityBillable".ToUpper
                    If Value = "-1" Then
                        Return "Billable"
                    Else
                        Return "Non-Billable"
                    End If
                Case "ELBillable".ToUpper
                    If Value = "-1" Then
                        Return "Billable"
                    Else
                        Return "Non-Billable"
                    End If
                Case "ELBilled".ToUpper
                    If Value = "P" Then
                        Return "Billed"
                    Else
                        Return "Un-Billed"
                    End If
                Case "ELPosted".ToUpper
                    If Value = "-1" Then
                        Return "Yes"
                    Else
                        Return "No"
                    End If
                Case "PayRetainer".ToUpper
                    If Value = "-1" Then
                        Return "Yes"
                    Else
                        Return "No"
                    End If
                Case "TEBillStatus".ToUpper
                    If Value = "P" Then
                        Return "Billed"
                    Else
                        Return "Un-Billed"
                    End If
                Case "TEXtraWork".ToUpper
                    If Value = "-1" Then
                        Return "Yes"
                    Else
                        Return "No"
                    End If
                Case "TEPosted".ToUpper
                    If Value = "-1" Then
                        Return "Yes"
                    Else
                        Return "No"
                    End If
                Case "TEOT".ToUpper
                    If Value = "-1" Then
                        Return "Yes"
                    Else
                        Return "No"
                    End If
                Case "TEOT".ToUpper
                    If Value = "-1" Then
                        Return "Yes"
                    Else
                        Return "No"
                    End If
                Case Else
                    Return Value
            End Select
        Catch ex As Exception
            Return Value
        End Try

    End Function
    ''' <summary>
    ''' Each data binding re-attaches this window's own document from the session list, found by the
    ''' index in lblReportIndex. The shared session keys are not used here, because a report opened
    ''' later in another window of the same session may have replaced them.
    ''' </summary>
    Protected Sub CrystalReportViewer1_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles CrystalReportViewer1.DataBinding
        fp_ReLinkReport()
    End Sub

    ''' <summary>
    ''' The sort list, record count and Excel options are set up once, on the first load. Hiding the
    ''' parameter panel toggle and reusing parameter values on refresh apply to every request.
    ''' </summary>
    Protected Sub CrystalReportViewer1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles CrystalReportViewer1.Load
        If Not Page.IsPostBack Then
            fp_SetSortCombo()
            lblTotalRecords.Text = "Total Records: " & fp_GetTotalRecords()
            fp_OverRideExcelExportOptions()
        End If
        CrystalReportViewer1.HasToggleParameterPanelButton = False
        CrystalReportViewer1.ReuseParameterValuesOnRefresh = True


    End Sub


    Protected Sub CrystalReportViewer1_Navigate(ByVal source As Object, ByVal e As CrystalDecisions.Web.NavigateEventArgs) Handles CrystalReportViewer1.Navigate
    End Sub

    ''' <summary>
    ''' Looks up the document at index lblReportIndex in Session("ReportObjects") and makes it the
    ''' viewer source. A missing list (expired session) and a slot emptied by a close both show the
    ''' expired-session alert. A non-numeric or out-of-range index is swallowed, and the viewer
    ''' keeps its current source.
    ''' </summary>
    Protected Sub fp_ReLinkReport()
        'Multiple Reports--------------  '
        Try
            Dim index1 As String
            Dim objReport1 As New ReportDocument
            Dim ReportObjects1 As New ArrayList
            index1 = Me.lblReportIndex.Text
            ReportObjects1 = CType(Session("ReportObjects"), ArrayList)
            If ReportObjects1 Is Nothing Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Report_View), "Alert Message", "<script language=Javascript> alert('Your session was expired. Please reopen your Report/Invoice.' ); </script>")
                Exit Sub
            End If
            objReport1 = CType(ReportObjects1(CInt(index1)), ReportDocument)
            CrystalReportViewer1.ReportSource = objReport1
            If CrystalReportViewer1.ReportSource Is Nothing Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Report_View), "Alert Message", "<script language=Javascript> alert('Your session was expired. Please reopen your Report/Invoice.' ); </script>")
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' For a report that fp_CheckParametrizedReport reports as parameterised (a return of 1), the
    ''' toolbar is hidden on the first load and shown again on postback. Other reports, and any
    ''' lookup error, leave the toolbar as it is.
    ''' </summary>
    Private Sub fp_NoToolbarForParamCheck()

        Try
            Dim index1 As String
            Dim objReport1 As New ReportDocument
            Dim ReportObjects1 As New ArrayList
            index1 = Me.lblReportIndex.Text
            ReportObjects1 = CType(Session("ReportObjects"), ArrayList)
            objReport1 = CType(ReportObjects1(CInt(index1)), ReportDocument)
            If fp_CheckParametrizedReport(objReport1) = 1 Then
                If Page.IsPostBack Then
                    pnlToolBar.Visible = True
                Else
                    pnlToolBar.Visible = False
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' On viewer refresh, the session report's parameter definitions are copied to the viewer
    ''' through fp_SetViewerParam; crReportDocument is used when no currentReport exists. Errors are
    ''' ignored.
    ''' </summary>
    Protected Sub CrystalReportViewer1_ReportRefresh(ByVal source As Object, ByVal e As CrystalDecisions.Web.ViewerEventArgs) Handles CrystalReportViewer1.ReportRefresh
        Try
            Dim oReport As New ReportDocument
            If Session("currentReport") Is Nothing Then
                oReport = HttpContext.Current.Session("crReportDocument")
            Else
                oReport = HttpContext.Current.Session("currentReport")
            End If
            fp_SetViewerParam(oReport)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Fills cmbSort with one label per sort field, in the report's sort-field order, so the
    ''' combo's SelectedIndex is the sort-field index fp_SortReport changes. A report without sort
    ''' fields disables the combo, both sort buttons and the caption. Uses crReportDocument when it
    ''' has a file name, otherwise the session report.
    ''' </summary>
    Sub fp_SetSortCombo()
        Dim lp_FormulaName As String
        Dim iLooper As Integer
        Dim oField As String
        Dim oReport As ReportDocument
        'Sort Code for crynet upgrade

        Try

            If Not crReportDocument.FileName = "" Then
                oReport = crReportDocument

            Else
                oReport = HttpContext.Current.Session("currentReport")
            End If

            If oReport.DataDefinition.SortFields.Count = 0 Then
                cmbSort.Enabled = False
                btnSortAsc.Enabled = False
                btnSortDesc.Enabled = False
                lblSortText.Enabled = False

            Else
                For iLooper = 0 To oReport.DataDefinition.SortFields.Count - 1
                    lp_FormulaName = oReport.DataDefinition.SortFields(iLooper).Field.Name
                    oField = fp_MakeEasyFieldName(lp_FormulaName, "")

                    cmbSort.Items.Add(oField)

                Next

            End If

        Catch ex As Exception


        End Try

    End Sub
    ''' <summary>
    ''' Sets the chosen sort field's direction and refreshes the viewer. The report comes from
    ''' Session("currentReport"), or from Session("crReportDocument") when there is none. Any
    ''' direction other than 'ASC' sorts descending, which covers the 'DES' passed by the descending
    ''' button. The button for the direction now in effect is disabled and the other enabled. A
    ''' SelectedIndex of -1 throws and is ignored.
    ''' </summary>
    Protected Sub fp_SortReport(ByVal pSortIndex As Integer, ByVal pSrtDirection As String)

        Try
            Dim oReport As New ReportDocument
            If Session("currentReport") Is Nothing Then
                oReport = HttpContext.Current.Session("crReportDocument")
            Else
                oReport = HttpContext.Current.Session("currentReport")

            End If

            If pSrtDirection = "ASC" Then
                oReport.DataDefinition.SortFields(pSortIndex).SortDirection = CrystalDecisions.Shared.SortDirection.AscendingOrder
                btnSortAsc.Enabled = False
                btnSortDesc.Enabled = True
            Else
                oReport.DataDefinition.SortFields(pSortIndex).SortDirection = CrystalDecisions.Shared.SortDirection.DescendingOrder
                btnSortDesc.Enabled = False
                btnSortAsc.Enabled = True
            End If
            fp_SetViewerParam(oReport)
            CrystalReportViewer1.RefreshReport()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Through the report's RAS client document, sets the Excel export to the page-area kind
    ''' crExportPageAreaKindForEachPage. Failures are ignored.
    ''' </summary>
    Sub fp_OverRideExcelExportOptions()
        Dim pReportObj As ReportDocument

        Try
            If Not crReportDocument.FileName = "" Then
                pReportObj = crReportDocument

            Else
                pReportObj = HttpContext.Current.Session("currentReport")
            End If

            Dim objXLSopt As New CrystalDecisions.ReportAppServer.ReportDefModel.ExcelExportFormatOptions()
            Dim myClientDoc As ClientDoc.ISCDReportClientDocument
            myClientDoc = pReportObj.ReportClientDocument
            objXLSopt.ExportPageAreaPairType = CrystalDecisions.ReportAppServer.ReportDefModel.CrExportPageAreaKindEnum.crExportPageAreaKindForEachPage
            myClientDoc.ExportOptions(CrystalDecisions.ReportAppServer.ReportDefModel.CrReportExportFormatEnum.crReportExportFormatMSExcel) = objXLSopt
        Catch ex As Exception
            ' Should not happen but we don't really care too much at this point.

        End Try

    End Sub

    Protected Sub btnSortAsc_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSortAsc.Click
        'Sort Code for crynet upgrade
        fp_SortReport(cmbSort.SelectedIndex, "ASC")
    End Sub

    Protected Sub btnSortDesc_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSortDesc.Click
        'Sort Code for crynet upgrade

        fp_SortReport(cmbSort.SelectedIndex, "DES")

    End Sub

    ''' <summary>
    ''' Counts records by opening a rowset cursor over the report, moving to the last row and adding
    ''' 1 to that row's final column value, which the code treats as a zero-based record number; a
    ''' final value of 41 gives 42. Return Nothing in an Integer function returns 0, so a missing
    ''' session report or any cursor failure shows 'Total Records: 0'.
    ''' </summary>
    Private Function fp_GetTotalRecords() As Integer
        Dim pObj As ReportDocument
        If Not crReportDocument.FileName = "" Then
            pObj = crReportDocument
        Else
            If Session("currentReport") Is Nothing Then
                Return Nothing
            End If

            pObj = HttpContext.Current.Session("currentReport")
        End If

        Dim ClientDoc As ClientDoc.ISCDReportClientDocument = pObj.ReportClientDocument
        Dim GrpPath As DataDefModel.ISCRGroupPath = Nothing

        Try
            Dim rowsetCursor As Controllers.RowsetCursor = ClientDoc.RowsetController.CreateCursor(GrpPath, Nothing, 0)
            'The following two lines of code make sure that the rowsetCursor 
            'is at the last record and then retrieves the number of records 
            'in the dataset.
            Dim k As Integer = 0
            rowsetCursor.MoveLast()
            Dim Alltotal As Integer = rowsetCursor.CurrentRecord.Item(rowsetCursor.CurrentRecord.Count - 1) + 1
            Return Alltotal


        Catch ex As Exception
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Decides whether the report may be shown as is. With security off, or for user SUPERVISOR, it
    ''' passes at once. Otherwise the report's ReportList entry decides: unlisted reports, and a
    ''' gs_ProdFlavor of 'BAS' or 'LITE', are not restricted. Listed system reports check field 12
    ''' of security group 17, other listed reports check field 4 of group 18, and a '0' there sets
    ''' HideRpt. Restricted reports return the result of gf_EmployeeControl_Reports. Any exception
    ''' returns False, which Page_Load handles like a failed access check.
    ''' </summary>
    Public Function gp_CheckEmployeeControl(ByVal pObjReport As Global.CrystalDecisions.CrystalReports.Engine.ReportDocument) As Boolean
        Try
            If Session("gb_SecurityOn") = False Or Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                Return True
            End If

            Dim FileName As String
            Dim Report As String
            Dim SQLStmt As String
            Dim lg_Count As Integer
            Dim HideRpt As Boolean
            Dim ReportPermission As String

            FileName = pObjReport.FileName.Substring(pObjReport.FileName.LastIndexOf("\") + 1)
            SQLStmt = "SELECT ReportName FROM ReportList WHERE ReportFileName='" & FileName.Replace("'", "''") & "';"
            Report = gf_ExecuteQueryScalar(SQLStmt, CType(Session("cnGlobal"), OleDbConnection))
            ' A missing name is turned into an empty string, so the Trim and Replace calls below
            ' do not act on Nothing.
            If Report Is Nothing Then Report = String.Empty
            SQLStmt = "SELECT Count(*) FROM ReportList WHERE ReportFileName='" & FileName.Trim().Replace("'", "''") & "' AND ReportName='" & Report.Trim().Replace("'", "''") & "';"
            lg_Count = gf_ExecuteQueryScalar(SQLStmt, CType(Session("cnGlobal"), OleDbConnection))
            ' An lg_Count of 0 means this file-and-name pair is not listed, so the report is left
            ' unrestricted.
            If (TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE") Or lg_Count = 0 Then
                HideRpt = False
            Else
                SQLStmt = "SELECT IsSystemReport FROM ReportList WHERE ReportFileName='" & FileName.Trim().Replace("'", "''") & "' AND ReportName='" & Report.Trim().Replace("'", "''") & "';"
                HideRpt = gf_ExecuteQueryScalar(SQLStmt, CType(Session("cnGlobal"), OleDbConnection))
                If (HideRpt = True) Then
                    ReportPermission = gf_GetSecuritySettings(17, Session("gs_UserID"), CType(Session("cnGlobal"), OleDbConnection), True, False)
                    ' Empty permission fields are filled with '1' before splitting. One Replace
                    ' pass fills only every other gap in a run, so three passes are used: 'a|||b'
                    ' becomes 'a|1||b', then 'a|1|1|b'.
                    ReportPermission = ReportPermission.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                    Dim permissions() As String = ReportPermission.Split("|"c)
                    ' A permission string too short to hold field 12 leaves HideRpt at its
                    ' IsSystemReport value, True.
                    If (permissions.Length > 12) Then
                        If (permissions(12) = "0") Then
                            HideRpt = True
                        Else
                            HideRpt = False
                        End If
                    End If
                Else
                    ReportPermission = gf_GetSecuritySettings(18, Session("gs_UserID"), CType(Session("cnGlobal"), OleDbConnection), True, False)
                    ReportPermission = ReportPermission.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                    Dim permissions() As String = ReportPermission.Split("|"c)
                    ' Here a string too short to hold field 4 leaves HideRpt False, its
                    ' IsSystemReport value.
                    If (permissions.Length > 4) Then
                        If (permissions(4) = "0") Then
                            HideRpt = True
                        Else
                            HideRpt = False
                        End If
                    End If
                End If
            End If

            ' Only a restricted report reaches gf_EmployeeControl_Reports; every other case
            ' returns True.
            If (HideRpt And Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR") Then
                Return gf_EmployeeControl_Reports(pObjReport, "")
            End If

            Return True


        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds one DataTable of allowed IDs per control kind for the logged user:
    ''' EmployeeControl.ControlType 1 for projects, 2 for activities, 3 for expenses. It adds a
    ''' {?PARAM_...} filter to the report's record selection for the first matching ID field found,
    ''' then hands the tables to gp_SetParameters_RASAPI. Returns True when no filter was added,
    ''' that method's result otherwise, and False on any exception, including a failed query that
    ''' returns Nothing.
    ''' </summary>
    Public Function gp_ImplementEmployeeControl_Reports(ByRef prpt As ReportDocument) As Boolean
        Try
            Dim dsEmpFilters As New DataSet
            Dim dtProjectControl As DataTable
            Dim dtActivityControl As DataTable
            Dim dtExpenseControl As DataTable

            Dim lp_i As Integer
            Dim lp_j As Integer

            Dim lp_FilterString As String
            Dim lp_ControlStringNextParam As String
            Dim lp_Activity As Boolean
            Dim lp_Project As Boolean
            Dim lp_Expense As Boolean

            Dim drProject As DataRow
            Dim drAct As DataRow
            Dim drExpense As DataRow

            Dim drAct_Copy As DataRow
            Dim lp_drCount1 As Integer
            Dim lp_drCount2 As Integer

            lp_FilterString = "SELECT ProjectID FROM Project INNER JOIN EmployeeControl ON Project.ProjectID = EmployeeControl.ControlID  WHERE  (EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=1)"

            dtProjectControl = gf_GetDataTable_NoDataSet(lp_FilterString, CType(Session("cnGlobal"), OleDbConnection))

            ' Three trailing columns carry metadata on row 0. ComboOrder holds the marker
            ' '_PROJECT', which becomes the parameter name 'PARAM_PROJECT'. CustomValues (False)
            ' selects value column 0, and IsNumericValue (False) makes the parameter a string.
            ' Columns.Count - 3 to Count - 1 address them because they are the last three columns
            ' added.
            dtProjectControl.Columns.Add("ComboOrder")
            dtProjectControl.Columns.Add("CustomValues")
            dtProjectControl.Columns.Add("IsNumericValue")

            ' An empty result still gets one blank row, so that row 0 exists to carry the
            ' metadata.
            If dtProjectControl.Rows.Count = 0 Then
                drProject = dtProjectControl.NewRow
                dtProjectControl.Rows.Add(drProject)
            End If
            dtProjectControl.Rows.Item(0)(dtProjectControl.Columns.Count - 3) = "_PROJECT"
            dtProjectControl.Rows.Item(0)(dtProjectControl.Columns.Count - 2) = False
            dtProjectControl.Rows.Item(0)(dtProjectControl.Columns.Count - 1) = False
            dsEmpFilters.Tables.Add(dtProjectControl)

            lp_FilterString = "SELECT Activity.ActivityID FROM Activity  INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID  WHERE ((EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=2)) "
            dtActivityControl = gf_GetDataTable_NoDataSet(lp_FilterString, CType(Session("cnGlobal"), OleDbConnection))
            dtActivityControl.Columns.Add("ComboOrder")
            dtActivityControl.Columns.Add("CustomValues")
            dtActivityControl.Columns.Add("IsNumericValue")

            If dtActivityControl.Rows.Count = 0 Then
                drAct = dtActivityControl.NewRow
                dtActivityControl.Rows.Add(drAct)
            End If

            dtActivityControl.Rows.Item(0)(dtActivityControl.Columns.Count - 3) = "_ACTIVITY"
            dtActivityControl.Rows.Item(0)(dtActivityControl.Columns.Count - 2) = False
            dtActivityControl.Rows.Item(0)(dtActivityControl.Columns.Count - 1) = False
            dsEmpFilters.Tables.Add(dtActivityControl)

            lp_FilterString = "SELECT Expense.ExpID FROM Expense  INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID  WHERE ((EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=3)) "
            dtExpenseControl = gf_GetDataTable_NoDataSet(lp_FilterString, CType(Session("cnGlobal"), OleDbConnection))
            dtExpenseControl.Columns.Add("ComboOrder")
            dtExpenseControl.Columns.Add("CustomValues")
            dtExpenseControl.Columns.Add("IsNumericValue")


            If dtExpenseControl.Rows.Count = 0 Then
                drExpense = dtExpenseControl.NewRow
                dtExpenseControl.Rows.Add(drExpense)
            End If

            dtExpenseControl.Rows.Item(0)(dtExpenseControl.Columns.Count - 3) = "_EXPENSE"

            dtExpenseControl.Rows.Item(0)(dtExpenseControl.Columns.Count - 2) = False
            dtExpenseControl.Rows.Item(0)(dtExpenseControl.Columns.Count - 1) = False

            dsEmpFilters.Tables.Add(dtExpenseControl)

            ' Scans every field of every report table. Only the first ProjectID, ActivityID and
            ' ExpID met add a clause, guarded by the lp_ flags. The existing formula is wrapped in
            ' brackets first, so '{Project.Status} = 1' on table Project becomes
            ' '({Project.Status} = 1) AND {Project.ProjectID} IN {?PARAM_PROJECT}'.
            For lp_i = 0 To prpt.Database.Tables.Count - 1
                For lp_j = 0 To prpt.Database.Tables(lp_i).Fields.Count - 1
                    If prpt.Database.Tables(lp_i).Fields(lp_j).Name.ToUpper = "PROJECTID" And Not lp_Project Then

                        lp_ControlStringNextParam = "{" & prpt.Database.Tables(lp_i).Name & ".ProjectID}"
                        If prpt.RecordSelectionFormula.Trim() <> "" Then
                            prpt.RecordSelectionFormula = "(" & prpt.RecordSelectionFormula & ")"
                            prpt.RecordSelectionFormula += " AND " & lp_ControlStringNextParam & " IN {?PARAM_PROJECT}"
                        Else
                            prpt.RecordSelectionFormula = lp_ControlStringNextParam & " IN {?PARAM_PROJECT}"
                        End If
                        lp_Project = True

                    ElseIf prpt.Database.Tables(lp_i).Fields(lp_j).Name.ToUpper = "ACTIVITYID" And Not lp_Activity Then
                        lp_ControlStringNextParam = "{" & prpt.Database.Tables(lp_i).Name & ".ActivityID}"
                        ' For an ActivityID on the TimeExpense table, the expense rows are copied
                        ' into the activity table so PARAM_ACTIVITY carries both ID sets. The
                        ' expense flag is then set, so no separate expense clause is added later.
                        If prpt.Database.Tables(lp_i).Name.ToUpper <> "TIMEEXPENSE" Then
                            If prpt.RecordSelectionFormula.Trim() <> "" Then
                                prpt.RecordSelectionFormula = "(" & prpt.RecordSelectionFormula & ")"
                                prpt.RecordSelectionFormula += " AND " & lp_ControlStringNextParam & " IN {?PARAM_ACTIVITY}"
                            Else
                                prpt.RecordSelectionFormula = lp_ControlStringNextParam & " IN {?PARAM_ACTIVITY}"
                            End If
                            lp_Activity = True
                        Else
                            For lp_drCount1 = 0 To dtExpenseControl.Rows.Count - 1
                                drAct_Copy = dtActivityControl.NewRow
                                For lp_drCount2 = 0 To dtExpenseControl.Columns.Count - 1

                                    drAct_Copy.Item(lp_drCount2) = dtExpenseControl.Rows(lp_drCount1).Item(lp_drCount2).ToString

                                Next lp_drCount2
                                dtActivityControl.Rows.Add(drAct_Copy)
                            Next lp_drCount1

                            If prpt.RecordSelectionFormula.Trim() <> "" Then
                                prpt.RecordSelectionFormula = "(" & prpt.RecordSelectionFormula & ")"
                                prpt.RecordSelectionFormula += " AND " & lp_ControlStringNextParam & " IN {?PARAM_ACTIVITY}"
                            Else
                                prpt.RecordSelectionFormula = lp_ControlStringNextParam & " IN {?PARAM_ACTIVITY}"
                            End If
                            lp_Activity = True
                            lp_Expense = True
                        End If

                    ElseIf prpt.Database.Tables(lp_i).Fields(lp_j).Name.ToUpper = "EXPID" And Not lp_Expense Then

                        lp_ControlStringNextParam = "{" & prpt.Database.Tables(lp_i).Name & ".ExpID}"
                        If prpt.RecordSelectionFormula.Trim() <> "" Then
                            prpt.RecordSelectionFormula = "(" & prpt.RecordSelectionFormula & ")"
                            prpt.RecordSelectionFormula += " AND " & lp_ControlStringNextParam & " IN {?PARAM_EXPENSE}"
                        Else
                            prpt.RecordSelectionFormula = lp_ControlStringNextParam & " IN {?PARAM_EXPENSE}"
                        End If
                        lp_Expense = True

                    End If
                Next lp_j

            Next lp_i

            ' Parameters are created only when at least one placeholder reached the formula;
            ' otherwise True is returned with nothing further done.
            If (prpt.RecordSelectionFormula.Contains("{?PARAM_PROJECT}") Or prpt.RecordSelectionFormula.Contains("{?PARAM_ACTIVITY}") Or prpt.RecordSelectionFormula.Contains("{?PARAM_EXPENSE}")) Then
                Dim returnval As Boolean = gp_SetParameters_RASAPI(prpt, dsEmpFilters)
                Return returnval
            Else
                Return True
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Creates one discrete, multi-value report parameter per table in pDSFilters, named 'PARAM'
    ''' plus the marker in row 0, for example 'PARAM_EXPENSE'. Its current values are set from that
    ''' table's ID column. Returns False on any exception, or when a string parameter would exceed
    ''' 250 values while gs_DataProvider_Original is 'JET'.
    ''' </summary>
    Public Function gp_SetParameters_RASAPI(ByVal rpt As ReportDocument, ByVal pDSFilters As DataSet) As Boolean
        Dim myParamField As New CrystalDecisions.ReportAppServer.DataDefModel.ParameterField
        Dim myDiscVal As New CrystalDecisions.ReportAppServer.DataDefModel.ParameterFieldDiscreteValue
        Dim myVals As New CrystalDecisions.ReportAppServer.DataDefModel.Values
        Dim dtTables As New DataTable
        Dim ConValue As CrystalDecisions.CrystalReports.Engine.FieldObject
        Dim btrue As Boolean
        Dim k As Integer
        Dim j As Integer
        Dim m As Integer
        Dim MygotParameterfieldName As String
        Dim myrasClientDoc As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument
        Dim i As Integer
        Dim iHeight As Integer
        Dim bFieldIsNumeric As Boolean
        Try
            myrasClientDoc = rpt.ReportClientDocument
            For k = 0 To pDSFilters.Tables.Count - 1
                myParamField = New CrystalDecisions.ReportAppServer.DataDefModel.ParameterField
                myVals = New CrystalDecisions.ReportAppServer.DataDefModel.Values
                MygotParameterfieldName = "PARAM" & pDSFilters.Tables(k).Rows(0).Item(pDSFilters.Tables(k).Columns.Count - 3).ToString
                myParamField.AllowCustomCurrentValues = True
                myParamField.AllowNullValue = False
                myParamField.Description = "BRINOMEX_RUNTIME_PARAMETER"

                myParamField.ParameterType = CrystalDecisions.ReportAppServer.DataDefModel.CrParameterFieldTypeEnum.crParameterFieldTypeReportParameter
                myParamField.ValueRangeKind = CrystalDecisions.ReportAppServer.DataDefModel.CrParameterValueRangeKindEnum.crParameterValueRangeKindDiscrete

                myParamField.Name = MygotParameterfieldName
                bFieldIsNumeric = CBool(pDSFilters.Tables(k).Rows(0).Item(pDSFilters.Tables(k).Columns.Count - 1).ToString())
                If Not bFieldIsNumeric Then
                    myParamField.Type = CrystalDecisions.ReportAppServer.DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeStringField
                    myParamField.AllowMultiValue = True
                Else
                    myParamField.Type = CrystalDecisions.ReportAppServer.DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeNumberField
                    myParamField.AllowMultiValue = True
                End If
                ' The detail section height is read before the parameter is added and restored
                ' afterwards.
                For j = 0 To rpt.ReportDefinition.Areas.Count - 1
                    If rpt.ReportDefinition.Areas(j).Kind = AreaSectionKind.Detail Then
                        iHeight = rpt.ReportDefinition.Areas(j).Sections(0).Height
                    End If
                Next
                myrasClientDoc.DataDefController.ParameterFieldController.Add(myParamField)
                myrasClientDoc.DataDefController.ResultFieldController.Add(myrasClientDoc.DataDefController.DataDefinition.ResultFields.Count, myParamField)
                ' In the first detail area, field objects whose data source is this parameter are
                ' suppressed and shrunk to zero size. The section height is then reset to the
                ' value read above.
                For j = 0 To rpt.ReportDefinition.Areas.Count - 1
                    If rpt.ReportDefinition.Areas(j).Kind = AreaSectionKind.Detail Then
                        For m = 0 To rpt.ReportDefinition.Areas(j).Sections(0).ReportObjects.Count - 1
                            If rpt.ReportDefinition.Areas(j).Sections(0).ReportObjects(m).Kind = ReportObjectKind.FieldObject Then
                                ConValue = CType(rpt.ReportDefinition.Areas(j).Sections(0).ReportObjects(m), FieldObject)
                                If ConValue.DataSource.Name = MygotParameterfieldName Then
                                    rpt.ReportDefinition.Areas(j).Sections(0).ReportObjects(m).ObjectFormat.EnableSuppress = True
                                    rpt.ReportDefinition.Areas(j).Sections(0).ReportObjects(m).Top = 0
                                    rpt.ReportDefinition.Areas(j).Sections(0).ReportObjects(m).Width = 0
                                    rpt.ReportDefinition.Areas(j).Sections(0).ReportObjects(m).Height = 0
                                End If
                            End If
                        Next

                        rpt.ReportDefinition.Areas(j).Sections(0).Height = iHeight
                        Exit For
                    End If
                Next

                dtTables = pDSFilters.Tables(k)
                btrue = CBool(pDSFilters.Tables(k).Rows(0).Item(pDSFilters.Tables(k).Columns.Count - 2).ToString())
                ' The value column is 0 normally and 1 when the CustomValues flag on row 0 is
                ' True.
                If Not btrue Then i = 0 Else i = 1
                If bFieldIsNumeric = False Then
                    ' String parameters are capped at 250 values under 'JET'. More rows close the
                    ' client document and return False without setting any values.
                    If Session("gs_DataProvider_Original").Trim().ToUpper = "JET" Then
                        If dtTables.Rows.Count > 250 Then
                            dtTables.Dispose()
                            myrasClientDoc.Close()
                            Return False
                        End If
                    End If

                    For m = 0 To dtTables.Rows.Count - 1
                        myDiscVal = New CrystalDecisions.ReportAppServer.DataDefModel.ParameterFieldDiscreteValue
                        myDiscVal.Value = dtTables.Rows(m).Item(i).ToString
                        myVals.Add(myDiscVal)
                    Next
                    myrasClientDoc.DataDefController.ParameterFieldController.SetCurrentValues("", MygotParameterfieldName, myVals)
                Else
                    For m = 0 To dtTables.Rows.Count - 1
                        myDiscVal = New CrystalDecisions.ReportAppServer.DataDefModel.ParameterFieldDiscreteValue
                        ' Numeric parameters convert each ID text to Integer. Text that is not a
                        ' whole number throws, and the method returns False.
                        myDiscVal.Value = CType(dtTables.Rows(m).Item(i).ToString, Integer)
                        myVals.Add(myDiscVal)
                    Next
                    myrasClientDoc.DataDefController.ParameterFieldController.SetCurrentValues("", MygotParameterfieldName, myVals)


                End If
            Next

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Fills a new DataTable from pSQL over pConn. BeginLoadData/EndLoadData suspend notifications,
    ''' index maintenance and constraints during the load, and Fill opens a closed connection and
    ''' closes it again afterwards. On error the exception goes to gp_ExceptionHandler and Nothing
    ''' is returned; the adapter is disposed in either case.
    ''' </summary>
    Public Function gf_GetDataTable_NoDataSet(ByVal pSQL As String, ByRef pConn As OleDbConnection) As DataTable
        Dim dt As DataTable = Nothing
        Dim da As OleDbDataAdapter = Nothing
        Try
            dt = New DataTable()
            da = New OleDbDataAdapter(pSQL, pConn)
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()
            Return dt
        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
            Return Nothing
        Finally
            If Not da Is Nothing Then
                da.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Copies the report's parameter fields to the viewer only when the counts differ. A viewer
    ''' already holding the same number of parameters keeps its values.
    ''' </summary>
    Private Sub fp_SetViewerParam(ByVal prpt As ReportDocument)
        Try
            If CrystalReportViewer1.ParameterFieldInfo.Count <> prpt.ParameterFields.Count Then
                CrystalReportViewer1.ParameterFieldInfo = prpt.ParameterFields
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Closes and disposes Session("crReportDocument") when present, otherwise
    ''' Session("currentReport"), and clears that key. A script block then closes the browser
    ''' window. The slot in Session("ReportObjects") is left as it is.
    ''' </summary>
    Protected Sub cmdClosepage_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClosepage.Click
        If Not HttpContext.Current.Session("crReportDocument") Is Nothing Then
            CType(HttpContext.Current.Session("crReportDocument"), ReportDocument).Close()
            CType(HttpContext.Current.Session("crReportDocument"), ReportDocument).Dispose()
            Session("crReportDocument") = Nothing
        Else
            CType(HttpContext.Current.Session("currentReport"), ReportDocument).Close()
            CType(HttpContext.Current.Session("currentReport"), ReportDocument).Dispose()
            Session("currentReport") = Nothing
        End If
        Page.ClientScript.RegisterClientScriptBlock(GetType(Report_View), "Report_View", "<script language=Javascript>window.close();</script>")
    End Sub
End Class
