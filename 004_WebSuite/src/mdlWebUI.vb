Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Module mdlWebUI

#Region "Masking Functions"

#Region "Set Mask Input"
    ''' <summary>
    ''' Picks a client-side keypress filter from the wildcard characters in the mask. The checks run
    ''' in order, so a later wildcard overrides an earlier one: "&amp;" wins over "?", which wins
    ''' over "9". For example, "(999) ???-&amp;&amp;&amp;" yields "&amp;". A mask with none of the
    ''' three sets no keypress handler and passes an empty wildcard to the blur handler. Returns
    ''' False only for an empty or missing mask; otherwise it returns True after changing the
    ''' control.
    ''' </summary>
    Public Function gf_SetMaskAttributes(ByVal Cntrl As TextBox, ByVal MskFormate As String) As Boolean
        Dim lsWCValue As String = ""

        ' VB compares Nothing as equal to "", so the first test already catches a missing mask,
        ' and the Contains calls below never run on Nothing.
        If MskFormate = "" Or IsNothing(MskFormate) Then
            Return False
        End If
        If MskFormate.Contains("9") Then
            lsWCValue = "9"
        End If
        If MskFormate.Contains("?") Then
            lsWCValue = "?"
        End If
        If MskFormate.Contains("&") Then
            lsWCValue = "&"
        End If

        Select Case lsWCValue
            Case "9"
                Cntrl.Attributes.Add("onkeypress", "javascript:return NumericPhoneOnly(event);")
            Case "?"
                Cntrl.Attributes.Add("onkeypress", "javascript:return AphabetsOnly(event);")
            Case "&"
                Cntrl.Attributes.Add("onkeypress", "javascript:return AlphaNumericPhoneOnly(event);")
        End Select

        ' The blur handler receives the event, the element, the whole mask and the wildcard that
        ' was chosen. The mask is written between single quotes, so it has to be plain text.
        Cntrl.Attributes.Add("onblur", "javascript:return dFilter (event, this, '" & MskFormate & "','" & lsWCValue & "');")
        ' The input length is capped at the trimmed mask length, literal characters included.
        ' "(999) 999-9999" gives a MaxLength of 14, which leaves room for the formatted value
        ' rather than the bare digits.
        Cntrl.MaxLength = MskFormate.Trim.ToString.Length
        Return True
    End Function
#End Region

#Region "Function Will Check mask fom db"
    ''' <summary>
    ''' Looks up the stored field mask for a table and field pair through the session connection
    ''' held under "cnGlobal". The return value is assigned in Finally, so the caller gets "" when
    ''' no row matches or the query throws. If several rows match, the last one read wins.
    ''' </summary>
    Public Function gf_chkMask(ByVal ModName As String, ByVal MskFld As String) As String
        Dim dr As IDataReader = Nothing
        Dim sqlStr As String = ""
        Dim gs_Mask As String = ""
        Try
            ' Single quotes in both names are doubled so that each value stays inside its string
            ' literal in the SQL text.
            sqlStr = "SELECT cFieldMask FROM CustomLabel WHERE cTableName = '" & Replace(ModName, "'", "''") & "'  and cFieldName='" & Replace(MskFld, "'", "''") & "'"
            dr = gf_ExecuteReader(sqlStr, Web.HttpContext.Current.Session.Item("cnGlobal"))
            gs_Mask = ""
            While dr.Read = True
                ' Appending "" turns a null column value into an empty string, so a row with no
                ' mask behaves the same as no row at all.
                gs_Mask = dr.Item("cFieldMask") & ""
            End While
        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        Finally
            ' The reader is closed before the result is assigned. This happens on both the success
            ' path and the exception path.
            gp_CloseReader(dr)
            gf_chkMask = gs_Mask
        End Try
    End Function
#End Region

#Region "Function to remove Masking"
    ''' <summary>
    ''' Strips spaces, parentheses, periods, hyphens, underscores, square brackets and commas,
    ''' leaving the raw characters of a masked entry. For example, "(555) 123-4567" becomes
    ''' "5551234567". Null and empty input is returned unchanged.
    ''' </summary>
    Public Function gf_RemoveMasking(ByVal strVal As String) As String
        Try
            If String.IsNullOrEmpty(strVal) Then
                Return strVal
            Else
                strVal = strVal.Replace(" ", "")
                strVal = strVal.Replace("(", "")
                strVal = strVal.Replace(")", "")
                strVal = strVal.Replace(".", "")
                strVal = strVal.Replace("-", "")
                strVal = strVal.Replace("_", "")
                strVal = strVal.Replace("[", "")
                strVal = strVal.Replace("]", "")
                strVal = strVal.Replace(",", "")
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        End Try
        Return strVal
    End Function
#End Region

    ''' <summary>
    ''' Lays the characters of an unmasked value into a pattern. When no pattern is passed, the
    ''' pattern comes from the session culture and pType, which is case-insensitive. If pType is not
    ''' Phone, Zip or SSN, the pattern stays empty and the loop produces "". On Error Resume Next
    ''' means a runtime error skips the failing statement instead of throwing.
    ''' </summary>
    Public Function gf_FormatPhoneNumber2(ByVal pStrPhoneNumber As String, ByVal formatpassed As String, Optional ByVal pType As String = "Phone") As String
        On Error Resume Next

        Dim strPhoneHolder As String
        Dim templateCountryES As String
        Dim templateCountryOW As String
        Dim templateCountrySSN As String

        Dim fmtCount As Integer
        Dim fmtCounter As Integer
        Dim phoneCont As Double = 0

        'Set the templates for the US and Canada form of formatting and masking numbers.
        If formatpassed = "" Then
            ' A culture value missing from the list falls to Case Else, which uses a
            ' dash-separated phone pattern and a six-character zip pattern.
            Dim lscultureSetting As String = Web.HttpContext.Current.Session("cultureSetting")
            Select Case lscultureSetting
                Case "UNITED STATES"
                    templateCountryES = "99999-9999"
                    templateCountryOW = "(999) 999-9999"
                    templateCountrySSN = "999-99-9999"
                Case "AUSTRALIA"
                    templateCountryES = "&&&-9999"
                    templateCountryOW = "99-9999-9999"
                    templateCountrySSN = "999-99-9999"
                Case "CANADA"
                    templateCountryES = "&&&-&&&"
                    templateCountryOW = "999-999-9999"
                    templateCountrySSN = "999-99-9999"
                Case "UNITED KINGDOM"
                    templateCountryES = "&&&&&&&&&"
                    templateCountryOW = "9999 999999"
                    templateCountrySSN = "999-99-9999"
                Case "NEW ZEALAND"
                    templateCountryES = "&&&&&&&&&"
                    templateCountryOW = "99-9-999-9999"
                    templateCountrySSN = "999-99-9999"
                Case "NETHERLANDS"
                    templateCountryES = "&&&&-&&-&&&"
                    templateCountryOW = "9999 999999"
                    templateCountrySSN = "999-99-9999"
                Case Else
                    templateCountryES = "&&&&&&"
                    templateCountryOW = "999-999-9999"
                    templateCountrySSN = "999-99-9999"
            End Select
            Select Case pType.ToUpper
                Case "PHONE" : formatpassed = templateCountryOW
                Case "ZIP" : formatpassed = templateCountryES
                Case "SSN" : formatpassed = templateCountrySSN
            End Select
        End If

        ' If we have nothing then return the number as is.
        If pStrPhoneNumber Is Nothing Or pStrPhoneNumber = "" Then
            ' Empty input comes back exactly as given. Nothing stays Nothing and "" stays "".
            Return pStrPhoneNumber
        End If

        strPhoneHolder = pStrPhoneNumber
        ' Now we have a some formatting characters + Number.
        gf_FormatPhoneNumber2 = ""

        'Loop counter for the pattern string (formatpassed)

        fmtCounter = 0

        'Based on the pattern string we are going to build a new string using the numbers typed in.
        For fmtCount = 0 To formatpassed.Length - 1

            'If we are at the last digit in the phone string then exit.
            If fmtCounter = strPhoneHolder.Length Then
                ' When the input runs out, the pattern stops at that point, and literals after the
                ' last consumed character are dropped. An unclosed parenthesis is the only
                ' exception. Tracing "555" through "(999) 999-9999": "(" is copied, three digits
                ' are consumed, and then ")" is appended, giving "(555)".
                If gf_FormatPhoneNumber2.IndexOf("(") > -1 And gf_FormatPhoneNumber2.IndexOf(")") = -1 Then
                    gf_FormatPhoneNumber2 = gf_FormatPhoneNumber2 & ")"
                End If
                Exit Function
            End If

            ' The five literal characters are copied from the pattern. Any other pattern
            ' character, such as 9, & or ?, takes the next input character whatever it is.
            ' "5551234567" becomes "(555) 123-4567". Input longer than the pattern is cut off, so
            ' "123456789012" with "999-999-9999" gives "123-456-7890".
            Select Case formatpassed.Chars(fmtCount)
                Case "(" : gf_FormatPhoneNumber2 = gf_FormatPhoneNumber2 & "("
                Case ")" : gf_FormatPhoneNumber2 = gf_FormatPhoneNumber2 & ")"
                Case "-" : gf_FormatPhoneNumber2 = gf_FormatPhoneNumber2 & "-"
                Case "." : gf_FormatPhoneNumber2 = gf_FormatPhoneNumber2 & "."
                Case " " : gf_FormatPhoneNumber2 = gf_FormatPhoneNumber2 & " "
                Case Else
                    gf_FormatPhoneNumber2 = gf_FormatPhoneNumber2 & strPhoneHolder.Chars(fmtCounter)
                    fmtCounter = fmtCounter + 1
            End Select
        Next

    End Function
