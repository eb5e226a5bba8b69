Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.IO
Imports System.Collections
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web
Imports System.Math
Imports System.Xml
Imports System.Drawing.Color
Imports System.Globalization

Partial Public Module mdlReports

#Region " Report Printing and Preview - Current "
    ''' <summary>
    ''' Builds a Crystal report from a file and then previews, exports or emails it, depending on
    ''' PRorPV. It returns "" when it finishes, or else a message for the user. Several ByRef
    ''' arguments are changed for the caller along the way: ls_ReportFile may be prefixed or
    ''' replaced by a resolved path, PRorPV may turn from "PV" into "PDF", li_FormulaCount ends as
    ''' the report's own formula count, ls_SelectionFormula may gain the report's stored criteria,
    ''' and lb_AppendFormula is cleared for .rpc files.
    ''' </summary>
    Function gp_PrintReportNET(ByRef PRorPV As String, ByRef ls_ReportFile As String, ByRef ls_SelectionFormula As String, ByRef li_FormulaCount As Short, ByRef ls_formulaName() As String, ByRef ls_formulaValue() As String, ByRef emailString As String, ByRef lb_AppendFormula As Boolean, Optional ByVal fs_ArchiveConnectString As String = "", Optional ByVal pShowGroupTree As Boolean = False, Optional ByVal DsFilters As DataSet = Nothing, Optional ByRef pGroupSelection As String = "", Optional ByVal pEmailNoPreview As Boolean = False, Optional ByVal pPassParameter As Boolean = False, Optional ByVal pQueryID As String = "", Optional ByVal pMemorizedRow As DataRow = Nothing, Optional ByVal InvNum As String = "", Optional ByRef pSyncSoftware As String = "", Optional ByVal OpenGlobalEmailForm As Boolean = False) As String
        ' A bare name gets a leading backslash so that the LastIndexOf("\") calls below always
        ' find one. For example, "Sales.rpt" becomes "\Sales.rpt", so the backslash is at index 0
        ' and ls_FileOnly comes out as "Sales.rpt".
        If Not ls_ReportFile.Contains("\") Then
            ls_ReportFile = "\" & ls_ReportFile
        End If
        ' gs_ReportDir is module-level state. It is refreshed from the session on every call, and
        ' the not-found branch below may fall back to the settings store or to the application's
        ' Reports folder.
        gs_ReportDir = HttpContext.Current.Session("ReportsPath")

        Dim ls_RetMsg As String
        Dim lb_IsEmployeeReport As Boolean

        Dim ssql As String = ""
        Dim ls_FileOnly As String = ""
        ls_FileOnly = ls_ReportFile
        ' Keeps only the text after the last backslash. "C:\R\Sales.rpt" gives "Sales.rpt". The
        ' ReportList lookups match on this bare name as well as on the full string.
        ls_FileOnly = ls_FileOnly.Substring(ls_FileOnly.LastIndexOf("\") + 1)

        'Start of code for Security Check
        If HttpContext.Current.Session("gb_SecurityOn") = True And HttpContext.Current.Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            'This means Custom Access Control feature is enabled by the user
            ssql = "SELECT Count(ReportControl.EmployeeID) AS CountOfEmployeeID "
            ssql &= "FROM ReportList INNER JOIN ReportControl ON ReportList.ReportID = ReportControl.ReportID "
            ssql += "WHERE (((ReportControl.EmployeeID)='" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "' " & " OR SettingName='" & Replace(CStr(HttpContext.Current.Session("gs_EmpNSS")), "'", "''") & "') AND (ReportList.ReportFileName = '" & gf_CleanString(ls_FileOnly) & "'));"

            ' The first count query matches ReportList by the bare file name. When it returns "0"
            ' or nothing, the same query is repeated with the full ls_ReportFile string, because
            ' the table may store either form.
            Dim lst As String = gf_ExecuteQueryScalar(ssql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            If lst = "0" Or lst = "" Then
                ssql = "SELECT Count(ReportControl.EmployeeID) AS CountOfEmployeeID "
                ssql &= "FROM ReportList INNER JOIN ReportControl ON ReportList.ReportID = ReportControl.ReportID "
                ssql += "WHERE (((ReportControl.EmployeeID)='" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "' " & " OR SettingName='" & Replace(CStr(HttpContext.Current.Session("gs_EmpNSS")), "'", "''") & "') AND (ReportList.ReportFileName = '" & gf_CleanString(ls_ReportFile) & "'));"
                lst = gf_ExecuteQueryScalar(ssql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))

            End If
            If lst = "0" Or lst = "" Then
                'User DO HAS Access
            Else
                'User does not have Access
                Return "You do not have permission to view this report"
            End If
        End If
        'End of code for Security Check

        Dim ls_ReportName As String = ""
        ' The LEFT JOIN to MyReports means EmployeeID is non-null only when the report has a
        ' MyReports row; that sets lb_IsEmployeeReport. Only the first row read is used, so a
        ' match on either the bare name or the full string is enough.
        ssql = "SELECT ReportList.ReportID,ReportName,EmployeeID FROM ReportList "
        ssql += "LEFT JOIN MyReports ON ReportList.ReportID=MyReports.ReportID "
        ssql += "WHERE ReportFileName = '" + gf_CleanString(ls_FileOnly) + "' OR ReportFileName='" + gf_CleanString(ls_ReportFile) + "';"

        'Setting value of Report_Name if Report exists loaded from ReportList tables
        Dim rsReport As IDataReader = Nothing
        Dim ls_ReportID As String = ""
        ' If the lookup fails, the error is logged without a message and ls_ReportName stays "".
        ' The REPORT_TITLE and LABEL_REPORT formulas are then left as the report file defines
        ' them.
        Try
            rsReport = gf_ExecuteReader(ssql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            If rsReport.Read Then
                If rsReport("ReportID") IsNot DBNull.Value Then ls_ReportID = rsReport("ReportID").ToString
                If rsReport("ReportName") IsNot DBNull.Value Then ls_ReportName = rsReport("ReportName").ToString
                If rsReport("EmployeeID") IsNot DBNull.Value Then
                    lb_IsEmployeeReport = True
                End If
            End If
            gp_CloseReader(rsReport)
        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        Finally
            gp_CloseReader(rsReport)
        End Try

        ' Many of these locals are declared but never read later in the method. Only
        ' lb_FormulaFound and the logon objects take part in the steps below.
        Dim ls_CompanyName As String = ""
        Dim ls_ReportSubTitle As String = ""
        Dim ls_ReportTitle As String = ""
        Dim ls_ReportFooter As String = ""
        Dim ls_CustomStandardFooter As String = ""
        Dim ls_SubReportName As String = ""
        Dim ls_Title As String = ""
        Dim li_FieldCount As Integer = 0
        Dim li_Count As Short = 0
        Dim li_ChangeCount As Short = 0
        Dim li_SecAreaCount As Short = 0
        Dim ls_CustomCaption As String = ""
        Dim lb_FormulaFound As Boolean = False

        Dim myTableLogOnInfos As New TableLogOnInfos
        Dim myTableLogOnInfo As New TableLogOnInfo
        Dim mycrConnectionInfo As New ConnectionInfo
        Dim myTables As Tables
        Dim myTable As Table

        ' This document is closed and disposed on every early exit and in the final cleanup,
        ' except on the PVLEGACY path, where it is left open in the session.
        Dim myReportDocument As New ReportDocument

        Try
            ' When the path does not exist as given, only the trailing "\name" part is looked up
            ' under the reports directory through gf_GetCorrectPath. If that finds nothing, the
            ' method returns a not-found message.
            If System.IO.File.Exists(ls_ReportFile) = False Then
                Dim ls_CorrectPath As String = ""
                Dim drive As String
                ' gs_ReportDir is Nothing only when the session holds no ReportsPath. Then the
                ' APPSETTINGS store is read, and if that gives "" as well, the application root
                ' plus "Reports" is used.
                If gs_ReportDir Is Nothing Then
                    gs_ReportDir = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ReportsPath", HttpContext.Current.Session("gs_SettingPath"))
                End If
                If gs_ReportDir = "" Then
                    drive = HttpRuntime.AppDomainAppPath
                    gs_ReportDir = drive & "Reports"

                End If
                ' Substring from LastIndexOf keeps the leading backslash. "C:\Old\Sales.rpt"
                ' passes "\Sales.rpt" to gf_GetCorrectPath.
                ls_CorrectPath = gf_GetCorrectPath(gs_ReportDir, ls_ReportFile.Substring((ls_ReportFile.LastIndexOf("\"))))
                If ls_CorrectPath <> "" Then
                    ls_ReportFile = ls_CorrectPath
                Else
                    ls_RetMsg = "Application could not locate the following file" & vbLf
                    ls_RetMsg = ls_RetMsg & vbLf & ls_ReportFile & vbLf & vbLf

                    ls_RetMsg = ls_RetMsg & " Please make sure the Project or Global settings are pointing" & vbLf
                    ls_RetMsg = ls_RetMsg & " to the correct file." & vbLf & vbLf
                    gp_PrintReportNET = ls_RetMsg
                    Exit Function
                End If
            End If
            myReportDocument.Load(ls_ReportFile)


            'CAP-35390 Reports no longer available 
            If myReportDocument.Database.Tables.Count = 0 Then
                ls_RetMsg = "This Report cannot be previewed as it has no tables."
                gp_PrintReportNET = ls_RetMsg
                myReportDocument.Close()
                myReportDocument.Dispose()
                Exit Function
            End If

            ' Any provider other than JET is rebound through Use_in_proc_RAS with the archive
            ' connect string. JET reports instead get per-table logon info built from the
            ' session's database name and password.
            If HttpContext.Current.Session("gs_DataProvider") <> "JET" Then
                Call Use_in_proc_RAS(myReportDocument, fs_ArchiveConnectString)
            Else
                With mycrConnectionInfo
                    ' A non-empty archive connect string only switches the target file: the
                    ' session database name has ".mdb" replaced by ".ar8". The password is the
                    ' same in both branches.
                    If fs_ArchiveConnectString = "" Then
                        .ServerName = HttpContext.Current.Session("DBName")
                        .Password = ControlChars.Lf + HttpContext.Current.Session("Password")
                    Else
                        .ServerName = HttpContext.Current.Session("DBName").Replace(".mdb", ".ar8")
                        .Password = ControlChars.Lf + HttpContext.Current.Session("Password")
                    End If

                End With

                ' Each table's own LogOnInfo is read, given the shared ConnectionInfo, and applied
                ' back. A change to the ConnectionInfo does not reach a table until ApplyLogOnInfo
                ' is called on it.
                myTables = myReportDocument.Database.Tables
                For Each myTable In myTables
                    myTableLogOnInfo = myTable.LogOnInfo
                    myTableLogOnInfo.ConnectionInfo = mycrConnectionInfo
                    myTable.ApplyLogOnInfo(myTableLogOnInfo)
                Next

                'Call for Subreports
                Dim subRptDoc As New ReportDocument
                ' Every section is scanned for subreport objects, and each subreport table gets
                ' myTableLogOnInfo. That is the object from the last pass of the main-table loop,
                ' which carries mycrConnectionInfo.
                For cntr As Integer = 0 To myReportDocument.ReportDefinition.Sections.Count - 1
                    For cntr2 As Integer = 0 To myReportDocument.ReportDefinition.Sections(cntr).ReportObjects.Count - 1
                        With myReportDocument.ReportDefinition.Sections(cntr)
                            If .ReportObjects(cntr2).Kind = ReportObjectKind.SubreportObject Then
                                Dim so As SubreportObject = .ReportObjects(cntr2)

                                subRptDoc = so.OpenSubreport(so.SubreportName)

                                For counter As Integer = 0 To subRptDoc.Database.Tables.Count - 1
                                    subRptDoc.Database.Tables(counter).ApplyLogOnInfo(myTableLogOnInfo)
                                Next
                            End If

                        End With
                    Next
                Next

            End If
            ' Only the report-level object list is searched. The first field showing the
            ' report-title or report-label formula is recoloured with the fixed RGB value and
            ' stripped of borders and shadow; Exit For leaves any later matches unchanged.
            For secAreaCount As Integer = 0 To myReportDocument.ReportDefinition.ReportObjects.Count - 1
                If TypeOf myReportDocument.ReportDefinition.ReportObjects(secAreaCount) Is FieldObject Then

                    Dim myFieldObject As FieldObject = myReportDocument.ReportDefinition.ReportObjects(secAreaCount)
                    If myFieldObject.DataSource.FormulaName.ToUpper = "{@REPORT_TITLE}" Or myFieldObject.DataSource.FormulaName.ToUpper = "{@LABEL_REPORT}" Then

                        myFieldObject.Color = System.Drawing.Color.FromArgb(24, 149, 175)

                        myFieldObject.Border.BottomLineStyle = CrystalDecisions.Shared.LineStyle.NoLine
                        myFieldObject.Border.TopLineStyle = CrystalDecisions.Shared.LineStyle.NoLine
                        myFieldObject.Border.LeftLineStyle = CrystalDecisions.Shared.LineStyle.NoLine
                        myFieldObject.Border.RightLineStyle = CrystalDecisions.Shared.LineStyle.NoLine
                        myFieldObject.Border.HasDropShadow = False
                        Exit For
                    End If
                End If
            Next

            ' The ReportList name goes through the custom-label routine before the formula loop
            ' uses it for the title formulas.
            If ls_ReportName <> "" Then gp_ApplyCustomLabels_ReportName(ls_ReportName)
            Dim li_FormatCount As Short
            ' The caller's formula pairs are applied by name. A name the report does not have
            ' throws, and that error is silently ignored, so the other pairs still apply. The
            ' built-in loop below runs afterwards, so it can overwrite any of these values.
            If li_FormulaCount > 0 Then
                For li_FormatCount = 0 To li_FormulaCount - 1
                    Try
                        myReportDocument.DataDefinition.FormulaFields.Item(ls_formulaName(li_FormatCount)).Text = ls_formulaValue(li_FormatCount)
                    Catch ex As Exception
                    End Try
                Next
            End If

            Dim i As Short
            Try
                'Called from Copy_To_Crystal to make sure filters are captured for all reports
                li_FormulaCount = myReportDocument.DataDefinition.FormulaFields.Count
                Dim xx As String
                lb_FormulaFound = False
                For i = 0 To li_FormulaCount - 1
                    xx = myReportDocument.DataDefinition.FormulaFields.Item(i).Name

                    Try
                        ' Names are matched in upper case. Most cases wrap the value in double
                        ' quotes so that Crystal reads it as a string literal. The numeric and
                        ' Boolean cases assign unquoted text. A case that hits "Continue For"
                        ' without assigning leaves the report's designed formula text in place.
                        Select Case UCase(xx)
                            Case "STANDARDFOOTER"
                                ' The year is taken from the server clock each time the report is
                                ' built.
                                myReportDocument.DataDefinition.FormulaFields(i).Text = """" & HttpContext.Current.Session("gs_MyProductName") & " Standard Report Copyright © " & CDate(Date.Now).Year & " Northwind Traders Ltd." & """"
                            Case "BRINOMEX_INVOICE_LABEL"
                                Dim ls_InvoiceCustomLabel As String = ""
                                gp_GetCompanyCustomLabel()
                                ' Custom label 15 is the invoice caption. Outside en-AU and en-NZ,
                                ' an empty label leaves the formula as designed. In those two
                                ' cultures, an empty label or "INVOICE" in any case is shown as
                                ' "TAX INVOICE", and any other label is used as it is.
                                If Not System.Globalization.CultureInfo.CurrentCulture.Name = "en-AU" And Not System.Globalization.CultureInfo.CurrentCulture.Name = "en-NZ" Then    'Tax invoice only for Australian regional company settings
                                    If gs_Company_CusLabels(15) = "" Then
                                        Continue For
                                    Else
                                        ls_InvoiceCustomLabel = gs_Company_CusLabels(15)
                                        myReportDocument.DataDefinition.FormulaFields(i).Text = """" & ls_InvoiceCustomLabel & """"
                                        Continue For
                                    End If
                                Else
                                    If gs_Company_CusLabels(15).ToUpper() = "INVOICE" Or gs_Company_CusLabels(15) = "" Then
                                        myReportDocument.DataDefinition.FormulaFields(i).Text = """" & "TAX INVOICE" & """"
                                    Else
                                        ls_InvoiceCustomLabel = gs_Company_CusLabels(15)
                                        myReportDocument.DataDefinition.FormulaFields(i).Text = """" & ls_InvoiceCustomLabel & """"
                                    End If
                                    Continue For
                                End If

                            Case "PHONEFORMAT"
                                Dim ls_InvoicePhoneFormat As String = ""
                                Dim ls_PhoneCharTerminater As String = ""
                                gp_GetCompanyCustomLabel()
                                If gs_Company_CusLabels(11) <> "" Then
                                    ' The format's last character is treated as the digit
                                    ' placeholder, and every occurrence of it becomes "x". For
                                    ' example, "(###) ###-####" ends in "#" and gives "(xxx)
                                    ' xxx-xxxx". An empty label falls back to that same mask.
                                    ls_PhoneCharTerminater = gs_Company_CusLabels(11).Substring(gs_Company_CusLabels(11).Length - 1, 1)
                                    ls_InvoicePhoneFormat = gs_Company_CusLabels(11).Replace(ls_PhoneCharTerminater, "x")
                                Else
                                    ls_InvoicePhoneFormat = "(xxx) xxx-xxxx"
                                End If
                                myReportDocument.DataDefinition.FormulaFields(i).Text = """" & ls_InvoicePhoneFormat & """"
                                Continue For

                            Case "COMPANY_TEL_FAX"
                                Dim ls_CoTelFaxNumber As String = ""
                                Dim ls_CoFaxNumber As String = ""
                                Dim ls_ConcatCoNumber As String = ""
                                Dim ls_NumberCharTerminater As String = ""

                                gp_GetCompanyCustomLabel()
                                ' When the formula text refers to {@PhoneFormat}, it is replaced
                                ' by literal masks built from labels 11 (phone) and 12 (fax),
                                ' using the last-character rule shown above. Otherwise the real
                                ' numbers are read from the Company table and formatted with their
                                ' prefixes.
                                If myReportDocument.DataDefinition.FormulaFields(i).Text.Contains("{@PhoneFormat}") Then
                                    If gs_Company_CusLabels(11) <> "" Then
                                        ls_NumberCharTerminater = gs_Company_CusLabels(11).Substring(gs_Company_CusLabels(11).Length - 1, 1)
                                        ls_CoTelFaxNumber = gs_Company_CusLabels(11).Replace(ls_NumberCharTerminater, "x")
                                    Else
                                        ls_CoTelFaxNumber = "(999) 999-9999"
                                    End If
                                    If gs_Company_CusLabels(12) <> "" Then
                                        ls_NumberCharTerminater = gs_Company_CusLabels(12).Substring(gs_Company_CusLabels(12).Length - 1, 1)
                                        ls_CoFaxNumber = gs_Company_CusLabels(12).Replace(ls_NumberCharTerminater, "x")
                                    Else
                                        ls_CoFaxNumber = "(999) 999-9999"
                                    End If
                                    ' Each part appears only if the session holds that company
                                    ' number. With a phone but no fax, and phone label "(###)
                                    ' ###-####", the result is "Tel: (xxx) xxx-xxxx".
                                    ls_ConcatCoNumber = IIf(HttpContext.Current.Session("gs_CoPhone") <> "", "Tel: " & ls_CoTelFaxNumber, "") & IIf(HttpContext.Current.Session("gs_CoFax") <> "", " Fax: " & ls_CoFaxNumber, "")
                                    myReportDocument.DataDefinition.FormulaFields(i).Text = """" & ls_ConcatCoNumber & """"
                                    Continue For
                                Else
                                    Dim ls_ConcatPhoneFax As String = gf_ExecuteQueryScalar("SELECT Top 1 CoPhone FROM Company;", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                                    ls_ConcatPhoneFax = FormatPhoneNumber(ls_ConcatPhoneFax, "Tel: ")
                                    Dim ls_ConcatFaxNo As String = gf_ExecuteQueryScalar("SELECT Top 1 CoFAx FROM Company;", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                                    ls_ConcatFaxNo = FormatPhoneNumber(ls_ConcatFaxNo, "  Fax: ")
                                    myReportDocument.DataDefinition.FormulaFields(i).Text = """" & ls_ConcatPhoneFax & ls_ConcatFaxNo & """"
                                    Continue For
                                End If

                            Case "GS_USERID"
                                myReportDocument.DataDefinition.FormulaFields(i).Text = """" & HttpContext.Current.Session("gs_UserID") & """"
                                Continue For

                            Case "GETFIRSTDAY"
                                Dim l_strWeekBeginDay1 As String = ""
                                ' The default is the current culture's name for Sunday, because
                                ' DayNames always starts with Sunday. A blank stored setting also
                                ' falls back to that name.
                                l_strWeekBeginDay1 = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "WEEK_WEEKBEGINDAY", CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, "")
                                Dim weekDayNames As String()
                                weekDayNames = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames
                                If l_strWeekBeginDay1.Trim = "" Then
                                    l_strWeekBeginDay1 = weekDayNames(0)
                                End If
                                myReportDocument.DataDefinition.FormulaFields(i).Text = """" & l_strWeekBeginDay1 & """"
                                Continue For

                            Case "NUMOFDECPLACES"
                                ' This value is assigned without quotes so that the report treats
                                ' it as a number rather than a string.
                                myReportDocument.DataDefinition.FormulaFields(i).Text = HttpContext.Current.Session("No_Decimals")
                                Continue For

                            Case "CUSTOM_GENCOMP"   ' This is a Crystal formula field which will always be available on a report.
                                myReportDocument.DataDefinition.FormulaFields(i).Text = """" & HttpContext.Current.Session("gs_DefaultGENCOMP") & """"
                                Continue For

                            Case "CUSTOM_GENHOL"   ' This is a Crystal formula field which will always be available on a report.
                                myReportDocument.DataDefinition.FormulaFields(i).Text = """" & HttpContext.Current.Session("gs_DefaultGENHOL") & """"
                                Continue For

                            Case "CUSTOM_GENSICK"   ' This is a Crystal formula field which will always be available on a report.
                                myReportDocument.DataDefinition.FormulaFields(i).Text = """" & HttpContext.Current.Session("gs_DefaultGENSICK") & """"
                                Continue For

                            Case "CUSTOM_GENVAC"   ' This is a Crystal formula field which will always be available on a report.
                                myReportDocument.DataDefinition.FormulaFields(i).Text = """" & HttpContext.Current.Session("gs_DefaultGENVAC") & """"
                                Continue For

                            Case "CONAME"
                                myReportDocument.DataDefinition.FormulaFields(i).Text = """" & HttpContext.Current.Session("gs_CoName") & """"
                                Continue For

                            Case "COADDRESS"
                                If HttpContext.Current.Session("gs_CoAddress2") <> "" Then
                                    myReportDocument.DataDefinition.FormulaFields(i).Text = """" & HttpContext.Current.Session("gs_CoAddress") & ", " & HttpContext.Current.Session("gs_CoAddress2") & """"
                                Else
                                    myReportDocument.DataDefinition.FormulaFields(i).Text = """" & HttpContext.Current.Session("gs_CoAddress") & """"
                                End If
                                Continue For
                            Case "COMPANY_STATE_ZIP"
                                myReportDocument.DataDefinition.FormulaFields(i).Text = """" & HttpContext.Current.Session("gs_CoCity") & ", " & HttpContext.Current.Session("gs_CoState") & " " & HttpContext.Current.Session("gs_CoZip") & """"
                                Continue For

                            Case "LABEL_COOTHER4"
                                Dim sLabelText As String = ""
                                gp_GetCompanyCustomLabel()
                                ' The text "Custom 4" counts as unset, the same as an empty label.
                                ' In both cases the formula becomes an empty string literal, which
                                ' hides the caption.
                                If gs_Company_CusLabels(4).Trim() <> "" And gs_Company_CusLabels(4).Trim() <> "Custom 4" Then
                                    sLabelText = gs_Company_CusLabels(4) & ":"
                                End If
                                myReportDocument.DataDefinition.FormulaFields(i).Text = """" & sLabelText & """"
                                Continue For

                            Case "PAYMENT_LINK_URL"
                                ' The two blocks are evaluated independently. CC off with PayPal
                                ' on and an account email gives a PayPal link. CC on with PayPal
                                ' off and an account email gives the card-payment link from the
                                ' second block. Both off clears both formulas. When both are on,
                                ' neither block assigns anything, and the report's own text stays.
                                If HttpContext.Current.Session("gi_ShowCCOnInvoices") = 0 Then
                                    If HttpContext.Current.Session("gi_ShowPayPalOnInvoices") = 0 Or HttpContext.Current.Session("gs_PayPalAccountEmail") = "" Then
                                        ' These formulas are addressed by name, not by index i, so
                                        ' the Payment_Link_Display formula is changed here too,
                                        ' even though the loop is positioned on Payment_Link_URL.
                                        myReportDocument.DataDefinition.FormulaFields("Payment_Link_Display").Text = """" & """"
                                        myReportDocument.DataDefinition.FormulaFields("Payment_Link_URL").Text = """" & """"
                                    Else
                                        gp_CreatePayPal_PaymentLinkURL()
                                        myReportDocument.DataDefinition.FormulaFields("Payment_Link_URL").Text = """" & HttpContext.Current.Session("gs_Payment_Link_URL") & """"
                                    End If
                                End If

                                If HttpContext.Current.Session("gi_ShowPayPalOnInvoices") = 0 Then
                                    If HttpContext.Current.Session("gi_ShowCCOnInvoices") = 0 Or HttpContext.Current.Session("gs_CCAccountEmail") = "" Then
                                        myReportDocument.DataDefinition.FormulaFields("Payment_Link_Display").Text = """" & """"
                                        myReportDocument.DataDefinition.FormulaFields("Payment_Link_URL").Text = """" & """"
                                    Else
                                        gp_CreatePlugNPay_PaymentLinkURL()
                                        myReportDocument.DataDefinition.FormulaFields("Payment_Link_URL").Text = """" & HttpContext.Current.Session("gs_Payment_Link_URL") & """"
                                    End If
                                End If
                                Continue For

                            Case "BRINOMEX_SHOW_BT_LABEL"
                                Dim ls_BT_Label_ShowList As String = ""
                                ' The stored flag is upper-cased and reduced to TRUE or FALSE. "",
                                ' "0" and "FALSE" give FALSE; "1", "-1" and "TRUE" give TRUE. Any
                                ' other value passes through unchanged.
                                ls_BT_Label_ShowList = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "FRMBILLREV_BILLINGTHROUGH", "False", False, "").ToUpper
                                If ls_BT_Label_ShowList = "" Or ls_BT_Label_ShowList = "0" Or ls_BT_Label_ShowList = "FALSE" Then ls_BT_Label_ShowList = "FALSE"
                                If ls_BT_Label_ShowList = "1" Or ls_BT_Label_ShowList = "-1" Or ls_BT_Label_ShowList = "TRUE" Then ls_BT_Label_ShowList = "TRUE"
                                myReportDocument.DataDefinition.FormulaFields(i).Text = """" & ls_BT_Label_ShowList & """"
                                Continue For

                            Case "BRINOMEX_FILTERS"
                                Dim ls_FilterString As String = ""
                                ' A readable filter description is produced only when a selection
                                ' formula was passed in. Otherwise the formula is set to an empty
                                ' literal.
                                If Not ls_SelectionFormula Is Nothing AndAlso ls_SelectionFormula.Trim <> "" Then
                                    ls_FilterString = gp_MakeFilterString(ls_SelectionFormula, DsFilters)
                                Else
                                    ls_FilterString = ""
                                End If
                                myReportDocument.DataDefinition.FormulaFields(i).Text = """" & ls_FilterString & """"
                                Continue For

                            Case "LABEL_COTAX_ID"
                                Dim ls_CoTaxIDCustomLabel As String = ""
                                ' Label 16 is read from whatever gs_Company_CusLabels holds at
                                ' this point. Unlike the neighbouring cases, this case does not
                                ' call gp_GetCompanyCustomLabel first.
                                If gs_Company_CusLabels(16) = "" Then
                                    Continue For
                                Else
                                    ls_CoTaxIDCustomLabel = gs_Company_CusLabels(16) & ":"
                                    myReportDocument.DataDefinition.FormulaFields(i).Text = """" & ls_CoTaxIDCustomLabel & """"
                                    Continue For
                                End If

                            Case "LABEL_EMP_SSN"
                                ' Any non-empty caption gets a trailing colon. An empty result
                                ' keeps the report's own caption.
                                Dim l_strCustomLabelSSN As String = gf_GetSingleCustomLabelSetting("Employee", "SSN Label", "cFieldCaption", "SSN")
                                If l_strCustomLabelSSN = "" Then
                                    Continue For
                                Else
                                    l_strCustomLabelSSN = l_strCustomLabelSSN + ":"
                                    myReportDocument.DataDefinition.FormulaFields(i).Text = """" & l_strCustomLabelSSN & """"
                                    Continue For
                                End If
                            Case "LABEL_CLIENT_FEDID"
                                Dim l_strCustomLabelFedID As String = gf_GetSingleCustomLabelSetting("Client", "FedID Label", "cFieldCaption", "FedID")
                                If l_strCustomLabelFedID = "" Then
                                    Continue For
                                Else
                                    l_strCustomLabelFedID = l_strCustomLabelFedID + ":"
                                    myReportDocument.DataDefinition.FormulaFields(i).Text = """" & l_strCustomLabelFedID & """"
                                    Continue For
                                End If

                            Case "TAXIDFORMAT"
                                Dim ls_CoTaxIDFormat As String = ""
                                gp_GetCompanyCustomLabel()
                                ' This uses the same last-character-to-"x" rule as PHONEFORMAT,
                                ' applied to label 17. An empty label falls back to the same
                                ' default mask.
                                If gs_Company_CusLabels(17) <> "" Then
                                    Dim ls_NumberCharTerminater As String = ""
                                    ls_NumberCharTerminater = gs_Company_CusLabels(17).Substring(gs_Company_CusLabels(17).Length - 1, 1)
                                    ls_CoTaxIDFormat = gs_Company_CusLabels(17).Replace(ls_NumberCharTerminater, "x")
                                Else
                                    ls_CoTaxIDFormat = "(xxx) xxx-xxxx"
                                End If
                                myReportDocument.DataDefinition.FormulaFields(i).Text = """" & ls_CoTaxIDFormat & """"
                                Continue For

                            Case "REPORT_TITLE", "LABEL_REPORT"
                                ' A report that has no ReportList name keeps the title designed
                                ' into the file.
                                If ls_ReportName = "" Then Continue For

                                myReportDocument.DataDefinition.FormulaFields(i).Text = """" & ls_ReportName & """"

                                Continue For

                            Case "LABEL_TC_CUSTOM1"
                                Dim l_strCustomLabelTC_CUST1 As String = gf_GetSingleCustomLabelSetting("Time Entry", "Other1", "cFieldCaption", "")
                                If l_strCustomLabelTC_CUST1 = "" Then
                                    Continue For
                                Else
                                    myReportDocument.DataDefinition.FormulaFields(i).Text = """" & l_strCustomLabelTC_CUST1 & """"
                                    Continue For
                                End If

                            Case "LABEL_TC_CUSTOM2"
                                Dim l_strCustomLabelTC_CUST2 As String = gf_GetSingleCustomLabelSetting("Time Entry", "Other2", "cFieldCaption", "")
                                If l_strCustomLabelTC_CUST2 = "" Then
                                    Continue For
                                Else
                                    myReportDocument.DataDefinition.FormulaFields(i).Text = """" & l_strCustomLabelTC_CUST2 & """"
                                    Continue For
                                End If

                            Case "LABEL_TC_CUSTOM3"
                                Dim l_strCustomLabelTC_CUST3 As String = gf_GetSingleCustomLabelSetting("Time Entry", "Other3", "cFieldCaption", "")
                                If l_strCustomLabelTC_CUST3 = "" Then
                                    Continue For
                                Else
                                    myReportDocument.DataDefinition.FormulaFields(i).Text = """" & l_strCustomLabelTC_CUST3 & """"
                                    Continue For
                                End If

                            Case "LABEL_EL_CUSTOM1"
                                Dim l_strCustomLabelEL_CUST1 As String = gf_GetSingleCustomLabelSetting("Expense Log", "Other1", "cFieldCaption", "")
                                If l_strCustomLabelEL_CUST1 = "" Then
                                    Continue For
                                Else
                                    myReportDocument.DataDefinition.FormulaFields(i).Text = """" & l_strCustomLabelEL_CUST1 & """"
                                    Continue For
                                End If
                            Case "LABEL_EL_CUSTOM2"
                                Dim l_strCustomLabelEL_CUST2 As String = gf_GetSingleCustomLabelSetting("Expense Log", "Other2", "cFieldCaption", "")
                                If l_strCustomLabelEL_CUST2 = "" Then
                                    Continue For
                                Else
                                    myReportDocument.DataDefinition.FormulaFields(i).Text = """" & l_strCustomLabelEL_CUST2 & """"
                                    Continue For
                                End If

                            Case "LABEL_EL_CUSTOM3"
                                Dim l_strCustomLabelEL_CUST3 As String = gf_GetSingleCustomLabelSetting("Expense Log", "Other3", "cFieldCaption", "")
                                If l_strCustomLabelEL_CUST3 = "" Then
                                    Continue For
                                Else
                                    myReportDocument.DataDefinition.FormulaFields(i).Text = """" & l_strCustomLabelEL_CUST3 & """"
                                    Continue For
                                End If

                            Case "LABEL_PO_#"
                                Dim l_strCustomLabelPO As String = gf_GetSingleCustomLabelSetting("Project", "PO Number", "cFieldCaption", "")
                                If l_strCustomLabelPO = "" Then
                                    Continue For
                                Else
                                    myReportDocument.DataDefinition.FormulaFields(i).Text = """" & l_strCustomLabelPO & """"
                                    Continue For
                                End If

                            Case "REPORT_CURRENCY"
                                Dim CurrencyString As String = ""
                                CurrencyString = """" & CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol & """"
                                myReportDocument.DataDefinition.FormulaFields(i).Text = CurrencyString
                                Continue For

                            Case "NUMOFDECPLACESRATE"
                                Dim MiscDecPlaces_Rate As String = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "MISC_DECIMAL_PLACES_RATE", "2", False, "")
                                ' CInt turns the stored text into a number, and it is assigned
                                ' unquoted. A non-numeric setting throws there; the inner catch
                                ' logs the error, and the loop moves on to the next formula.
                                myReportDocument.DataDefinition.FormulaFields(i).Text = CInt(MiscDecPlaces_Rate)
                                Continue For

                            Case "NUMOFDECPLACESUNITS"
                                Dim MiscDecPlaces_Units As String = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "MISC_DECIMAL_PLACES_UNITS", "2", False, "")
                                myReportDocument.DataDefinition.FormulaFields(i).Text = CInt(MiscDecPlaces_Units)
                                Continue For

                            Case "LABEL_CHECK"
                                Dim l_strCustomLabelProjMngt As String = ""
                                gp_GetCompanyCustomLabel()
                                l_strCustomLabelProjMngt = gs_Company_CusLabels(21)
                                If l_strCustomLabelProjMngt = "" Then
                                    Continue For
                                Else
                                    myReportDocument.DataDefinition.FormulaFields(i).Text = """" & l_strCustomLabelProjMngt & """"
                                    Continue For
                                End If

                            Case "BRINOMEX_SHOWCOST_PROJECTACCOUNTSTAB"   'Project
                                Dim SettingCostShow As Boolean
                                ' When the user's security setting allows the tab, the report's
                                ' formula is left as it is. When it does not, the formula is
                                ' forced to Boolean False, which the report uses to hide cost
                                ' figures.
                                SettingCostShow = gf_GetSingleSecuritySetting(SecurityModuleID.Project, ProjectModuleItemID.Accounts)
                                If SettingCostShow Then
                                    Continue For
                                Else
                                    myReportDocument.DataDefinition.FormulaFields(i).Text = False
                                    Continue For
                                End If
                            Case "BRINOMEX_SHOWCOST_EMPLOYEEPERFORMANCETAB"  'Employee
                                Dim SettingOpRateShow As String
                                SettingOpRateShow = gf_GetSingleSecuritySetting(SecurityModuleID.Employee, EmployeeModuleItemID.EmployeePerformance)
                                If CBool(SettingOpRateShow) Then
                                    Continue For
                                Else
                                    myReportDocument.DataDefinition.FormulaFields(i).Text = False
                                    Continue For
                                End If
                            Case "BRINOMEX_SHOWCOST_VENDORACCOUNTSTAB"   'Vendor
                                Dim SettingAccountShow As String
                                SettingAccountShow = gf_GetSingleSecuritySetting(SecurityModuleID.Vendor, VendorModuleItemID.Accounts)
                                If CBool(SettingAccountShow) Then
                                    Continue For
                                Else
                                    myReportDocument.DataDefinition.FormulaFields(i).Text = False
                                    Continue For
                                End If
                            Case "BRINOMEX_SHOWCOST_CLIENTACCOUNTSTAB"   'Client
                                Dim SettingClntAcctsShow As String
                                SettingClntAcctsShow = gf_GetSingleSecuritySetting(SecurityModuleID.Client, ClientModuleItemID.ClientAccounts)
                                If CBool(SettingClntAcctsShow) Then
                                    Continue For
                                Else
                                    myReportDocument.DataDefinition.FormulaFields(i).Text = False
                                    Continue For
                                End If
                            Case "LABEL_B-HRS"
                                Dim l_strCustomBHRSLabel As String = gf_GetSingleCustomLabelSetting("Time Entry", "B-Hrs", "cFieldCaption", "")

                                If l_strCustomBHRSLabel = "" Then
                                    Continue For
                                Else
                                    myReportDocument.DataDefinition.FormulaFields(i).Text = """" & l_strCustomBHRSLabel & """"
                                    Continue For
                                End If

                            Case "CHANGE_COMMAND"
                                ' This runs only for the SQL provider. The report's command object
                                ' is rewritten against the current, or archive, connection.
                                If HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then 'This data provider is always SQL
                                    gp_UpdateCommandObjectSQL(myReportDocument, fs_ArchiveConnectString)
                                End If
                                Continue For

                            Case Else

                                ' Any formula not handled above is looked up by its upper-cased
                                ' name in gs_FormulaName. The arrays are reloaded first while
                                ' lb_FormulaFound is False. When there is a match, the value at
                                ' the same index in gs_FormulaValue is assigned as a quoted
                                ' literal. Array.IndexOf returns -1 when there is no match, which
                                ' replaces the initial -5.
                                If lb_FormulaFound = False Then
                                    Call fp_LoadCustomLabelArrays()
                                End If
                                Dim li_LocalCount As Short = -5
                                li_LocalCount = Array.IndexOf(gs_FormulaName, UCase(xx), 0)
                                If li_LocalCount >= 0 Then
                                    myReportDocument.DataDefinition.FormulaFields(gs_FormulaName(li_LocalCount)).Text = """" & gs_FormulaValue(li_LocalCount) & """"
                                End If
                        End Select
                    Catch ex As Exception
                        ' An error in one formula is logged without a message, so the remaining
                        ' formulas are still processed.
                        gp_ExceptionHandler(ex, False)
                    End Try
                Next
            Catch ex As Exception
                ' This outer handler catches only failures outside the per-formula handler, such
                ' as reading the formula collection. The method then carries on with an incomplete
                ' set of formulas.
                gp_ExceptionHandler(ex, False)
            End Try
            ' Phone, fax and zip formats are applied, and the database is verified, before any
            ' selection or group formulas are set.
            Call fp_PassPhone_Fax_Zip_Format(myReportDocument)
            myReportDocument.VerifyDatabase()
            Dim ls_NewSQLCriteria As String = ""
            Dim ls_TotalScript As String = ""
            ' Invoice templates (.rpc) never merge their stored record selection with the one
            ' passed in. This also clears the caller's ByRef flag.
            If ls_ReportFile.ToUpper.EndsWith(".RPC") Then
                lb_AppendFormula = False
            End If
            If ls_SelectionFormula <> "" Then
                If lb_AppendFormula Then
                    ls_NewSQLCriteria = ""
                    ' The report's stored selection is cleaned of line feeds, carriage returns and
                    ' null characters, and then ANDed after the passed formula. Passed "{A}=1"
                    ' with stored "{B}=2" gives "{A}=1 AND ({B}=2 )", which is also written back
                    ' to the ByRef ls_SelectionFormula.
                    ls_TotalScript = myReportDocument.DataDefinition.RecordSelectionFormula
                    ls_TotalScript = Trim(ls_TotalScript) & ""
                    If ls_TotalScript <> " " Then
                        ls_NewSQLCriteria = ls_TotalScript & ""
                        'Remove carriage return & Null to avoid error on Crystal report
                        ls_NewSQLCriteria = ls_NewSQLCriteria.Replace(vbLf, "")
                        ls_NewSQLCriteria = ls_NewSQLCriteria.Replace(vbCr, "")
                        ls_NewSQLCriteria = ls_NewSQLCriteria.Replace(vbNullChar, "")
                    End If
                    If Not (Trim(ls_NewSQLCriteria) = "" Or Trim(ls_NewSQLCriteria) = vbNullChar) Then
                        If Len(ls_SelectionFormula) > 0 Then
                            ls_SelectionFormula = ls_SelectionFormula & " AND (" & ls_NewSQLCriteria & " )"
                        Else
                            ls_SelectionFormula = ls_NewSQLCriteria
                        End If
                    End If
                End If

                'Check if from Sync Software
                If pSyncSoftware <> "" Then
                    'If from sync soft then add sync soft filters
                    Call fp_ApplySyncFilters_ReportTemplates(ls_SelectionFormula, myReportDocument, pSyncSoftware)
                End If

                ' The selection formula is set only when one was passed in. An empty
                ' ls_SelectionFormula leaves the report's stored selection untouched, even when
                ' appending is on.
                myReportDocument.DataDefinition.RecordSelectionFormula = ls_SelectionFormula

            End If

            If DsFilters IsNot Nothing Then       ' Filters from Filter Form
                ' When the filter dataset cannot be applied, the dataset and the document are
                ' disposed, the browser shows an alert with the stated limit, and the method
                ' returns at once.
                If (gp_SetParameters_RASAPI(myReportDocument, DsFilters) = False) Then        'FilterDs Processing
                    DsFilters.Dispose()
                    myReportDocument.Close()
                    myReportDocument.Dispose()
                    Dim message As String = ""
                    message = HttpContext.Current.Session("gs_MyProductName") + " enforces a limit of 250 discrete items for Reports filtering on a MS Access database. \n"
                    message += "To view this report, either decrease the number of filters selected or upsize to a MS SQL Server database.\n \n"
                    message += "For further information on how to upsize to a MS SQL Server database, please call (555) 010-0199 or send an email to support@vendor.example"
                    HttpContext.Current.Response.Write("<script language=Javascript> alert('" & message & "'); </script>")
                    gp_PrintReportNET = False
                    Exit Function
                End If
            End If

            ' A group selection passed in is ANDed after any existing group formula. Existing
            ' "{G}>0" with passed "{H}=1" gives "{G}>0 AND {H}=1", with no parentheses added.
            If pGroupSelection <> "" Then
                If myReportDocument.DataDefinition.GroupSelectionFormula <> "" Then
                    myReportDocument.DataDefinition.GroupSelectionFormula = myReportDocument.DataDefinition.GroupSelectionFormula & " AND " & pGroupSelection
                Else
                    myReportDocument.DataDefinition.GroupSelectionFormula = pGroupSelection
                End If
            End If

            Call gp_SetCurrencySymbols(myReportDocument)

            Call fp_ApplyCostRateSecurity_ReportTemplates(myReportDocument)

            Dim IsNoZerosShown As Boolean = False
            Dim ReportObject As CrystalDecisions.ReportAppServer.ReportDefModel.SubreportObject = Nothing
            ' The two ByRef out values are reset before the invoice-template step reuses them for
            ' its own call.
            Call fp_ApplyHomeCurrency_ReportTemplates(myReportDocument, IsNoZerosShown, ReportObject)

            ' Invoice templates (.rpc) get extra formatting: Finnish-culture adaptation when the
            ' culture is fi-FI, decimal-character updates for hours and units, and memo-section
            ' formatting.
            If myReportDocument.FileName.ToUpper.EndsWith(".RPC") Then
                'TFS 25452 - Code to check Language - for Finnish language only
                If System.Globalization.CultureInfo.CurrentCulture.Name = "fi-FI" Then
                    Call gp_AdaptFinnishInvoices(myReportDocument)
                End If
                IsNoZerosShown = False
                ReportObject = Nothing
                Call fp_UpdateHoursUnitsDecimalCharacter_InvoiceTemplates(myReportDocument, IsNoZerosShown, ReportObject)
                gp_WSSpecific_MemoSectionFormating(myReportDocument)
            End If

            ' Preview becomes a PDF export unless fp_CheckParametrizedReport returns non-zero. A
            ' parameterised report keeps "PV", which matches no case below, so it goes straight to
            ' cleanup and returns "".
            If PRorPV = "PV" Then
                If fp_CheckParametrizedReport(myReportDocument) = 0 Then
                    PRorPV = "PDF"
                End If
            End If

            Select Case UCase(Trim(PRorPV))
                ' "PR" performs no action. It reaches the cleanup below, and the method returns
                ' "".
                Case "PR"
                    'This is not supported any more. Use PV
                Case "PVLEGACY"
                    'Old method of preview-included here in case it is needed to be reinstated
                    HttpContext.Current.Session("currentReport") = myReportDocument
                    gp_PrintReportNET = String.Empty
                    Exit Function
                Case "EMAIL", "EMAILPDF", "EMAILEXCEL", "EMAILWORD"
                    Dim MyReportOptions As New MicrosoftMailDestinationOptions()
                    Dim emailList() As String = Nothing
                    Dim ToList As String = ""
                    Dim CcList As String = ""
                    ' emailString is tab-separated. Element 0 is the To list and element 2 is the
                    ' Cc list; element 1 is not read here.
                    emailList = Split(emailString, vbTab)

                    If emailList.Length <> 0 Then
                        ToList = emailList(0)
                    End If

                    If emailList.Length > 2 Then
                        CcList = emailList(2)
                    End If

                    'Define email Subject & send email 
                    'Get CC and assign to default email CC
                    If pEmailNoPreview = True And ToList <> "" Then
                        ' The array is grown to five elements, keeping what it already held, so
                        ' that indexes 2 to 4 can be filled. Index 4 gets the user's
                        ' EMAIL_CCMAILTO setting, and indexes 2 and 3 may be overwritten from
                        ' emailKeys.
                        ReDim Preserve emailList(4)
                        emailList(4) = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "EMAIL_CCMAILTO", "", False, HttpContext.Current.Session("gs_UserID"))

                        Dim emailKeys(3) As String
                        Dim InvoiceSubject As String = ""
                        Dim reportType As String = ""
                        Dim invoiceNO As String = ""


                        ' For invoices, the invoice number is taken from the first AND-separated
                        ' part of the upper-cased selection formula, after its "=". "{INV.NO}=123
                        ' AND {X}=1" gives "123 ". When there is only one part, invoiceNO stays
                        ' "".
                        If myReportDocument.FileName.ToUpper.EndsWith(".RPC") Then
                            reportType = "INVOICE"
                            Dim stringSeparators() As String = {"AND"}
                            If myReportDocument.RecordSelectionFormula.ToUpper.Split(stringSeparators, StringSplitOptions.RemoveEmptyEntries).Length > 1 Then
                                If myReportDocument.RecordSelectionFormula.ToUpper.Split(stringSeparators, StringSplitOptions.RemoveEmptyEntries)(0).Split("="c).Length > 1 Then
                                    invoiceNO = myReportDocument.RecordSelectionFormula.ToUpper.Split(stringSeparators, StringSplitOptions.RemoveEmptyEntries)(0).Split("="c)(1)
                                End If
                            End If
                        ElseIf ls_ReportFile.Contains("Invoice Payment Details.rpl") Then
                            reportType = "PAYMENT"
                        ElseIf ls_ReportFile.Contains("Employee Allocation Units Summary.rpt") Then
                            reportType = "ALLOCATE"
                        Else
                            reportType = "REPORT"
                        End If
                        emailKeys = gf_BuildEmailElements(reportType, invoiceNO, ls_SelectionFormula)

                        If emailKeys(0) <> vbNullString Then
                            emailList(2) = emailKeys(0)
                        End If
                        If emailKeys(1) <> vbNullString Then
                            InvoiceSubject = emailKeys(1)
                        End If
                        If emailKeys(2) <> vbNullString Then
                            emailList(3) = emailKeys(2)
                        End If

                        Dim RptSource As New ArrayList
                        RptSource.Add(myReportDocument)
                        ' Both branches send the document as a PDF without any UI, using the
                        ' subject built for its report type, and then return "".
                        If reportType.ToString().ToUpper = "INVOICE" Then
                            gf_SendReportMail_NO_UI(RptSource, "PDF", emailList, Nothing, InvoiceSubject)
                            gp_PrintReportNET = String.Empty
                            Exit Function
                        Else
                            gf_SendReportMail_NO_UI(RptSource, "PDF", emailList, Nothing, InvoiceSubject)
                            gp_PrintReportNET = String.Empty
                            Exit Function
                        End If
                    Else
                        'TFS Bug 6874
                        Dim ReportFormat As String = "PDF"
                        ' A suffixed mode such as "EMAILEXCEL" sends as "EXCEL" and forces the
                        ' global email form open. Plain "EMAIL" sends as PDF and keeps the
                        ' caller's flag.
                        If PRorPV.ToUpper <> "EMAIL" Then
                            ReportFormat = PRorPV.ToUpper.Replace("EMAIL", "")
                            OpenGlobalEmailForm = True
                        End If
                        ' This call always passes "INVOICE" as the type, whatever kind of report
                        ' is being sent.
                        gp_SendReportMail(myReportDocument, ReportFormat, ToList, CcList, InvNum, "INVOICE", OpenGlobalEmailForm)
                        gp_PrintReportNET = String.Empty
                        Exit Function
                    End If
                Case "PDF", "EXCEL", "PDFEXPORT", "RTF", "XML", "DOC", "CSV"      ' Code for Save As Functionality
                    ' The document is kept in the session, and the export writes the file that the
                    ' PDF viewer page streams back later. The shared cleanup below still closes
                    ' this same document.
                    HttpContext.Current.Session("currentReport") = myReportDocument
                    Dim ReturnValue As Boolean = gf_ConvertToExportFormat(myReportDocument, PRorPV)
            End Select
            Dim li_lastSlash As Short
            Dim ls_Title_Save As String
            ' The bare file name is stripped of its extension and of "(SQL)".
            ' "C:\R\Sales(SQL).rpt" gives "Sales".
            li_lastSlash = ls_ReportFile.LastIndexOf("\")
            ls_Title_Save = ls_ReportFile.Substring((li_lastSlash + 1))
            ls_Title_Save = ls_Title_Save.Replace(".rpt", "")
            ls_Title_Save = ls_Title_Save.Replace(".rpc", "")
            ls_Title_Save = ls_Title_Save.Replace(".rpl", "")
            ls_Title_Save = ls_Title_Save.Replace("(SQL)", "")
            ' The report is closed and disposed on every normal path that reaches this point. ""
            ' is then returned as the success value.
            If Not (myReportDocument Is Nothing) Then
                myReportDocument.Close()
                myReportDocument.Dispose()
                myReportDocument = Nothing
            End If
            gp_PrintReportNET = ""
        Catch ex As Exception
            ' Any error not handled earlier is logged. Its message text becomes the return value,
            ' and the document is released so the file is not left open.
            gp_ExceptionHandler(ex, False)
            gp_PrintReportNET = ex.Message.ToString
            If Not (myReportDocument Is Nothing) Then
                myReportDocument.Close()
                myReportDocument.Dispose()
                myReportDocument = Nothing
            End If
            Exit Function
        Finally

        End Try

    End Function

#End Region


End Module
