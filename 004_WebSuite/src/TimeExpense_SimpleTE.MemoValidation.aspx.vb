' Validates hour cells in the simple timesheet grid and marks each offending hour box with a
' yellow background style. One function decides, for one grid row and day column, whether a memo
' is still needed. It reads the project's memo-required flag from the database and compares the
' grid's current values with the loaded f_dtNew row to see whether the cell changed. An activity
' that carries its own memo text satisfies the rule. The other function scans rows that have a
' project and an activity and flags zero or negative hours according to two settings; both return
' True when a cell was flagged.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.Style
Imports System.Drawing.Color


Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

#Region "DORDEDEX Functions"

    'RQ54652
    'Pass GridView Row Number [ pRowNumber ] and timesheet grid Column Number [ pColumnNumber ] to the function
    Private Function fp_IsMemoRequired(ByVal pRowNumber As Integer, ByVal pColumnNumber As Integer, ByVal pUnsavedCopiedTimeEntry As Boolean) As Boolean
        'This Function is To Confirm If Memo Required If So Prompt User to fill in memo
        Dim e As Integer
        Dim C As Integer
        Dim Z As Boolean
        Dim v As Boolean
        Dim A As String
        Dim P As String
        Dim LastProjectID As String = ""
        Dim U_ProjectID As String = ""
        Dim R_ProjectID As String
        Dim R_ActivityID As String = ""
        Dim R_ProjectMemo As String = ""
        Dim ProjectMemoRequired As String = "0"


        e = pRowNumber
        C = pColumnNumber

        Z = False
        Dim U_ActivityID As String

        U_ActivityID = ""
        R_ProjectID = ""
        R_ActivityID = ""
        R_ProjectMemo = ""
        ProjectMemoRequired = "0"

        ' The project and activity come from the grid text boxes, so the values checked are the
        ' user's current, possibly unsaved, input.
        U_ProjectID = CType(gridTESimple.Rows(e).FindControl("txtProjectID"), TextBox).Text

        U_ActivityID = CType(gridTESimple.Rows(e).FindControl("txtActivityID"), TextBox).Text
        'ROW LEVEL
        If e > f_dtNew.Rows.Count - 1 Then
            R_ProjectID = ""
            R_ActivityID = ""
            R_ProjectMemo = ""
        Else
            ' Appending an empty string turns DBNull fields into empty strings, so the later
            ' comparisons work on plain text.
            R_ProjectID = f_dtNew.Rows(e).Item("ProjectID") & ""
            R_ActivityID = f_dtNew.Rows(e).Item("ActivityID") & ""
            R_ProjectMemo = f_dtNew.Rows(e).Item("TEDescription") & ""
        End If
        v = False
        Dim strPJMemo As String = ""
        ' The flag is only queried when a project is entered; with no project, ProjectMemoRequired
        ' stays "0" and the function returns False below.
        If U_ProjectID <> "" And U_ProjectID <> LastProjectID Then
            'Get the value from Project Table
            ProjectMemoRequired = gf_ExecuteQueryScalar("SELECT TEMemoRequired FROM Project " &
                "WHERE ProjectID = '" & U_ProjectID.Replace("'", "''") & "';", Session("cnGlobal"))
            ' An empty query result, such as an unknown project, is treated as not required.
            If ProjectMemoRequired = "" Then ProjectMemoRequired = "0"
            LastProjectID = U_ProjectID
        End If

        ' The flag string converts to Boolean, so "0" gives False and "1" gives True; a project
        ' with TEMemoRequired 0 returns here without touching the cell's style.
        If Not CType(ProjectMemoRequired, Boolean) Then
            Return False
        End If

        'CELL LEVEL
        A = ""
        ' Cells are addressed by column number: with C = 3 the memo box is TEMemo3 and the hours
        ' box H3, matching the TEMemo3 and H3 columns of f_dtNew.
        A = CType(gridTESimple.Rows(e).FindControl("TEMemo" & C), TextBox).Text.Trim
        P = ""
        P = CType(gridTESimple.Rows(e).FindControl("H" & C), TextBox).Text
        ' A grid row past the end of f_dtNew has no loaded data row, so there is nothing to
        ' compare against and the change test is skipped.
        If e > f_dtNew.Rows.Count - 1 Then
            ' A copied, unsaved entry goes to the activity check only when no memo is typed
            ' and the hours are filled in.
            If (pUnsavedCopiedTimeEntry Or _
                (Not ProjectMemoRequired = "0")) And A = "" And P <> "" Then
                If Not v Then
                    ' An activity with its own memo text satisfies the requirement; only when
                    ' CRTF2Text of AC_Memo is empty does the hours cell get flagged.
                    strPJMemo = gf_ExecuteQueryScalar("SELECT AC_Memo FROM Activity " &
                        "WHERE ActivityID = '" & U_ActivityID.Replace("'", "''") & "';", Session("cnGlobal"))
                    v = True
                End If
                If CRTF2Text(strPJMemo) = "" Then
                    Z = True
                    CType(gridTESimple.Rows(e).FindControl("H" & C), TextBox) _
                        .Attributes.Add("style", "background-color: yellow !important; ")
                End If
            Else
                ' When the cell needs no memo, any earlier yellow highlight is cleared so a
                ' corrected cell no longer shows as invalid.
                CType(gridTESimple.Rows(e).FindControl("H" & C), TextBox).BackColor = Nothing
                CType(gridTESimple.Rows(e).FindControl("H" & C), TextBox).Attributes.Remove("style")
                v = False
            End If

        Else

            ' Loaded rows are rechecked only when something changed: a copied entry, a different
            ' project, different hours or a different memo; an unchanged cell keeps its current
            ' style.
            If pUnsavedCopiedTimeEntry Or _
                   U_ProjectID <> R_ProjectID Or
                   P <> CStr(f_dtNew.Rows(e).Item("H" & C) & "") Or
                   A <> CStr(f_dtNew.Rows(e).Item("TEMemo" & C) & "") Then
                ' A day whose TEBillStatus is P is exempt even when hours are entered without a
                ' memo.
                If (Not ProjectMemoRequired = "0") And
                    A = "" And
                    P <> "" And
                    CStr(f_dtNew.Rows(e).Item("TEBillStatus" & C) & "") <> "P" Then
                    If Not v Then
                        'Get the Value From Activity Table
                        strPJMemo = gf_ExecuteQueryScalar("SELECT AC_Memo FROM Activity " &
                            "WHERE ActivityID = '" & U_ActivityID.Replace("'", "''") & "';", Session("cnGlobal"))
                        v = True
                    End If
                    If CRTF2Text(strPJMemo) = "" Then
                        Z = True
                        CType(gridTESimple.Rows(e).FindControl("H" & C), TextBox) _
                            .Attributes.Add("style", "background-color: yellow !important; ")
                    End If
                Else
                    CType(gridTESimple.Rows(e).FindControl("H" & C), TextBox).BackColor = Nothing
                    CType(gridTESimple.Rows(e).FindControl("H" & C), TextBox).Attributes.Remove("style")
                    v = False
                End If

            End If
        End If

        ' Z is set only when the hours cell was highlighted, so True means this cell still lacks a
        ' memo.
        If Z Then
            Return True
        Else
            Return False
        End If


    End Function
    ''' <summary>
    ''' Does its checks only when the session enables custom validation; otherwise it returns False
    ''' at once.
    ''' </summary>
    Private Function fp_Customvalidation() As Boolean
        '' check each row and Column's if is not empty then text value in TextBox respective column > 0)
        Dim TextValue As String
        Dim AllowZeroHourEntry As Boolean
        Dim AllowNegativeEntry As Boolean
        Dim RSet As Boolean
        RSet = vbFalse
        Dim j As Integer
        Dim K As Integer
        If Session("UseCustomJSValidation") = True Then
            ' Both settings default to "0", so unless configured otherwise, zero and negative
            ' hours are rejected.
            AllowZeroHourEntry = gf_GetSettings(Session("cnGlobal"),
                  "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY",
                    "0")
            AllowNegativeEntry = gf_GetSettings(Session("cnGlobal"),
                  "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY",
                    "0")
            TextValue = ""

            For j = 0 To gridTESimple.Rows.Count - 1
                ' Rows without a project, or with a project but no activity, are skipped, so their
                ' cells keep any existing style.
                If CType(gridTESimple.Rows(j).FindControl("txtProjectID"), TextBox).Text <> "" Then
                    If CType(gridTESimple.Rows(j).FindControl("txtActivityID"), TextBox).Text = "" Then
                        Continue For
                    End If
                    ' K runs over the seven day columns H0 to H6.
                    For K = 0 To 6
                        TextValue = CType(gridTESimple.Rows(j).FindControl("H" & K), TextBox).Text
                        If TextValue <> "" Then
                            ' The text is converted to the global decimal form first; a result of
                            ' exactly "0" is flagged when zero hours are disallowed, and one like
                            ' "-2" when negatives are disallowed.
                            TextValue = gf_ConvertUSNumToGlobalDecimal(TextValue)
                            If AllowZeroHourEntry = False And TextValue = "0" Then
                                CType(gridTESimple.Rows(j).FindControl("H" & K), TextBox).Attributes.Add("style", "background-color: yellow !important; ")
                                RSet = vbTrue
                            ElseIf Not AllowNegativeEntry And CType(TextValue, Double) < 0 Then
                                CType(gridTESimple.Rows(j).FindControl("H" & K), TextBox).Attributes.Add("style", "background-color: yellow !important; ")
                                RSet = vbTrue
                            Else
                                ' Valid non-empty cells lose their highlight; empty cells are left
                                ' untouched.
                                CType(gridTESimple.Rows(j).FindControl("H" & K), TextBox).BackColor = Nothing
                                CType(gridTESimple.Rows(j).FindControl("H" & K), TextBox).Attributes.Remove("style")
                            End If
                        End If
                    Next
                End If
            Next
            ' RSet stays True once any cell was flagged, so one bad cell anywhere makes the
            ' function return True.
            If RSet = vbTrue Then
                Return True
            End If
        End If

        Return False
    End Function

#End Region

End Class