#End Region

#Region "Functions for Phone Formatting"
    ''' <summary>
    ''' Removes the same set of formatting characters as gf_RemoveMasking, so either can undo the
    ''' output of gf_FormatPhoneNumber2. Null and empty input is returned as is.
    ''' </summary>
    Public Function gf_CleanPhoneNumber(ByVal strPhoneNumber As String) As String
        On Error Resume Next
        If strPhoneNumber Is Nothing Or strPhoneNumber = "" Then
            Return strPhoneNumber
        End If

        strPhoneNumber = strPhoneNumber.Replace(" ", "")
        strPhoneNumber = strPhoneNumber.Replace("(", "")
        strPhoneNumber = strPhoneNumber.Replace(")", "")
        strPhoneNumber = strPhoneNumber.Replace(".", "")
        strPhoneNumber = strPhoneNumber.Replace("-", "")
        strPhoneNumber = strPhoneNumber.Replace("_", "")
        strPhoneNumber = strPhoneNumber.Replace("[", "")
        strPhoneNumber = strPhoneNumber.Replace("]", "")
        strPhoneNumber = strPhoneNumber.Replace(",", "")

        Return strPhoneNumber

    End Function

    ''' <summary>
    ''' Formats a numeric string as a dashed phone number. The number of characters in the input
    ''' decides between the seven-digit layout and the ten-digit layout.
    ''' </summary>
    Public Function gf_FormatPhoneNumber(ByVal pStrPhoneNumber As String) As String
        On Error Resume Next

        Dim strPhoneHolder As String
        Dim phoneCont As Double = 0

        'Set the templates for formating numbers.

        'If we have nothing then return the number as is.
        If pStrPhoneNumber Is Nothing Or pStrPhoneNumber = "" Then
            Return pStrPhoneNumber
        End If

        strPhoneHolder = pStrPhoneNumber
        ' Converts the string to Double implicitly. Under On Error Resume Next a non-numeric
        ' string skips this assignment, so phoneCont stays 0 and the next check returns the input
        ' untouched.
        phoneCont = pStrPhoneNumber

        ' Zero is returned unchanged. This covers both a literal value such as "0000000" and input
        ' that could not be converted.
        If phoneCont = 0 Then
            Return strPhoneHolder

        End If
        ' The length tested is that of the original string, not of the number. "5551234567"
        ' becomes "555-123-4567", and "1234567" becomes "123-4567".
        If strPhoneHolder.Length > 7 Then
            strPhoneHolder = Format(phoneCont, "###-###-####")
        Else
            strPhoneHolder = Format(phoneCont, "###-####")
        End If

        Return strPhoneHolder

    End Function
#End Region

#Region "Generic Function to bind values to Grid"
    ''' <summary>
    ''' Binds a table to a DataGrid and steps back one page when the current page would come up
    ''' empty. For a fixed set of screens it first pads the table with blank rows. The padding
    ''' changes the caller's DataTable object itself, so any other reference to that table sees the
    ''' extra rows.
    ''' </summary>
    Public Sub gp_BindGrid(ByRef grid As DataGrid, ByRef pTable As DataTable)
        Dim ls_RepAbsPath As String = String.Empty
        Dim ls_AbsPathInfo As IO.FileInfo
        ' The screen is identified from the request path. For example, ".../Employee.aspx" gives
        ' "Employee", which is then compared in upper case against the list below.
        ls_RepAbsPath = Web.HttpContext.Current.Request.Url.AbsolutePath
        ls_AbsPathInfo = New IO.FileInfo(ls_RepAbsPath)
        Dim ls_ActiveScreen As String = ls_AbsPathInfo.Name.Replace(".aspx", "")
        Dim ls_RemovedLabelFrom As String
        ls_RemovedLabelFrom = ls_ActiveScreen
        ' Padding applies only when the table exists and has fewer than 15 rows. Larger tables and
        ' other screens are bound as they are.
        If Not pTable Is Nothing AndAlso pTable.Rows.Count < 15 Then
            Select Case ls_RemovedLabelFrom.ToUpper
                Case "EMPLOYEE", "VENDOR", "PROJECT", "CLIENT", "FRMPROJECTCENTERLISTVIEW", "ESTIMATE", "BUDGET"
                    Dim dr As DataRow

                    Dim idx As Integer = 0
                    idx = pTable.Rows.Count

                    ' Starting from the current row count, blank rows are added until the table
                    ' holds 15. A table with 3 rows gains 12. Only the first column is set:
                    ' Guid.Empty for a Guid column, otherwise "". Every other column is left at
                    ' its default.
                    For idx = idx To 15
                        dr = pTable.NewRow()
                        If dr.Table.Columns(0).DataType.ToString = "System.Guid" Then
                            dr.Item(0) = Guid.Empty
                        Else
                            dr.Item(0) = ""
                        End If

                        ' The count is checked before Add, so the loop stops at exactly 15 rows
                        ' even though its upper bound would allow one more.
                        If pTable.Rows.Count >= 15 Then
                            Exit For
                        End If

                        pTable.Rows.Add(dr)

                    Next

            End Select
        End If
        ' Clearing the data source first ensures the grid picks up the new table on the DataBind
        ' below.
        grid.DataSource = Nothing
        grid.DataSource = pTable
        ' Items.Count here still reflects the previous binding. If the last page showed one item
        ' or none, the grid moves back a page before rebinding. This keeps it off a page that no
        ' longer exists after a delete.
        If Not grid Is Nothing AndAlso grid.Items.Count <= 1 Then
            If grid.CurrentPageIndex <= grid.PageCount And grid.CurrentPageIndex > 0 Then
                grid.CurrentPageIndex = grid.CurrentPageIndex - 1
            End If
        End If
        ' When the table has rows, the grid is bound normally. When it is missing or empty and the
        ' grid is past page 0, the grid moves back one page and binds. An empty table on page 0 is
        ' not bound at all, so the grid keeps whatever it last rendered.
        If Not pTable Is Nothing AndAlso pTable.Rows.Count <> 0 Then
            grid.DataBind()
        ElseIf grid.CurrentPageIndex <= grid.PageCount And grid.CurrentPageIndex > 0 Then
            'To fix 0164038: Application error occurs - Doesn't allow users to go back
            grid.CurrentPageIndex = grid.CurrentPageIndex - 1
            ' Binding here uses the page index that was just decremented.
            grid.DataBind()
        End If

    End Sub
#End Region

