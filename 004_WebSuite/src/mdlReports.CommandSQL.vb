' Adjusts Crystal Reports documents at run time from values held in the current web session: it
' checks a report's parameter fields, points named command tables at EPD week SQL and at the
' session's server and database, writes the company phone and fax line into a company subreport,
' and adds employee-control objects for project, activity and expense ID fields. Each routine
' takes the report by reference and edits its ReportClientDocument in place. The EPD command SQL
' is built lazily and kept in module-level fields that live as long as the module. The SQL is
' rebuilt only when the configured week-begin day changes.
Imports CommonFunctions
Imports System.Reflection
Imports CrystalDecisions.ReportAppServer
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.IO
Imports System.Web.UI
Imports System.Web
Imports System.Data.OleDb
Imports System.Collections.Generic
Imports System.Security.Cryptography
Imports System.Math

Partial Public Module mdlReports

    ''' <summary>
    ''' Returns 1 or 0 by scanning the parameter fields in order and stopping at the first one that
    ''' either appears among the result fields or has a Usage value other than 2. That parameter
    ''' gives 1 unless its description is the runtime-parameter marker, in which case it gives 0. A
    ''' report with no such parameter, or any exception while reading the data definition, also
    ''' gives 0.
    ''' </summary>
    Public Function fp_CheckParametrizedReport( _
                ByRef prpt As ReportDocument) As Int16

        Dim icdoc As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument
        Dim Counter As Int32
        Dim li_ReturnValue As Int16
        li_ReturnValue = 0

        Try

            icdoc = prpt.ReportClientDocument
            For Counter = 0 To icdoc.DataDefController.DataDefinition.ParameterFields.Count - 1
                ' The CObj cast makes Usage a late-bound member access.
                If icdoc.DataDefController.DataDefinition.ResultFields.FindIndexOf(icdoc.DataDefController.DataDefinition.ParameterFields(Counter)) <> -1 OrElse CObj(icdoc.DataDefController.DataDefinition.ParameterFields(Counter)).Usage <> 2 Then
                    If icdoc.DataDefController.DataDefinition.ParameterFields(Counter).Description <> "BRINOMEX_RUNTIME_PARAMETER" Then
                        li_ReturnValue = 1
                    End If


                    ' The loop exits at the first matching parameter even when the marker check
                    ' left the result at 0, so later parameters are never examined.
                    Exit For
                End If
            Next
            Return li_ReturnValue
        Catch ex As Exception
            Return 0
        End Try

    End Function

    'Create SQL Command for EPD Week calculation
    Private ReadOnly Property commandSQL As Dictionary(Of String, String)

        Get

            ' Turns the stored WEEK_WEEKBEGINDAY name into a number from 1 to 7, matched without
            ' regard to case. For example, 'Tuesday' gives 2, and any unrecognised name gives 7.
            Dim strSQL As Object = _
                "SELECT " + _
                    "CASE UPPER(Convert(VARCHAR,ParamValue)) " + _
                    "WHEN 'MONDAY' THEN 1 " + _
                    "WHEN 'TUESDAY' THEN 2 " + _
                    "WHEN 'WEDNESDAY' THEN 3 " + _
                    "WHEN 'THURSDAY' THEN 4 " + _
                    "WHEN 'FRIDAY' THEN 5 " + _
                    "WHEN 'SATURDAY' THEN 6 " + _
                    "WHEN 'SUNDAY' THEN 7 " + _
                    "ELSE  7 " + _
                    "END FROM BQSTable WHERE ParamName='" + "WEEK_WEEKBEGINDAY" + "';"

            ' The scalar query runs on every read of this property, including both the ContainsKey
            ' and the indexer reads made for each command table.
            Dim strgetFirstdayOfWeek As Object = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session.Item("CnGlobal"))


            ' The cached dictionary is reused only while the raw query result equals the value
            ' stored when it was built. Any other result replaces the stored value before the
            ' default is applied.
            If _commandSQL IsNot Nothing AndAlso _FirstDayWeek = strgetFirstdayOfWeek Then Return _commandSQL Else _FirstDayWeek = strgetFirstdayOfWeek

            ' A missing or empty result falls back to 7, matching the SQL's ELSE branch.
            If strgetFirstdayOfWeek Is Nothing OrElse strgetFirstdayOfWeek = "" Then
                strgetFirstdayOfWeek = "7"
            End If

            ' For example, a week-begin value of 2 makes the "MyEPDWeekDetails" entry "SET
            ' DATEFIRST 2;" followed by a new line and "Select * from EPDWeekDetails;".
            _commandSQL = New Dictionary(Of String, String)

            _commandSQL.Add("MyEPDWeekDetails", CStr("SET DATEFIRST " & strgetFirstdayOfWeek & ";" & vbNewLine & "Select * from EPDWeekDetails;"))

            _commandSQL.Add("MyEPDWeekDetailsAmount", CStr("SET DATEFIRST " & strgetFirstdayOfWeek & ";" & vbNewLine & "Select * from EPDWeekDetailsAmount;"))

            ' The four Smart entries add OPTION (maxrecursion 10000), which raises SQL Server's
            ' recursion limit for that statement.
            _commandSQL.Add("MyEPDWeeklySmartView", CStr("SET DATEFIRST " & strgetFirstdayOfWeek & ";" & vbNewLine & "Select * from EPDSmartFinal OPTION (maxrecursion 10000);"))

            _commandSQL.Add("MyEPDSmartFinalAmount", CStr("SET DATEFIRST " & strgetFirstdayOfWeek & ";" & vbNewLine & "Select * from EPDSmartFinalAmount OPTION (maxrecursion 10000);"))

            _commandSQL.Add("MyEPDMonthSmartFinal", CStr("SET DATEFIRST " & strgetFirstdayOfWeek & ";" & vbNewLine & "Select * from EPDMonthSmartFinal OPTION (maxrecursion 10000);"))

            _commandSQL.Add("MyEPDMonthSmartFinalAmount", CStr("SET DATEFIRST " & strgetFirstdayOfWeek & ";" & vbNewLine & "Select * from EPDMonthSmartFinalAmount OPTION (maxrecursion 10000);"))

            Return _commandSQL
        End Get

    End Property

    ''' <summary>
    ''' Swaps the SQL of every command table whose alias is a key of commandSQL. Each replacement is
    ''' built as a new CommandTable that keeps the old alias, name and qualified name and carries
    ''' connection details rebuilt from session values. fs_ArchiveConnectString is only tested for
    ''' emptiness: when it is not empty, "ARK" is appended to the session's catalog name.
    ''' </summary>
    Public Sub gp_UpdateCommandObjectSQL(ByRef pRpt As ReportDocument, ByRef fs_ArchiveConnectString As String)
        Dim lo_ReportClientDoc As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument
        Dim lo_Table As CrystalDecisions.ReportAppServer.DataDefModel.Table
        Dim lo_ConnectionInfoObj As CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo
        Dim lo_CommandTableObj As CrystalDecisions.ReportAppServer.DataDefModel.CommandTable
        Dim lo_PropertyBagLogOnInfoObj As CrystalDecisions.ReportAppServer.DataDefModel.PropertyBag
        Dim ls_SelectSQLCommand As String
        Try
            lo_ReportClientDoc = pRpt.ReportClientDocument
            ' After each replacement VerifyDatabase runs. Any exception ends the loop, so tables
            ' after the failing one keep their old SQL, and the error goes to gp_ExceptionHandler.
            For Each lo_Table In lo_ReportClientDoc.DatabaseController.Database.Tables
                If TypeOf lo_Table Is CrystalDecisions.ReportAppServer.DataDefModel.CommandTable Then
                    If commandSQL.ContainsKey(lo_Table.Alias) = False Then
                        ' Command tables with other aliases, and all ordinary tables, are left
                        ' untouched.
                        Continue For
                    End If
                    ls_SelectSQLCommand = commandSQL(lo_Table.Alias)
                    'Create new Command Table Object
                    lo_CommandTableObj = New CrystalDecisions.ReportAppServer.DataDefModel.CommandTable
                    lo_CommandTableObj.Alias = lo_Table.Alias
                    lo_CommandTableObj.Name = lo_Table.Name
                    lo_CommandTableObj.QualifiedName = lo_Table.QualifiedName
                    lo_CommandTableObj.CommandText = ls_SelectSQLCommand
                    'Create ConnectionInfo Object
                    lo_ConnectionInfoObj = New CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo
                    lo_PropertyBagLogOnInfoObj = New CrystalDecisions.ReportAppServer.DataDefModel.PropertyBag
                    'Update LogOnInfoOObj
                    CType(CType(lo_ReportClientDoc.DatabaseController, CrystalDecisions.ReportAppServer.Controllers.DatabaseController).GetConnectionInfos(Nothing)(0), CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo).CopyTo(lo_ConnectionInfoObj, True)
                    With lo_ConnectionInfoObj
                        ' The logon property bag is read from the copy, overwritten with the
                        ' session's server, the catalog and fixed OLE DB settings, and then stored
                        ' back into the copy's attributes.
                        lo_PropertyBagLogOnInfoObj = .Attributes.ObjectValue("QE_LogonProperties")
                        With lo_PropertyBagLogOnInfoObj
                            .Item("Data Source") = HttpContext.Current.Session.Item("gs_ServerName")
                            .Item("Locale Identifier") = "1033"
                            .Item("OLE DB Services") = "-5"
                            .Item("Provider") = "SQLOLEDB"
                            .Item("Connect Timeout") = "15"
                            .Item("General Timeout") = "0"
                            If fs_ArchiveConnectString = "" Then
                                .Item("Initial Catalog") = HttpContext.Current.Session.Item("gs_InitialCatalog")
                            Else
                                .Item("Initial Catalog") = HttpContext.Current.Session.Item("gs_InitialCatalog") & "ARK"
                            End If
                            ' A UseWinAuth value of 0 selects SQL Server authentication; any other
                            ' value selects integrated security.
                            If HttpContext.Current.Session.Item("UseWinAuth") = 0 Then
                                .Item("Integrated Security") = "0"
                            Else
                                .Item("Integrated Security") = "1"
                            End If
                            .Item("Tag with column collation when possible") = "0"
                            .Item("Use Encryption for Data") = "0"
                        End With
                        With .Attributes
                            If fs_ArchiveConnectString = "" Then
                                .Item("QE_DatabaseName") = HttpContext.Current.Session.Item("gs_InitialCatalog")
                            Else
                                .Item("QE_DatabaseName") = HttpContext.Current.Session.Item("gs_InitialCatalog") & "ARK"
                            End If
                            .Item("QE_ServerDescription") = HttpContext.Current.Session.Item("gs_ServerName")
                        End With
                        ' With SQL authentication, the user name and password finally applied are
                        ' the gs_saUID and gs_saPWD session values.
                        If HttpContext.Current.Session.Item("UseWinAuth") = 0 Then
                            .UserName = "ReportUser"
                            .Password = "<password>"
                            .UserName = HttpContext.Current.Session.Item("gs_saUID")
                            .Password = HttpContext.Current.Session.Item("gs_saPWD")
                        End If
                        .Attributes.ObjectValue("QE_LogonProperties") = lo_PropertyBagLogOnInfoObj
                    End With

                    lo_CommandTableObj.ConnectionInfo = lo_ConnectionInfoObj
                    ' SetTableLocation replaces the old table with the new command table, which
                    ' carries both the new SQL and the new connection.
                    lo_ReportClientDoc.DatabaseController.SetTableLocation(lo_Table, lo_CommandTableObj)
                    pRpt.VerifyDatabase()
                End If
            Next lo_Table
        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        End Try


    End Sub

    ''' <summary>
    ''' Fills the Company_Tel_Fax formula of every subreport whose name contains "subCompany.rpt",
    ''' ignoring case, with a quoted "Tel: … Fax: …" string. gp_GetCompanyCustomLabel is called
    ''' before gs_Company_CusLabels is read. Any exception is swallowed, so the formula may be left
    ''' unchanged.
    ''' </summary>
    Public Sub fp_PassPhone_Fax_Zip_Format(ByRef pRpt As ReportDocument)
        Dim subreport As ReportDocument
        Dim formulaField As FormulaFieldDefinition
        Try
            For Each subreport In pRpt.Subreports
                If subreport.Name.ToUpper.Contains("subCompany.rpt".ToUpper) Then
                    Dim LS_CO_No As String = ""
                    Dim ls_CoFax As String = "", ls_tel_label As String = ""
                    Dim ls_Mask As String = ""
                    gp_GetCompanyCustomLabel()
                    For Each formulaField In subreport.DataDefinition.FormulaFields
                        If formulaField.Name.ToUpper = "Company_Tel_Fax".ToUpper Then
                            'TELLabel
                            'Add code to determine the formatting of the coPhone
                            If gs_Company_CusLabels(11) <> "" Then
                                ' The last character of the custom label is taken as the digit
                                ' placeholder. That character, together with ?, & and 0, becomes
                                ' '#'. The characters . , % and ; are backslash-escaped so
                                ' String.Format prints them literally instead of reading them as
                                ' format specifiers.
                                ls_Mask = gs_Company_CusLabels(11).Substring(gs_Company_CusLabels(11).Length - 1, 1)
                                LS_CO_No = gs_Company_CusLabels(11).Replace(ls_Mask, "#").Replace("?", "#").Replace("&", "#").Replace("0", "#").Replace(".", "\.").Replace(",", "\,").Replace("%", "\%").Replace(";", "\;")
                            Else
                                ' For example, a phone value of 5551234567 with this default mask
                                ' formats as "(555) 123-4567".
                                LS_CO_No = "(###) ###-####"
                            End If
                            ' Non-numeric values such as "555-1234" skip formatting and are used
                            ' as they are.
                            If IsNumeric(HttpContext.Current.Session.Item("gs_CoPhone")) Then
                                LS_CO_No = String.Format("{0:" & LS_CO_No & "}", CLng(HttpContext.Current.Session.Item("gs_CoPhone")))
                            Else
                                LS_CO_No = HttpContext.Current.Session.Item("gs_CoPhone")
                            End If
                            'FaxLabel
                            If gs_Company_CusLabels(12) <> "" Then
                                ls_Mask = gs_Company_CusLabels(12).Substring(gs_Company_CusLabels(12).Length - 1, 1)
                                ls_CoFax = gs_Company_CusLabels(12).Replace(ls_Mask, "#").Replace("?", "#").Replace("&", "#").Replace("0", "#").Replace(".", "\.").Replace(",", "\,").Replace("%", "\%").Replace(";", "\;")
                            Else
                                ls_CoFax = "(###) ###-####"
                            End If
                            If IsNumeric(HttpContext.Current.Session.Item("gs_CoFax")) Then
                                ls_CoFax = String.Format("{0:" & ls_CoFax & "}", CLng(HttpContext.Current.Session.Item("gs_CoFax")))
                            Else
                                ls_CoFax = HttpContext.Current.Session.Item("gs_CoFax")
                            End If
                            ' The Tel or Fax part is left out when its session value is empty;
                            ' with both present the result reads "Tel: (555) 123-4567 Fax: …".
                            ls_tel_label = IIf(HttpContext.Current.Session.Item("gs_CoPhone") <> "", "Tel: " & LS_CO_No, "") & IIf(HttpContext.Current.Session.Item("gs_CoFax") <> "", " Fax: " & ls_CoFax, "")
                            ' The double quotes make the Crystal formula a string literal.
                            formulaField.Text = Chr(34) & ls_tel_label & Chr(34)
                            Exit For
                        End If
                    Next formulaField
                End If
            Next subreport

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Collects the report's tables through its table links, then makes one call to
    ''' gp_CreateEmployeeControlObjectsInReportTemplate per ID kind. The first ProjectID field found
    ''' uses type 1. The first ActivityID field uses type 5 on TimeExpense and type 2 elsewhere. The
    ''' first ExpID field uses type 3, provided no TimeExpense ActivityID has been handled. It
    ''' returns True on success, and False when the report has no tables or an exception was
    ''' handled.
    ''' </summary>
    Public Function gf_EmployeeControl_Reports( _
                       ByRef prpt As ReportDocument _
                    , Optional ByVal pArchiveString As String = "" _
                    ) As Boolean

        Dim lo_JoinTable As crTableLinkingInfo


        Try
            Dim listJoins As List(Of crTableLinkingInfo) = New List(Of crTableLinkingInfo)()
            Dim PriJoin As CrystalDecisions.ReportAppServer.DataDefModel.TableLink
            For Each PriJoin In prpt.ReportClientDocument.DatabaseController.Database.TableLinks
                ' Each link adds two entries: its source alias with False and its target alias
                ' with True. A table used by several links is therefore visited more than once;
                ' the string guards below stop any repeated calls.
                listJoins.Add(New crTableLinkingInfo(PriJoin.SourceTableAlias, PriJoin.JoinType, False))
                listJoins.Add(New crTableLinkingInfo(PriJoin.TargetTableAlias, PriJoin.JoinType, True))
            Next

            ' An unlinked report still has each of its tables processed, each one as an equal join
            ' flagged False.
            If listJoins.Count = 0 AndAlso prpt.ReportClientDocument.DataDefController.Database.Tables.Count > 0 Then
                Dim ltbl As CrystalDecisions.ReportAppServer.DataDefModel.Table
                For Each ltbl In prpt.ReportClientDocument.DataDefController.Database.Tables
                    listJoins.Add(New crTableLinkingInfo(ltbl.Alias, CrystalDecisions.ReportAppServer.DataDefModel.CrTableJoinTypeEnum.crTableJoinTypeEqualJoin, False))
                Next
            ElseIf prpt.ReportClientDocument.DataDefController.Database.Tables.Count = 0 Then
                Return False

            End If

            Dim sTable As String = String.Empty
            Dim sProjTable As String = String.Empty
            Dim sExpTable As String = String.Empty
            Dim sTask As String = String.Empty
            For Each lo_JoinTable In listJoins

                Dim lo_Table As CrystalDecisions.ReportAppServer.DataDefModel.Table = prpt.ReportClientDocument.DatabaseController.Database.Tables.[FindTableByAlias](lo_JoinTable.crTable)


                ' In a report with more than one table, command tables are skipped.
                If TypeOf lo_Table Is CrystalDecisions.ReportAppServer.DataDefModel.CommandTable AndAlso prpt.Database.Tables.Count > 1 Then
                    Continue For
                End If

                Dim FieldDef As CrystalDecisions.ReportAppServer.DataDefModel.Field
                For Each FieldDef In lo_Table.DataFields
                    'Set the Field Value for Project ID
                    If FieldDef.Name.ToUpper = "PROJECTID" AndAlso sTable = "" Then
                        sTable = "{" & lo_Table.Name & ".ProjectID}"
                        gp_CreateEmployeeControlObjectsInReportTemplate(prpt, sTable, lo_JoinTable, 1, pArchiveString)
                    ElseIf FieldDef.Name.ToUpper = "ACTIVITYID" Then
                        ' sProjTable and sExpTable together allow only one ActivityID call,
                        ' whichever table yields that field first.
                        If sProjTable & sExpTable = "" Then
                            If lo_Table.Name.ToUpper = "TIMEEXPENSE" Then
                                sExpTable = "{" & lo_Table.Name & ".ActivityID}"
                                gp_CreateEmployeeControlObjectsInReportTemplate(prpt, sExpTable, lo_JoinTable, 5, pArchiveString)
                            Else
                                sProjTable = "{" & lo_Table.Name & ".ActivityID}"
                                gp_CreateEmployeeControlObjectsInReportTemplate(prpt, sProjTable, lo_JoinTable, 2, pArchiveString)
                            End If

                        End If

                        'Set the Field Value for Expense ID
                    ElseIf FieldDef.Name.ToUpper = "EXPID" AndAlso sTask = "" AndAlso sTask & sExpTable = "" Then
                        sTask = "{" & lo_Table.Name & ".ExpID}"
                        gp_CreateEmployeeControlObjectsInReportTemplate(prpt, sTask, lo_JoinTable, 3, pArchiveString)
                    End If

                Next
            Next

            Return True


        Catch ex As Exception
            ' The function falls through after the handler and so returns the default value False.
            gp_ExceptionHandler(ex, False)
        End Try

    End Function

End Module
