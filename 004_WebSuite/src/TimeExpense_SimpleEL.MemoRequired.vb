' Validates cells of an expense grid. For one row and column, it decides whether a memo is
' required but missing. Separately, it checks an entry date against per-user day limits held in
' session. The memo check reads the row's project and expense IDs from grid textboxes, compares
' the row with its stored copy in dtNew, and reads flags from the Project and Expense tables
' through gf_ExecuteQueryScalar on the session connection. Cells lacking a memo get their H and A
' textboxes highlighted yellow; cells that pass have that styling removed.
Imports BQTimeLock2015Netx64.BQ
Imports System.Data.OleDb
Imports MeldaZa
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing

Partial Public Class TimeExpense_SimpleEL
    Inherits BasePage


#Region "Expense Management"

    ''' <summary>
    ''' Returns True when the cell has an amount but no memo, neither in the grid nor in the linked
    ''' Expense record, and the row's project has ELMemoRequired set. Rows at or beyond
    ''' dtNew.Rows.Count count as new. Earlier rows are matched to dtNew by index, so grid rows and
    ''' dtNew rows must stay in the same order. pUnsavedCopiedExpenseEntry forces the check even
    ''' when nothing changed.
    ''' </summary>
    Private Function fp_IsMemoRequired(pRowNumber As Integer, pColumnNumber As Integer, pUnsavedCopiedExpenseEntry As Boolean) As Boolean

        Dim strInputAmount As String


        Dim intRowNumber As Integer = pRowNumber
        Dim intColumnNumber As Integer = pColumnNumber

        Dim blnOkToUpdate As Boolean = False

        Dim strCurrentlyDisplayedProject As String = ""
        Dim strProjectID As String

        Dim strProjectRequiresMemoRelationships As String

        Dim strExpID As String = ""

        Dim strOrigProjectID As String
        Dim strOrigExpID As String
        Dim strOrigExpNotes As String

        'Initialize variables
        strOrigProjectID = ""
        strOrigExpID = ""
        strOrigExpNotes = ""


        strProjectRequiresMemoRelationships = "0"

        ' Both IDs come from the grid as currently edited, not from dtNew.
        strProjectID = CType(gridELSimple.Rows(intRowNumber).FindControl("txtProjectID"), TextBox).Text
        strExpID = CType(gridELSimple.Rows(intRowNumber).FindControl("txtExpID"), TextBox).Text

        ' Example: with three saved rows in dtNew, row index 3 gives 3 > 2 and is treated as
        ' unsaved.
        If intRowNumber > dtNew.Rows.Count - 1 Then

            'not a saved expense entry

            strOrigProjectID = ""
            strOrigExpID = ""
            strOrigExpNotes = ""
        Else
            'saved expense entry. Look for original record data in table

            strOrigProjectID = dtNew.Rows(intRowNumber).Item("ProjectID") & ""
            strOrigExpID = dtNew.Rows(intRowNumber).Item("ExpID") & ""


            'Modification [11/21/06] CR# 4475
            strOrigExpNotes = dtNew.Rows(intRowNumber)("ELDescription") & ""


        End If

        'Modification [11/21/06] CR# 4475

        Dim blnExpNotesReqCheckDone As Boolean
        blnExpNotesReqCheckDone = False


        Dim strCheckELMemo As String = ""

        ' strCurrentlyDisplayedProject is a local reset to "" on every call, so the project lookup
        ' runs whenever the row has a project ID.
        If strProjectID <> "" And strProjectID <> strCurrentlyDisplayedProject Then
            'get project requires memo field
            strProjectRequiresMemoRelationships = gf_ExecuteQueryScalar("SELECT ELMemoRequired FROM Project WHERE ProjectID = '" & strProjectID.Replace("'", "''") & "';", Session("cnGlobal"))

            'save away the ID of the row currently displayed
            strCurrentlyDisplayedProject = strProjectID

        End If

        ' With no project ID the flag stays "0", CBool gives False, and the cell is never marked.
        If CBool(strProjectRequiresMemoRelationships) = False Then
            'do not do any processing beyond this point
            Return False

        End If

        Dim strColumnMemo As String = ""
        Dim strNotesBill As String = ""

        ' Grid textboxes are named by prefix plus column number. For example, column 2 in amount
        ' mode reads "ELMemo2" and "A2".
        strNotesBill = CType(gridELSimple.Rows(intRowNumber).FindControl("ELMemo" & intColumnNumber), TextBox).Text.Trim

        If optUnits.Checked = True Then
            strColumnMemo = "H"
        ElseIf optAmount.Checked = True Then
            strColumnMemo = "A"
        End If

        strInputAmount = ""

        strInputAmount = CType(gridELSimple.Rows(intRowNumber).FindControl(strColumnMemo & intColumnNumber), TextBox).Text

        ' For new rows the check runs when the copy flag is set, or when an amount was entered
        ' with a blank memo.
        If intRowNumber > dtNew.Rows.Count - 1 Then

            'not a saved expense entry
            If pUnsavedCopiedExpenseEntry = True Or (strProjectRequiresMemoRelationships <> "0" And strNotesBill = "" And strInputAmount <> "") Then

                ' The flag starts False on each call, so the Exp_Memo lookup runs at most once per
                ' call.
                If blnExpNotesReqCheckDone = False Then

                    'Modification [11/21/06] CR# 4475

                    strCheckELMemo = gf_ExecuteQueryScalar("SELECT Exp_Memo FROM Expense WHERE ExpID = '" & strExpID.Replace("'", "''") & "';", Session("cnGlobal"))
                    blnExpNotesReqCheckDone = True
                End If

                ' The stored memo is converted from RTF to plain text before the emptiness test.
                ' Only an empty result flags the cell, and then both the H and A boxes are
                ' highlighted, whichever mode is active.
                If CRTF2Text(strCheckELMemo) = "" Then
                    ' ERROR

                    blnOkToUpdate = True

                    CType(gridELSimple.Rows(intRowNumber).FindControl("H" & intColumnNumber), TextBox).Attributes.Add("style", "background-color: yellow !important; ")
                    CType(gridELSimple.Rows(intRowNumber).FindControl("A" & intColumnNumber), TextBox).Attributes.Add("style", "background-color: yellow !important; ")

                End If
            Else
                ' Clearing both the style attribute and BackColor removes a highlight left by an
                ' earlier call.
                CType(gridELSimple.Rows(intRowNumber).FindControl("H" & intColumnNumber), TextBox).Attributes.Remove("style")
                CType(gridELSimple.Rows(intRowNumber).FindControl("A" & intColumnNumber), TextBox).Attributes.Remove("style")
                CType(gridELSimple.Rows(intRowNumber).FindControl("H" & intColumnNumber), TextBox).BackColor = Color.Empty
                CType(gridELSimple.Rows(intRowNumber).FindControl("A" & intColumnNumber), TextBox).BackColor = Color.Empty

                'Modification [11/21/06] CR# 4475
                blnExpNotesReqCheckDone = Nothing

            End If

        ElseIf pUnsavedCopiedExpenseEntry = True Or strOrigProjectID <> strProjectID Or strInputAmount <> dtNew.Rows(intRowNumber).Item(strColumnMemo & intColumnNumber) & "" Or strNotesBill <> dtNew.Rows(intRowNumber).Item("ELMemo" & intColumnNumber) & "" Then

            'must compare with original data, not the latest displayed data
            If (strProjectRequiresMemoRelationships <> "0" And strNotesBill = "" And strInputAmount <> "" And dtNew.Rows(intRowNumber).Item("ELBilled" & intColumnNumber) & "" <> "P") Then

                ' Saved rows get here only if the copy flag is set, the project changed, or the
                ' amount or memo differs from dtNew. A saved row with none of these changes keeps
                ' its styling and yields False. A column whose ELBilled value is "P" is never
                ' flagged.
                If blnExpNotesReqCheckDone = False Then

                    'Modification [11/21/06] CR# 4475

                    strCheckELMemo = gf_ExecuteQueryScalar("SELECT Exp_Memo FROM Expense WHERE ExpID = '" & strExpID.Replace("'", "''") & "';", Session("cnGlobal"))
                    blnExpNotesReqCheckDone = True
                End If

                ' Same plain-text test as for new rows.
                If CRTF2Text(strCheckELMemo) = "" Then
                    ' ERROR

                    blnOkToUpdate = True

                    CType(gridELSimple.Rows(intRowNumber).FindControl("H" & intColumnNumber), TextBox).Attributes.Add("style", "background-color: yellow !important; ")
                    CType(gridELSimple.Rows(intRowNumber).FindControl("A" & intColumnNumber), TextBox).Attributes.Add("style", "background-color: yellow !important; ")

                End If
            Else
                CType(gridELSimple.Rows(intRowNumber).FindControl("H" & intColumnNumber), TextBox).Attributes.Remove("style")
                CType(gridELSimple.Rows(intRowNumber).FindControl("A" & intColumnNumber), TextBox).Attributes.Remove("style")
                CType(gridELSimple.Rows(intRowNumber).FindControl("H" & intColumnNumber), TextBox).BackColor = Color.Empty
                CType(gridELSimple.Rows(intRowNumber).FindControl("A" & intColumnNumber), TextBox).BackColor = Color.Empty

                'Modification [11/21/06] CR# 4475
                blnExpNotesReqCheckDone = Nothing

            End If
        End If
        ' blnOkToUpdate being True here means a required memo is missing.
        If blnOkToUpdate = True Then
            Return True
        Else
            Return False
        End If
    End Function
    '----------------------------------------------------------------
    'Description:   Check that the expense entry date is within the
    '               historical and advance limits of the user's
    '               security settings.
    'Parameters:    
    '               pELEntrydate - Query date
    'Return:        False if the date is outside the allowed limits
    'Created Date:  2007/08/17
    '----------------------------------------------------------------
    Private Function ff_AdjustDateBeyondSystemSettings(pELEntrydate As String) As Boolean
        Dim pstrErrorMessage As String = ""
        ' DateDiff counts days from the entry date to today, so past entries give a positive
        ' value. For example, an entry 10 days ago gives 10. CDate throws if pELEntrydate cannot
        ' be read as a date.
        Dim intDayDiff As Integer = DateDiff(DateInterval.Day, CDate(pELEntrydate), CDate(Now.ToShortDateString))
        Dim intEntryAdvanceTimeLimit As Integer
        Dim intEntryHistoricalTimeLimit As Integer

        ' When this session flag is True, the limits are skipped and the function returns True.
        If Session("giELAdjustDateBeyondSystemSettings") = False Then
            intEntryHistoricalTimeLimit = Session("DATE_ENT_OLDER_EXP")
            intEntryAdvanceTimeLimit = Session("DATE_ENT_GREATER_EXP")
            Dim strMsg As String

            Select Case intDayDiff
                Case 0
                    'same day: nothing to check
                Case Is > 0

                    ' Example: a historical limit of 7 and an entry 10 days old gives 10 > 7, so
                    ' the result is False. A difference equal to the limit is accepted.
                    If intDayDiff > intEntryHistoricalTimeLimit Then
                        strMsg = "Your security settings restrict you from recording a expense entry "
                        strMsg = strMsg & "that is more than " & intEntryHistoricalTimeLimit & " days old."
                        pstrErrorMessage = strMsg
                        Return False
                    End If
                Case Is < 0
                    ' Example: an entry 3 days ahead gives -3. Negating it yields 3, which is
                    ' compared with the advance limit.
                    If -intDayDiff > intEntryAdvanceTimeLimit Then
                        strMsg = "Your security settings restrict you from recording a expense entry "
                        strMsg = strMsg & "that is more than " & intEntryAdvanceTimeLimit & " days in advance."
                        pstrErrorMessage = strMsg
                        Return False
                    End If

            End Select


        End If
        Return True
    End Function

    ''' <summary>
    ''' In fp_IsMemoRequired, optUnits selects the H textboxes and optAmount selects the A
    ''' textboxes.
    ''' </summary>
    Protected WithEvents optUnits As System.Web.UI.WebControls.RadioButton
    Protected WithEvents optAmount As System.Web.UI.WebControls.RadioButton
    ''' <summary>
    ''' Each grid row holds txtProjectID, txtExpID and per-column H, A and ELMemo textboxes, located
    ''' by FindControl.
    ''' </summary>
    Protected WithEvents gridELSimple As System.Web.UI.WebControls.GridView
#End Region

End Class