#Region "Generic Proc :- Bind and provides paging functionality to a grid"
    ''' <summary>
    ''' Pages a DataGrid through a SQL query. With pbln_InitalizVirtCount set, the query first runs
    ''' in full to count rows for VirtualItemCount, and then gf_GetDataTable fetches one page. The
    ''' page table is bound through gp_BindGrid unless pSkipDataSource is set, and it is handed back
    ''' in pDT either way.
    ''' </summary>
    Public Sub gp_BindGridAndHandlePaging(ByVal pGrid As DataGrid, ByVal pCurrentPageIndex As Integer, _
                                          ByVal psSQL As String, ByVal pbln_InitalizVirtCount As Boolean, _
                                          ByVal pPageSize As Integer, ByVal pSkipDataSource As Boolean, _
                                          Optional ByRef pDT As DataTable = Nothing)
        Dim oCommand As OleDbDataAdapter
        Dim DataTable As DataTable = Nothing
        Dim virtItemCount As Integer = 0
        Dim ds As New DataSet
        Try
            If pbln_InitalizVirtCount Then
                ' The count pass fills a whole DataSet from the session OleDbConnection under
                ' "cnGlobal". Its row count becomes the grid's virtual item count, which the grid
                ' pager needs to show the right number of pages.
                oCommand = New OleDbDataAdapter(psSQL, CType(Web.HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection))
                oCommand.Fill(ds, "DtTemp")
                virtItemCount = ds.Tables("DtTemp").Rows.Count
                pGrid.PageSize = pPageSize

                If Not IsDBNull(virtItemCount) Then
                    virtItemCount = CInt(virtItemCount)
                Else
                    virtItemCount = 1
                End If

                'This is a generic fucntion that accepts the grid, the current page index, the SQL and a 
                'true to initialize virtial item count.

                pGrid.VirtualItemCount = virtItemCount

            End If

            ' Both branches assign the requested index, so the grid's page index always follows
            ' pCurrentPageIndex.
            If (pCurrentPageIndex = 0) Then
                pGrid.CurrentPageIndex = 0
            Else
                pGrid.CurrentPageIndex = pCurrentPageIndex
            End If
            Dim cnGlobal As OleDbConnection = Web.HttpContext.Current.Session.Item("cnGlobal")
            ' The page index and page size are narrowed to Int16. A value above 32767 raises an
            ' overflow, which the Catch below absorbs, so the grid is left as it was and pDT is
            ' not assigned.
            DataTable = gf_GetDataTable(cnGlobal, psSQL, CType(pCurrentPageIndex, Int16), CType(pPageSize, Int16), 10000, False)

            ' When binding happens, the grid's selection is cleared so a highlighted row does not
            ' carry over to a different page of data.
            If pSkipDataSource = False Then
                gp_BindGrid(pGrid, DataTable)
                pGrid.SelectedIndex = -1
            End If
            ' pDT receives the same table object that gp_BindGrid may have padded with blank rows
            ' on the screens it pads.
            pDT = DataTable
        Catch ex As Exception
            'ignore for now
        Finally
            'Dispose of 
            DataTable = Nothing
            ds = Nothing
            oCommand = Nothing
        End Try

    End Sub
#End Region

#Region "GridLayout Chooser Setting"
    ''' <summary>
    ''' Assigns one stylesheet class to each visual part of a DataGrid. Those class names must be
    ''' defined in the page's stylesheet for the styling to show.
    ''' </summary>
    Public Sub gp_SetCSSGrid(ByRef objGrid As DataGrid)
        objGrid.CssClass = "BQDataGrid"
        objGrid.HeaderStyle.CssClass = "BQDataGridHeader"
        objGrid.FooterStyle.CssClass = "BQDataGridFooter"
        objGrid.ItemStyle.CssClass = "BQDataGridItem"
        objGrid.AlternatingItemStyle.CssClass = "BQDataGridAlternateItem"
        objGrid.SelectedItemStyle.CssClass = "BQDataGridSelectedItem"
        objGrid.PagerStyle.CssClass = "BQDataGridPager"
    End Sub
#End Region

#Region "gf_SetGridColumnVisible"

#Region "GetColumnByHeaderText"

    ''' <summary>
    ''' Returns the first column whose header text matches exactly, including case and spaces. It
    ''' returns Nothing for a null grid, a null column collection, a null header or no match.
    ''' </summary>
    Public Function GetColumnByHeaderText(ByRef dg As DataGrid, ByVal headerText As String) As DataGridColumn
        If (dg Is Nothing) OrElse (dg.Columns Is Nothing) OrElse headerText Is Nothing Then
            Return Nothing
        End If

        For Each column As System.Web.UI.WebControls.DataGridColumn In dg.Columns
            If (column.HeaderText = headerText) Then
                Return column
            End If
        Next

        Return Nothing
    End Function

#End Region

