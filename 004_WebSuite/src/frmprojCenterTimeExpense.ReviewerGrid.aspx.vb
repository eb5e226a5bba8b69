#Region " Imports "
Imports System
Imports System.Collections
Imports System.Data
Imports System.Math
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Security
Imports System.Data.OleDb

Imports BQTimeLock2015Netx64

#End Region

Partial Class ProjectCenter_frmprojCenterTimeExpense
    Inherits BasePage

    ''' <summary>
    ''' Kept in the page's view state, so each user's page holds its own sort direction.
    ''' </summary>
    Private Property fb_Toggle As Boolean
        Get
            Return CBool(ViewState("fb_Toggle"))
        End Get
        Set(ByVal value As Boolean)
            ViewState("fb_Toggle") = value
        End Set
    End Property

    ''' <summary>
    ''' Loads this user's expense-function rights into Session and ViewState from security area 10.
    ''' </summary>
    Private Function fp_GetExpenseLogUserSecurity(ByVal UID As String) As Boolean
        'Get the security settings for the Employee expense functions
        Dim SecString As String  ' Holds the section of the security settings read from the database
        Dim iCount As Short
        Dim iCountY As Short
        Dim SecVect(41) As Byte

        'default is to give the user full access
        Session("giAllowToUseELPC") = True                      '1
        Session("giELAllowUpdatePC") = True         '2
        Session("giELAllowDeletePC") = True            '3
        Session("giELReadAllEmpData") = True         '5
        Session("giELAccesTopEvalPC") = True           '13
        Session("giELAllowPrintPC") = True               '18
        Session("giELAccesBillColPC") = True             ' 8
        Session("giELAllowRembPC") = True                  '10
        Session("giELAllowMarkPaidPC") = True          '11
        Session("giELAllowPostPC") = True            '7
        Session("giELAllowMemoPC") = True            '17
        Session("gi_ELAllowBilledEditPC") = True    '15
        Session("gi_ELAllowPostedEditPC") = True    '7/16/09 for 4457 - Provide Security option for allowing user to edit posted records of expenselog
        Session("giELAllowAddNewPC") = True                'TT#2118 - Provide Security option for allow users to add new expense entry
        Session("giELAllowAdjustDatePC") = False
        Session("giELPostWhenEmpIsMgrPC") = False
        Session("gi_ELAllowDescriptionEditPC") = True               '20-May-10 - Change expense entries on the approval center
        Session("gi_ELAllow_RUD_EmpMNGR") = True                    'TT#1781 - Allow users to review their Own time and Expense entries - 01 May 2013
        Session("gi_ELAllowApproveOwnTime") = True                    'TT#1781 - Allow users to review their Own time and Expense entries - 01 May 2013
        Session("ELAllowReadPC") = True
        ViewState("gi_ELShowClassification") = True
        ViewState("gi_ELShowMarkupPC") = True               'TT#1176
        ViewState("gi_ELShowChargeAmountPC") = True            'TT#1176
        'TT#1576 - Hide dollar value on bill.
        ViewState("gi_ELShowCostPC") = True
        ViewState("gi_ELShowCostAmount") = True
        ViewState("gi_ELAllowAccessToOtherFields") = New String() {"True", "True", "True", "True", "True", "True"}
        ' The comparison is not case-sensitive, and this user keeps every default above.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
        Else ' Load the security settings for this user
            ' Every entry starts at 1 (allowed), so fields missing from the stored string grant
            ' access.
            For iCount = 0 To SecVect.Length - 1
                SecVect(iCount) = CByte("1")
            Next
            SecString = mdlGProc.gf_GetSecuritySettings(10, UID, Session("cnGlobal"), True, False)
            ' look for double || in string the replace after it has been edited by getsecuritysettings
            SecString = SecString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            If Left(SecString, 1) = "|" Then SecString = Mid(SecString, 2, SecString.Length - 2)
            ' Step 2 reads one character per field and skips each "|" separator, so this only
            ' holds for single-character values. iCountY counts fields, so SecVect(n) is the n-th
            ' field.
            For iCount = 0 To Len(Trim(SecString)) - 1 Step 2
                Try
                    SecVect(iCountY) = CByte("1")
                Catch ex As Exception
                End Try
                Try
                    ' A character that is not a number makes CByte fail, and that entry keeps its
                    ' 1. Entries past index 41 are dropped by the same Try.
                    SecVect(iCountY) = CByte(SecString.Substring(iCount, 1))
                Catch ex As Exception
                End Try
                iCountY = iCountY + 1
            Next
            ' With security off, every default above stays as set.
            If Session("gb_SecurityOn") = True Then
                ' We need to test if the user has access to this function
                ' Now start assigning the byte defaults starting with the first
                ' value read in from the database
                ' 4 = Allow to read all Employee Expense Data?
                ' 5 = Allow Posting when employee is manager?  
                ' 6 = Allow to access to authorization(posting) functions?
                ' 7 = Is the user able to assign a bill color to this employees time entries?
                ' 9 = Is the user able to set reimbursements?
                ' 10 = Is the user able to set expenses to paid?
                ' 12 = Access to top batch evaluation?
                ' 13 = Allow to adjust the date on the expense?
                ' 14 = Allow to edit billed expense?
                ' 15 = Allow to edit posted expense?
                ' 16 = Allow to edit memo?
                ' 17 = Allow To Print The Expense Report
                ' 18 = gi_ELAllowDescriptionEditPC
                ' 19 = gi_ELAllow_RUD_EmpMNGR
                ' 21 = gi_ELAllowApproveOwnTime

                If SecVect(0) = 0 Then Session("giAllowToUseELPC") = False
                If SecVect(1) = 0 Then Session("giELAllowUpdatePC") = False
                If SecVect(2) = 0 Then Session("giELAllowDeletePC") = False
                If SecVect(3) = 0 Then Session("giELAllowAddNewPC") = False
                If SecVect(4) = 0 Then Session("giELReadAllEmpData") = False
                If SecVect(5) = 0 Then Session("giELPostWhenEmpIsMgrPC") = False
                If SecVect(6) = 0 Then Session("giELAllowPostPC") = False
                If SecVect(7) = 0 Then Session("giELAccesBillColPC") = False
                If SecVect(9) = 0 Then Session("giELAllowRembPC") = False
                If SecVect(10) = 0 Then Session("giELAllowMarkPaidPC") = False
                If SecVect(12) = 0 Then Session("giELAccesTopEvalPC") = False
                ' Adjust-date is the only right set both ways here, so it matches index 13
                ' whenever security is on.
                If SecVect(13) = 0 Then Session("giELAllowAdjustDatePC") = False Else Session("giELAllowAdjustDatePC") = True
                If SecVect(14) = 0 Then Session("gi_ELAllowBilledEditPC") = False
                If SecVect(15) = 0 Then Session("gi_ELAllowPostedEditPC") = False
                If SecVect(16) = 0 Then Session("giELAllowMemoPC") = False
                If SecVect(17) = 0 Then Session("giELAllowPrintPC") = False
                If SecVect(18) = 0 Then Session("gi_ELAllowDescriptionEditPC") = False
                If SecVect(19) = 0 Then Session("gi_ELAllow_RUD_EmpMNGR") = False
                If SecVect(21) = 0 Then Session("gi_ELAllowApproveOwnTime") = False
                If SecVect(23) = 0 Then ViewState("gi_ELShowMarkupPC") = False
                If SecVect(24) = 0 Then ViewState("gi_ELShowChargeAmountPC") = False
                If SecVect(25) = 0 Then
                    ViewState("gi_ELShowCostAmount") = False
                End If
                If SecVect(26) = 0 Then
                    ViewState("gi_ELShowCostPC") = False
                End If
                If SecVect(27) = 0 Then ViewState("gi_ELShowClassification") = False
                ' The ViewState value is a String array, so this changes one element in place.
                ' Indexes 28-30 and 39-41 map to elements 0-5.
                If SecVect(28) = 0 Then ViewState("gi_ELAllowAccessToOtherFields")(0) = "False"
                If SecVect(29) = 0 Then ViewState("gi_ELAllowAccessToOtherFields")(1) = "False"
                If SecVect(30) = 0 Then ViewState("gi_ELAllowAccessToOtherFields")(2) = "False"
                If SecVect(39) = 0 Then ViewState("gi_ELAllowAccessToOtherFields")(3) = "False"
                If SecVect(40) = 0 Then ViewState("gi_ELAllowAccessToOtherFields")(4) = "False"
                If SecVect(41) = 0 Then ViewState("gi_ELAllowAccessToOtherFields")(5) = "False"
                ' Expense reading needs both the page right and the main expense right.
                If Session("giAllowToUseELPC") = False Or Session("MainSecurity_EL") = False Then Session("ELAllowReadPC") = False
            End If
        End If
    End Function

    ''' <summary>
    ''' PageNumber is zero-based. Passing lb_AllRows forces a full re-read so the totals and the row
    ''' count are recalculated.
    ''' </summary>
    Public Sub fp_PopulateTEReviewerGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal lb_AllRows As Boolean = False)
        ' Declare a new Dataview object. 
        Dim dv As DataView
        Dim SqlQuery As String = String.Empty
        Dim iCount As Integer
        Try
            If PageNumber = 0 Then
                Me.grdReviewer.CurrentPageIndex = 0
            Else
                Me.grdReviewer.CurrentPageIndex = PageNumber
            End If     'Show current selected items index - 12 Aug 2013      
            ' A non-numeric value here throws, and the outer Catch leaves the grid as it was.
            Me.grdReviewer.PageSize = CInt(Me.ddRows.SelectedValue)

            If Session("TEAllowReadPC") = True And _
                Session("ELAllowReadPC") = True Then
                Me.Chck_ShowTEntryOnly.Enabled = True
                Me.Chck_ShowExpenseEntryOnly.Enabled = True
            ElseIf Session("TEAllowReadPC") = False Then
                Me.Chck_ShowTEntryOnly.Enabled = False
                Me.Chck_ShowExpenseEntryOnly.Enabled = True
            ElseIf Session("ELAllowReadPC") = False Then
                Me.Chck_ShowTEntryOnly.Enabled = True
                Me.Chck_ShowExpenseEntryOnly.Enabled = False
            End If

            'Get the query based on user's security
            'TT#382 - Allow User to see Other Fields in Other tab based on the user's security OR  Allow User to see Cost Amount/Cost/Vendor on based on the user's security - Aug 18, 2011
            If Session("TEAllowReadPC") = True And Session("ELAllowReadPC") = True Then
                If Me.Chck_ShowTEntryOnly.Checked = True And _
                   Me.Chck_ShowExpenseEntryOnly.Checked = False Then
                    'Get only Time Query
                    SqlQuery = ff_getTEQuery()
                ElseIf Me.Chck_ShowExpenseEntryOnly.Checked = True And _
                       Me.Chck_ShowTEntryOnly.Checked = False Then
                    'Get only Expense Qeury
                    SqlQuery = ff_getELQuery()
                Else
                    'Get combined query
                    SqlQuery = ff_getTEQuery() & " UNION ALL " & ff_getELQuery()
                End If
            ElseIf Session("TEAllowReadPC") = False Then
                ' If the user cannot read time but ticks time-only, or cannot read expenses either,
                ' the query stays empty and the grid is not rebound.
                If Me.Chck_ShowTEntryOnly.Checked = False And Session("ELAllowReadPC") = True Then
                    'Get only Expense Qeury
                    SqlQuery = ff_getELQuery()
                End If
            ElseIf Session("ELAllowReadPC") = False Then
                If Me.Chck_ShowExpenseEntryOnly.Checked = False Then
                    'Get only Time Query
                    SqlQuery = ff_getTEQuery()
                End If
            End If

            'Check if the SqlQuery is other then empty then bind grid
            If SqlQuery = String.Empty Then Exit Sub

            ' The full result is read on first load or on request so the totals and the row count
            ' cover every row. Later postbacks fetch only the requested page and reuse the totals
            ' in ViewState and the count in Session.
            If lb_AllRows Or Me.Page.IsPostBack = False Then
                'clear the data table so that all rows are got - 15 Nov 2011
                f_DT = Nothing
                Me.f_DT = mdlGDataAccess.gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), SqlQuery, True)
                fp_calculateTotals(f_DT)
                iCount = Me.f_DT.Rows.Count
                If Not IsNothing(iCount) Or iCount < 1 Then ' get the number of rows in the dataset
                    Session("VirtualItemCountPC") = iCount
                Else
                    Session("VirtualItemCountPC") = 1 'Change this to stop null error to convert to integer - 15 Nov 2011
                End If
                ' This second call returns only the current page. The grid gets the page count
                ' from VirtualItemCount rather than from these rows.
                Me.f_DT = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), SqlQuery, PageNumber, Me.ddRows.SelectedValue, fs_MaxRecords, False)
            Else
                'clear the data table so that only paged rows are got
                f_DT = Nothing
                Me.f_DT = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), SqlQuery, PageNumber, Me.ddRows.SelectedValue, fs_MaxRecords, False)
            End If
            grdReviewer.VirtualItemCount = IIf(Session("VirtualItemCountPC") Is Nothing, 1, Session("VirtualItemCountPC")) 'TT#1768 - Issue of Unable to locate the Record based on String pass to the Applicaiton

            dv = Nothing

            dv = f_DT.DefaultView
            ' Add a Sort expression based on the date field.
            dv.Sort = "dDate DESC "
            If fs_sortField <> "" Then
                dv.Sort = ""
                If fb_Toggle Then
                    dv.Sort = fs_sortField & " DESC "
                Else
                    dv.Sort = fs_sortField & " ASC "
                End If
                ' The direction flips on every bind that has a sort field, so two binds in a row
                ' sort the opposite ways.
                fb_Toggle = Not fb_Toggle
            End If

            grdReviewer.DataSource = Nothing
            f_DT = Nothing
            ' ToTable copies the rows in view order, so row i of f_DT lines up with grid item i;
            ' the icon binders below read f_DT by the same index and depend on this.
            f_DT = dv.ToTable
            grdReviewer.DataSource = f_DT
            grdReviewer.DataBind()
            ' The icons are set after DataBind because they look up controls in the bound items.
            ' The totals go last because they use the final PageCount.
            fp_BindSubmitImages()
            fp_BindTypeImages()   'Add  images based on type - TT 382
            fp_Bind_VendorBillImage() 'TT#565-Shift vendor bill link to be beside the paperclip attach link
            fp_Bind_LinkFileImage()
            fp_AssignTotals(grdReviewer.PageCount, grdReviewer.CurrentPageIndex)

            
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    Private Sub fp_AssignTotals(ByVal pPageCount As Integer, ByVal pCurrentPageIndex As Integer)
        Try
            ' Variable to hold the contol
            Dim lControl As Label

            ' Controls(0) is the grid's table. Its last row is the bottom pager, so Count - 2 is
            ' the footer that holds the total labels.
            lControl = CType(grdReviewer.Controls(0).Controls(grdReviewer.Controls(0).Controls.Count - 2).FindControl("lblTotHrs"), Label)
            If Not IsNothing(lControl) Then
                lControl.Text = "Hrs.=" & ViewState("dblsumHrs")
            End If
            ' Totals are visible only on the last page. If the label is not found, Visible throws
            ' and the Catch skips every label after it.
            If pPageCount - 1 = pCurrentPageIndex Then
                lControl.Visible = True
            Else
                lControl.Visible = False
            End If
            lControl = CType(grdReviewer.Controls(0).Controls(grdReviewer.Controls(0).Controls.Count - 2).FindControl("LblTotUnits"), Label)
            If Not IsNothing(lControl) Then lControl.Text = "Units=" + FormatNumber(ViewState("dblsumUnits"), gs_DecimalPlacesForUnits)
            If pPageCount - 1 = pCurrentPageIndex Then
                lControl.Visible = True
            Else
                lControl.Visible = False
            End If

            lControl = CType(grdReviewer.Controls(0).Controls(grdReviewer.Controls(0).Controls.Count - 2).FindControl("LblTotCostAmount"), Label)
            If Not IsNothing(lControl) Then lControl.Text = FormatCurrency(ViewState("dblsumCostAmount"), gs_DecimalPlacesForAmounts)
            If pPageCount - 1 = pCurrentPageIndex Then
                lControl.Visible = True
            Else
                lControl.Visible = False
            End If
            lControl = CType(grdReviewer.Controls(0).Controls(grdReviewer.Controls(0).Controls.Count - 2).FindControl("LblTotChrgAmount"), Label)
            If Not IsNothing(lControl) Then lControl.Text = FormatCurrency(ViewState("dblsumChargeAmount"), gs_DecimalPlacesForAmounts)
            If pPageCount - 1 = pCurrentPageIndex Then
                lControl.Visible = True
            Else
                lControl.Visible = False
            End If


            lControl = CType(grdReviewer.Controls(0).Controls(grdReviewer.Controls(0).Controls.Count - 2).FindControl("LblTotFooter"), Label)
            If pPageCount - 1 = pCurrentPageIndex Then
                lControl.Visible = True
            Else
                lControl.Visible = False
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Stores the sums in ViewState so page changes can show totals without reading all rows again.
    ''' </summary>
    Private Sub fp_calculateTotals(ByVal dt As DataTable)
        'dblsumHrs, dblsumUnits, dblsumCostAmount, dblsumChargeAmount
        Dim dblsumChargeAmount As Double
        Dim dblsumCostAmount As Double
        Dim dblsumHrs As Double
        Dim dblsumUnits As Double
        Dim row As Object

        For Each row In dt.Rows
            ' Columns are read by position, so these indexes must follow the column order of the
            ' queries. For example, Time rows of 2.5 and 1.5 plus an Expense row of 3 give Hrs 4
            ' and Units 3. Other types add only to the amounts.
            dblsumChargeAmount = dblsumChargeAmount + row(29)
            dblsumCostAmount = dblsumCostAmount + row(36)
            If row(0) = "Time" Then
                dblsumHrs = dblsumHrs + row(5)
            Else
                If row(0) = "Expense" Then
                    dblsumUnits = dblsumUnits + row(5)
                End If
            End If
        Next

        ViewState("dblsumHrs") = dblsumHrs
        ViewState("dblsumUnits") = dblsumUnits
        ViewState("dblsumCostAmount") = dblsumCostAmount
        ViewState("dblsumChargeAmount") = dblsumChargeAmount

    End Sub

    Sub fp_Bind_VendorBillImage()
        Dim dgItem As DataGridItem = Nothing ' taken for datagrid items - 12 Aug 2013
        Dim iCount As Integer
        Dim VendorBillImage As Image
        Dim cString As String = ""

        ' Stops at whichever is smaller, the rows or the grid items.
        For iCount = 0 To f_DT.Rows.Count - 1
            If grdReviewer.Items.Count = iCount Then Exit For
            VendorBillImage = grdReviewer.Items(iCount).FindControl("imgVendorBill")

            If Not IsDBNull(f_DT.Rows(iCount)("VendorBillID")) Then
                If Not VendorBillImage Is Nothing Then
                    VendorBillImage.ImageUrl = "~/Theme/CustomImages/vendorlink_14x14.png"
                    VendorBillImage.ToolTip = "Double click to open the " & Session("gs_VendorCusLabels_0") & " Bill"
                    ' Cell 3 supplies the vendor id passed to the bill page.
                    VendorBillImage.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=" & f_DT.Rows(iCount)("VendorBillID").ToString() & "&teVendorID=" & grdReviewer.Items(iCount).Cells(3).Text.Trim() & "&VBcaldFrm=TEEL');Nwnd.focus(); return false;")
                    VendorBillImage.Attributes.Add("onmouseover", "this.style.cursor='hand'")
                End If
            Else
                If Not VendorBillImage Is Nothing Then
                    ' Rows without a vendor bill get no icon.
                    CType(grdReviewer.Items(iCount).FindControl("imgVendorBill"), Image).Visible = False
                End If
            End If
        Next
    End Sub

    Sub fp_BindTypeImages()
        Dim dgItem As DataGridItem = Nothing ' taken for datagrid items - 12 Aug 2013
        Dim iCount As Integer
        Dim TypeImage As Image
        Dim cString As String = ""
        For iCount = 0 To f_DT.Rows.Count - 1
            If grdReviewer.Items.Count = iCount Then Exit For
            TypeImage = grdReviewer.Items(iCount).FindControl("imgType")

            ' A null type becomes "" and, like any value other than "Time", is shown as an
            ' expense.
            Select Case f_DT.Rows(iCount)("Type") & ""
                Case "Time"
                    If Not TypeImage Is Nothing Then
                        TypeImage.ImageUrl = "~/Theme/CustomImages/time16x16.png"
                        TypeImage.ToolTip = "Time"
                        If Session("Activity_CustomLabel") & "" <> "" Then
                            grdReviewer.Items(iCount).Cells(4).ToolTip = Session("Activity_CustomLabel") & ""
                        Else
                            grdReviewer.Items(iCount).Cells(4).ToolTip = "Activity"
                        End If
                    End If
                Case Else
                    If Not TypeImage Is Nothing Then
                        TypeImage.ImageUrl = "~/Theme/CustomImages/expenselog16x16.png"
                        TypeImage.ToolTip = "Expense"
                    End If
                    ' Expense rows set the tooltips on cells 4 and 17 even when the image is
                    ' missing.
                    If Session("EC_CustomLabel") & "" <> "" Then
                        grdReviewer.Items(iCount).Cells(17).ToolTip = Session("EC_CustomLabel") & ""
                        grdReviewer.Items(iCount).Cells(4).ToolTip = Session("EC_CustomLabel") & ""
                    Else
                        grdReviewer.Items(iCount).Cells(17).ToolTip = "Expense"
                        grdReviewer.Items(iCount).Cells(4).ToolTip = "Expense"
                    End If
            End Select
        Next

    End Sub
    Private Sub fp_BindSubmitImages()
        Dim dgItem As DataGridItem = Nothing ' taken for datagrid items - 12 Aug 2013
        Dim hat As Hashtable
        Dim iCount As Integer
        Dim ApproveStatus As Image
        Dim ApprovalString As String
        Dim cString As String = ""

        hat = New Hashtable
        'Labels for Approval Status - Project#536 - 17-Feb-2011
        hat.Add("0", "Un Submitted")
        hat.Add("1", "Submitted")
        hat.Add("2", "Approved")
        hat.Add("3", "Forwarded")
        hat.Add("4", "Rejected")

        For iCount = 0 To f_DT.Rows.Count - 1
            If grdReviewer.Items.Count = iCount Then Exit For

            ApproveStatus = grdReviewer.Items(iCount).FindControl("imgSubmit")
            ' A null status is shown as "0", Un Submitted.
            If IsDBNull(f_DT.Rows(iCount)("ApprovalStatus")) Then
                ApprovalString = "0"
            Else
                ApprovalString = f_DT.Rows(iCount)("ApprovalStatus")
            End If

            Select Case ApprovalString & ""
                'Change based on documentum changes - TT#1172 : 
                Case "1", "2", "3", "4", "0"
                    If Not ApproveStatus Is Nothing Then
                        ' The file name is the status code, for example "2" gives 2.png with
                        ' tooltip Approved.
                        ApproveStatus.ImageUrl = "~/Theme/CustomImages/" & ApprovalString & ".png"
                        'Change based on Approval Status - Project#536 - 17-Feb-2011
                        ApproveStatus.ToolTip = hat(ApprovalString)
                    End If
                ' Any status outside 0-4 hides the icon.
                Case Else
                    If Not ApproveStatus Is Nothing Then
                        CType(grdReviewer.Items(iCount).FindControl("imgSubmit"), Image).Visible = False
                    End If
            End Select

            ' TT#1364: Project Center submitted status showing dash ("-") when Submitted field is marked as "Y"
            If grdReviewer.Items(iCount).Cells(15).Text = "Y" Then
                grdReviewer.Items(iCount).Cells(15).ToolTip = "Yes"
            Else
                grdReviewer.Items(iCount).Cells(15).ToolTip = "No"
            End If
        Next     
    End Sub

End Class
