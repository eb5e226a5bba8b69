Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI

Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the record-selection clause for group filter slot 7 or 8 from that slot's controls.
    ''' The result is "(field IN {?PARAMn})", with NOT in front when the slot's NOT box is checked.
    ''' When firstfilled is -1, " AND " or " OR " goes in front of it. The result is "" when the
    ''' slot is unused or incomplete, when the combo shows "None", or when ff_CheckFilterCrystalNET
    ''' does not return -1.
    ''' </summary>
    Private Function ff_CheckFilterStringParam_GROUP(ByRef FilterNum As Int16, ByRef firstfilled As Int16, ByRef ReportFile As String, ByRef pFilterType As String) As String

        Try
            Dim vandor As String = ""
            Dim rang1st As String = ""
            Dim rang2nd As String = ""
            Dim vsql As String = ""

            Dim v1 As String = ""
            Dim v2 As String = ""
            Dim v3 As String = ""
            Dim v4 As String = ""
            Dim v5 As String = ""
            Dim v6 As String = ""
            Dim v7 As String = ""
            Dim v8 As String = ""
            Dim vfldName As String = ""
            Dim Show As Int16 = 0
            Dim NotStr As Int16 = 0
            Dim vNOT As Boolean = False

            Dim vConctr As Int16
            Dim vFldType As String = ""

            ' Every Exit Function below returns this "", so callers can treat an empty result as
            ' "skip this slot" whatever the reason.
            ff_CheckFilterStringParam_GROUP = ""
            vsql = ""

            ' Slot 7 reads cmbField7, Opt7a, chkNOT7, TxtFrom5/TxtTo5 and txtDiscrete5. Slot 8
            ' reads the controls numbered 8 and 6 in the same roles.
            Select Case FilterNum
                Case 7
                    vandor = Trim(cmbField7.Text) & ""
                    ' Assigning a Boolean to an Int16 stores -1 for True and 0 for False, so
                    ' vConctr is -1 when Opt7a is checked and 0 otherwise.
                    vConctr = Opt7a.Checked
                    vNOT = chkNOT7.Checked

                    ' A "Range" filter needs a field and both bounds filled in. Any other filter
                    ' type needs a field and a discrete text other than the "Select Items"
                    ' placeholder.
                    If pFilterType = "Range" Then
                        rang1st = TxtFrom5.Text
                        rang2nd = TxtTo5.Text
                        If vandor = "" Or rang1st = "" Or rang2nd = "" Then Exit Function
                    Else
                        If vandor = "" Or txtDiscrete5.Text.Trim = "Select Items" Then Exit Function
                    End If
                Case 8
                    vandor = Trim(cmbField8.Text) & ""
                    vConctr = Opt8a.Checked
                    vNOT = chkNOT8.Checked

                    If pFilterType = "Range" Then
                        rang1st = TxtFrom6.Text
                        rang2nd = TxtTo6.Text
                        If vandor = "" Or rang1st = "" Or rang2nd = "" Then Exit Function
                    Else
                        If vandor = "" Or txtDiscrete6.Text.Trim = "Select Items" Then Exit Function
                    End If
                Case Else
                    Exit Function
            End Select
            ' A combo showing "None" counts as no field chosen, even though its text is not empty.
            If vandor = "None" Then Exit Function

            Select Case FilterNum
                Case 7
                    ' Only the part after the first "^" is used as the field. For "X^Y^Z" that
                    ' part is "Y". Text without a "^" makes index 1 out of range, and that
                    ' exception reaches the caller through the Catch.
                    vFldName = cmbField7.Text.Split("^"c)(1)
                Case 8
                    vFldName = cmbField8.Text.Split("^"c)(1)
            End Select

            ' The type tests below read vFldType after this call, and vFldName is replaced by the
            ' returned report field name.
            vFldName = gf_GetReportFieldName(vFldName, vFldType)

            ' The parameter tag follows FilterNum directly, so slot 7 gives "{?PARAM7}" and slot 8
            ' gives "{?PARAM8}".
            Dim v As String = "{?PARAM" & FilterNum.ToString & "}"

            If vFldType = "Boolean" Then
                Show = True
            End If

            If vFldType = "Integer" Then
                NotStr = True
            End If

            ' For slot 8 with field F, this gives "(F IN {?PARAM8})". With NOT checked it becomes
            ' "NOT (F IN {?PARAM8})".
            v8 = "(" & vFldName & " IN " & v & ")"
            If vNOT = True Then
                v8 = "NOT " & v8
            End If

            ' The record check gets the full combo text (vandor), not just the part after "^". Its
            ' result is converted to Int16, so True arrives as -1.
            Dim kount As Int16 = ff_CheckFilterCrystalNET(ReportFile, vFldName, vandor)

            ' Comparing with True means comparing with -1, so only a result of exactly -1 keeps
            ' the clause.
            If kount = True Then
                ' The joiner is added only when firstfilled is -1. With any other value the clause
                ' comes back without a leading AND/OR.
                If firstfilled = True And v8 <> "" Then
                    ' Case True matches vConctr -1, which joins with AND. Case False matches 0,
                    ' which joins with OR. Example: Opt8a unchecked and NOT set gives " OR NOT (F
                    ' IN {?PARAM8})".
                    Select Case vConctr
                        Case True
                            v8 = " AND " & v8
                        Case False
                            v8 = " OR " & v8
                    End Select
                End If
            Else
                ' When the record check does not return -1, the clause is dropped and the caller
                ' gets "".
                v8 = ""
            End If
            ff_CheckFilterStringParam_GROUP = v8

        Catch
            ' Errors from the controls, the split or the helper calls are passed to the caller
            ' unchanged.
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Fills the session DataSet "ds_Filters" with a table of member IDs for group slot 7 or 8,
    ''' named "_SelectItem10" or "_SelectItem11". It replaces any earlier table of that name. A
    ''' "Range" filter selects group rows whose code lies between the From and To texts. Any other
    ''' filter type selects rows whose code matches a selected row of "_SelectItem5" or
    ''' "_SelectItem6". Every result row has the shape (ID, SEL -1, ComboOrder = slot, CustomValue
    ''' 0, IsNumericValue 0).
    ''' </summary>
    Private Sub fp_MakeGroupDiscreteDataTable(ByRef pFilterType As String, ByRef pFilterNum As String)
        Dim sqlTable As String = ""
        Dim sqlField As String = ""
        Dim sqlTargetTable As String = ""
        Dim sqlWhere As String = ""
        Dim custlabel As String = ""
        Dim txt1 As String = ""
        Dim txt2 As String = ""
        Dim smalValue As String
        Dim largeValue As String
        Dim paraValue As String = ""
        Dim paraValues As String = ""
        Dim newDT As DataTable, oDS As DataSet
        Dim dv As DataView
        Dim i As Integer
        Dim keycolumn As String
        Dim dr As DataRow = Nothing

        ' Slot "7" reads source table _SelectItem5 and writes _SelectItem10. Slot "8" reads
        ' _SelectItem6 and writes _SelectItem11. With any other value, every name stays "" and
        ' nothing useful is built.
        Select Case pFilterNum
            Case "7"
                sqlTable = "_SelectItem5"
                sqlTargetTable = "_SelectItem10"
                sqlField = cmbField7.SelectedItem.Text
                txt1 = TxtFrom5.Text
                txt2 = TxtTo5.Text
                paraValues = txtDiscrete5.Text
            Case "8"
                sqlTable = "_SelectItem6"
                sqlTargetTable = "_SelectItem11"
                sqlField = cmbField8.SelectedItem.Text
                txt1 = TxtFrom6.Text
                txt2 = TxtTo6.Text
                paraValues = txtDiscrete6.Text
        End Select

        ' In range mode, either bound left blank ends the sub without touching ds_Filters.
        If pFilterType = "Range" Then
            If txt1 = "" Or txt2 = "" Then Exit Sub
            ' The bounds are ordered by string comparison, not by number. "B" and "A" are swapped
            ' to "A" and "B", but "10" and "9" stay as they are because "10" sorts first as text.
            If String.Compare(txt1, txt2) > 0 Then
                smalValue = txt2
                largeValue = txt1
                txt1 = smalValue
                txt2 = largeValue
            End If
            ' Quotes are doubled so each bound stays inside its SQL literal. O'Neil becomes
            ' O''Neil.
            txt1 = Replace(txt1, "'", "''")
            txt2 = Replace(txt2, "'", "''")
            ' The field text is matched against a session label plus " Group". For example, if
            ' Session("Client_CustomLabel") holds "Client", the text "Client Group" picks the
            ' ClientGroupDetail query. If no label matches, nothing is stored and newDT stays
            ' Nothing.
            Select Case sqlField
                Case Session("gs_Project_CusLabels_0") & " Group"
                    ' The slot number goes straight into the SELECT as a constant, so slot "7"
                    ' gives "7 AS ComboOrder". The other constant columns fill out the shape every
                    ' result table shares.
                    paraValue = "SELECT ProjectID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM ProjectGroupDetail WHERE "
                    ' The range is inclusive at both ends and compares PGID as text. From "A" to
                    ' "C" returns the rows whose PGID is between "A" and "C", including both.
                    paraValue = paraValue & "PGID >='" & txt1 & "' And PGID <='" & txt2 & "';"
                    ' The query runs on the OleDbConnection kept in Session("cnGlobal"), so that
                    ' connection must already be stored there.
                    newDT = gf_GetDataTable_NoDataSet(paraValue, CType(Session("cnGlobal"), OleDbConnection))
                    newDT.TableName = sqlTargetTable
                    ' The session DataSet is created on first use, so the Tables access below does
                    ' not hit Nothing.
                    If CType(Session("ds_Filters"), DataSet) Is Nothing Then
                        Session("ds_Filters") = New DataSet
                    End If
                    ' A DataTableCollection refuses a second table with the same name, so the old
                    ' table is removed before the new one is added.
                    If CType(Session("ds_Filters"), DataSet).Tables(sqlTargetTable) IsNot Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove(sqlTargetTable)
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    Else
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    End If
                ' Same steps as the project case, but selecting ClientID by CGID from
                ' ClientGroupDetail.
                Case Session("Client_CustomLabel") & " Group"
                    paraValue = "SELECT ClientID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM ClientGroupDetail WHERE "
                    paraValue = paraValue & "CGID >='" & txt1 & "' And CGID <='" & txt2 & "';"
                    newDT = gf_GetDataTable_NoDataSet(paraValue, CType(Session("cnGlobal"), OleDbConnection))
                    newDT.TableName = sqlTargetTable
                    If CType(Session("ds_Filters"), DataSet) Is Nothing Then
                        Session("ds_Filters") = New DataSet
                    End If
                    If CType(Session("ds_Filters"), DataSet).Tables(sqlTargetTable) IsNot Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove(sqlTargetTable)
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    Else
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    End If
                ' Same steps, selecting ActivityID by AGID from ActivityGroupDetail.
                Case Session("Activity_CustomLabel") & " Group"
                    paraValue = "SELECT ActivityID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM ActivityGroupDetail WHERE "
                    paraValue = paraValue & "AGID >='" & txt1 & "' And AGID <='" & txt2 & "';"
                    newDT = gf_GetDataTable_NoDataSet(paraValue, CType(Session("cnGlobal"), OleDbConnection))
                    newDT.TableName = sqlTargetTable
                    If CType(Session("ds_Filters"), DataSet) Is Nothing Then
                        Session("ds_Filters") = New DataSet
                    End If
                    If CType(Session("ds_Filters"), DataSet).Tables(sqlTargetTable) IsNot Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove(sqlTargetTable)
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    Else
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    End If
                ' Same steps, selecting ExpID by XGID from ExpenseGroupDetail.
                Case Session("EC_CustomLabel") & " Group"
                    paraValue = "SELECT ExpID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM ExpenseGroupDetail WHERE "
                    paraValue = paraValue & "XGID >='" & txt1 & "' And XGID <='" & txt2 & "';"
                    newDT = gf_GetDataTable_NoDataSet(paraValue, CType(Session("cnGlobal"), OleDbConnection))
                    newDT.TableName = sqlTargetTable
                    If CType(Session("ds_Filters"), DataSet) Is Nothing Then
                        Session("ds_Filters") = New DataSet
                    End If
                    If CType(Session("ds_Filters"), DataSet).Tables(sqlTargetTable) IsNot Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove(sqlTargetTable)
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    Else
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    End If
                ' Same steps, selecting EmployeeID by EGID from EmployeeGroupDetail.
                Case Session("gs_Employee_CusLabels_0") & " Group"
                    paraValue = "SELECT EmployeeID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM EmployeeGroupDetail WHERE "
                    paraValue = paraValue & "EGID >='" & txt1 & "' And EGID <='" & txt2 & "';"
                    newDT = gf_GetDataTable_NoDataSet(paraValue, CType(Session("cnGlobal"), OleDbConnection))
                    newDT.TableName = sqlTargetTable
                    If CType(Session("ds_Filters"), DataSet) Is Nothing Then
                        Session("ds_Filters") = New DataSet
                    End If
                    If CType(Session("ds_Filters"), DataSet).Tables(sqlTargetTable) IsNot Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove(sqlTargetTable)
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    Else
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    End If
                ' This label runs the same EmployeeGroupDetail query as the employee case above.
                Case Session("VNDRCustonLabel") & " Group"
                    paraValue = "SELECT EmployeeID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM EmployeeGroupDetail WHERE "
                    paraValue = paraValue & "EGID >='" & txt1 & "' And EGID <='" & txt2 & "';"
                    newDT = gf_GetDataTable_NoDataSet(paraValue, CType(Session("cnGlobal"), OleDbConnection))
                    newDT.TableName = sqlTargetTable
                    If CType(Session("ds_Filters"), DataSet) Is Nothing Then
                        Session("ds_Filters") = New DataSet
                    End If
                    If CType(Session("ds_Filters"), DataSet).Tables(sqlTargetTable) IsNot Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove(sqlTargetTable)
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    Else
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    End If
            End Select

        Else
            ' In discrete mode, the "Select Items" placeholder means nothing was picked, so
            ' ds_Filters is left as it is.
            If paraValues = "Select Items" Then
                Exit Sub
            End If
            oDS = New DataSet
            ' The row filter is applied to a copy, so the session's own table views are not
            ' filtered. ds_Filters and its table sqlTable must already exist here.
            oDS = CType(Session("ds_Filters"), DataSet).Copy
            dv = oDS.Tables(sqlTable).DefaultView
            ' Only rows whose Sel is not 0 are kept, which are the items ticked in the slot's
            ' list.
            dv.RowFilter = "Sel <> 0"
            Select Case sqlField
                Case Session("gs_Project_CusLabels_0") & " Group"
                    paraValue = "SELECT ProjectID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM ProjectGroupDetail WHERE "
                    ' The first selected value starts the condition, and each later one adds "OR
                    ' ...". Values "A" and "B" give "PGID ='A' OR PGID ='B' ". The value comes
                    ' from column 0 of the source table, with quotes doubled.
                    For i = 0 To dv.Count - 1
                        If i <> 0 Then
                            keycolumn = keycolumn + ("OR PGID ='" & Replace(dv.Item(i).Item(0).ToString(), "'", "''") & "' ")
                        Else
                            keycolumn = "PGID ='" & Replace(dv.Item(i).Item(0).ToString(), "'", "''") & "' "
                        End If
                    Next
                    ' The OR chain completes the WHERE clause left open in the SELECT above.
                    paraValue = paraValue + keycolumn
                    newDT = gf_GetDataTable_NoDataSet(paraValue, CType(Session("cnGlobal"), OleDbConnection))
                    newDT.TableName = sqlTargetTable
                    If CType(Session("ds_Filters"), DataSet) Is Nothing Then
                        Session("ds_Filters") = New DataSet
                    End If
                    If CType(Session("ds_Filters"), DataSet).Tables(sqlTargetTable) IsNot Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove(sqlTargetTable)
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    Else
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    End If
                Case Session("Client_CustomLabel") & " Group"
                    paraValue = "SELECT ClientID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM ClientGroupDetail WHERE "
                    ' Same OR chain as the project case, on CGID.
                    For i = 0 To dv.Count - 1
                        If i <> 0 Then
                            keycolumn = keycolumn + ("OR CGID ='" & Replace(dv.Item(i).Item(0).ToString(), "'", "''") & "' ")
                        Else
                            keycolumn = "CGID ='" & Replace(dv.Item(i).Item(0).ToString(), "'", "''") & "' "
                        End If
                    Next
                    paraValue = paraValue + keycolumn
                    newDT = gf_GetDataTable_NoDataSet(paraValue, CType(Session("cnGlobal"), OleDbConnection))
                    newDT.TableName = sqlTargetTable
                    If CType(Session("ds_Filters"), DataSet) Is Nothing Then
                        Session("ds_Filters") = New DataSet
                    End If
                    If CType(Session("ds_Filters"), DataSet).Tables(sqlTargetTable) IsNot Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove(sqlTargetTable)
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    Else
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    End If
                Case Session("Activity_CustomLabel") & " Group"
                    paraValue = "SELECT ActivityID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM ActivityGroupDetail WHERE "
                    ' Same OR chain, on AGID.
                    For i = 0 To dv.Count - 1
                        If i <> 0 Then
                            keycolumn = keycolumn + ("OR AGID ='" & Replace(dv.Item(i).Item(0).ToString(), "'", "''") & "' ")
                        Else
                            keycolumn = "AGID ='" & Replace(dv.Item(i).Item(0).ToString(), "'", "''") & "' "
                        End If
                    Next
                    paraValue = paraValue + keycolumn
                    newDT = gf_GetDataTable_NoDataSet(paraValue, CType(Session("cnGlobal"), OleDbConnection))
                    newDT.TableName = sqlTargetTable
                    If CType(Session("ds_Filters"), DataSet) Is Nothing Then
                        Session("ds_Filters") = New DataSet
                    End If
                    If CType(Session("ds_Filters"), DataSet).Tables(sqlTargetTable) IsNot Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove(sqlTargetTable)
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    Else
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    End If
                Case Session("EC_CustomLabel") & " Group"
                    paraValue = "SELECT ExpID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM ExpenseGroupDetail WHERE "
                    ' Same OR chain, on XGID.
                    For i = 0 To dv.Count - 1
                        If i <> 0 Then
                            keycolumn = keycolumn + ("OR XGID ='" & Replace(dv.Item(i).Item(0).ToString(), "'", "''") & "' ")
                        Else
                            keycolumn = "XGID ='" & Replace(dv.Item(i).Item(0).ToString(), "'", "''") & "' "
                        End If
                    Next
                    paraValue = paraValue + keycolumn
                    newDT = gf_GetDataTable_NoDataSet(paraValue, CType(Session("cnGlobal"), OleDbConnection))
                    newDT.TableName = sqlTargetTable
                    If CType(Session("ds_Filters"), DataSet) Is Nothing Then
                        Session("ds_Filters") = New DataSet
                    End If
                    If CType(Session("ds_Filters"), DataSet).Tables(sqlTargetTable) IsNot Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove(sqlTargetTable)
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    Else
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    End If
                Case Session("gs_Employee_CusLabels_0") & " Group"
                    paraValue = "SELECT EmployeeID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM EmployeeGroupDetail WHERE "
                    ' Same OR chain, on EGID.
                    For i = 0 To dv.Count - 1
                        If i <> 0 Then
                            keycolumn = keycolumn + ("OR EGID ='" & Replace(dv.Item(i).Item(0).ToString(), "'", "''") & "' ")
                        Else
                            keycolumn = "EGID ='" & Replace(dv.Item(i).Item(0).ToString(), "'", "''") & "' "
                        End If
                    Next
                    paraValue = paraValue + keycolumn
                    newDT = gf_GetDataTable_NoDataSet(paraValue, CType(Session("cnGlobal"), OleDbConnection))
                    newDT.TableName = sqlTargetTable
                    If CType(Session("ds_Filters"), DataSet) Is Nothing Then
                        Session("ds_Filters") = New DataSet
                    End If
                    If CType(Session("ds_Filters"), DataSet).Tables(sqlTargetTable) IsNot Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove(sqlTargetTable)
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    Else
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    End If
                Case Session("VNDRCustonLabel") & " Group"
                    paraValue = "SELECT EmployeeID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM EmployeeGroupDetail WHERE "
                    ' The vendor label builds its OR chain on EGID and queries
                    ' EmployeeGroupDetail, the same as the employee case.
                    For i = 0 To dv.Count - 1
                        If i <> 0 Then
                            keycolumn = keycolumn + ("OR EGID ='" & Replace(dv.Item(i).Item(0).ToString(), "'", "''") & "' ")
                        Else
                            keycolumn = "EGID ='" & Replace(dv.Item(i).Item(0).ToString(), "'", "''") & "' "
                        End If
                    Next
                    paraValue = paraValue + keycolumn
                    newDT = gf_GetDataTable_NoDataSet(paraValue, CType(Session("cnGlobal"), OleDbConnection))
                    newDT.TableName = sqlTargetTable
                    If CType(Session("ds_Filters"), DataSet) Is Nothing Then
                        Session("ds_Filters") = New DataSet
                    End If
                    If CType(Session("ds_Filters"), DataSet).Tables(sqlTargetTable) IsNot Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove(sqlTargetTable)
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    Else
                        CType(Session("ds_Filters"), DataSet).Tables.Add(newDT)
                    End If
            End Select

        End If

        ' newDT is Nothing when no label matched. When a query returned no rows, one placeholder
        ' row is added: empty ID, SEL -1, ComboOrder set to the slot, and zeros. The stored table
        ' is the same object, so it gets this row too.
        If newDT IsNot Nothing Then
            If newDT.Rows.Count = 0 Then
                dr = newDT.NewRow
                dr(0) = ""
                dr(1) = -1
                dr(2) = pFilterNum
                dr(3) = 0
                dr(4) = 0
                newDT.Rows.Add(dr)
            End If
        End If
    End Sub

End Class