#Region "GetDataGridBoundColumnIndexByName"
    ''' <summary>
    ''' Returns the position of the first BoundColumn whose DataField equals fieldName, using a
    ''' case-sensitive comparison. Template and other column types are never matched. Returns -1
    ''' when nothing matches.
    ''' </summary>
    Public Function GetDataGridBoundColumnIndexByName _
     ( _
         ByRef grd As DataGrid, _
         ByVal fieldName As String _
     ) As Integer

        Dim i As Integer = 0

        For i = 0 To grd.Columns.Count - 1
            Dim column As DataGridColumn = grd.Columns(i)
            If TypeOf column Is System.Web.UI.WebControls.BoundColumn Then
                Dim fldName As System.Web.UI.WebControls.BoundColumn = CType(column, System.Web.UI.WebControls.BoundColumn)
                If fldName.DataField = fieldName Then Return i
            End If
        Next

        Return -1
    End Function

#End Region

    ''' <summary>
    ''' Makes the footer's first cell span the full width of the rendered table. It only runs after
    ''' the grid has built its control tree, which the Controls.Count check enforces.
    ''' </summary>
    Public Sub gp_SpanDataGridFooter(ByRef pDatagrid As DataGrid)
        Dim AcctFooterRow As TableRow
        Dim objDataGridTable As Table = Nothing

        'Currently we only blank footer rows and span them 
        If pDatagrid IsNot Nothing AndAlso pDatagrid.Controls.Count > 0 Then
            ' A DataGrid renders its rows into a Table, which is its first child control.
            objDataGridTable = pDatagrid.Controls(0)
            ' The last row of the rendered table is taken to be the footer.
            AcctFooterRow = objDataGridTable.Rows(objDataGridTable.Rows.Count - 1)
            ' The span is taken from the cell count of row 1, the first row after the header. At
            ' least two rows must therefore exist, or the index lookup throws.
            AcctFooterRow.Cells(0).Attributes.Add("colspan", objDataGridTable.Rows(1).Cells.Count.ToString)

            'Dispose 
            'Call this to release all the memory of this structure 
            If Not objDataGridTable Is Nothing Then
                objDataGridTable.Dispose()
                objDataGridTable = Nothing
            End If

        End If

    End Sub

#End Region

#Region "Column Chooser Settings"

#Region "Open Column Chooser Window"
    ''' <summary>
    ''' Maps each trimmed, non-blank header text to its column index. The grid parameter is
    ''' late-bound, so any object with a compatible Columns collection works. Duplicate header text
    ''' makes Add throw, and the handler then returns Nothing instead of a partial dictionary.
    ''' </summary>
    Public Function gf_fillColumnIndexFromGrid(ByRef grid As Object) As Dictionary(Of String, Integer)
        Dim ldic_toReturn As Dictionary(Of String, Integer)
        Try
            ldic_toReturn = New Dictionary(Of String, Integer)
            Dim li_index As Object
            For li_index = 0 To grid.Columns.Count - 1
                If TypeOf grid.Columns(li_index) Is TemplateColumn Then
                    If CType(grid.Columns(li_index), TemplateColumn).HeaderText <> "" Then
                        ldic_toReturn.Add(CType(grid.Columns(li_index), TemplateColumn).HeaderText.Trim(), li_index)
                    End If
                Else
                    ' IndexOf of the column at position li_index gives back li_index, so both
                    ' branches store the loop position.
                    Dim hdrindex As Integer = grid.Columns.IndexOf(grid.Columns(li_index))
                    If grid.Columns(li_index).HeaderText <> "" Then
                        ldic_toReturn.Add(grid.Columns(li_index).HeaderText.ToString().Trim(), hdrindex)
                    End If
                End If
            Next
            Return ldic_toReturn
        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
            Return Nothing
        End Try

    End Function
    Public Function gf_GetGridCellIndex(ByVal pGridView As GridView, ByVal pHeaderText As String) As Int32
        Return 0
    End Function

    ''' <summary>
    ''' Case-insensitive header lookup for a GridView. The header is trimmed and lowercased, but
    ''' fieldName is only lowercased, so " Amount " matches "amount" but not " amount". Returns the
    ''' first matching index, or -1.
    ''' </summary>
    Public Function GetIndexByHeaderText _
(
 ByRef grd As GridView, _
    ByVal fieldName As String _
) As Integer

        Dim i As Integer = 0

        Dim column As System.Web.UI.WebControls.DataControlField
        Dim NOBcolumn As System.Web.UI.WebControls.DataControlField
        For i = 0 To grd.Columns.Count - 1
            column = grd.Columns(i)
            ' Every GridView column is a DataControlField, so this test passes for each column.
            If TypeOf column Is System.Web.UI.WebControls.DataControlField Then
                NOBcolumn = column
                If NOBcolumn.HeaderText.Trim().ToLower = fieldName.ToLower Then Return i
            End If
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Finds the column through gp_GetCellIndex and returns it as a BoundField. That lookup can
    ''' also match a TemplateField by its header text, in which case the conversion to BoundField
    ''' throws.
    ''' </summary>
    Public Function gp_GetBoundField(ByRef grd As GridView, ByVal fieldName As String) As _
        System.Web.UI.WebControls.BoundField

        Dim indx As Integer = gp_GetCellIndex(grd, fieldName)
        If indx = -1 Then Return Nothing
        Dim newobj As System.Web.UI.WebControls.BoundField = grd.Columns(indx)
        Return newobj
    End Function

    ''' <summary>
    ''' Reads a cell's displayed text by data field or template header. It returns "" when the row
    ''' has no GridView container, when the column is not found, or when the cell holds only the
    ''' non-breaking space that an empty cell renders. Otherwise the text is HTML-decoded, so
    ''' encoded characters come back as typed, for example "&amp;amp;" becomes "&amp;".
    ''' </summary>
    Public Function gp_GetCellText(ByRef row As System.Web.UI.WebControls.GridViewRow, ByVal fieldName As String) As String
        Dim grd As System.Web.UI.WebControls.GridView

        ' A GridViewRow's naming container is its GridView, which gives the column layout without
        ' needing the grid passed in.
        grd = row.NamingContainer
        If grd Is Nothing Then Return ""


        Dim indx As Integer = gp_GetCellIndex(grd, fieldName)
        If indx = -1 Then Return ""

        If row.Cells(indx).Text = "&nbsp;" Then Return ""

        Return Web.HttpUtility.HtmlDecode(row.Cells(indx).Text)
    End Function

    ''' <summary>
    ''' Finds a GridView column for fieldName. A BoundField matches on its DataField, and a
    ''' TemplateField matches on its HeaderText. Both comparisons are case-sensitive. The first
    ''' match in column order wins, and -1 means no match.
    ''' </summary>
    Public Function gp_GetCellIndex(ByRef grd As System.Web.UI.WebControls.GridView, ByVal fieldName As String) As Integer
        Dim i As Integer = 0

        For i = 0 To grd.Columns.Count - 1
            Dim column As System.Web.UI.WebControls.DataControlField = grd.Columns(i)
            If TypeOf column Is System.Web.UI.WebControls.BoundField Then
                Dim BoundColumn As System.Web.UI.WebControls.BoundField = CType(column, System.Web.UI.WebControls.BoundField)
                If BoundColumn.DataField = fieldName Then Return i

            End If
            If TypeOf column Is System.Web.UI.WebControls.TemplateField Then

                Dim TempColumn As System.Web.UI.WebControls.TemplateField = CType(column, System.Web.UI.WebControls.TemplateField)

                If TempColumn.HeaderText = fieldName Then Return i

            End If
        Next

        Return -1
    End Function

#End Region

#Region "Global Functions"

    ''' <summary>
    ''' Appends numeric items to the three lists: months 1 to 12, days 1 to 31 and years 1970 to
    ''' 2099, each with text equal to value. When a date is optional, a placeholder such as "MM" is
    ''' added last in each list. The lists are not cleared first, so a second call duplicates every
    ''' entry.
    ''' </summary>
    Public Sub gp_FillDateDropdowns(ByVal pMonthDD As DropDownList, ByVal pDayDD As DropDownList, ByVal pYearDD As DropDownList, Optional ByVal pDateRequired As Boolean = False)
        Dim datefmtinfo As New System.Globalization.DateTimeFormatInfo
        Dim objListItem As ListItem = Nothing
        Dim idxM As Integer
        Dim idxD As Integer
        Dim idxY As Integer

        For idxM = 1 To 12
            objListItem = New ListItem
            objListItem.Text = idxM
            objListItem.Value = idxM
            pMonthDD.Items.Add(objListItem)
        Next
        If Not pDateRequired Then pMonthDD.Items.Add("MM")
        pMonthDD.DataBind()
        objListItem = Nothing
        For idxD = 1 To 31
            objListItem = New ListItem
            objListItem.Text = idxD
            objListItem.Value = idxD
            pDayDD.Items.Add(objListItem)
        Next
        If Not pDateRequired Then pDayDD.Items.Add("DD")
        pDayDD.DataBind()
        objListItem = Nothing
        For idxY = 1970 To 2099
            objListItem = New ListItem
            objListItem.Text = idxY
            objListItem.Value = idxY
            pYearDD.Items.Add(objListItem)
        Next
        If Not pDateRequired Then pYearDD.Items.Add("YYYY")
        pYearDD.DataBind()
        objListItem = Nothing

    End Sub

    ''' <summary>
    ''' Selects SearchItem by value and first adds it as a new item, with text and value both set to
    ''' it, if no item has that value. Matching is by value only, so an item whose text equals
    ''' SearchItem but whose value differs still causes a second entry.
    ''' </summary>
    Public Sub gf_HandleMissingComboItem(ByRef pCombo As DropDownList, ByVal SearchItem As String)
        Dim lst As System.Web.UI.WebControls.ListItem = pCombo.Items.FindByValue(SearchItem)
        If lst Is Nothing Then
            pCombo.Items.Add(SearchItem)
        End If
        ' Clearing the selection before setting SelectedValue ensures that exactly one item ends
        ' up selected.
        pCombo.SelectedIndex = -1
        pCombo.SelectedValue = SearchItem

    End Sub

    Public Sub gp_SetDDmonthDDdayLocation(ByRef ddMonth As DropDownList, ByRef ddDay As DropDownList)

        ' The day-first patterns are built from the culture's own separator. For example, a
        ' culture using "." compares against "d.MM.yyyy", "dd.MM.yyyy" and "d.M.yyyy".
        Dim sSeparator As String = System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator
        Dim strDateFormat1, strDateFormat2, strDateFormat3, sTopConMonth, sLeftConMonth, sLeftConDay, sTopConDay As String
        Dim iTabMonth, iTabDay As String

        'Get date separtor sign from regional setting

        'build the string based on the separator

        strDateFormat1 = "d" & sSeparator & "MM" & sSeparator & "yyyy"
        ' Only these three day-first shapes trigger the swap. A pattern such as "dd-MM-yy", or any
        ' month-first pattern like "M/d/yyyy", leaves the dropdowns where they are.
        strDateFormat2 = "dd" & sSeparator & "MM" & sSeparator & "yyyy"
        strDateFormat3 = "d" & sSeparator & "M" & sSeparator & "yyyy"

        'from sys info, determine position of Month and Day 
        If System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = strDateFormat1 Or _
            System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = strDateFormat2 Or _
            System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = strDateFormat3 Then

            'if month position is first then assign day to first position and month to second position
            'else assign month to first position and day to second position

            sLeftConDay = ddDay.Style.Item("left")
            ' Swaps the absolute left and top positions and the tab order of the month and day
            ' lists so that the day appears first. The method does not record whether a swap has
            ' already happened, so a second call on the same controls swaps them back.
            sTopConDay = ddDay.Style.Item("top")

            sLeftConMonth = ddMonth.Style.Item("left")
            sTopConMonth = ddMonth.Style.Item("top")

            iTabMonth = ddMonth.TabIndex
            iTabDay = ddDay.TabIndex

            ddDay.Style.Item("left") = sLeftConMonth
            ddDay.Style.Item("top") = sTopConMonth

            ddMonth.Style.Item("left") = sLeftConDay
            ddMonth.Style.Item("top") = sTopConDay

            'Swap Label Tab index in design mode , has not effect
            ddMonth.TabIndex = iTabDay
            ddDay.TabIndex = iTabMonth

        End If

    End Sub

    ''' <summary>
    ''' Replaces the list contents with fixed range names used for text and value alike, then
    ''' preselects "Week".
    ''' </summary>
    Public Sub gp_FillDateRangeOptionsTimeExp(ByVal pDateRangeDD As DropDownList)
        pDateRangeDD.Items.Clear()
        Dim DateRangeOptions() As String = New String() {"Week", "Bi-Weekly", "Day", "Month", "Semi-Monthly", "Year", "This Fiscal Year to Date", "This Fiscal Year", "This Fiscal Quarter", "Last Fiscal Year", "Last Fiscal Quarter", "All"}
        pDateRangeDD.DataSource = Nothing
        pDateRangeDD.DataSource = DateRangeOptions
        pDateRangeDD.DataBind()
        pDateRangeDD.SelectedValue = "Week"
        DateRangeOptions = Nothing
    End Sub

    ''' <summary>
    ''' Offers fixed page sizes and preselects 15. That is the same row count gp_BindGrid pads
    ''' tables up to.
    ''' </summary>
    Public Sub gp_FillNumofGridRowsDropdown(ByVal pRowDD As DropDownList)
        pRowDD.Items.Clear()
        Dim NumofRows() As Integer = New Integer() {15, 20, 30, 40, 50, 60, 70, 80, 90, 100, 150, 200, 300, 400, 500}
        pRowDD.DataSource = NumofRows
        pRowDD.DataBind()
        pRowDD.SelectedValue = 15
        NumofRows = Nothing
    End Sub

    ''' <summary>
    ''' Replaces the list with fixed date-range names and preselects "All Dates". Item text and
    ''' value are the same strings, so callers compare against these exact literals.
    ''' </summary>
    Public Sub gp_FillDateRangeOptions(ByVal pDateRangeDD As DropDownList)
        pDateRangeDD.Items.Clear()
        Dim DateRangeOptions() As String
        DateRangeOptions = New String() {"All Dates", "Today", "As Of", "As of Last Month", _
                                         "As of Last Year", "This Week to Date", "This Month to Date", "This Quarter to Date", "This Year to Date", _
                                         " This Year", "This Fiscal Year To Date", "This Fiscal Year", "Last Fiscal Year", "Last Fiscal Quarter", _
                                         "This Fiscal Quarter", "Last Week", "Last Month", "Last Quarter", "Last Year", "Custom"}
        pDateRangeDD.DataSource = DateRangeOptions
        pDateRangeDD.DataBind()
        pDateRangeDD.SelectedValue = "All Dates"
        DateRangeOptions = Nothing
    End Sub

    ''' <summary>
    ''' Mode "TE" gives eleven filters, and mode "EL" gives the same eleven plus "Reimbursable". The
    ''' mode comparison ignores case. "Show All" is preselected.
    ''' </summary>
    Public Sub gp_FillTimeExpenseMoreFiltersOptions(ByVal pDDMoreFilters As DropDownList, ByVal pMode As String)
        pDDMoreFilters.Items.Clear()
        Dim MoreFiltersOption() As String
        If pMode.ToUpper = "TE" Then
            MoreFiltersOption = New String() {"Show All", "Submitted", "Un-Submitted", "Approved", _
                                               "Un-Approved", "Rejected", "Billable", "Non-Billable", "Billed", _
                                               "Un-Billed", "Vendor Bills"}
        ElseIf pMode.ToUpper = "EL" Then
            MoreFiltersOption = New String() {"Show All", "Submitted", "Un-Submitted", "Approved", _
                                               "Un-Approved", "Rejected", "Billable", "Non-Billable", "Billed", _
                                               "Un-Billed", "Vendor Bills", "Reimbursable"}
        End If
        pDDMoreFilters.DataSource = MoreFiltersOption
        pDDMoreFilters.DataBind()
        pDDMoreFilters.SelectedValue = "Show All"
        MoreFiltersOption = Nothing
    End Sub

    ''' <summary>
    ''' Prepares the column chooser popup. It stores the grid's current column visibility and
    ''' headers in session, records which grid and page they belong to, and registers a script that
    ''' opens the chooser window. If anything throws, the stored column string is cleared to
    ''' Nothing.
    ''' </summary>
    Public Sub gp_OpenColumnChooser(ByRef grid As DataGrid, ByVal Session As System.Web.SessionState.HttpSessionState, _
                                    ByVal Page1 As Page, ByVal ls_PageName As String, ByVal pExcludeFromColumnChooser As String, Optional ByVal pPermanentHiddenGridCols As String = "", Optional ByVal pheight As Integer = 300)
        Dim lst_Columns As System.Text.StringBuilder
        Dim ln_Ctr As Integer = 0
        Try
            lst_Columns = New System.Text.StringBuilder

            ' The first pass writes one visibility flag and a comma for each listed column. For
            ' example, Name visible and Rate hidden give "True,False,".
            For ln_Ctr = 0 To grid.Columns.Count - 1

                'skip this grid cell if it is in permanent hidden list of grid columns
                If InStr(1, Join(pPermanentHiddenGridCols.Split("|"), Chr(0)), grid.Columns(ln_Ctr).HeaderText.Trim()) > 0 Then
                    Continue For
                End If

                'exclude the column header, which you don't want to be 'Hide/Show by Column Chooser'.
                'for e.g. AmtTotal, BillTotal, TimeTotal etc.

                If InStr(1, Join(pExcludeFromColumnChooser.Split("|"), Chr(0)), grid.Columns(ln_Ctr).HeaderText.Trim()) > 0 Then
                    Continue For
                End If

                ' A template column whose header class is "hiddenColumn" or "showColumn" reports
                ' its visibility from that class. Such columns are shown and hidden through CSS
                ' rather than the Visible property, so Visible would not reflect what the user
                ' sees.
                If TypeOf grid.Columns(ln_Ctr) Is TemplateColumn Then

                    If CType(CType(grid.Columns(ln_Ctr), TemplateColumn).HeaderStyle.CssClass, String) = "hiddenColumn" _
                       Or CType(CType(grid.Columns(ln_Ctr), TemplateColumn).HeaderStyle.CssClass, String) = "showColumn" Then

                        'Use cssClass to track the visibility of template columns to ensure both html and template columns stay consistent to their visibility
                        If CType(CType(grid.Columns(ln_Ctr), TemplateColumn).HeaderStyle.CssClass, String) = "hiddenColumn" Then
                            lst_Columns.Append("False")
                        Else
                            lst_Columns.Append("True")
                        End If
                    Else
                        lst_Columns.Append(grid.Columns(ln_Ctr).Visible.ToString)

                    End If
                Else
                    'Store the visible property of grid columns in String build concatinated by a comma sign.
                    lst_Columns.Append(grid.Columns(ln_Ctr).Visible.ToString)
                End If

                'Add a pipe sign as delimiter for visible status and Text
                lst_Columns.Append(",")
            Next

            ' The "|," separator starts the header section. With the same filters applied, the
            ' complete value looks like "True,False,|,Name,Rate,", and gp_SetColumnChooserSettings
            ' parses exactly this layout.
            lst_Columns.Append("|")
            lst_Columns.Append(",")
            For ln_Ctr = 0 To grid.Columns.Count - 1

                'skip this grid cell if it is in permanent hidden list of grid columns
                If InStr(1, Join(pPermanentHiddenGridCols.Split("|"), Chr(0)), grid.Columns(ln_Ctr).HeaderText.Trim()) > 0 Then
                    Continue For
                End If

                'exclude the column header, which you don't want to be 'Hide/Show by Column Chooser'.
                'for e.g. AmtTotal, BillTotal, TimeTotal etc.

                If InStr(1, Join(pExcludeFromColumnChooser.Split("|"), Chr(0)), grid.Columns(ln_Ctr).HeaderText.Trim()) > 0 Then
                    Continue For
                End If
                'Add the colum text for current row to String build concatinated by a comma.
                lst_Columns.Append(IIf(grid.Columns(ln_Ctr).HeaderText.Trim() = "&nbsp;", " ", grid.Columns(ln_Ctr).HeaderText.Trim()))
                lst_Columns.Append(",")
            Next

            'Assign the String build to this session variable for further process.
            Session("ColumnChooserColumns") = lst_Columns.ToString

            'Fill the grid id and page name to session variables to identify.            
            '. if it is the right grid 
            'and right screen.

            Session("gridName") = grid.ID & ls_PageName
            ' Stores the exclusion list alongside the grid-and-page key for the code that handles
            ' the chooser.
            Session("DontChangeVisibilityStatus") = pExcludeFromColumnChooser

            'Open the ColumnChooser.aspx in a new window with desired paramenters
            Dim li_topval As Int16 = 420
            ' The window defaults to 420 from the top and 245 from the left. When the grid has
            ' both positions in its style, those are used instead.
            Dim li_Leftval As Int16 = 245
            Dim lstr_height As Int16 = 300
            If pheight <> lstr_height Then
                lstr_height = pheight
            End If

            If grid.Style("left") IsNot Nothing AndAlso grid.Style("top") IsNot Nothing Then
                ' Keeps the text before "px", so "120px" gives 120. A style value without "px"
                ' makes the length negative, Mid then throws, and the Catch clears the stored
                ' column string.
                li_topval = Mid(grid.Style("top"), 1, grid.Style("top").IndexOf("px"))
                li_Leftval = Mid(grid.Style("left"), 1, grid.Style("left").IndexOf("px"))
            End If

            ' The script is registered under a fixed type and key. A second registration in the
            ' same request with that key is ignored, so only one popup script is emitted.
            Page1.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "MyWin", _
                                         "<script language=Javascript> var Wnd=window.open('" _
                                         & "../ColumnChooser.aspx" _
                                         & "','ColumnChooser" _
                                         & "','status=0,top=" & li_topval & ",left=" & li_Leftval & ",toolbar=0,height=" _
                                         & lstr_height & ",scrollbars=1,resizable=0, width=325" & "');Wnd.focus();</script>")

        Catch ex As Exception
            Session("ColumnChooserColumns") = Nothing
        End Try

    End Sub

