' Recomputes the line items of a manual invoice from the grid's text boxes and dropdowns, and
' keeps them in the DataTable held in session under "MInvmyTable". fp_CalcRowTot reads each
' described row's amount, tax percent and optional percent complete, and derives the tax and the
' total. It copies every field into the page's parallel per-row lists, indexed by grid position,
' and then writes the same values into the table. In edit mode it overwrites the table row at the
' same index. Otherwise it normalises the numeric text and appends a new row for each described
' grid line. fp_ShowHiddenGridColumns shows or hides a fixed group of grid columns.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports BQTimeLock2015Netx64

Partial Public Class ManualInvoice
    Inherits BasePage

    ''' <summary>
    ''' Passing isRowUpdate as True keeps the rows already in the session table, and the default of
    ''' False clears them first. Both branches set i to 0, so the Clear call is the only difference
    ''' between them. Any error that escapes the per-row handling goes to gp_ExceptionHandler with
    ''' False and "", and the method returns normally.
    ''' </summary>
    Private Sub fp_CalcRowTot(Optional ByVal isRowUpdate As Boolean = False)
        'Totals row in data grid for invoice amount,tax and total amount of invoice
        'OBI-941  20150508  - encompass variable declarations in the try block
        Try
            Dim i As Integer
            Dim ls_FinalAmount As String
            Dim ls_PercentComplete As String = "0"
            Dim ls_TaxPerc As String
            ' ld_TaxAmt and ls_TMInvTotal are Strings that receive Double results. Each assignment
            ' turns the number into text, and each CDbl turns it back using the current culture,
            ' so every value makes a round trip through its string form.
            Dim ld_TaxAmt As String
            Dim ls_TMInvTotal As String
            Dim ls_Amt As String
            ' The table object read here is stored back into session after each processed row, so
            ' other handlers see the updated rows.
            f_dtManInv = Session("MInvmyTable")
            If (isRowUpdate) Then
                i = 0
            Else
                i = 0
                ' The Clear runs before the grid null check, so a call with a missing grid still
                ' leaves the session table empty.
                f_dtManInv.Clear()
            End If
            ' fi_LastRowNum starts at 0 here; in the rebuild path it then follows the index of
            ' each appended row.
            fi_LastRowNum = i

            If grdManualInv Is Nothing Then Exit Sub
            ' The ViewState flag selects the path. If the key is absent, the late-bound comparison
            ' treats Nothing as False, and the rebuild path runs.
            If Me.ViewState.Item("EditModeMI") <> False Then
                For i = 0 To grdManualInv.Items.Count - 1
                    ' This test is true only at the final grid index, so in this path
                    ' fp_AddListEntry runs once per call, just before the last row is processed.
                    ' It never runs when the grid has no items.
                    If grdManualInv.Items.Count - 1 <= i Then
                        fp_AddListEntry()
                    End If
                    'OBI-941  20150508  - encompass array objects in the try block
                    Try
                        ' A row with an empty description is skipped, and its list entries and
                        ' table row keep their earlier values.
                        If CType(grdManualInv.Items(i).FindControl("txtNewDescription"), TextBox).Text <> "" Then 'make sure that we have a Description
                            ls_PercentComplete = "0"
                            ls_Amt = CType(grdManualInv.Items(i).FindControl("txtNewAmount"), TextBox).Text & ""
                            If ls_Amt = "" Then ls_Amt = "0"
                            ls_TaxPerc = CType(grdManualInv.Items(i).FindControl("txtNewTaxPerc"), TextBox).Text & ""
                            If ls_TaxPerc = "" Then ls_TaxPerc = "0"
                            ' A TextBox's Text is a String and is never DBNull, so only the
                            ' non-empty test decides this branch. When a percent complete is
                            ' given, tax applies only to the completed part: amount 1000, tax 8
                            ' and percent 50 give 8 × 0.01 × (1000 × 50 / 100) = 40.
                            If IsDBNull(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text) = False And CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text <> "" Then
                                ld_TaxAmt = CDbl(ls_TaxPerc) * 0.01 * (CDbl(ls_Amt) * (CDbl(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text) / 100))
                            Else
                                ' With no percent complete, tax applies to the full amount: 1000
                                ' at 8 gives 80.
                                ld_TaxAmt = CDbl(ls_TaxPerc) * 0.01 * CDbl(ls_Amt)
                            End If
                            fd_MITaxAmt.Item(i) = CDbl(ld_TaxAmt)
                            ' The TaxAmt label is overwritten for every row, so after the loop it
                            ' shows the last described row's tax, not a sum.
                            TaxAmt.Text = CDbl(ld_TaxAmt)
                            ' The total is the completed part plus tax, and ls_PercentComplete
                            ' keeps the completed part. From the example above, the total is 500 +
                            ' 40 = 540 and the completed part is 500. Without a percent they are
                            ' 1000 + 80 = 1080 and 1000.
                            If IsDBNull(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text) = False And CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text <> "" Then
                                ls_TMInvTotal = CDbl(ls_Amt) * (CDbl(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text) / 100) + CDbl(ld_TaxAmt)
                                ls_PercentComplete = CDbl(ls_Amt) * (CDbl(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text) / 100)
                            Else
                                ls_TMInvTotal = CDbl(ls_Amt) + CDbl(ld_TaxAmt)
                                ls_PercentComplete = CDbl(ls_Amt)
                            End If
                            'OBI-552  20150407  - change the algorithm of adding tax amount to percent complete. 

                            fd_MITot.Item(i) = CDbl(ls_TMInvTotal)
                            fd_MIPercentCompleteToTal.Item(i) = CDbl(ls_PercentComplete)
                            ' The parallel lists are indexed by grid position, so each one must
                            ' already hold an entry at index i. If it doesn't, Item(i) throws and
                            ' the row's Catch reports the error.
                            fs_MIDescription.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewDescription"), TextBox).Text
                            fs_ItemID.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewItemID"), TextBox).Text & ""
                            fd_Units.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewUnits"), TextBox).Text
                            fd_Rate.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewRate"), TextBox).Text

                            f_AL_ClassID.Item(i) = CType(grdManualInv.Items(i).FindControl("ddClassID_MI"), DropDownList).SelectedValue
                            f_AL_IncomeAccountID.Item(i) = CType(grdManualInv.Items(i).FindControl("DDIncAccntID"), DropDownList).SelectedValue
                            f_AL_ExpenseAccountID.Item(i) = CType(grdManualInv.Items(i).FindControl("ddExpAccntID"), DropDownList).SelectedValue

                            fs_MIAmt.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewAmount"), TextBox).Text
                            fs_PercentComplete.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text
                            ' fd_MITax keeps the tax percent, while fd_MITaxAmt keeps the computed
                            ' money amount.
                            fd_MITax.Item(i) = CDbl(ls_TaxPerc)
                            fd_MITaxAmt.Item(i) = CDbl(ld_TaxAmt)
                            fd_MITot.Item(i) = ls_TMInvTotal


                            ' The checkbox state becomes the expense flag, and further down it
                            ' decides the item type: "0" for an expense and "1" otherwise.
                            If CType(grdManualInv.Items(i).FindControl("chkNewIsExpense"), CheckBox).Checked = False Then
                                fb_ExpFlag.Item(i) = False
                            Else
                                fb_ExpFlag.Item(i) = True
                            End If


                            ' This path writes into the table row that already exists at index i.
                            ' A row must be present at that position, or the access throws into
                            ' the row's Catch.
                            f_dtManInv.Rows(i).Item("Description") = fs_MIDescription.Item(i) & ""
                            f_dtManInv.Rows(i).Item("ManInvItemID") = fs_ItemID.Item(i) & ""
                            If fb_ExpFlag.Item(i) = True Then
                                fs_ItemType.Item(i) = "0"
                            Else
                                fs_ItemType.Item(i) = "1"
                            End If
                            f_dtManInv.Rows(i).Item("ManInvItemType") = fs_ItemType.Item(i) & ""
                            f_dtManInv.Rows(i).Item("Amount") = fs_MIAmt.Item(i)
                            ' A blank percent complete leaves the PercentComplete column as it
                            ' was.
                            If fs_PercentComplete.Item(i) & "" <> "" Then
                                f_dtManInv.Rows(i).Item("PercentComplete") = CDbl(fs_PercentComplete.Item(i) & "")
                            End If

                            f_dtManInv.Rows(i).Item("Taxpercent") = fd_MITax.Item(i)
                            f_dtManInv.Rows(i).Item("TaxAmt") = fd_MITaxAmt.Item(i)
                            ' A blank total is stored as 0; otherwise the text is converted back
                            ' to a Double.
                            If ls_TMInvTotal.Trim = "" Then
                                f_dtManInv.Rows(i).Item("TotalAmt") = 0
                            Else
                                f_dtManInv.Rows(i).Item("TotalAmt") = CDbl(ls_TMInvTotal)
                            End If
                            ' ArrayNum records the grid index, which ties this table row to entry
                            ' i of the parallel lists.
                            f_dtManInv.Rows(i).Item("ArrayNum") = i
                            f_dtManInv.Rows(i).Item("ExpFlag") = fb_ExpFlag.Item(i)
                            ' Empty units and rate are stored as 0, and a blank class as DBNull,
                            ' as in the rebuild below.
                            f_dtManInv.Rows(i).Item("ItemUnits") = If(fd_Units.Item(i) & "" = "", 0, fd_Units.Item(i))
                            f_dtManInv.Rows(i).Item("ItemRate") = If(fd_Rate.Item(i) & "" = "", 0, fd_Rate.Item(i))
                            f_dtManInv.Rows(i).Item("IncomeAccountID") = f_AL_IncomeAccountID.Item(i)
                            f_dtManInv.Rows(i).Item("ExpenseAccountID") = f_AL_ExpenseAccountID.Item(i)
                            ' CObj gives both branches of If the common type Object, so DBNull and
                            ' a string value can share one expression.
                            f_dtManInv.Rows(i).Item("ClassID") = If(f_AL_ClassID.Item(i) & "" = "", CObj(DBNull.Value), f_AL_ClassID.Item(i))

                            Session("MInvmyTable") = f_dtManInv
                        End If
                    Catch ex As Exception
                        ' Errors on a single row are reported here without stopping the loop.
                        gp_ExceptionHandler(ex, False, "")
                    End Try
                Next
            Else  'else checks for edit mode
                ' In the rebuild path every described grid row becomes a new table row. This loop
                ' has no per-row Try, so the first error ends the whole loop in the outer Catch.
                For i = 0 To grdManualInv.Items.Count - 1
                    If CType(grdManualInv.Items(i).FindControl("txtNewDescription"), TextBox).Text <> "" Then 'make sure that we have a Description
                        ' fp_AddListEntry is called for each described row before the lists are
                        ' written at index i.
                        fp_AddListEntry()
                        Dim ldResult As Double = 0.0
                        'OBI-941 20150508 - check not null before checking for empty.
                        If grdManualInv.Items(i).FindControl("txtNewAmount") IsNot Nothing Then
                            ' Each numeric box is passed through gf_ConvertUSNumToGlobalDecimal,
                            ' and the result is written back into the box, so the next render
                            ' shows the converted text. A value that still fails Double.TryParse
                            ' becomes "0" for the amount and the tax percent. For percent
                            ' complete, rate and units it becomes "", which later code treats as
                            ' no value.
                            CType(grdManualInv.Items(i).FindControl("txtNewAmount"), TextBox).Text = gf_ConvertUSNumToGlobalDecimal(CType(grdManualInv.Items(i).FindControl("txtNewAmount"), TextBox).Text)
                            If Double.TryParse(CType(grdManualInv.Items(i).FindControl("txtNewAmount"), TextBox).Text, ldResult) = False Then
                                CType(grdManualInv.Items(i).FindControl("txtNewAmount"), TextBox).Text = "0"
                            End If
                        End If
                        If grdManualInv.Items(i).FindControl("txtNewTaxPerc") IsNot Nothing Then
                            CType(grdManualInv.Items(i).FindControl("txtNewTaxPerc"), TextBox).Text = gf_ConvertUSNumToGlobalDecimal(CType(grdManualInv.Items(i).FindControl("txtNewTaxPerc"), TextBox).Text)
                            If Double.TryParse(CType(grdManualInv.Items(i).FindControl("txtNewTaxPerc"), TextBox).Text, ldResult) = False Then
                                CType(grdManualInv.Items(i).FindControl("txtNewTaxPerc"), TextBox).Text = "0"
                            End If
                        End If
                        ' An emptied percent complete sends the calculation below to the
                        ' full-amount branch.
                        If grdManualInv.Items(i).FindControl("txtNewPercentComplete") IsNot Nothing Then
                            CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text = gf_ConvertUSNumToGlobalDecimal(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text)
                            If Double.TryParse(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text, ldResult) = False Then
                                CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text = ""
                            End If
                        End If
                        If grdManualInv.Items(i).FindControl("txtNewRate") IsNot Nothing Then
                            CType(grdManualInv.Items(i).FindControl("txtNewRate"), TextBox).Text = gf_ConvertUSNumToGlobalDecimal(CType(grdManualInv.Items(i).FindControl("txtNewRate"), TextBox).Text)
                            If Double.TryParse(CType(grdManualInv.Items(i).FindControl("txtNewRate"), TextBox).Text, ldResult) = False Then
                                CType(grdManualInv.Items(i).FindControl("txtNewRate"), TextBox).Text = ""
                            End If
                        End If
                        If grdManualInv.Items(i).FindControl("txtNewUnits") IsNot Nothing Then
                            CType(grdManualInv.Items(i).FindControl("txtNewUnits"), TextBox).Text = gf_ConvertUSNumToGlobalDecimal(CType(grdManualInv.Items(i).FindControl("txtNewUnits"), TextBox).Text)
                            If Double.TryParse(CType(grdManualInv.Items(i).FindControl("txtNewUnits"), TextBox).Text, ldResult) = False Then
                                CType(grdManualInv.Items(i).FindControl("txtNewUnits"), TextBox).Text = ""
                            End If
                        End If

                        ls_PercentComplete = "0"
                        ls_Amt = CType(grdManualInv.Items(i).FindControl("txtNewAmount"), TextBox).Text & ""
                        If ls_Amt = "" Then ls_Amt = "0"
                        ls_TaxPerc = CType(grdManualInv.Items(i).FindControl("txtNewTaxPerc"), TextBox).Text & ""
                        If ls_TaxPerc = "" Then ls_TaxPerc = "0"
                        If IsDBNull(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text) = False And CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text <> "" Then
                            ld_TaxAmt = CDbl(ls_TaxPerc) * 0.01 * (CDbl(ls_Amt) * (CDbl(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text) / 100))
                        Else
                            ld_TaxAmt = CDbl(ls_TaxPerc) * 0.01 * CDbl(ls_Amt)
                        End If

                        fd_MITaxAmt.Item(i) = CDbl(ld_TaxAmt)
                        TaxAmt.Text = CDbl(ld_TaxAmt)
                        If IsDBNull(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text) = False And CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text <> "" Then
                            ls_TMInvTotal = CDbl(ls_Amt) * (CDbl(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text) / 100) + CDbl(ld_TaxAmt)
                            ls_PercentComplete = CDbl(ls_Amt) * (CDbl(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text) / 100)
                        Else
                            ls_TMInvTotal = CDbl(ls_Amt) + CDbl(ld_TaxAmt)
                            ls_PercentComplete = CDbl(ls_Amt)
                        End If
                        'OBI-552  20150407  - change the algorithm of adding tax amount to percent complete.

                        fd_MITot.Item(i) = CDbl(ls_TMInvTotal)
                        fd_MIPercentCompleteToTal.Item(i) = CDbl(ls_PercentComplete)
                        fs_MIDescription.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewDescription"), TextBox).Text
                        fd_Units.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewUnits"), TextBox).Text
                        fd_Rate.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewRate"), TextBox).Text

                        f_AL_ClassID.Item(i) = CType(grdManualInv.Items(i).FindControl("ddClassID_MI"), DropDownList).SelectedValue
                        ' A non-empty page-level income account ID overrides the dropdown
                        ' selection on every row. The expense account below follows the same rule.
                        If fs_IncomeAccountID <> "" Then
                            f_AL_IncomeAccountID.Item(i) = fs_IncomeAccountID
                        Else
                            f_AL_IncomeAccountID.Item(i) = CType(grdManualInv.Items(i).FindControl("DDIncAccntID"), DropDownList).SelectedValue
                        End If


                        If fs_ExpenseAccountID <> "" Then
                            f_AL_ExpenseAccountID.Item(i) = fs_ExpenseAccountID
                        Else
                            f_AL_ExpenseAccountID.Item(i) = CType(grdManualInv.Items(i).FindControl("ddExpAccntID"), DropDownList).SelectedValue
                        End If
                        fs_ItemID.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewItemID"), TextBox).Text & ""
                        fs_MIAmt.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewAmount"), TextBox).Text
                        fs_PercentComplete.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text
                        fd_MITax.Item(i) = CDbl(ls_TaxPerc)
                        fd_MITaxAmt.Item(i) = CDbl(ld_TaxAmt)
                        fd_MITot.Item(i) = ls_TMInvTotal

                        If CType(grdManualInv.Items(i).FindControl("chkNewIsExpense"), CheckBox).Checked = False Then
                            fb_ExpFlag.Item(i) = False
                        Else
                            fb_ExpFlag.Item(i) = True
                        End If

                        ' NewRow is not part of the table until Rows.Add, so the cleanup below
                        ' cannot remove it.
                        Dim NewRow As DataRow = f_dtManInv.NewRow()
                        NewRow.Item("Description") = fs_MIDescription.Item(i) & ""
                        NewRow.Item("ManInvItemID") = fs_ItemID.Item(i) & ""
                        If fb_ExpFlag.Item(i) = True Then
                            fs_ItemType.Item(i) = "0"
                        Else
                            fs_ItemType.Item(i) = "1"
                        End If
                        NewRow.Item("ManInvItemType") = fs_ItemType.Item(i) & ""
                        NewRow.Item("Amount") = fs_MIAmt.Item(i)
                        If fs_PercentComplete.Item(i) & "" <> "" Then
                            NewRow.Item("PercentComplete") = CDbl(fs_PercentComplete.Item(i) & "")
                        End If

                        NewRow.Item("Taxpercent") = fd_MITax.Item(i)
                        NewRow.Item("TaxAmt") = fd_MITaxAmt.Item(i)
                        NewRow.Item("TotalAmt") = CDbl(ls_TMInvTotal)
                        NewRow.Item("ArrayNum") = i
                        NewRow.Item("ExpFlag") = fb_ExpFlag.Item(i)
                        ' Empty units and rate are stored as 0, as in the in-place path above.
                        If fd_Units.Item(i) <> "" Then
                            NewRow.Item("ItemUnits") = fd_Units.Item(i)
                        Else
                            NewRow.Item("ItemUnits") = 0
                        End If
                        If fd_Rate.Item(i) <> "" Then
                            NewRow.Item("ItemRate") = fd_Rate.Item(i)
                        Else
                            NewRow.Item("ItemRate") = 0
                        End If
                        If f_AL_IncomeAccountID.Item(i) IsNot DBNull.Value Then
                            NewRow.Item("IncomeAccountID") = f_AL_IncomeAccountID.Item(i)
                        End If
                        If f_AL_ExpenseAccountID.Item(i) IsNot DBNull.Value Then
                            NewRow.Item("ExpenseAccountID") = f_AL_ExpenseAccountID.Item(i)
                        End If
                        ' ClassID is kept only when gf_IsGuidMalformed returns a non-empty string;
                        ' otherwise it is stored as DBNull.
                        If gf_IsGuidMalformed(f_AL_ClassID.Item(i)) <> "" Then
                            NewRow.Item("ClassID") = f_AL_ClassID.Item(i)
                        Else
                            NewRow.Item("ClassID") = DBNull.Value
                        End If
                        ' fi_LastRowNum and fi_RowNum end up holding the grid index of the last
                        ' described row.
                        fi_LastRowNum = i

                        'moved.. OBI 131  is Different than how it worked on TimeMaterial invoice the 0.00 and 0.0 row, not deleted here
                        fi_RowNum = i
                        ' Only the current last row is tested. While its first column is an empty
                        ' string it is removed and the index moves down. Once a non-empty last row
                        ' is reached, the remaining iterations test that same row and do nothing.
                        ' For first columns "A", "", "" two rows are removed, but for "", "A" none
                        ' are. Because the index is a Short, the table must stay below 32768 rows.
                        Dim liMaxIndex As Short = f_dtManInv.Rows.Count - 1
                        Dim liCounter As Short = 0
                        For liCounter = 0 To liMaxIndex
                            If f_dtManInv.Rows(liMaxIndex).Item(0).ToString = "" Then
                                f_dtManInv.Rows.Remove(f_dtManInv.Rows(liMaxIndex))
                                liMaxIndex = liMaxIndex - 1
                                ' Leaving the loop once the table is empty stops it from reading
                                ' Rows(-1).
                                If liMaxIndex < 0 Then Exit For
                            End If
                        Next
                        'MUST SET ARRAY NUMBER AFTER REMOVAL OF ZERO AMOUNT AND EMPTY DESCRIPTION
                        NewRow.Item("ArrayNum") = f_dtManInv.Rows.Count
                        ' ArrayNum was set to the row count before Add, so it matches the row's
                        ' own position. For example, three remaining rows give ArrayNum 3 at index
                        ' 3. This can differ from the grid index i that was written earlier.
                        f_dtManInv.Rows.Add(NewRow)
                        'MUST SET TABLE AFTER REMOVAL OF ZERO AMOUNT AND EMPTY DESCRIPTION
                        Session("MInvmyTable") = f_dtManInv
                    End If
                Next
            End If
        Catch ex As Exception
            ' Rows appended and saved to session before a failure stay in the table.
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Columns 5, 6, 8 and 9 are switched together, and column 7 and all others are left alone. The
    ''' indexes are positions in the grid's column collection, so reordering the grid's columns
    ''' changes which ones are affected. The grid must have at least ten columns.
    ''' </summary>
    Public Sub fp_ShowHiddenGridColumns(ByVal pShowCol As Boolean)
        If pShowCol = True Then
            grdManualInv.Columns.Item(5).Visible = True
            grdManualInv.Columns.Item(6).Visible = True
            grdManualInv.Columns.Item(8).Visible = True
            grdManualInv.Columns.Item(9).Visible = True
        Else
            grdManualInv.Columns.Item(5).Visible = False
            grdManualInv.Columns.Item(6).Visible = False
            grdManualInv.Columns.Item(8).Visible = False
            grdManualInv.Columns.Item(9).Visible = False
        End If
    End Sub


End Class
