' Adds an employee-control table to a Crystal report at run time and limits the report's records
' to the signed-in user. gp_CreateEmployeeControlObjectsInReportTemplate calls
' gp_AddTableToReport, which builds a new table and a one-field link to an existing table. That
' table's connection comes from gf_CreateConnectionInfoForTable, which copies the report's first
' connection and points it at the server, database and credentials held in the web session. Once
' the table is linked, the record selection formula gets an AND clause on the new alias's
' EmployeeID and ControlType. Every method reads HttpContext.Current.Session, so these calls need
' a live request with session state, and each method passes its own exceptions to
' gp_ExceptionHandler.
#Region "Imports statments"
Imports System.Web
Imports CrystalDecisions.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports BrinomexData
Imports Jayrock.Json.Conversion
Imports System.Collections.Generic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportAppServer
Imports CrystalDecisions.ReportAppServer.DataDefModel
Imports CrystalDecisions.ReportAppServer.ClientDoc
Imports CrystalDecisions.ReportAppServer.ReportDefModel
Imports CrystalDecisions.ReportAppServer.Controllers
Imports System.Linq
#End Region
Partial Public Module mdlReports
#Region "Create BRINOMEX Table Object in Report Document"
    ''' <summary>
    ''' Carries the existing table to join to, its join type and a flag that gp_AddTableToReport
    ''' uses to choose the join type.
    ''' </summary>
    Private Class crTableLinkingInfo
        Public crTable As String
        Public crJoinType As CrTableJoinTypeEnum
        Public IsDestionationTable As Boolean
        Public Sub New(ByVal pTableName As String, ByVal pJoinType As CrTableJoinTypeEnum, ByVal pIsDestinationTable As Boolean)
            crTable = pTableName
            crJoinType = pJoinType
            IsDestionationTable = pIsDestinationTable
        End Sub
    End Class
    Private Sub gp_AddTableToReport(ByRef pReportDocument As ReportDocument, _
                                    ByVal pNewTableName As String, _
                                    ByVal pJoinTableName As String, _
                                    ByVal pJoinTableFieldName As String, _
                                    ByVal pNewTableJoinFieldName As String, _
                                    ByRef pJoinType As LinkJoinType, _
                                    ByRef pIsDestinationTable As Boolean, _
                                    Optional ByVal pNewTableAlias As String = "", _
                                    Optional ByVal pArchiveConnectionString As String = "")

        Try
            Dim crDBTable As CrystalDecisions.ReportAppServer.DataDefModel.Table = New CrystalDecisions.ReportAppServer.DataDefModel.Table
            crDBTable.Name = pNewTableName
            crDBTable.Alias = If(pNewTableAlias = "", pNewTableName, pNewTableAlias)
            ' The new table reuses the report's own connection settings, so it reads from the same
            ' server and database as the rest of the report, or from the archive database when an
            ' archive string is given.
            crDBTable.ConnectionInfo = gf_CreateConnectionInfoForTable(pReportDocument, pArchiveConnectionString)

            Dim crTableLink As CrystalDecisions.ReportAppServer.DataDefModel.TableLink = New CrystalDecisions.ReportAppServer.DataDefModel.TableLink
            crTableLink.SourceTableAlias = pJoinTableName
            crTableLink.TargetTableAlias = If(pNewTableAlias = "", pNewTableName, pNewTableAlias)

            Dim crSourceStrings As CrystalDecisions.ReportAppServer.DataDefModel.Strings = New CrystalDecisions.ReportAppServer.DataDefModel.Strings
            Dim crDestinationStrings As CrystalDecisions.ReportAppServer.DataDefModel.Strings = New CrystalDecisions.ReportAppServer.DataDefModel.Strings
            ' Only one field pair is linked: the source field on the existing table and the target
            ' field on the new table.
            crSourceStrings.Add(pJoinTableFieldName)
            crDestinationStrings.Add(pNewTableJoinFieldName)

            crTableLink.SourceFieldNames = crSourceStrings
            crTableLink.TargetFieldNames = crDestinationStrings

            ' A value of 2 always gives a left outer join. Any other value gives an equal join for
            ' a non-destination table. For a destination table, the value is passed through
            ' unchanged. For example, join type 1 with pIsDestinationTable False gives an equal
            ' join.
            If pIsDestinationTable = False AndAlso pJoinType <> 2 Then
                crTableLink.JoinType = CrTableJoinTypeEnum.crTableJoinTypeEqualJoin
            ElseIf pJoinType = 2 Then
                crTableLink.JoinType = CrTableJoinTypeEnum.crTableJoinTypeLeftOuterJoin
            Else
                crTableLink.JoinType = pJoinType
            End If
            crDBTable.Description = "BRINOMEX TABLE ADDED AT REPORT RUNTIME"
            ' The table is added before the link, because the link names the new table's alias as
            ' its target.
            DirectCast(pReportDocument.ReportClientDocument.DatabaseController, ISCRDatabaseController).AddTable(crDBTable, Nothing)
            pReportDocument.ReportClientDocument.DatabaseController.AddTableLink(crTableLink)
        Catch ex As Exception
            ' The exception is not rethrown. If AddTable succeeded but AddTableLink failed, the
            ' table stays in the report without its link.
            gp_ExceptionHandler(ex, False)
        End Try

    End Sub
    Private Function gf_CreateConnectionInfoForTable(ByRef prpt As ReportDocument, _
                                                     ByVal fs_ArchiveConnectString As String) As CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo
        Try
            Dim crConnectionInfo As New CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo
            Dim crPropertyBag As New CrystalDecisions.ReportAppServer.DataDefModel.PropertyBag

            Dim clientDoc As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument = prpt.ReportClientDocument
            ' Copies the first connection of the report. With no connections, Item(0) throws, the
            ' handler runs and the function returns Nothing.
            DirectCast(clientDoc.DatabaseController, ISCRDatabaseController).GetConnectionInfos(Nothing).Item(0).CopyTo(crConnectionInfo, True)
            With crConnectionInfo
                crPropertyBag = DirectCast(.Attributes("QE_LogonProperties"), CrystalDecisions.ReportAppServer.DataDefModel.PropertyBag)
                ' A provider name without "JET" is handled as SQL Server through SQLOLEDB. A JET
                ' provider takes the Access branch below.
                If crPropertyBag.Item("Provider").ToString.ToUpper.Contains("JET") = False Then
                    With crPropertyBag
                        .Item("Data Source") = HttpContext.Current.Session("gs_ServerName")
                        .Item("Locale Identifier") = "1033"
                        .Item("OLE DB Services") = "-5"
                        .Item("Provider") = "SQLOLEDB"
                        .Item("Connect Timeout") = "15"
                        .Item("General Timeout") = "0"
                        ' Only the emptiness of the archive string matters here. Any non-empty
                        ' value selects the session catalog name with "ARK" appended.
                        If fs_ArchiveConnectString = "" Then
                            .Item("Initial Catalog") = HttpContext.Current.Session("gs_InitialCatalog")
                        Else
                            .Item("Initial Catalog") = HttpContext.Current.Session("gs_InitialCatalog") & "ARK"
                        End If
                        ' UseWinAuth of 0 means SQL Server logon, so integrated security is off
                        ' and a user name and password are set below.
                        If HttpContext.Current.Session("UseWinAuth") = 0 Then
                            .Item("Integrated Security") = "0"
                        Else
                            .Item("Integrated Security") = "1"
                        End If
                        .Item("Tag with column collation when possible") = "0"
                        .Item("Use Encryption for Data") = "0"
                    End With
                    With .Attributes
                        If fs_ArchiveConnectString = "" Then
                            .Item("QE_DatabaseName") = HttpContext.Current.Session("gs_InitialCatalog")
                        Else
                            .Item("QE_DatabaseName") = HttpContext.Current.Session("gs_InitialCatalog") & "ARK"
                        End If
                        .Item("QE_ServerDescription") = HttpContext.Current.Session("gs_ServerName")
                    End With
                    If HttpContext.Current.Session("UseWinAuth") = 0 Then
                        .UserName = "YOUR_SQL_USER"
                        .Password = "YOUR_SQL_PASSWORD"
                        ' The session connection string is split on semicolons, and any piece
                        ' containing "User ID=" or "Password=" replaces the default credentials.
                        ' For example, "Server=s;User ID=abc;Password=xyz" yields UserName "abc"
                        ' and Password "xyz".
                        Dim sd() As String = HttpContext.Current.Session("gs_ConnectString").Split(";")
                        For i As Integer = 0 To sd.Length - 1
                            If sd(i).Contains("User ID=") Then
                                .UserName = sd(i).Replace("User ID=", "")
                            End If
                            If sd(i).Contains("Password=") Then
                                .Password = sd(i).Replace("Password=", "")
                            End If
                        Next i
                    End If
                Else
                    With crPropertyBag
                        If fs_ArchiveConnectString = "" Then
                            .Item("QE_ServerDescription") = HttpContext.Current.Session("gs_ConnectString")
                        Else
                            ' For the archive, ".mdb" in the session connect string is replaced by
                            ' ACCESS_ARCHIVE_FILE_EXTENSION.
                            .Item("QE_ServerDescription") = HttpContext.Current.Session("gs_ConnectString").Replace(".mdb", ACCESS_ARCHIVE_FILE_EXTENSION)
                        End If
                        .Item("Password") = ControlChars.Lf + HttpContext.Current.Session("Password")
                    End With
                End If
                ' The edited bag is written back into the attributes so the copied connection
                ' carries the new logon properties.
                .Attributes("QE_LogonProperties") = crPropertyBag
            End With
            Return crConnectionInfo
        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        End Try
    End Function
    Private Sub gp_CreateEmployeeControlObjectsInReportTemplate(ByRef pRpt As ReportDocument, _
                                                                 ByRef SourceTableFieldName As String, _
                                                                 ByRef pTableLinkInfo As crTableLinkingInfo, _
                                                                 ByRef pControlType As Integer, _
                                                                 Optional ByVal pArchiveString As String = "")
        Try
            ' The new table is aliased BRINOMEX_EmployeeControl_<control type> so that each
            ' control type gets its own instance and the formula below can name it. The field name
            ' must look like "{Table.Field}": "{TimeExpense.EmpID}" yields "EmpID". A name without
            ' a dot throws, and the handler reports it.
            gp_AddTableToReport(pRpt, "EmployeeControl", pTableLinkInfo.crTable, SourceTableFieldName.Split(".")(1).Replace("}", ""), "ControlID", pTableLinkInfo.crJoinType, _
                                pTableLinkInfo.IsDestionationTable, "BRINOMEX_EmployeeControl_" & pControlType.ToString, pArchiveString)

            ' The existing selection is wrapped so the appended AND applies to all of it. Wrapping
            ' happens whenever the selection is not empty.
            If pRpt.RecordSelectionFormula.Trim <> "" Then
                ' For example, "{A.X}=1 OR {A.Y}=2" becomes "({A.X}=1 OR {A.Y}=2)" before the AND
                ' is appended.
                pRpt.RecordSelectionFormula = "(" + pRpt.RecordSelectionFormula.Trim + ")"
            End If

            pRpt.RecordSelectionFormula += If(pRpt.RecordSelectionFormula.Trim <> "", " AND ", "")

            ' A TimeExpense table with a control type other than 1 is filtered by row kind:
            ' control type 2 admits rows whose DataTbl is 'TE', and control type 3 admits rows
            ' whose DataTbl is 'EL'. Single quotes in the user ID are doubled so the value stays
            ' one formula string literal.
            If SourceTableFieldName.Split(".")(0).Replace("{", "").ToUpper = "TIMEEXPENSE" AndAlso pControlType <> 1 Then
                pRpt.RecordSelectionFormula += _
                "({BRINOMEX_EmployeeControl_" & pControlType.ToString & ".EmployeeID}='" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & _
                "' AND (({BRINOMEX_EmployeeControl_" & pControlType.ToString & ".ControlType}=2 AND {" & pTableLinkInfo.crTable & ".DataTbl}='TE') OR  " & _
                "({BRINOMEX_EmployeeControl_" & pControlType.ToString & ".ControlType}=3 AND {" & pTableLinkInfo.crTable & ".DataTbl}='EL')))"
                ' Returning here keeps the general clause below from also being appended.
                Exit Sub
            End If

            ' In the general case, the control row must belong to the session user and have the
            ' same control type that names the alias. For example, control type 1 gives alias
            ' BRINOMEX_EmployeeControl_1 and ControlType=1.
            pRpt.RecordSelectionFormula += "(" & "{BRINOMEX_EmployeeControl_" & pControlType.ToString + ".EmployeeID}='" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "'" & _
                " AND {BRINOMEX_EmployeeControl_" & pControlType.ToString + ".ControlType}=" & pControlType.ToString + ")"
        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        End Try
    End Sub
#End Region
End Module