#End Region

#Region "Grid Column Chooser Settings"
    'Call this function to set grid column visibility, order, and sort columns settings
    'Should be called after column chooser settings are set by csc_column functions
    'Input param grid: datagrid to set
    '      session: session variable
    Public Sub gp_SetColumnChooserSettings(ByRef grid As DataGrid, ByVal Session As System.Web.SessionState.HttpSessionState, ByVal ls_PageName As String)
        ' Applies the user's saved column visibility to a DataGrid. The setting is read under the
        ' key "CC" plus grid ID plus page name, for the upper-cased session user. Missing
        ' settings, or settings saved for another grid, leave the grid unchanged. A parse error
        ' stops the loop, and any columns already changed keep their new state.
        Try
            Dim cnGlobal As OleDbConnection = Session("cnGlobal")

            'Get settings by cscKey
            Dim cscKey As String = "CC" & grid.ID & ls_PageName
            Dim csc_setting As String = gf_GetSettings(cnGlobal, cscKey, "", True, UCase(Session("gs_UserID")))

            If String.IsNullOrEmpty(csc_setting) Then
                Return
            End If

            'Check if he key matches the right grid
            If csc_setting.Split("$")(1) <> grid.ID & ls_PageName Then
                ' The part after the first "$" must equal grid ID plus page name, for example
                ' "dgListEmployee". A stored value with no "$" throws here and ends in the Catch.
                Return
            End If

            'Parse settings into column setting array
            Dim csc_colWidthArr() As String = csc_setting.Split("|")(0).Remove(csc_setting.Split("|")(0).LastIndexOf(",")).Split(",")
            ' Section 0 before "|" holds the flags and section 1 holds the headers. With
            ' "True,False,|,Name,Rate,$dgListEmployee", dropping the trailing comma of section 0
            ' leaves "True,False". Section 1 loses everything from its last comma onward,
            ' including the key, and then its leading comma, which leaves "Name,Rate".
            Dim visibleStr As String
            visibleStr = csc_setting.Split("|")(1).Remove(csc_setting.Split("|")(1).LastIndexOf(",")).Substring(csc_setting.Split("|")(1).IndexOf(",") + 1)
            Dim csc_order As String() = visibleStr.Split(",")

            'Assign column chooser settings to grid columns
            Dim gridCols As System.Web.UI.WebControls.DataGridColumnCollection = grid.Columns
            ' Flags and headers are paired by position. Each saved header is matched against the
            ' grid's header text exactly, and the first matching column gets the flag at the same
            ' position.
            For lb_i = 0 To csc_order.Length - 1
                If gridCols Is Nothing Then Exit For
                For lb_j = 0 To gridCols.Count - 1
                    ' An empty saved header or an empty flag ends the search for that entry
                    ' without changing any column.
                    If csc_order(lb_i) = "" Then Exit For
                    If gridCols(lb_j).HeaderText = csc_order(lb_i) Then
                        If csc_colWidthArr(lb_i) = "" Then Exit For

                        If TypeOf gridCols(lb_j) Is System.Web.UI.WebControls.TemplateColumn Then
                            If CType(CType(gridCols(lb_j), TemplateColumn).HeaderStyle.CssClass, String) = "hiddenColumn" _
                                            Or CType(CType(gridCols(lb_j), TemplateColumn).HeaderStyle.CssClass, String) = "showColumn" Then
                                'Use cssClass to track the visibility of template columns to ensure both html and template columns stay consistent to their visibility

                                If CBool(csc_colWidthArr(lb_i)) = True Then
                                    ' Resetting both styles clears any other style settings before
                                    ' the visibility class is applied. Header and item cells then
                                    ' carry the same class, so the whole column shows or hides
                                    ' together.
                                    CType(gridCols(lb_j), TemplateColumn).HeaderStyle.Reset()
                                    CType(gridCols(lb_j), TemplateColumn).ItemStyle.Reset()
                                    CType(gridCols(lb_j), TemplateColumn).HeaderStyle.CssClass = "showColumn"
                                    CType(gridCols(lb_j), TemplateColumn).ItemStyle.CssClass = "showColumn"
                                Else
                                    CType(gridCols(lb_j), TemplateColumn).HeaderStyle.Reset()
                                    CType(gridCols(lb_j), TemplateColumn).ItemStyle.Reset()
                                    CType(gridCols(lb_j), TemplateColumn).HeaderStyle.CssClass = "hiddenColumn"
                                    CType(gridCols(lb_j), TemplateColumn).ItemStyle.CssClass = "hiddenColumn"
                                End If
                            Else
                                ' Template columns not tracked by class, and all other column
                                ' types, use Visible. CBool accepts "True" and "False", and any
                                ' other text throws.
                                gridCols(lb_j).Visible = CBool(csc_colWidthArr(lb_i))
                            End If

                        Else
                            gridCols(lb_j).Visible = CBool(csc_colWidthArr(lb_i))
                        End If

                        Exit For
                    End If

                Next
            Next

        Catch ex As Exception
            'if error not render anything
        End Try
    End Sub

    ''' <summary>
    ''' Works like gp_SetColumnChooserSettings but falls back to pDefaultColChooserSettings when the
    ''' user has no saved setting. The default string must follow the same "flags,|,headers,$key"
    ''' layout and carry this grid's key. Every matched column is set through Visible only, without
    ''' the CSS-class handling used for template columns.
    ''' </summary>
    Public Sub gp_SetDefaultColumnChooserSettings(ByRef grid As DataGrid, ByVal Session As System.Web.SessionState.HttpSessionState, ByVal ls_PageName As String, ByVal pDefaultColChooserSettings As String)
        Try
            Dim cnGlobal As OleDbConnection = Session("cnGlobal")

            'Get settings by cscKey
            Dim cscKey As String = "CC" & grid.ID & ls_PageName
            Dim csc_setting As String = gf_GetSettings(cnGlobal, cscKey, "", True, UCase(Session("gs_UserID")))
            If String.IsNullOrEmpty(csc_setting) Then
                csc_setting = pDefaultColChooserSettings
            End If

            'Check if he key matches the right grid
            If csc_setting.Split("$")(1) <> grid.ID & ls_PageName Then
                Return
            End If

            'Parse settings into column setting array
            Dim csc_colWidthArr() As String = csc_setting.Split("|")(0).Remove(csc_setting.Split("|")(0).LastIndexOf(",")).Split(",")
            Dim visibleStr As String
            visibleStr = csc_setting.Split("|")(1).Remove(csc_setting.Split("|")(1).LastIndexOf(",")).Substring(csc_setting.Split("|")(1).IndexOf(",") + 1)
            Dim csc_order As String() = visibleStr.Split(",")

            'Assign column chooser settings to grid columns
            Dim gridCols As System.Web.UI.WebControls.DataGridColumnCollection = grid.Columns
            For lb_i = 0 To csc_order.Length - 1
                If gridCols Is Nothing Then Exit For
                For lb_j = 0 To gridCols.Count - 1
                    If csc_order(lb_i) = "" Then Exit For
                    If gridCols(lb_j).HeaderText = csc_order(lb_i) Then
                        If csc_colWidthArr(lb_i) = "" Then Exit For

                        gridCols(lb_j).Visible = CBool(csc_colWidthArr(lb_i))
                        Exit For
                    End If

                Next
            Next
        Catch ex As Exception
            'if error not render anything
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the user's saved settings mark the named header as visible. It returns False
    ''' when no setting exists, when the key names another grid, when the header is not listed, or
    ''' when parsing throws. In the last case the function ends without a Return, which yields
    ''' False.
    ''' </summary>
    Public Function gf_CheckInColumnChooser(ByVal grid As DataGrid, ByVal pColumnToSearch As String, ByVal Session As System.Web.SessionState.HttpSessionState, ByVal ls_PageName As String) As Boolean
        Try
            Dim cnGlobal As OleDbConnection = Session("cnGlobal")

            'Get settings by cscKey
            Dim cscKey As String = "CC" & grid.ID & ls_PageName
            Dim csc_setting As String = gf_GetSettings(cnGlobal, cscKey, "", True, UCase(Session("gs_UserID")))
            If String.IsNullOrEmpty(csc_setting) Then
                Return False
            End If
            'Check if he key matches the right grid
            If csc_setting.Split("$")(1) <> grid.ID & ls_PageName Then
                Return False
            End If

            'Parse settings into column setting array
            Dim csc_colWidthArr() As String = csc_setting.Split("|")(0).Remove(csc_setting.Split("|")(0).LastIndexOf(",")).Split(",")
            Dim csc_order As String() = csc_setting.Split("|")(1).Remove(csc_setting.Split("|")(1).LastIndexOf(",")).Substring(csc_setting.Split("|")(1).IndexOf(",") + 1).Split(",")

            'Assign column chooser settings to grid columns
            Dim lb_visible As Boolean = False
            For lb_i As Int32 = 0 To csc_order.Length - 1

                If csc_order(lb_i) = pColumnToSearch Then
                    lb_visible = CBool(csc_colWidthArr(lb_i))
                    Exit For

                End If
            Next

            Return lb_visible

        Catch ex As Exception
            'if error not render anything
        End Try

    End Function
