Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Web

Partial Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Rebuilds the grid's table from what is on screen. It clones f_dtNew's columns into dtNew,
    ''' copies each grid row's current values into a new row, appends one all-null row, rebinds
    ''' dtNew and picks the focus target in the new last row. f_dtNew itself gets no rows here.
    ''' </summary>
    Protected Sub fp_AddNewRow2()
        Dim dtNew As DataTable = New DataTable
        Dim index As Integer
        Dim dataindex As Integer
        Dim newArr() As String
        Dim strhidden As String
        Dim dataCntrlID As String

        Dim dr As DataRow

        dtNew = f_dtNew.Clone


        ' The loop runs to Rows.Count inclusive, and the extra last pass builds the blank row.
        ' With 3 grid rows, indexes 0 to 2 copy rows and index 3 adds the empty one.
        For index = 0 To gridTESimple.Rows.Count

            dr = dtNew.NewRow()
            For dataindex = 0 To gridTESimple.Columns.Count - 1

                If index = gridTESimple.Rows.Count Then
                    dr(dataindex) = DBNull.Value
                Else

                    ' Grid columns with index below 7 each carry a hidden field hdnSTCMoreOptions
                    ' plus the index, holding pipe-separated option values.
                    If dataindex < 7 Then
                        strhidden = String.Empty
                        ' These defaults fill any piece the hidden field lacks, and only the first
                        ' five are written. For example, "1|2" gives TEBill 1, TEOT 2, TEXtraWork
                        ' 0, TEBillStatus N and TEHours "".
                        Dim moreoptions() As String = {"0", "0", "0", "N", "", "0", "0", "0", "0"}
                        Dim separator() As Char = {"|"}
                        Dim strtoken() As String

                        Dim mystr As String = ""
                        Dim arraylength As Integer
                        Dim i As Integer


                        strhidden = CType(gridTESimple.Rows(index).FindControl("hdnSTCMoreOptions" & CStr(dataindex)), HiddenField).Value
                        mystr = CType(gridTESimple.Rows(index).FindControl("hdnSTCMoreOptions" & CStr(dataindex)), HiddenField).Value

                        strtoken = mystr.Split(separator)
                        For arraylength = 0 To strtoken.Length - 1
                            moreoptions(arraylength) = strtoken(arraylength)
                        Next
                        dr("TEBill" & CStr(dataindex)) = moreoptions(0)
                        dr("TEOT" & CStr(dataindex)) = moreoptions(1)
                        dr("TEXtraWork" & CStr(dataindex)) = moreoptions(2)
                        dr("TEBillStatus" & CStr(dataindex)) = moreoptions(3)
                        dr("TEHours" & CStr(dataindex)) = moreoptions(4)

                    End If

                    ' The ID of the cell's control at index 1 selects the target column. Four text
                    ' box IDs map to named columns, and any other ID is used directly as the
                    ' column name.
                    dataCntrlID = gridTESimple.Rows(index).Cells(dataindex).Controls(1).ID
                    Select Case dataCntrlID.ToLower
                        Case "txtprojectid"
                            dr("ProjectID") = CType(gridTESimple.Rows(index).FindControl(dataCntrlID), TextBox).Text
                        Case "txtprojectname"
                            dr("ProjectName") = CType(gridTESimple.Rows(index).FindControl(dataCntrlID), TextBox).Text
                        Case "txtactivityid"
                            dr("ActivityID") = CType(gridTESimple.Rows(index).FindControl(dataCntrlID), TextBox).Text
                        Case "txttedescription"
                            dr("TEDescription") = CType(gridTESimple.Rows(index).FindControl(dataCntrlID), TextBox).Text
                        ' Here the control's ID must equal a column name in dtNew, or the
                        ' assignment throws. A TextBox gives its text, and anything else is cast
                        ' to Label.
                        Case Else
                            If TypeOf gridTESimple.Rows(index).Cells(dataindex).Controls(1) Is TextBox Then
                                dr(dataCntrlID) = CType(gridTESimple.Rows(index).Cells(dataindex).Controls(1), TextBox).Text
                            Else
                                dr(dataCntrlID) = CType(gridTESimple.Rows(index).Cells(dataindex).Controls(1), Label).Text
                            End If
                    End Select

                End If



            Next

            dtNew.Rows.Add(dr)

        Next
        ' The seven fb_ColumnTotals entries are reset to "0" before the rebind.
        For index = 0 To 6
            fb_ColumnTotals(index) = "0"
        Next

        fp_bindGrid(dtNew)

        ' With an employee entered, focus goes to the new last row's project ID box, or to its
        ' project name box when matching by name. With no employee, the focus ID is cleared.
        If gridTESimple.Rows.Count > 0 Then
            If txtEmpProj.Text <> "" AndAlso chkMatchByName.Checked = False Then
                Session("gs_STFocusID") = CType(gridTESimple.Rows(gridTESimple.Rows.Count - 1).FindControl("txtProjectID"), TextBox).ClientID
            Else
                If txtEmpProj.Text <> "" Then
                    Session("gs_STFocusID") = CType(gridTESimple.Rows(gridTESimple.Rows.Count - 1).FindControl("txtProjectName"), TextBox).ClientID
                Else
                    Session("gs_STFocusID") = ""
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Appends an empty row straight to f_dtNew and rebinds it without reading edits back from the
    ''' grid, unlike fp_AddNewRow2.
    ''' </summary>
    Private Sub fp_AddNewRow()
        Dim dr As DataRow
        dr = f_dtNew.NewRow
        f_dtNew.Rows.Add(dr)
        fp_bindGrid(f_dtNew)

    End Sub

    ''' <summary>
    ''' Returns an error message, or "" when the entry passes. ilResult is the day count from now to
    ''' pdate, negative for past dates. A date 10 days back gives -10, and with DATE_ENT_OLDER 7, 10
    ''' &gt; 7 rejects it.
    ''' </summary>
    Private Function fp_ValidatebeforeSave(ByVal pdate As String, ByVal paHours As String, ByVal pTEHours As String) As String
        Dim ilResult As Integer
        ' This runs outside the Try, so an unparsable pdate throws to the caller.
        ilResult = DateDiff(DateInterval.Day, Now(), CDate(pdate))
        Try
            If CBool(Session("giTEAdjustDateBeyondSystemSettings")) Then
                'IAO-367-Use system settings to control date limits on time entry screens
                Try
                    ' A limit of 0 turns this check off. A failure reading or converting the
                    ' setting skips the check.
                    If Session("DATE_ENT_OLDER") <> 0 Then
                        If -ilResult > CInt(Session("DATE_ENT_OLDER")) Then
                            Return "You are not allowed to record more than " & Session("DATE_ENT_OLDER") & " days past."
                        End If
                    End If
                Catch ex As Exception

                End Try
                Try
                    If Session("DATE_ENT_GREATER") <> 0 Then
                        If ilResult > CInt(Session("DATE_ENT_GREATER")) Then
                            Return "You are not allowed to record more than " & Session("DATE_ENT_GREATER") & " days ahead."
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If

            ' Negative hours are refused only when AllowNegTE is False. If either hours string
            ' fails to convert, the check is skipped and the entry passes.
            Try
                'made global setting
                If CBool(Session("AllowNegTE") = False And (CDbl(paHours) < 0 Or CDbl(pTEHours) < 0)) Then
                    Return "You are not allowed to record a negative time."
                End If
            Catch ex As Exception

            End Try
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function


End Class
