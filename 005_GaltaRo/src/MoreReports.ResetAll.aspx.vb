' Drives the filter rows of a report page by enabling and disabling controls on the server and
' keeping per-row discrete item lists in the session DataSet Session("ds_Filters"). For rows 2, 3
' and 4, switching the range option flips that row between range entry and discrete selection,
' drops the row's stored item list through fp_RemoveDataTbl, and turns on the checkbox and combo
' pair of a different row. fp_RemoveDataTbl is the shared cleanup: it deletes a row's
' "_SelectItemN" table from the session DataSet and resets that row's text. fp_ResetAll puts every
' row back to its starting state and throws away the whole session DataSet.
Imports System.Data
Imports System.Drawing
Imports System.Data.SqlClient

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions
Imports Microsoft.VisualBasic
Imports Jayrock.Json.Conversion


Partial Public Class MoreReports
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Runs whenever OptRange2 changes in either direction, so the range controls and the discrete
    ''' controls always end up in opposite enabled states, because OptDiscrete2 is set to the
    ''' inverse of OptRange2.
    ''' </summary>
    Protected Sub OptRange2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptRange2.CheckedChanged
        TxtFrom2.Enabled = OptRange2.Checked
        TxtTo2.Enabled = OptRange2.Checked
        ImgListFrom2.Enabled = OptRange2.Checked
        ImgListTo2.Enabled = OptRange2.Checked
        OptDiscrete2.Checked = Not (OptRange2.Checked)
        txtDiscrete2.Enabled = OptDiscrete2.Checked
        btnSelectItems2.Enabled = OptDiscrete2.Checked
        ' Any discrete list already stored for row 2 is dropped on every switch, so a stale item
        ' list never sits beside a range typed into TxtFrom2/TxtTo2.
        fp_RemoveDataTbl("2")

        ' Row 2 drives chk4 and the combo pair numbered 4, and it turns them on whichever way
        ' OptRange2 moved.
        chk4.Checked = True
        cmbFrom4.Enabled = True
        cmbTo4.Enabled = True

    End Sub
    ''' <summary>
    ''' Same pattern as OptRange2_CheckedChanged, shifted by one: row 3 clears its own
    ''' "_SelectItem3" table and turns on chk5 with the combo pair numbered 5.
    ''' </summary>
    Protected Sub OptRange3_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptRange3.CheckedChanged

        TxtFrom3.Enabled = OptRange3.Checked
        TxtTo3.Enabled = OptRange3.Checked
        ImgListFrom3.Enabled = OptRange3.Checked
        ImgListTo3.Enabled = OptRange3.Checked
        OptDiscrete3.Checked = Not (OptRange3.Checked)
        txtDiscrete3.Enabled = OptDiscrete3.Checked
        btnSelectItems3.Enabled = OptDiscrete3.Checked
        fp_RemoveDataTbl("3")

        chk5.Checked = True
        cmbFrom5.Enabled = True
        cmbTo5.Enabled = True

    End Sub

    ''' <summary>
    ''' Same pattern again: row 4 clears "_SelectItem4" and turns on chk6 with the combo pair
    ''' numbered 6.
    ''' </summary>
    Protected Sub OptRange4_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptRange4.CheckedChanged

        TxtFrom4.Enabled = OptRange4.Checked
        TxtTo4.Enabled = OptRange4.Checked
        ImgListFrom4.Enabled = OptRange4.Checked
        ImgListTo4.Enabled = OptRange4.Checked
        OptDiscrete4.Checked = Not (OptRange4.Checked)
        txtDiscrete4.Enabled = OptDiscrete4.Checked
        btnSelectItems4.Enabled = OptDiscrete4.Checked
        fp_RemoveDataTbl("4")

        chk6.Checked = True
        cmbFrom6.Enabled = True
        cmbTo6.Enabled = True

    End Sub

    ''' <summary>
    ''' Maps a row id to the session tables it owns. "1" to "4" each own one table, "5" also owns
    ''' "_SelectItem10" and "6" also owns "_SelectItem11". For example, fp_RemoveDataTbl("5") with
    ''' both tables present removes both, sets txtDiscrete5 back to "Select Items" and hides
    ''' pnlgrid. When Session("ds_Filters") is Nothing, the method does nothing at all, and the grid
    ''' panel stays as it was.
    ''' </summary>
    Sub fp_RemoveDataTbl(ByRef pTblId As String)
        If Not Session("ds_Filters") Is Nothing Then
            Select Case pTblId
                Case "1"
                    ' A DataTableCollection returns Nothing for a missing table name, and Remove
                    ' throws for a name that isn't there, so each table is checked before removal.
                    ' The row's text is reset only when a table was actually removed.
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1") Is Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem1")
                        txtDiscrete1.Text = "Select Items"
                    End If
                Case "2"
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2") Is Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem2")
                        txtDiscrete2.Text = "Select Items"
                    End If
                Case "3"
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3") Is Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem3")
                        txtDiscrete3.Text = "Select Items"
                    End If
                Case "4"
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4") Is Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem4")
                        txtDiscrete4.Text = "Select Items"
                    End If
                Case "5"
                    If Not CType(Session("ds_Filters"), DataSet) Is Nothing Then
                        If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem5") Is Nothing Then
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem5")
                            txtDiscrete5.Text = "Select Items"
                        End If
                        ' The extra table owned by row 5 is removed without touching any text box.
                        If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem10") Is Nothing Then
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem10")
                        End If
                    End If
                Case "6"
                    If Not CType(Session("ds_Filters"), DataSet) Is Nothing Then
                        If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem6") Is Nothing Then
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem6")
                            txtDiscrete6.Text = "Select Items"
                        End If
                        If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem11") Is Nothing Then
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem11")
                        End If
                    End If
            End Select

            ' Hidden whenever the session DataSet exists, even when the id matched no case and
            ' nothing was removed.
            pnlgrid.Style.Add("display", "none")
        End If
    End Sub

    ''' <summary>
    ''' Returns every filter row to range mode with empty, disabled inputs and discards all stored
    ''' selections. Only rows 3 to 6 have combo pairs, while the chk and chkNOT boxes run from 1 to
    ''' 8.
    ''' </summary>
    Sub fp_ResetAll()

        cmbFrom3.SelectedValue = Nothing
        cmbFrom4.SelectedValue = Nothing
        cmbFrom5.SelectedValue = Nothing
        cmbFrom6.SelectedValue = Nothing


        cmbTo3.SelectedValue = Nothing
        cmbTo4.SelectedValue = Nothing
        cmbTo5.SelectedValue = Nothing
        cmbTo6.SelectedValue = Nothing

        chk1.Checked = False
        chk2.Checked = False
        chk3.Checked = False
        chk4.Checked = False
        chk5.Checked = False
        chk6.Checked = False
        chk7.Checked = False
        chk8.Checked = False

        ' Both date lists need an item whose value is "Custom" for this selection to take.
        cmbDate1.SelectedValue = "Custom"
        cmbDate2.SelectedValue = "Custom"

        ' Dropping the whole DataSet clears every "_SelectItemN" table at once. After this,
        ' fp_RemoveDataTbl returns without hiding the grid, which is why pnlgrid is hidden
        ' explicitly further down.
        Session("ds_Filters") = Nothing

        ' The combos are emptied here as well as disabled. The OptRange handlers later re-enable
        ' cmbFrom4 to cmbFrom6 but do not refill them.
        cmbFrom3.Items.Clear()
        cmbFrom3.Enabled = False
        cmbFrom4.Items.Clear()
        cmbFrom4.Enabled = False
        cmbFrom5.Items.Clear()
        cmbFrom5.Enabled = False
        cmbFrom6.Items.Clear()
        cmbFrom6.Enabled = False
        cmbTo3.Items.Clear()
        cmbTo3.Enabled = False
        cmbTo4.Items.Clear()
        cmbTo4.Enabled = False
        cmbTo5.Items.Clear()
        cmbTo5.Enabled = False
        cmbTo6.Items.Clear()
        cmbTo6.Enabled = False
        txtDiscrete1.Text = "Select Items"
        txtDiscrete1.Enabled = False

        txtDiscrete2.Text = "Select Items"
        txtDiscrete2.Enabled = False
        txtDiscrete3.Text = "Select Items"
        txtDiscrete3.Enabled = False
        txtDiscrete4.Text = "Select Items"
        txtDiscrete4.Enabled = False
        txtDiscrete5.Text = "Select Items"
        txtDiscrete5.Enabled = False
        txtDiscrete6.Text = "Select Items"
        txtDiscrete6.Enabled = False
        btnSelectItems1.Enabled = False
        btnSelectItems2.Enabled = False
        btnSelectItems3.Enabled = False
        btnSelectItems4.Enabled = False
        btnSelectItems5.Enabled = False
        btnSelectItems6.Enabled = False
        ' Setting Checked in code does not raise CheckedChanged during this call, so the OptRange
        ' handlers above do not run. Their enabling of text boxes and combos therefore does not
        ' undo the disabled state set below.
        OptRange1.Checked = True
        OptRange2.Checked = True
        OptRange3.Checked = True
        OptRange4.Checked = True
        OptRange5.Checked = True
        OptRange6.Checked = True
        OptDiscrete1.Checked = False
        OptDiscrete2.Checked = False
        OptDiscrete3.Checked = False
        OptDiscrete4.Checked = False
        OptDiscrete5.Checked = False
        OptDiscrete6.Checked = False
        gridSI.DataSource = Nothing
        TxtFrom1.Text = Nothing
        TxtFrom2.Text = Nothing
        TxtFrom3.Text = Nothing
        TxtFrom4.Text = Nothing
        TxtFrom5.Text = Nothing
        TxtFrom6.Text = Nothing

        TxtTo1.Text = Nothing
        TxtTo2.Text = Nothing
        TxtTo3.Text = Nothing
        TxtTo4.Text = Nothing
        TxtTo5.Text = Nothing
        TxtTo6.Text = Nothing

        pnlgrid.Style.Add("display", "none")

        ' Each row is shown in its text-entry form, with combos hidden and the from/to text boxes
        ' and picker images visible, yet all of them are disabled next. A row stays inert until
        ' its range option changes on a later postback.
        cmbFrom3.Visible = False
        cmbFrom4.Visible = False
        cmbFrom5.Visible = False
        cmbFrom6.Visible = False
        cmbTo3.Visible = False
        cmbTo4.Visible = False
        cmbTo5.Visible = False
        cmbTo6.Visible = False
        TxtFrom1.Visible = True
        TxtFrom2.Visible = True
        TxtFrom3.Visible = True
        TxtFrom4.Visible = True
        TxtFrom5.Visible = True
        TxtFrom6.Visible = True
        TxtTo1.Visible = True
        TxtTo2.Visible = True
        TxtTo3.Visible = True
        TxtTo4.Visible = True
        TxtTo5.Visible = True
        TxtTo6.Visible = True
        ImgListFrom1.Visible = True
        ImgListFrom2.Visible = True
        ImgListFrom3.Visible = True
        ImgListFrom4.Visible = True
        ImgListFrom5.Visible = True
        ImgListFrom6.Visible = True
        ImgListTo1.Visible = True
        ImgListTo2.Visible = True
        ImgListTo3.Visible = True
        ImgListTo4.Visible = True
        ImgListTo5.Visible = True
        ImgListTo6.Visible = True

        TxtFrom1.Enabled = False
        TxtFrom2.Enabled = False
        TxtFrom3.Enabled = False
        TxtFrom4.Enabled = False
        TxtFrom5.Enabled = False
        TxtFrom6.Enabled = False
        TxtTo1.Enabled = False
        TxtTo2.Enabled = False
        TxtTo3.Enabled = False
        TxtTo4.Enabled = False
        TxtTo5.Enabled = False
        TxtTo6.Enabled = False
        ImgListFrom1.Enabled = False
        ImgListFrom2.Enabled = False
        ImgListFrom3.Enabled = False
        ImgListFrom4.Enabled = False
        ImgListFrom5.Enabled = False
        ImgListFrom6.Enabled = False
        ImgListTo1.Enabled = False
        ImgListTo2.Enabled = False
        ImgListTo3.Enabled = False
        ImgListTo4.Enabled = False
        ImgListTo5.Enabled = False
        ImgListTo6.Enabled = False

        ' All eight NOT checkboxes are cleared to match the eight chk boxes cleared above.
        chkNOT1.Checked = False
        chkNOT2.Checked = False
        chkNOT3.Checked = False
        chkNOT4.Checked = False
        chkNOT5.Checked = False
        chkNOT6.Checked = False
        chkNOT7.Checked = False
        chkNOT8.Checked = False

    End Sub



End Class