#End Region

#End Region

    ''' <summary>
    ''' It is really tough to architect a solution for what this function is solving. Hence I request not to try changing
    ''' the behaviour of this function. We will eventually work on this..... 
    ''' </summary>
    ''' <param name="pErrMessage"></param> Actual error message
    ''' <param name="pErrSuggestion"></param> Suggestion for solving the dev in final format, if any else keep it blank.
    ''' <param name="pReturnPage"></param> Return page URL if any else keep it blank.
    ''' <returns>Resulting error string that can be rendered directly on screen after response.write</returns>
    Public Function gf_BuildHTMLErrMsg(ByVal pErrMessage As String, Optional ByVal pErrSuggestion As String = "", Optional ByVal pReturnPage As String = "") As String

        ' The error details, suggestion and return link are inserted without encoding, so callers
        ' can pass markup such as "<BR>". The query string is the only request value that is
        ' HTML-encoded.
        Dim Arr As New System.Text.StringBuilder

        If pErrSuggestion = "" Then
            pErrSuggestion = "Please refer to installation documentation or help file<BR>"
            pErrSuggestion = pErrSuggestion & "You can also visit Knowledge Base for more details."
        End If

        ' The code producing settings.
        Arr.Append("<style type=""text/css"">")
        Arr.Append("<!--")
        Arr.Append(".basix {")
        Arr.Append("font-family: Verdana, Arial, Helvetica, sans-serif;")
        Arr.Append("font-size: 12px;")
        Arr.Append("}")
        Arr.Append(".header1 {")
        Arr.Append("font-family: Verdana, Arial, Helvetica, sans-serif;")
        Arr.Append("font-size: 12px;")
        Arr.Append("font-weight: bold;")
        Arr.Append("color: #000099;")
        Arr.Append("}")
        Arr.Append(".tlbbkground1 {")
        Arr.Append("background-color: #000099;")
        Arr.Append("}")
        Arr.Append("-->")
        Arr.Append("</style>")

        Arr.Append("<table width=""85%"" border=""0"" align=""center"" cellpadding=""5"" cellspacing=""1"" class=""tlbbkground1"">")
        Arr.Append("<tr bgcolor=""#eeeeee"">")
        Arr.Append("<td colspan=""2"" class=""header1"">Page Error</td>")
        Arr.Append("</tr>")
        Arr.Append("<tr>")
        Arr.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>IP Address</td>")
        Arr.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Web.HttpContext.Current.Request.ServerVariables("REMOTE_ADDR") & "</td>")
        Arr.Append("</tr>")
        Arr.Append("<tr>")
        Arr.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>User Agent</td>")
        Arr.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Web.HttpContext.Current.Request.ServerVariables("HTTP_USER_AGENT") & "</td>")
        Arr.Append("</tr>")
        Arr.Append("<tr>")
        Arr.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Page</td>")
        Arr.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Web.HttpContext.Current.Request.Url.AbsoluteUri & "</td>")
        Arr.Append("</tr>")
        Arr.Append("<tr>")
        Arr.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Port</td>")
        Arr.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Web.HttpContext.Current.Request.ServerVariables("SERVER_PORT") & "</td>")
        Arr.Append("</tr>")
        Arr.Append("<tr>")
        Arr.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Query String</td>")
        Arr.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Web.HttpUtility.HtmlEncode(Web.HttpContext.Current.Request.ServerVariables("QUERY_STRING")) & "</td>")
        Arr.Append("</tr>")
        Arr.Append("<tr>")
        Arr.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Time</td>")
        Arr.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & System.DateTime.Now & " </td>")
        Arr.Append("</tr>")
        Arr.Append("<tr>")
        Arr.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Server OS</td>")
        Arr.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Web.HttpContext.Current.Request.ServerVariables("SERVER_SOFTWARE") & " </td>")
        Arr.Append("</tr>")
        Arr.Append("<tr>")
        Arr.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Details</td>")
        Arr.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & pErrMessage & "</td>")
        Arr.Append("</tr>")
        Arr.Append("<tr>")
        Arr.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Suggestions</td>")
        Arr.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & pErrSuggestion & "</td>")
        Arr.Append("</tr>")
        ' The link row is added only when a return URL is given, and its link text is fixed.
        If pReturnPage <> "" Then
            Arr.Append("<tr>")
            Arr.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Return Page</td>")
            Arr.Append("<td bgcolor=""#FFFFFF"" class=""basix""><a href=""" & pReturnPage & """>Go to Company File Options</a></td>")
            Arr.Append("</tr>")
        End If

        Arr.Append("</table>")

        Return Arr.ToString

    End Function

    'Adds global javascript variables
    Public Sub gp_AddGlobalClientVar(ByVal objPage As Page)
        ' Writes the session's number-format settings into the page as JavaScript variables so
        ' that client scripts format values the same way the server does. gi_fromYear matches the
        ' first year listed by gp_FillDateDropdowns. The block is registered under the page type
        ' with a fixed key, so it is emitted only once per page.
        Dim strScript As New Text.StringBuilder

        strScript.Append("<script type='text/javascript'> " & vbCrLf)
        strScript.AppendFormat("var decChar = '{0}';" & vbCrLf, gs_decChar)
        strScript.AppendFormat("var decGroupSep = '{0}';" & vbCrLf, gs_decGroupSep)
        strScript.AppendFormat("var decCurrSym = '{0}';" & vbCrLf, gs_decCurrSym)
        strScript.AppendFormat("var jsg_decPlacesRates = '{0}';" & vbCrLf, gs_DecimalPlacesForRates)
        strScript.AppendFormat("var jsg_decPlacesUnits = '{0}';" & vbCrLf, gs_DecimalPlacesForUnits)
        strScript.AppendFormat("var jsg_decPlacesAmount = '{0}';" & vbCrLf, gs_DecimalPlacesForAmounts)
        strScript.AppendFormat("var gi_fromYear = '{0}';" & vbCrLf, "1970")
        strScript.AppendFormat("var gs_CurrentCultureName = '{0}';" & vbCrLf, Web.HttpContext.Current.Session("cultureSetting"))
        strScript.Append("</script>" & vbCrLf)

        objPage.ClientScript.RegisterClientScriptBlock(objPage.GetType, "gf_ConvertNumToUSDecimal", strScript.ToString)
    End Sub

    'Handles Collapsible Panel (To Use extender in Ajax 2.0)
    Public Sub gp_HandleCollapsible_Panel(ByVal ExpandBtnPressed As LinkButton, ByVal PanelID As Panel, ByVal BtnCaptionBeforeExpand As String, ByVal BtnCaptionAfterExpand As String)
        ' Flips the caption between its two forms and then shows the panel only when the caption
        ' no longer holds the "before" wording. For example, with "Show" and "Hide", "Show
        ' Filters" becomes "Hide Filters" and the panel appears. A caption containing neither word
        ' stays the same and leaves the panel visible.
        ExpandBtnPressed.Text = IIf(ExpandBtnPressed.Text.Contains(BtnCaptionBeforeExpand), ExpandBtnPressed.Text.Replace(BtnCaptionBeforeExpand, BtnCaptionAfterExpand), ExpandBtnPressed.Text.Replace(BtnCaptionAfterExpand, BtnCaptionBeforeExpand))
        If ExpandBtnPressed.Text.Contains(BtnCaptionBeforeExpand) = True Then
            PanelID.Visible = False
        Else
            PanelID.Visible = True
        End If
    End Sub

    'Prints report in ReportCenter
    Public Sub gp_HandlePrintDialogue(ByVal pActualReportName As String, ByVal pls_SelFormula As String, _
                                      ByVal plstReporttypes As ListBox, _
                                      ByVal pPage As Page)

        ' Handles the print button as a toggle for the report-type list. A call while the list is
        ' hidden only shows it. A call while it is visible prints the chosen report and then hides
        ' it again. Choosing "Cancel" hides and resets the list immediately, skipping everything
        ' else.
        Dim li_in As Short = 0
        Dim ls_strParams() As String = Nothing
        Dim ls_paramName() As String = Nothing
        Dim lsCounter As String = ""
        Dim lsParamName As String = "{?PARAM"
        Dim errMsg As String = ""
        Dim lsRptPath As String
        Dim lsscreenname As String
        Dim ls_cleanScreenName As String
        Dim ls_eventArgument As String = String.Empty

        plstReporttypes.CssClass = "divWithAllBorder"
        li_in = 0
        'set blank params, in this we can have report name/id 

        Try
            If plstReporttypes.SelectedValue.Trim() = "Cancel" Then
                plstReporttypes.Visible = False
                plstReporttypes.SelectedIndex = 0
                Exit Try
            End If

            ' A postback raised by the list itself carries the report name in the event argument,
            ' which takes precedence over the list's selected value.
            If pPage.Request.Form("__EVENTTARGET").Equals(plstReporttypes.ID) Then
                ls_eventArgument = pPage.Request.Form("__EVENTARGUMENT")
            End If

            If plstReporttypes.Visible Then
                If ls_eventArgument = "" Then
                    ls_eventArgument = plstReporttypes.SelectedValue.Trim()
                End If

                ' The selection formula is kept in session as well as being passed to the print
                ' call, so the report viewer page can read it.
                Web.HttpContext.Current.Session("ls_SelFormula") = pls_SelFormula
                Try
                    lsRptPath = Web.HttpContext.Current.Session("ReportsPath") & "\" & ls_eventArgument
                    ' The report name is joined to the reports folder and then checked. A name
                    ' that resolves outside that folder, such as one using "..", leaves the inner
                    ' Try without printing, but the list is still toggled below.
                    If Not lf_IsPathInsideFolder(Web.HttpContext.Current.Session("ReportsPath") & "\", lsRptPath) Then
                        Exit Try
                    End If

                    'Toget actual name of report
                    lsscreenname = IO.Path.GetFileNameWithoutExtension(lsRptPath)
                    ls_cleanScreenName = ""
                    ls_cleanScreenName = mdlGProc.gf_CleanReportFilePathName(lsscreenname)

                    mdlReports.gp_PrintReportNET("PV", lsRptPath, pls_SelFormula, li_in, ls_strParams, ls_paramName, "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")
                    If errMsg <> "" Then
                        'If exception comes then shown to user 
                        If errMsg = "False" Then

                        Else
                            Alert.Show(errMsg, "alert", False, "MID", "Alert Panel")
                        End If

                    Else
                        ' The popup window is named after the cleaned report name. window.open
                        ' reuses an open window with the same name, so reprinting a report
                        ' refreshes its existing window rather than opening another.
                        pPage.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "MyWin", "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" & ls_cleanScreenName & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=1024');if(RptWnd!=null){RptWnd.focus()}</script>")
                    End If

                Catch ex As Exception
                    gp_ExceptionHandler(ex, False)
                Finally

                End Try

            End If

            ' Hiding after a print, or showing on the first call, always ends with the first item
            ' selected.
            plstReporttypes.Visible = Not (plstReporttypes.Visible)
            plstReporttypes.SelectedIndex = 0

            'Don't remove the reference of this list control below
            'Added Cancel option at end of list
            plstReporttypes.Attributes.Add("onClick", "if (document.getElementById('" & plstReporttypes.ID & "').value=='Cancel'){__doPostBack('cmdPrint','');}")

            ' Both scripts post back with "cmdPrint" as the event target, so the page's control
            ' with that ID gets the event for a Cancel click and for a double-click.
            plstReporttypes.Attributes.Add("ondblclick", "__doPostBack('cmdPrint','');")

        Catch ex As Exception
            Alert.Show("Problem in printing report, please check your settings.", "alert", False, "MID", "Alert Panel")
        End Try

    End Sub

    ''' <summary>
    ''' Resolves both paths to full form before comparing, which removes ".." segments. A folder of
    ''' "C:\Rpt" with a path of "C:\Rpt\..\web.config" resolves to "C:\web.config" and returns
    ''' False.
    ''' </summary>
    Private Function lf_IsPathInsideFolder(ByVal pFolder As String, ByVal pPath As String) As Boolean
        Dim ls_Folder As String = IO.Path.GetFullPath(pFolder)
        ' The trailing separator stops a sibling such as "C:\Rpt2\x.rpt" from passing the prefix
        ' test for "C:\Rpt".
        If Not ls_Folder.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then
            ls_Folder = ls_Folder & IO.Path.DirectorySeparatorChar
        End If
        Dim ls_Path As String = IO.Path.GetFullPath(pPath)
        ' The length test rejects the folder itself, so only something inside it passes. The
        ' comparison ignores case.
        Return ls_Path.Length > ls_Folder.Length AndAlso ls_Path.StartsWith(ls_Folder, StringComparison.OrdinalIgnoreCase)
    End Function

    'For tackling Scroll bar problems in safari
    Public Function gf_GetBrowserName() As String
        ' Returns the browser name detected from the current request's capabilities, for example
        ' "Safari".
        Dim browser As System.Web.HttpBrowserCapabilities = Web.HttpContext.Current.Request.Browser
        Return browser.Browser

    End Function

    'Applies global formatting to datagrid columns
    'Parameters  grid Columns: Contains datagrid columns
    ' pobjArrayOfFormatIdentifier Array of formatter type i.e.-amount/rate/units
    Public Function gf_ApplyDecimalFormatterToGridColumn(ByVal pobjArrayOfGridColumns() As Object, _
    ByVal pobjArrayOfFormatIdentifier() As Object, Optional ByVal pIsGridView As Boolean = False) As Boolean

        ' Columns and format identifiers are paired by position, so the two arrays must be the
        ' same length. A mismatch returns False before any column is touched.
        If pobjArrayOfGridColumns.Count <> pobjArrayOfFormatIdentifier.Count Then
            Return False
        End If

        Dim formatter As String = String.Empty
        Dim prefix As String = String.Empty

        Try
            Dim idx As Integer = 0
            For Each col In pobjArrayOfGridColumns
                ' Every type except "Unit" uses currency format. The decimal-place count taken
                ' from the matching session setting completes the format: amounts with 2 places
                ' give "{0:C2}", and units with 3 places give "{0:N3}".
                prefix = "0:C" 'This is done based on requirement 185187
                Dim ls_formatIdentifier As String = pobjArrayOfFormatIdentifier.GetValue(idx).ToString

                Select Case ls_formatIdentifier
                    Case "Amount"
                        formatter = gs_DecimalPlacesForAmounts
                    Case "Rate"
                        formatter = gs_DecimalPlacesForRates
                    Case "Unit"
                        formatter = gs_DecimalPlacesForUnits
                        prefix = "0:N" 'This is done based on requirement 185187
                    ' An unrecognised identifier is formatted as an amount.
                    Case Else
                        formatter = gs_DecimalPlacesForAmounts
                End Select

                ' pIsGridView decides whether each column is treated as a GridView BoundField or a
                ' DataGrid BoundColumn. A column of the other kind throws, and the method returns
                ' False. Columns handled before that point keep their new format.
                If pIsGridView Then
                    CType(col, BoundField).DataFormatString = "{" & prefix & formatter & "}"
                Else
                    CType(col, BoundColumn).DataFormatString = "{" & prefix & formatter & "}"
                End If

                idx = idx + 1
            Next

        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Shows or hides a WebControl through inline display and visibility styles. Unlike setting
    ''' Visible to False, the element is still rendered and client script can reveal it. Objects
    ''' that are not WebControls, and Nothing, are ignored.
    ''' </summary>
    Public Sub SetVisibilityCssStyle(ByVal pObjControl As Object, ByVal pDisplay As Boolean)
        If pObjControl IsNot Nothing AndAlso TypeOf pObjControl Is WebControls.WebControl Then
            If pDisplay Then
                pObjControl.Style.Add("display", "block")
                pObjControl.Style.Add("visibility", "visible")
            Else
                pObjControl.Style.Add("display", "none")
                pObjControl.Style.Add("visibility", "hidden")
            End If
        End If
    End Sub


End Module
