#Region "Imports"
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Web
Imports System.Web.SessionState
Imports System.Threading
Imports Jayrock.Json
#End Region
Partial Public Module mdlReports

    ''' <summary>
    ''' Repoints every connection in the report at the session's server. Only whether
    ''' fs_ArchiveConnectString is empty matters, because its text is never read: empty selects the
    ''' live catalog and anything else selects the archive catalog.
    ''' </summary>
    Public Sub Use_in_proc_RAS(ByRef m_crNetDoc As CrystalDecisions.CrystalReports.Engine.ReportDocument, ByRef fs_ArchiveConnectString As String)
        Dim crConnInfos As CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfos
        Dim crConnInfosMain As CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfos
        Dim nCnt As Int16
        Dim crRptClientDoc As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument
        Dim crConnInfo As CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo
        Dim crConnInfoMain As CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo

        Try
            'Modified to work with RAS changes in Crystal 12
            Dim g As New Guid("FB13415D-7F5B-4315-87BF-1A19DB016338")
            ' Create a DataDefinition. 
            Dim boDataDefinition As CrystalDecisions.ReportAppServer.DataDefModel.Fields = DirectCast(System.Activator.CreateInstance(System.Type.GetTypeFromCLSID(g)), CrystalDecisions.ReportAppServer.DataDefModel.Fields)
            Dim gconi As New Guid("28B4D5F6-C147-4897-B7A1-E615CB6C86C9")
            ' Create a ConnectionInfos. 
            crConnInfosMain = DirectCast(System.Activator.CreateInstance(System.Type.GetTypeFromCLSID(gconi)), CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfos)
            gconi = New Guid("0F0EEB0E-21BE-4BE8-98EB-79B21E5B4DA5")
            ' Create a ConnectionInfo. 
            crConnInfo = DirectCast(System.Activator.CreateInstance(System.Type.GetTypeFromCLSID(gconi)), CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo)
            ' crConnInfoMain receives an untouched copy of each original connection, which
            ' ReplaceConnection later uses as the connection to replace, while crConnInfo is the
            ' one that gets edited.
            crConnInfoMain = DirectCast(System.Activator.CreateInstance(System.Type.GetTypeFromCLSID(gconi)), CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo)
            Dim gpb As New Guid("EC75982C-37CF-4F20-8736-92901B9FCAD7")
            ' Create a PropertyBag. 
            Dim propertyBag As CrystalDecisions.ReportAppServer.DataDefModel.PropertyBag = DirectCast(System.Activator.CreateInstance(System.Type.GetTypeFromCLSID(gpb)), CrystalDecisions.ReportAppServer.DataDefModel.PropertyBag)

            ' Get the ReportClientDocument from the ReportDocument. 
            ' Use the visual studio debugger to find the full namespace path
            ' You will also need to add a reference to this dll to your project
            crRptClientDoc = m_crNetDoc.ReportClientDocument

            ' Get the existings ConnectionInfos for the Report.  
            ' (Use the ReportClientDocument to access nested properties)
            ' Assign the ConnectionInfos to a variable so that we can modify the settings.
            crConnInfos = DirectCast(crRptClientDoc.DatabaseController, CrystalDecisions.ReportAppServer.Controllers.ISCRDatabaseController).GetConnectionInfos(Nothing)

            ' Loop through each ConnectionInfo and make the connection to the database.

            For nCnt = 0 To crConnInfos.Count - 1

                ' Assign the current ConnectionInfo into a variable so that it can be modified. 
                crConnInfo = crConnInfos.Item(nCnt)

                ' Copy the ConnectionInfo into a new ConnectionInfoMain Object
                ' -Both objects are of the same datatype so they can be assigned directly.
                ' -Use the optional parameter boAllowUpdate:=True in order to maintain the Password Property.
                ' -(Note that this step is optional, it is included to make it easier to swap between ODBC and Native database connections)

                'This will allow additional modifications to crConnInfo that won't unintentionaly impact the report's values.
                CType(crConnInfos.Item(nCnt), CrystalDecisions.ReportAppServer.DataDefModel.ISCRConnectionInfo).CopyTo(crConnInfoMain, True)

                ' Assign the PropertyBag that contains connection information is assigned into a variable. 
                '(Use crConnInfo instead of crConnInfoMain)
                propertyBag = CType(crConnInfo.Attributes.Item("QE_LogonProperties"), CrystalDecisions.ReportAppServer.DataDefModel.PropertyBag)

                ' Clear out the current connection properties in the PropertyBag. 
                Dim ls_key As String
                ' Setting every existing value to Nothing marks it as stale. Any key that is not
                ' set again below gets removed by the cleanup loop before ReplaceConnection, so
                ' settings saved in the report design do not carry over.
                For Each ls_key In propertyBag.PropertyIDs
                    CType(propertyBag, CrystalDecisions.ReportAppServer.DataDefModel.ISCRPropertyBag).Item(ls_key) = Nothing
                Next ls_key

                ' These keys are added with placeholder values and are overwritten in the With
                ' block below.
                propertyBag.Add("Connect Timeout", "0")
                propertyBag.Add("General Timeout", "0")
                propertyBag.Add("Initial Catalog", "0")  ' (Required Property) The name of the Database.
                propertyBag.Add("Integrated Security", "0")
                propertyBag.Add("Tag with column collation when possible", "0")
                propertyBag.Add("Use Encryption for Data", "0")
                ' Remove this or you'll get an error from the RAS "Database Type" is not a valid property
                propertyBag.Remove("Database Type")

                ' A good way of knowing the PropertyBag contents are correct is to write code to set the connection 
                ' then use a Microsoft utility called Crystal Report Query Engine Object Viewer to view all of the settings.

                'Assign new PropertyBagContents to values desired for the alternate database connection
                With propertyBag
                    .Item("Data Source") = HttpContext.Current.Session("gs_ServerName")
                    .Item("Locale Identifier") = "1033"
                    .Item("OLE DB Services") = "-5"
                    .Item("Provider") = "SQLOLEDB"
                    .Item("Connect Timeout") = "15"
                    .Item("General Timeout") = "0"
                    ' The archive catalog is the live catalog name with "ARK" appended, e.g.
                    ' "Sales" becomes "SalesARK".
                    If fs_ArchiveConnectString = "" Then
                        .Item("Initial Catalog") = HttpContext.Current.Session("gs_InitialCatalog")
                    Else
                        .Item("Initial Catalog") = HttpContext.Current.Session("gs_InitialCatalog") & "ARK"
                    End If
                    ' A UseWinAuth value of 0 means SQL login, and any other value means
                    ' integrated security. The same test decides whether credentials are set
                    ' further down.
                    If HttpContext.Current.Session("UseWinAuth") = 0 Then
                        .Item("Integrated Security") = "0"
                    Else
                        .Item("Integrated Security") = "1"
                    End If
                    .Item("Tag with column collation when possible") = "0"
                    .Item("Use Encryption for Data") = "0"
                End With

                'Assign new ConnectionInfo Settings
                With crConnInfos.Item(nCnt).Attributes

                    ' This choice must stay in step with the Initial Catalog choice above, or the
                    ' property bag and the connection attributes will name different databases.
                    If fs_ArchiveConnectString = "" Then
                        .Item("QE_DatabaseName") = HttpContext.Current.Session("gs_InitialCatalog")
                    Else
                        .Item("QE_DatabaseName") = HttpContext.Current.Session("gs_InitialCatalog") & "ARK"
                    End If


                    .Item("QE_ServerDescription") = HttpContext.Current.Session("gs_ServerName")
                End With

                ' Credentials are written only for SQL login. With integrated security the user
                ' name and password in the report are left as they are.
                If HttpContext.Current.Session("UseWinAuth") = 0 Then
                    crConnInfos.Item(nCnt).UserName = HttpContext.Current.Session("gs_saUID")
                    crConnInfos.Item(nCnt).Password = HttpContext.Current.Session("gs_saPWD")
                End If

                ' Assign the PropertyBag to the ConnectionInfo, when using ODBC database connections, 
                ' this code does not need to be included.
                crConnInfo.Attributes.Item("QE_LogonProperties") = propertyBag

                ' Set the database as to be used the ConnectionInfo the PropertyBag has been assigned into.
                crConnInfosMain.Add(crConnInfo)

                crConnInfosMain.Item(nCnt) = crConnInfo
                crConnInfosMain = crConnInfos

                ' Assign the ConnectionInfo back to the Report. 
                ' (Use the ReportClientDocument to access nested properties)

                crConnInfo = crConnInfosMain.Item(nCnt)

                ' Get all of the parameter fields from the report.
                '(Use the ReportClientDocument to access nested properties)
                ' If the report does not use parameters (and the datadefinition does not have parameters attributes),
                ' without this line, the code will run correctly, but the paramters may not appear correctly in the print preview.
                boDataDefinition = crRptClientDoc.DataDefController.DataDefinition.ParameterFields

                ' This drops every key still set to Nothing, meaning keys from the original bag
                ' that were not assigned above. The replacement connection then carries only the
                ' properties set here.
                For Each ls_key In propertyBag.PropertyIDs
                    If propertyBag(ls_key) Is Nothing Then
                        propertyBag.Remove(ls_key)
                    End If
                Next ls_key

                ' Modify the ConnectionInfo for all the tables, 
                ' and run any verification methods in the report.
                '(Use the ReportClientDocument to access nested properties)
                CType(crRptClientDoc.DatabaseController, CrystalDecisions.ReportAppServer.Controllers.ISCRDatabaseController).ReplaceConnection(CType(crConnInfoMain, CrystalDecisions.ReportAppServer.DataDefModel.ISCRConnectionInfo), CType(crConnInfo, CrystalDecisions.ReportAppServer.DataDefModel.ISCRConnectionInfo), boDataDefinition, 4)
            Next
        Catch ex As Exception
            ' The loop sits inside this Try, so a failure on one connection skips all the
            ' connections after it. Connections already replaced keep their new settings.
            gp_ExceptionHandler(ex, True)
        End Try
    End Sub


    ''' <summary>
    ''' Loads defaults first and then overrides them with CustomLabel rows for the Company table.
    ''' Mask slots 8-12 and 17 have no default, so they keep whatever they held unless a valid mask
    ''' is found.
    ''' </summary>
    Public Sub gp_GetCompanyCustomLabel()
        Dim ls_sql As String
        Dim lo_reader As IDataReader

        Try
            ls_sql = ""
            lo_reader = Nothing

            ' This call comes before the query, which runs on the connection held in
            ' Session("cnGlobal").
            gp_cnGlobal(True)

            ' Set to default values
            gs_Company_CusLabels(0) = "Company"     'Company Caption
            gs_Company_CusLabels(1) = "Custom 1"    'Custom1
            gs_Company_CusLabels(2) = "Custom 2"    'Custom2
            gs_Company_CusLabels(3) = "Custom 3"    'Custom3
            gs_Company_CusLabels(4) = "Custom 4"    'Custom4
            gs_Company_CusLabels(5) = "Custom 5"    'Custom5
            gs_Company_CusLabels(6) = "State"       'State Caption
            gs_Company_CusLabels(7) = "Zip"         'Zip Caption
            gs_Company_CusLabels(13) = "Main Service Tax"
            gs_Company_CusLabels(14) = "Main Expense Tax"
            gs_Company_CusLabels(15) = "Invoice"
            gs_Company_CusLabels(16) = "Tax ID"
            gs_Company_CusLabels(20) = "Late Fee"
            gs_Company_CusLabels(18) = "Hours"
            gs_Company_CusLabels(19) = "Net Bill"
            gs_Company_CusLabels(21) = "Check"

            gs_Company_CusLabelsType(0) = "String"     'Custom 1 Type
            gs_Company_CusLabelsType(1) = "String"     'Custom 2 Type
            gs_Company_CusLabelsType(2) = "String"     'Custom 3 Type
            gs_Company_CusLabelsType(3) = "String"     'Custom 4 Type
            gs_Company_CusLabelsType(4) = "String"     'Custom 5 Type

            gs_Company_CusLabels(13) = "Main Service Tax"
            gs_Company_CusLabels(14) = "Main Expense Tax"

            ' Get Custom Label Captions and Mask from Company Table
            ls_sql = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Company'"
            ' If reading fails partway, the defaults and any rows already applied stay in place.
            ' The reader is closed in Finally either way.
            Try
                lo_reader = gf_ExecuteReader(ls_sql, HttpContext.Current.Session("cnGlobal"))
                While lo_reader.Read
                    ' Field names are matched case-insensitively but otherwise exactly, including
                    ' spaces and the bracketed abbreviations in the tax names.
                    Select Case UCase(lo_reader!cFieldName)
                        Case "CAPTION"
                            ' Only the company caption rejects an empty string. For the other
                            ' captions a stored blank replaces the default with a blank label.
                            If Not IsDBNull(lo_reader("cFieldCaption")) And (lo_reader("cFieldCaption") & "") <> "" Then
                                gs_Company_CusLabels(0) = lo_reader("cFieldCaption")
                            End If
                        Case "OTHER1"
                            If Not IsDBNull(lo_reader("cFieldCaption")) Then
                                gs_Company_CusLabels(1) = lo_reader("cFieldCaption")
                            End If
                            If Not IsDBNull(lo_reader("cFieldType")) Then
                                gs_Company_CusLabelsType(0) = lo_reader("cFieldType")
                            End If
                        Case "OTHER2"
                            If Not IsDBNull(lo_reader("cFieldCaption")) Then
                                gs_Company_CusLabels(2) = lo_reader("cFieldCaption")
                            End If
                            If Not IsDBNull(lo_reader("cFieldType")) Then
                                gs_Company_CusLabelsType(1) = lo_reader("cFieldType")
                            End If
                        Case "OTHER3"
                            If Not IsDBNull(lo_reader("cFieldCaption")) Then
                                gs_Company_CusLabels(3) = lo_reader("cFieldCaption")
                            End If
                            If Not IsDBNull(lo_reader("cFieldType")) Then
                                gs_Company_CusLabelsType(2) = lo_reader("cFieldType")
                            End If
                        Case "OTHER4"
                            If Not IsDBNull(lo_reader("cFieldCaption")) Then
                                gs_Company_CusLabels(4) = lo_reader("cFieldCaption")
                            End If
                            If Not IsDBNull(lo_reader("cFieldType")) Then
                                gs_Company_CusLabelsType(3) = lo_reader("cFieldType")
                            End If
                        Case "OTHER5"
                            If Not IsDBNull(lo_reader("cFieldCaption")) Then
                                gs_Company_CusLabels(5) = lo_reader("cFieldCaption")
                            End If
                            If Not IsDBNull(lo_reader("cFieldType")) Then
                                gs_Company_CusLabelsType(4) = lo_reader("cFieldType")
                            End If
                        Case "STATE LABEL"
                            If Not IsDBNull(lo_reader("cFieldCaption")) Then
                                gs_Company_CusLabels(6) = lo_reader("cFieldCaption")
                            End If
                        Case "ZIP LABEL"
                            If Not IsDBNull(lo_reader("cFieldCaption")) Then
                                gs_Company_CusLabels(7) = lo_reader("cFieldCaption")
                            End If
                        Case "EMPLOYER ID"
                            If Not IsDBNull(lo_reader("cFieldMask")) Then
                                ' An invalid mask is ignored and leaves the slot unchanged, rather
                                ' than being stored.
                                If gf_isMaskValid(lo_reader("cFieldMask")) Then
                                    gs_Company_CusLabels(8) = lo_reader("cFieldMask")
                                End If
                            End If
                        Case "ZIP"
                            If Not IsDBNull(lo_reader("cFieldMask")) Then
                                If gf_isMaskValid(lo_reader("cFieldMask")) Then
                                    gs_Company_CusLabels(9) = lo_reader("cFieldMask")
                                End If
                            End If
                        Case "STATE"
                            If Not IsDBNull(lo_reader("cFieldMask")) Then
                                If gf_isMaskValid(lo_reader("cFieldMask")) Then
                                    gs_Company_CusLabels(10) = lo_reader("cFieldMask")
                                End If
                            End If
                        Case "PHONE"
                            If Not IsDBNull(lo_reader("cFieldMask")) Then
                                If gf_isMaskValid(lo_reader("cFieldMask")) Then
                                    gs_Company_CusLabels(11) = lo_reader("cFieldMask")
                                End If
                            End If
                        Case "FAX"
                            If Not IsDBNull(lo_reader("cFieldMask")) Then
                                If gf_isMaskValid(lo_reader("cFieldMask")) Then
                                    gs_Company_CusLabels(12) = lo_reader("cFieldMask")
                                End If
                            End If
                        Case "MAIN SERVICE TAX (MST)"
                            If Not IsDBNull(lo_reader("cFieldCaption")) Then
                                gs_Company_CusLabels(13) = lo_reader("cFieldCaption")
                            End If
                        Case "MAIN EXPENSE TAX (MET)"
                            If Not IsDBNull(lo_reader("cFieldCaption")) Then
                                gs_Company_CusLabels(14) = lo_reader("cFieldCaption")
                            End If
                        Case "INVOICE"
                            If Not IsDBNull(lo_reader("cFieldCaption")) Then
                                gs_Company_CusLabels(15) = lo_reader("cFieldCaption")
                            End If
                        Case "TAXID LABEL"
                            If Not IsDBNull(lo_reader("cFieldCaption")) Then
                                gs_Company_CusLabels(16) = lo_reader("cFieldCaption")
                            End If
                            ' This one row supplies both the tax ID caption in slot 16 and its
                            ' mask in slot 17.
                            If Not IsDBNull(lo_reader("cFieldMask")) Then
                                If gf_isMaskValid(lo_reader("cFieldMask")) Then
                                    gs_Company_CusLabels(17) = lo_reader("cFieldMask")
                                End If
                            End If
                        Case "LATE FEE"
                            If Not IsDBNull(lo_reader("cFieldCaption")) Then
                                gs_Company_CusLabels(20) = lo_reader("cFieldCaption")
                            End If
                        Case "HOURS"
                            If Not IsDBNull(lo_reader("cFieldCaption")) Then
                                gs_Company_CusLabels(18) = lo_reader("cFieldCaption")
                            End If
                        Case "NET BILL"
                            If Not IsDBNull(lo_reader("cFieldCaption")) Then
                                gs_Company_CusLabels(19) = lo_reader("cFieldCaption")
                            End If
                        Case "CHECK"
                            If Not IsDBNull(lo_reader("cFieldCaption")) Then
                                gs_Company_CusLabels(21) = lo_reader("cFieldCaption")
                            End If
                    End Select
                End While
            Catch ex As Exception
                gp_ExceptionHandler(ex, False)
            Finally
                gp_CloseReader(lo_reader)
            End Try

        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' A mask may contain only ( ) - . : 9 &amp; ?, and an empty mask is invalid. For example,
    ''' "(999)999-9999" passes, but "(999) 999-9999" fails because of the space.
    ''' </summary>
    Private Function gf_isMaskValid(ByVal mask As String) As Boolean
        Dim i As Integer
        If IsDBNull(mask) Or mask = String.Empty Then
            Return False
        Else
            For i = 0 To mask.Length - 1
                If mask(i) <> "(" AndAlso mask(i) <> ")" AndAlso mask(i) <> "-" AndAlso mask(i) <> "." AndAlso _
                    mask(i) <> ":" AndAlso mask(i) <> "9" AndAlso mask(i) <> "&" AndAlso mask(i) <> "?" Then
                    Return False
                End If
            Next
        End If
        Return True
    End Function
    'Correct masking
    Public Function FormatPhoneNumber(ByVal ls_PhoneNumber As String, ByVal PrefixText As String) As String
        Dim ls_return As String = ""
        'if error go ahead
        On Error Resume Next
        'If the record is empty
        If ls_PhoneNumber = "" Then Return ls_return
        ' Only 10- and 7-character inputs are formatted. For example, "5551234567" becomes
        ' PrefixText & "(555) 123-4567" and "5551234" becomes PrefixText & "555-1234". Characters
        ' are not checked for digits. Any other length, such as "555-1234", comes back unchanged
        ' and without PrefixText.
        Select Case ls_PhoneNumber.Length
            Case 10
                ls_PhoneNumber = PrefixText & "(" & Left(ls_PhoneNumber, 3) _
                            & ") " & Mid(ls_PhoneNumber, 4, 3) & "-" _
                            & Right(ls_PhoneNumber, 4)
            Case 7
                ls_PhoneNumber = PrefixText & Left(ls_PhoneNumber, 3) _
                                    & "-" & Right(ls_PhoneNumber, 4)
            Case Else
        End Select
        ls_return = ls_PhoneNumber
        Return ls_return
    End Function

End Module
