' Loads the user-configurable captions for a project's fields and applies them to the project edit
' page's labels and checkboxes. fp_GetProjectCustomLabel first puts default captions into fifteen
' numbered Session keys and blanks seven field-type keys. It then reads the CustomLabel rows for
' the 'Project' table and overwrites those keys with any stored caption. After the read, it builds
' label and checkbox texts from those keys, plus captions for other entities that must already be
' in Session. fp_HideShowControls only toggles the clone link from a Session permission flag.
Imports System.Data.OleDb
Imports System.Math
Imports MeldaZa
Imports BQTimeLock2015Netx64
Imports System.Net.Mail
Imports System.Web.UI.WebControls

Partial Public Class Project_ProjectEdit
    Inherits BasePage

    ''' <summary>
    ''' Page controls declared in this partial class so the code below can set their text and state;
    ''' WithEvents allows Handles clauses on them.
    ''' </summary>
    Protected WithEvents lnkClone As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblProjSettelement As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lnklistClient As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblProject As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblProjCode As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblProjPhase As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblProjState As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblProjZip As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label12 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblProjDueDate As Global.System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Fills Session caption keys from defaults and the CustomLabel table, then writes those
    ''' captions into the page's labels and checkboxes, so it must run before anything that reads
    ''' these keys or expects the labelled text.
    ''' </summary>
    Private Sub fp_GetProjectCustomLabel()
        Dim myReaderProjFields As IDataReader = Nothing
        Dim stSQL As String = String.Empty

        ' Defaults go in before the query so that a key with no matching row, or with a null
        ' caption, still has a usable caption. They also survive if the query throws, because the
        ' label code after the Try still runs.
        Session("gs_Project_CusLabels_1") = "Custom 1"
        Session("gs_Project_CusLabels_2") = "Custom 2"
        Session("gs_Project_CusLabels_3") = "Custom 3"
        Session("gs_Project_CusLabels_4") = "Custom 4"
        Session("gs_Project_CusLabels_5") = "Custom 5"
        Session("gs_Project_CusLabels_6") = "Custom 6"
        Session("gs_Project_CusLabels_7") = "Custom 7"
        Session("gs_Project_CusLabels_8") = "State"
        Session("gs_Project_CusLabels_9") = "Zip"
        Session("gs_Project_CusLabels_10") = "Main Service Tax"
        Session("gs_Project_CusLabels_11") = "Main Expense Tax"
        Session("gs_Project_CusLabels_12") = "Code"
        Session("gs_Project_CusLabels_13") = "Phase"
        Session("gs_Project_CusLabels_14") = "Due Date"
        Session("gs_Project_CusLabels_15") = "PO Number"

        ' Type keys are reset to empty so a field type from an earlier load does not linger when
        ' the table has no row for that field.
        Session("ProjOther1Type") = ""
        Session("ProjOther2Type") = ""
        Session("ProjOther3Type") = ""
        Session("ProjOther4Type") = ""
        Session("ProjOther5Type") = ""
        Session("ProjOther6Type") = ""
        Session("ProjOther7Type") = ""

        ' A fixed query with no user input; it returns every custom label row for the Project
        ' table, in whatever order the database gives.
        stSQL = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType,UIType FROM CustomLabel WHERE cTableName = 'Project'"
        Try
            myReaderProjFields = mdlGDataAccess.gf_ExecuteReader(stSQL, Session("cnGlobal"))

            While myReaderProjFields.Read
                ' Upper-casing makes the match case-insensitive, so 'Other1' and 'OTHER1' both
                ' hit. Names that match no Case are skipped, and if two rows share a name, the row
                ' read last wins.
                Select Case CStr(myReaderProjFields.Item("cFieldName")).ToUpper
                    Case "OTHER1"
                        If (IsDBNull(myReaderProjFields.Item("cFieldCaption")) = False) Then
                            Session("gs_Project_CusLabels_1") = myReaderProjFields.Item("cFieldCaption")
                        End If
                        ' The & "" turns a DBNull type into an empty string instead of storing
                        ' DBNull. UIType goes to ViewState, so it travels with this page's
                        ' postbacks rather than with the whole user session.
                        Session("ProjOther1Type") = myReaderProjFields.Item("cFieldType") & ""
                        ViewState("UITypeOther1") = myReaderProjFields.Item("UIType") & ""

                    Case "OTHER2"
                        If (IsDBNull(myReaderProjFields.Item("cFieldCaption")) = False) Then
                            Session("gs_Project_CusLabels_2") = myReaderProjFields.Item("cFieldCaption")
                        End If
                        Session("ProjOther2Type") = myReaderProjFields.Item("cFieldType") & ""
                        ViewState("UITypeOther2") = myReaderProjFields.Item("UIType") & ""

                    Case "OTHER3"
                        If (IsDBNull(myReaderProjFields.Item("cFieldCaption")) = False) Then
                            Session("gs_Project_CusLabels_3") = myReaderProjFields.Item("cFieldCaption")
                        End If
                        Session("ProjOther3Type") = myReaderProjFields.Item("cFieldType") & ""
                        ViewState("UITypeOther3") = myReaderProjFields.Item("UIType") & ""

                    Case "OTHER4"
                        If (IsDBNull(myReaderProjFields.Item("cFieldCaption")) = False) Then
                            Session("gs_Project_CusLabels_4") = myReaderProjFields.Item("cFieldCaption")
                        End If
                        Session("ProjOther4Type") = myReaderProjFields.Item("cFieldType") & ""
                        ViewState("UITypeOther4") = myReaderProjFields.Item("UIType") & ""

                    Case "OTHER5"
                        If (IsDBNull(myReaderProjFields.Item("cFieldCaption")) = False) Then
                            Session("gs_Project_CusLabels_5") = myReaderProjFields.Item("cFieldCaption")
                        End If
                        Session("ProjOther5Type") = myReaderProjFields.Item("cFieldType") & ""
                        ViewState("UITypeOther5") = myReaderProjFields.Item("UIType") & ""

                    Case "OTHER6"
                        If (IsDBNull(myReaderProjFields.Item("cFieldCaption")) = False) Then
                            Session("gs_Project_CusLabels_6") = myReaderProjFields.Item("cFieldCaption")
                        End If
                        Session("ProjOther6Type") = myReaderProjFields.Item("cFieldType") & ""
                        ViewState("UITypeOther6") = myReaderProjFields.Item("UIType") & ""

                    Case "OTHER7"
                        If (IsDBNull(myReaderProjFields.Item("cFieldCaption")) = False) Then
                            Session("gs_Project_CusLabels_7") = myReaderProjFields.Item("cFieldCaption")
                        End If
                        Session("ProjOther7Type") = myReaderProjFields.Item("cFieldType") & ""
                        ViewState("UITypeOther7") = myReaderProjFields.Item("UIType") & ""

                    ' Rows from here on only replace captions; no field type or UI type is kept
                    ' for them.
                    Case "STATE LABEL"
                        If (IsDBNull(myReaderProjFields.Item("cFieldCaption")) = False) Then
                            Session("gs_Project_CusLabels_8") = myReaderProjFields.Item("cFieldCaption")
                        End If
                    Case "ZIP LABEL"
                        If (IsDBNull(myReaderProjFields.Item("cFieldCaption")) = False) Then
                            Session("gs_Project_CusLabels_9") = myReaderProjFields.Item("cFieldCaption")
                        End If
                    Case "MAIN SERVICE TAX (MST)"
                        If (IsDBNull(myReaderProjFields.Item("cFieldCaption")) = False) Then
                            Session("gs_Project_CusLabels_10") = myReaderProjFields.Item("cFieldCaption")
                        End If
                    Case "MAIN EXPENSE TAX (MET)"
                        If (IsDBNull(myReaderProjFields.Item("cFieldCaption")) = False) Then
                            Session("gs_Project_CusLabels_11") = myReaderProjFields.Item("cFieldCaption")
                        End If
                    Case "CODE"
                        If (IsDBNull(myReaderProjFields.Item("cFieldCaption")) = False) Then
                            Session("gs_Project_CusLabels_12") = myReaderProjFields.Item("cFieldCaption")
                        End If
                    Case "PHASE"
                        If (IsDBNull(myReaderProjFields.Item("cFieldCaption")) = False) Then
                            Session("gs_Project_CusLabels_13") = myReaderProjFields.Item("cFieldCaption")
                        End If
                    Case "DUE DATE"
                        If (IsDBNull(myReaderProjFields.Item("cFieldCaption")) = False) Then
                            Session("gs_Project_CusLabels_14") = myReaderProjFields.Item("cFieldCaption")
                        End If
                    Case "PO NUMBER"
                        If (IsDBNull(myReaderProjFields.Item("cFieldCaption")) = False) Then
                            Session("gs_Project_CusLabels_15") = myReaderProjFields.Item("cFieldCaption")
                        End If
                End Select
            End While
            ' Closing here frees the reader before the labels are built; the Finally call covers
            ' the path where an exception skipped this line.
            mdlGProc.gp_CloseReader(myReaderProjFields)

            ' gs_Project_CusLabels_0 is never set in this method, so these texts rely on it
            ' already being in Session; if it is empty, the text starts with a space, e.g. "
            ' Retainer Paid".
            Label71.Text = Session("gs_Project_CusLabels_0") & " Retainer Paid"
            Label64.Text = Session("gs_Project_CusLabels_0") & " Retainer Avail"
            chkUseEmpfromBudg.Text = "Budgeted " & Session("gs_Employee_CusLabels_0") & " Only"
            chkUse_ACfromBudgetOnly.Text = "Budgeted " & Session("Activity_CustomLabel") & " Only"
            chkUse_ECfromBudgetOnly.Text = "Budgeted " & Session("EC_CustomLabel") & " Only"

            cmdAddNewClient.ToolTip = "Add a New " & Session("Client_CustomLabel")
            lnklistClient.Text = "List " & Session("Client_CustomLabel")

            ' These three assignments replace the texts set just above, so the shown text is built
            ' from Budget_CustomLabel; with "Budget" the activity box reads "Budgeted Activity
            ' Only".
            chkUse_ACfromBudgetOnly.Text = Session("Budget_CustomLabel") & "ed Activity Only"
            chkUse_ECfromBudgetOnly.Text = Session("Budget_CustomLabel") & "ed Expenses Only"
            chkUseEmpfromBudg.Text = Session("Budget_CustomLabel") & "ed " & Session("gs_Employee_CusLabels_0") & " Only"

        Catch ex As Exception
            ' Errors go to the shared handler and are not rethrown, so the label code after the
            ' Try still runs with the defaults or whatever captions were read before the failure.
            mdlGProc.gp_ExceptionHandler(ex, False, "")
        Finally
            mdlGProc.gp_CloseReader(myReaderProjFields)
            stSQL = Nothing
        End Try

        ' The ID, code and phase labels change only when their captions are non-empty; otherwise
        ' the markup's text remains. The code label joins both captions, e.g. "Project" and "Code"
        ' give "Project Code:".
        If Session("gs_Project_CusLabels_0") <> "" Then lblProject.Text = CType(Session("gs_Project_CusLabels_0") & " ID:", String)
        If (Session("gs_Project_CusLabels_12") <> "") And (Session("gs_Project_CusLabels_0") <> "") Then lblProjCode.Text = CType(Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_12") & ":", String)
        If (Session("gs_Project_CusLabels_13") <> "") And (Session("gs_Project_CusLabels_0") <> "") Then lblProjPhase.Text = CType(Session("gs_Project_CusLabels_13") & ":", String)
        If Trim(Session("gs_Project_CusLabels_9")) <> "" Then lblProjZip.Text = CType(Session("gs_Project_CusLabels_9") & ":", String)
        If Session("gs_Project_CusLabels_8") <> "" Then lblProjState.Text = CType(Session("gs_Project_CusLabels_8") & ":", String)

        ' Set after the Try, this replaces the "List ..." text assigned inside it, so the link
        ' reads e.g. "Client List...".
        lnklistClient.Text = CType(Session("Client_CustomLabel") & " List...", String)

        ' Unconditional, unlike the labels above, so an empty project caption gives "  Settlement
        ' %: " with leading spaces.
        lblProjSettelement.Text = CType(Session("gs_Project_CusLabels_0") & "  Settlement %: ", String)

        chkProjectIsPhase.Text = CType("Set this " & Session("gs_Project_CusLabels_0") & " as Phase of:", String)

        Label77.Text = CType("% of Total " & Session("gs_Project_CusLabels_0") & ":", String)
        chkProjectMemo.Text = CType("Use " & Session("gs_Project_CusLabels_0") & " Memo on Invoices", String)

        ' The & "" makes a missing value an empty string before Trim, so a blank or
        ' whitespace-only caption leaves the markup's label text; a caption "Region" gives
        ' "Region:".
        If Trim(CType(Session("gs_Project_CusLabels_1") & "", String)) <> "" Then lblProjOther1.Text = CType(Session("gs_Project_CusLabels_1") & ":", String)
        If Trim(CType(Session("gs_Project_CusLabels_2") & "", String)) <> "" Then lblProjOther2.Text = CType(Session("gs_Project_CusLabels_2") & ":", String)
        If Trim(CType(Session("gs_Project_CusLabels_3") & "", String)) <> "" Then lblProjOther3.Text = CType(Session("gs_Project_CusLabels_3") & ":", String)
        If Trim(CType(Session("gs_Project_CusLabels_4") & "", String)) <> "" Then lblProjOther4.Text = CType(Session("gs_Project_CusLabels_4") & ":", String)
        If Trim(CType(Session("gs_Project_CusLabels_5") & "", String)) <> "" Then lblProjOther5.Text = CType(Session("gs_Project_CusLabels_5") & ":", String)
        If Trim(CType(Session("gs_Project_CusLabels_6") & "", String)) <> "" Then lblProjOther6.Text = CType(Session("gs_Project_CusLabels_6") & ":", String)
        If Trim(CType(Session("gs_Project_CusLabels_7") & "", String)) <> "" Then lblProjOther7.Text = CType(Session("gs_Project_CusLabels_7") & ":", String)
        If Trim(CType(Session("gs_Project_CusLabels_10") & "", String)) <> "" Then lblProjMST.Text = CType(Session("gs_Project_CusLabels_10") & ":", String)
        If Trim(CType(Session("gs_Project_CusLabels_11") & "", String)) <> "" Then lblProjMET.Text = CType(Session("gs_Project_CusLabels_11") & ":", String)
        If Trim(CType(Session("gs_Project_CusLabels_14") & "", String)) <> "" Then lblProjDueDate.Text = CType(Session("gs_Project_CusLabels_14") & ":", String)
        ' This sets the phase label again, needing only the phase caption, so a phase caption
        ' shows even when gs_Project_CusLabels_0 is empty.
        If Trim(CType(Session("gs_Project_CusLabels_13") & "", String)) <> "" Then lblProjPhase.Text = CType(Session("gs_Project_CusLabels_13") & ":", String)
        ' Label12 carries the PO Number caption (key 15).
        If Trim(CType(Session("gs_Project_CusLabels_15") & "", String)) <> "" Then Label12.Text = CType(Session("gs_Project_CusLabels_15") & ":", String)

    End Sub

    ''' <summary>
    ''' Enabled takes the Session flag through implicit Boolean conversion; a missing flag (Nothing)
    ''' converts to False, which disables the clone link.
    ''' </summary>
    Private Sub fp_HideShowControls()
        lnkClone.Enabled = Session("AllowAddNew_Proj")
    End Sub

End Class
