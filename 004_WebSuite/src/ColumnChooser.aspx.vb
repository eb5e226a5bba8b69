' Lets a user show or hide grid columns in a pop-up window. On first load it builds a table of
' visibility flags and field names from a session string, keeps that table in session, and binds
' it to a checkbox grid. Postbacks reuse the same table. Sorting rebinds the grid from the table's
' view. The return link writes the checked states back in the same "flags|names" layout and saves
' them per user and grid, then closes the window and asks the opener to refresh.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.OleDb
Imports System.Text

Partial Public Class ColumnChooser
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The table is kept in the user's session. Saving and sorting read the rows from that
    ''' session's first load.
    ''' </summary>
    Private fdt As DataTable = New DataTable

    ''' <summary>
    ''' Any error on load clears the requested columns and closes the pop-up instead of showing the
    ''' grid.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        On Error GoTo ErrHand


        ' Postbacks need the session copy, because a fresh instance of the field starts empty on
        ' every request.
        If Page.IsPostBack Then fdt = CType(Session("ColumnChooserTable"), DataTable)
        If Page.IsPostBack = False Then

            fdt = Nothing
            fdt = New DataTable
            fdt.Columns.Add("IsVisible", Type.GetType("System.Boolean"))
            fdt.Columns.Add("FieldName")
            Session("ColumnChooserTable") = fdt

            Dim lRow As DataRow = Nothing

            If fdt.Rows.Count > 0 Then fdt.Clear()

            ' The input reads "flags|names", both comma-separated. The names part begins with a
            ' comma, so name k sits at position k+1. For example, "True,,False,|,A,B,C," gives
            ' rows A=True, B=True, C=False.
            Dim lcReqColumns As String = Session("ColumnChooserColumns").ToString
            Dim lcColWidth1 As String = lcReqColumns.Split("|")(0)
            Dim larWidthOfAllColumns As String() = lcColWidth1.Split(",")
            Dim lcColNames As String = Session("ColumnChooserColumns").ToString
            Dim lcColName1 As String = lcColNames.Split("|")(1)
            Dim larNameOfAllColumns As String() = lcColName1.Split(",")

            ' Stopping one short of the upper bound skips the empty element left after the
            ' trailing comma.
            For ik As Integer = 0 To larWidthOfAllColumns.GetUpperBound(0) - 1
                lRow = fdt.NewRow
                ' A blank flag is treated as visible.
                If larWidthOfAllColumns(ik) = "" Then larWidthOfAllColumns(ik) = "True"
                lRow(0) = larWidthOfAllColumns(ik)
                lRow(1) = larNameOfAllColumns(ik + 1)
                fdt.Rows.Add(lRow)
            Next

            grdShowHideCols.DataSource = Nothing
            grdShowHideCols.DataSource = fdt
            grdShowHideCols.DataBind()

            Dim lcnotcheckAbleColumn As String

            lcnotcheckAbleColumn = Session("DontChangeVisibilityStatus").ToString

            ' Locked headers are separated by "|". An empty cell renders as "&nbsp;", which is
            ' compared as "".
            Dim notCheckable() As String = lcnotcheckAbleColumn.Split("|")
            Dim lrowClient As Integer, lrow1 As Short, lcColHdr, Header As String
            For lrowClient = 0 To notCheckable.GetUpperBound(0)
                For lrow1 = 0 To grdShowHideCols.Items.Count - 1
                    ' Checkboxes whose names match a locked header are disabled so their
                    ' visibility cannot change.
                    lcColHdr = IIf(grdShowHideCols.Items(lrow1).Cells(1).Text.Trim = "&nbsp;", "", grdShowHideCols.Items(lrow1).Cells(1).Text.Trim)
                    Header = notCheckable(lrowClient).Trim
                    If lcColHdr = Header Then
                        CType(grdShowHideCols.Items(lrow1).FindControl("chkShowHide"), CheckBox).Enabled = False
                    End If
                Next lrow1
            Next lrowClient

        End If
        Exit Sub
ErrHand:
        Session("ColumnChooserColumns") = Nothing
        Page.ClientScript.RegisterClientScriptBlock(GetType(ColumnChooser), "Alert Message", "<script language=Javascript> window.close(); </script>")

    End Sub

    Protected Sub lnkReturn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkReturn.Click
        Try

            Dim lRow As DataRow = Nothing


            ' Each grid item's checkbox state and name are written into the table row at the same
            ' position. A blank name is stored as a single space.
            For I As Integer = 0 To (grdShowHideCols.Items.Count - 1)
                fdt.Rows(I).Item(0) = CType(grdShowHideCols.Items(I).FindControl("chkShowHide"), CheckBox).Checked
                fdt.Rows(I).Item(1) = IIf(grdShowHideCols.Items(I).Cells(1).Text.Trim = "&nbsp;", " ", grdShowHideCols.Items(I).Cells(1).Text.Trim)
            Next I

            Dim sb As New StringBuilder
            For I As Integer = 0 To (fdt.Rows.Count - 1)
                sb.Append(fdt.Rows(I).Item(0) & "")
                sb.Append(",")
            Next

            If Not Session("DontChangeVisibilityStatus") Is Nothing Then
                Dim lc As String = ""
                ' Split on "|" yields one more element than there are locked names when the list
                ' ends in "|", so this adds one "True," per element but the last. Locked columns
                ' are therefore always saved as visible.
                For K As Integer = 0 To Session("DontChangeVisibilityStatus").ToString.Split("|").Length - 2
                    lc = lc & "True,"
                Next K
                sb.Append(lc)
            End If
            ' This reproduces the input layout: flags, then "|", then a leading comma before the
            ' names.
            sb.Append("|")
            sb.Append(",")
            For I As Integer = 0 To (fdt.Rows.Count - 1)
                sb.Append(fdt.Rows(I).Item(1).ToString)
                sb.Append(",") '<A [,] B [,] C>
            Next
            If Not Session("DontChangeVisibilityStatus") Is Nothing Then
                ' Locked names are appended after the chooser's own names, in the same order as
                ' their "True" flags.
                sb.Append(Session("DontChangeVisibilityStatus").ToString.Replace("|", ",")) '<A [,] B [,] C>
            End If
            ' The settings key is "CC" plus the grid name, and the grid name is also appended to
            ' the value after "$".
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "CC" & Session("gridName").ToString, sb.ToString & "$" & Session("gridName").ToString, True, Session("gs_UserID").ToUpper)

            Session("ColumnChooserColumns") = Nothing
            ' The opener's refresh call is wrapped in try so the window still closes if the opener
            ' lacks that function.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ColumnChooser), "Alert Message", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();}</script>")

        Catch ex As Exception
            Session("ColumnChooserColumns") = Nothing
            Page.ClientScript.RegisterClientScriptBlock(GetType(ColumnChooser), "Alert Message", "<script language=Javascript> alert('The column settings could not be saved.'); </script>")
        End Try


    End Sub

    Protected Sub grdShowHideCols_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdShowHideCols.ItemDataBound
        Select Case e.Item.ItemType

            Case ListItemType.Header
                If Not e.Item.FindControl("chkSelectHeader") Is Nothing Then
                    ' The header checkbox calls the client-side selectAllChk with its own client
                    ' ID to toggle every row's chkShowHide in this grid.
                    CType(e.Item.FindControl("chkSelectHeader"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & CType(e.Item.FindControl("chkSelectHeader"), CheckBox).ClientID & "','chkShowHide','grdShowHideCols',2)")
                End If

            Case ListItemType.Item, ListItemType.AlternatingItem

                ' Rows with blank names are hidden rather than removed, so they still occupy table
                ' positions and are saved.
                If e.Item.Cells(1).Text.Trim = "" Or e.Item.Cells(1).Text.Trim = "&nbsp;" Then
                    e.Item.Style("display") = "none"
                End If
        End Select
    End Sub

    Protected Sub grdShowHideCols_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdShowHideCols.SortCommand
        Try

            ' A single session-wide order toggles between ASC and DESC whatever field is clicked.
            ' The first sort, or a sort after DESC, goes ascending.
            If Session("CC_LastSortOrder") = "DESC" OrElse Session("CC_LastSortField") = Nothing Then
                fdt.DefaultView.Sort = e.SortExpression.ToString & " ASC"
                Session("CC_LastSortOrder") = "ASC"

            Else
                fdt.DefaultView.Sort = e.SortExpression.ToString & " DESC"
                Session("CC_LastSortOrder") = "DESC"
            End If
            Session("CC_LastSortField") = e.SortExpression.ToString
            grdShowHideCols.SelectedIndex = -1
            ' Binding to DefaultView shows the rows in sorted order without reordering the table's
            ' Rows collection.
            grdShowHideCols.DataSource = fdt.DefaultView
            grdShowHideCols.DataBind()

        Catch ex As Exception

        End Try
    End Sub
End Class
