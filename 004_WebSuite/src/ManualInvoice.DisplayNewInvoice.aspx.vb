' Code-behind for part of the manual invoice page: it resets the page to a blank new invoice,
' fills the invoice, estimate and billing-schedule dropdowns, shows the retainer still available
' for a project and its client, and builds the client address block. fp_NewMInvoice drives the
' reset. It drops the cached Session("MInvdt...") tables so the populate methods reload them,
' clears the controls, and releases time and expense rows tagged with this session's GUID. It then
' empties the per-line lists and assigns a new invoice number. Per-line invoice data lives in
' parallel lists that fp_AddListEntry grows together and fp_ResetGlobalVariables empties together,
' so an index means the same line in every list.
#Region " Imports "

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Math

#End Region

Partial Public Class ManualInvoice
    Inherits BasePage

#Region " Variable Declarations "

#End Region

#Region " Controls "
#End Region

#Region " fp_ShowAvailableRetainer "

    ''' <summary>
    ''' Project retainer is the retainer paid on the project (rows with TransactionInvNum '0') minus
    ''' the PRA summed over all of the project's rows. Client retainer is the same difference using
    ''' client-level payments and CRA. Example: 500 paid and 200 applied shows 300.
    ''' Session("MInvdtProject") must already hold the project, because ClientID is read from it.
    ''' </summary>
    Private Sub fp_ShowAvailableRetainer()

        Dim lst_sqlString As String = ""
        Try
            ' With no project entered, both retainer boxes keep whatever they already show.
            If txtProjectID.Text.Trim = "" Then Exit Sub

            Dim lsProjectID As String = txtProjectID.Text.Trim

            ' Quotes are doubled because the ID goes into a DataTable filter expression inside
            ' single quotes.
            Dim rows1() As DataRow = CType(Session("MInvdtProject"), DataTable).Select("ProjectID='" & Replace(lsProjectID, "'", "''") & "'")
            ' Throws if the project is not in the cached project table. The Catch then
            ' reports the error and clears the boxes.
            Dim lsClientID As String = rows1(0).Item("ClientID")

            'Get available retainer to apply for the project
            lst_sqlString = "SELECT  Sum(TransactionPayAmtApplied) AS RetPaid "
            lst_sqlString &= " From TransactionTable "
            ' The GROUP BY and HAVING limit the sum to the one project. The InvNum '0' filter
            ' keeps only payments that are not tied to an invoice.
            lst_sqlString &= " WHERE TransactionTable.TransactionInvNum = '0' GROUP BY TransactionTable.ProjectID"
            lst_sqlString &= " HAVING (((TransactionTable.ProjectID)= '" & Replace(lsProjectID, "'", "''") & "'));"
            Dim liProjectRetPaid As Double = 0
            liProjectRetPaid = gf_ExecuteQueryScalar(lst_sqlString, Session("cnGlobal"), "Double")

            lst_sqlString = "SELECT Sum(TransactionTable.PRA) "
            lst_sqlString &= "AS RetAmtApplied From TransactionTable "
            lst_sqlString &= "WHERE "
            ' Unlike the paid query, this sum is not limited to TransactionInvNum '0'. It counts
            ' the PRA applied on every transaction of the project.
            lst_sqlString &= " (((TransactionTable.ProjectID)= '" & Replace(lsProjectID, "'", "''") & "'));"
            Dim liRetAmtApplied As Double = 0
            liRetAmtApplied = gf_ExecuteQueryScalar(lst_sqlString, Session("cnGlobal"), "Double")

            'Get available retainer paid for the client and to be applied to the project
            lst_sqlString = "SELECT  Sum(TransactionPayAmtApplied) AS RetPaid "
            lst_sqlString &= "FROM TransactionTable "
            lst_sqlString &= "WHERE (TransactionTable.TransactionInvNum = '0') "
            lst_sqlString &= "AND (TransactionTable.ClientID = '" & Replace(lsClientID, "'", "''") & "') "
            ' Client-level retainer payments are stored under the literal project ID '{CLIENT
            ' RETAINER}', not under a real project.
            lst_sqlString &= "AND (ProjectID = '{CLIENT RETAINER}');"
            Dim liClientRetPaid As Double = 0
            liClientRetPaid = gf_ExecuteQueryScalar(lst_sqlString, Session("cnGlobal"), "Double")

            ' CRA is summed across every project of the client, matching the client-wide payment
            ' total above.
            lst_sqlString = "SELECT Sum(TransactionTable.CRA) "
            lst_sqlString &= "AS RetAmtApplied From TransactionTable "
            lst_sqlString &= "WHERE "
            lst_sqlString &= " (((TransactionTable.ClientID)= '" & Replace(lsClientID, "'", "''") & "'));"
            Dim riClientRetAmtApplied As Double = 0
            riClientRetAmtApplied = gf_ExecuteQueryScalar(lst_sqlString, Session("cnGlobal"), "Double")

            Dim lcProjectConRetainer As Double = CDbl(rows1(0).Item("ProjectConRetainer"))

            Dim liRetainer As Double

            ' The project figure is not reduced by the client retainer; the two balances are shown
            ' separately.
            liRetainer = liProjectRetPaid - liRetAmtApplied
            txtRetAva.Text = FormatCurrency(liRetainer, gs_DecimalPlacesForAmounts)

            txtClientRetainer.Text = FormatCurrency(CStr(liClientRetPaid - riClientRetAmtApplied), gs_DecimalPlacesForAmounts)

        Catch ex As Exception
            ' On any failure both boxes are blanked, so a partial or stale figure is never left on
            ' screen.
            txtRetAva.Text = ""
            txtClientRetainer.Text = ""
            gp_ExceptionHandler(ex, False, "")
        Finally
        End Try
    End Sub

#End Region


  
    ''' <summary>
    ''' Choosing an estimate rebuilds the invoice lines from that estimate and then updates the
    ''' panel visibility to match.
    ''' </summary>
    Protected Sub ddEstimate_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddEstimate.SelectedIndexChanged
        fp_CreateInvFromEstimate(ddEstimate.SelectedValue.Trim)
        fp_SetPannelLoadFromVisible()
    End Sub

#Region " Customizable Labels "

    ''' <summary>
    ''' Label captions come from per-session custom names. The session keys read here with ToString
    ''' must be set before this runs.
    ''' </summary>
    Private Sub fp_MICustomLabels()
        lblProjectID.Text = Session("gs_Project_CusLabels_0").ToString & " ID:"
        lblBudget.Text = Session("Budget_CustomLabel")
        lblEstimate.Text = Session("Estimate_CustomLabel")

        Label4.Text = Session("gs_Project_CusLabels_0").ToString & " Retainer"
        Label4.ToolTip = Session("gs_Project_CusLabels_0").ToString & " Retainer"

        Label15.Text = Session("Client_CustomLabel").ToString & " Retainer"
        Label15.ToolTip = Session("Client_CustomLabel").ToString & " Retainer"
    End Sub

#End Region

#Region " Global Variable Checking "

    ''' <summary>
    ''' Clear() empties the lists in place. With TEEditFlag True, the time entry and expense state
    ''' and the details flags are kept.
    ''' </summary>
    Private Sub fp_ResetGlobalVariables(Optional ByVal TEEditFlag As Boolean = False)
        ' The term and currency IDs go back to Guid.Empty rather than Nothing, so later code can
        ' compare against Guid.Empty.
        fg_TermID = Guid.Empty
        fg_CurID = Guid.Empty
        fi_RowNum = 0
        fi_LastRowNum = 0

        ' The line lists are emptied in place, so any code holding a reference to them sees them
        ' empty.
        fs_MIDescription.Clear()
        fs_MIAmt.Clear()
        fs_MITotalAmt.Clear()
        fd_MITax.Clear()
        fs_PercentComplete.Clear()
        fd_MITaxAmt.Clear()
        fd_MITot.Clear()
        fd_MIPercentCompleteToTal.Clear()
        fb_ExpFlag.Clear()
        fb_Memo.Clear()
        fs_ItemID.Clear()
        fs_ItemType.Clear()
        f_AL_ClassID.Clear()
        fd_Units.Clear()
        fd_Rate.Clear()
        f_AL_IncomeAccountID.Clear()
        f_AL_ExpenseAccountID.Clear()

        fs_CurrTaxAmt = Nothing
        fs_CurrTotal = Nothing
        fi_CurrentPRA = 0
        fi_CurrentCRA = 0
        fs_CurrClientID = Nothing
        fg_CurrTransID = Nothing
        fs_CurrCliConID = Nothing

        fb_IsInvByEstimate = False
        fb_IsInvByBudget = False

        ' Passing True keeps the time-entry and expense progress, for example when lines are
        ' rebuilt while those selections are still being edited.
        If TEEditFlag = False Then
            fb_IsTEELEdited = False
            fi_CurrTEProcessed = 0
            fi_CurrExpProcessed = 0
            fb_TEDetailsClicked = False
            fb_ELDetailsClicked = False
        End If

        ' li_RetAvail is reset whatever TEEditFlag is, so available retainer is recomputed after
        ' every reset.
        li_RetAvail = 0
    End Sub

#End Region

    ''' <summary>
    ''' Appends one default slot to each of the 17 parallel line lists, keeping them the same
    ''' length. New lines start with one unit at a rate of 0, empty text, and DBNull class and
    ''' account IDs, so unset accounts can be written as database nulls.
    ''' </summary>
    Private Sub fp_AddListEntry()
        fs_MIDescription.Add("")
        fs_MIAmt.Add("")
        fs_MITotalAmt.Add("")

        fs_PercentComplete.Add("")
        fd_MITax.Add(0)
        fd_MITaxAmt.Add(0)
        fd_MITot.Add(0)
        fd_MIPercentCompleteToTal.Add(0)

        fb_ExpFlag.Add(False)
        fb_Memo.Add("")
        fs_ItemID.Add("")
        fs_ItemType.Add("")
        fd_Units.Add(1)
        fd_Rate.Add(0)
        f_AL_ClassID.Add(DBNull.Value)
        f_AL_IncomeAccountID.Add(DBNull.Value)
        f_AL_ExpenseAccountID.Add(DBNull.Value)
    End Sub

#Region " Display a New Manual Invoice "

  ''' <summary>
  ''' Fills lblClient with a name line followed by the address. The client's main address is used
  ''' when CliConID is blank; otherwise the contact's address is used. The contact query aliases its
  ''' columns to the client column names, so one reader loop serves both.
  ''' </summary>
  Private Sub fp_GetClientInfo(ByRef ClientID As String, ByRef CliConID As String)

    Dim lsInfo As String = ""
    Dim lsTempInfo As String = ""
    Dim lsStreetInfo As String = ""
    Dim lsLine As String = ""
    Dim priceReader As IDataReader = Nothing
    Dim lst_sqlString As String

    If Trim(CliConID) = "" Then
      lst_sqlString = "SELECT Client.ClientMainSalt as cSalt, Client.ClientFName as cFName, "
      lst_sqlString &= "Client.ClientMI as cMI, Client.ClientLName as cLName, "
      lst_sqlString &= "Client.ClientCompany, Client.ClientStreet, Client.ClientStreet2, "
      lst_sqlString &= "Client.ClientCity, Client.ClientState, Client.ClientZip "
      lst_sqlString &= "FROM Client "
      lst_sqlString &= "WHERE ((Client.ClientID)='" & Replace(ClientID, "'", "''") & "');"
    Else
      lst_sqlString = "SELECT ClientContact.CliConSalt as cSalt, ClientContact.CliConFName as cFName, "
      lst_sqlString &= "ClientContact.CliConMI as cMI, ClientContact.CliConLName as cLName, "
      lst_sqlString &= "ClientContact.CliConCompany AS ClientCompany, ClientContact.CliConStreet AS ClientStreet, ClientContact.CliConStreet2 AS ClientStreet2, "
      lst_sqlString &= "ClientContact.CliConCity AS ClientCity, ClientContact.CliConState AS ClientState, ClientContact.CliConZip AS ClientZip "
      lst_sqlString &= "FROM ClientContact "
      lst_sqlString &= "WHERE (((ClientContact.ClientID)='" & Replace(ClientID, "'", "''") & "') AND "
      lst_sqlString &= "((ClientContact.CliConID)='" & Replace(CliConID, "'", "''") & "'));"
    End If

    Try
      priceReader = gf_ExecuteReader(lst_sqlString, Session("cnGlobal"))

      While priceReader.Read
        ' Appending "" turns a DBNull column into an empty string before it is tested.
        lsTempInfo = priceReader.Item("CSalt") & ""
        If lsTempInfo.Trim <> "" Then
          lsLine = lsTempInfo & " "
        End If
        lsTempInfo = priceReader.Item("cFName") & ""
        If lsTempInfo.Trim <> "" Then
          lsLine &= lsTempInfo & " "
        End If
        lsTempInfo = priceReader.Item("cMI") & ""
        If lsTempInfo.Trim <> "" Then
          ' The middle initial gets a trailing period. Salutation "Dr", first "A", middle "B" and
          ' last "C" give "Dr A B. C".
          lsLine &= lsTempInfo & ". "
        End If
        lsTempInfo = priceReader.Item("cLName") & ""
        If lsTempInfo.Trim <> "" Then
          lsLine &= lsTempInfo
        End If
        lsLine += ""
        If lsLine.Trim <> "" Then
          ' The name line is trimmed of its trailing space and ends with a line feed only when it
          ' has some text.
          lsLine = Trim(lsLine) & vbLf
        End If

        lsStreetInfo = priceReader.Item("ClientCompany") & ""
        If lsStreetInfo.Trim <> "" Then
          lsInfo = lsStreetInfo & vbLf
        End If
        lsStreetInfo = priceReader.Item("ClientStreet") & ""
        If lsStreetInfo <> "" Then
          lsInfo &= priceReader.Item("ClientStreet") & "" & Chr(10)
        End If
        lsStreetInfo = priceReader.Item("ClientStreet2") & ""
        If lsStreetInfo.Trim <> "" Then
          lsInfo &= lsStreetInfo & vbLf
        End If
        ' City, state and zip are appended even when empty, so the ", " separator always appears.
        lsInfo &= priceReader.Item("ClientCity") & ", "
        lsInfo &= priceReader.Item("ClientState") & " "
        lsInfo &= priceReader.Item("ClientZip") & ""

        lsInfo = lsLine & lsInfo
        ' Ampersands are doubled before display. If the query returns several rows, the last row's
        ' text is the one shown.
        lblClient.Text = lsInfo.Replace("&", "&&")
      End While

    Catch ex As Exception
      gp_ExceptionHandler(ex, False, "")
    Finally
      ' The reader is closed in Finally, so it is released even when a column read throws.
      gp_CloseReader(priceReader)
    End Try

  End Sub

  ''' <summary>
  ''' The steps run in a fixed order. Clearing the session tables first makes the populate calls
  ''' reload them from the database. fp_ProcessTEELforN must run before fp_ResetGlobalVariables,
  ''' because it reads the details flags and processed counters that the reset clears.
  ''' </summary>
  Private Sub fp_NewMInvoice()
    ViewState("lFocusSet") = False

    Try
      'Clear all the DataTables
      Session("MInvdtBudget") = Nothing
      Session("MInvdtProject") = Nothing
      Session("MInvdtEstimate") = Nothing
      Session("MInvdtInvoice") = Nothing
      Session("MInvdtItems") = Nothing
      Session("MInvdtBS") = Nothing


      'Populate the project combo with the projectID
      'included in the DataTable filled by the page_load
      fp_PopulateComboProject()
      fp_PopulateComboBudget()
      fp_PopulateComboEstimate()
      fp_FillInvCombo()
      fp_PopulateComboitems()

      ' Set all the controls to the clear state
      txtProjectID.Text = ""
      ddBudget.SelectedValue = ""
      ddEstimate.SelectedValue = ""
      ddPrevInvoice.SelectedValue = ""
      fb_IsInvByBudget = False
      fb_IsInvByEstimate = False
      txtInv.Text = ""
      txtInvDate.Text = Today
      txtBuildDateFrom.Text = Today

      txtProjectID.Text = ""
      lblClient.Text = ""
      ddPrevInvoice.SelectedValue = ""
      lblTotal.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
      lblsubtotal.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
      lblTaxTot.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
      mskMisc.Text = ""
      mskDisc.Text = ""
      mskPaidToday.Text = ""

      mskRetainer.Text = ""
      txtRetAva.Text = ""
      txtClientRetainer.Text = ""
      txtServiceAmt.Text = ""
      txtExpAmt.Text = ""
      lblBalDue.Text = ""
      txtMemo.Text = ""
      txtMST.Text = ""
      txtMET.Text = ""
      fp_ProcessTEELforN()
      'Clearing datagrid
      f_dtManInv = Session("MInvmyTable")
      ' If Session("MInvmyTable") is Nothing the clear is skipped.
      If f_dtManInv IsNot Nothing Then f_dtManInv.Clear()
      fp_ResetGlobalVariables()
      fp_PopulateManualInvoiceGrid(0, False)
      grdManualInv.SelectedIndex = -1
      Session("MInvmyTable") = f_dtManInv

      ' Reset the dollar and tax total Strings.
      fs_CurrTaxAmt = "0"
      fs_CurrTotal = "0"
      fi_CurrTEProcessed = 0
      fi_CurrExpProcessed = 0
      fi_CurrBSProcessed = 0
      'Lets set the invoice number
      GetNewInvNumberMI()
      ' Editing, billing and detail links follow the current user's rights held in the session.
      txtInv.Enabled = Session("AllowUpdate_BR")
      lnkProcess.Enabled = Session("AllowToBill_BR")
      ddInvNum.Enabled = Session("AllowUpdate_BR")
      lnkTD.Enabled = Session("ViewTD_BR")
      lnkExpDetails.Enabled = Session("ViewExpDetails_BR")
      lnkRefreshTE.Enabled = True

      If fb_DeleteJournalEntries = True Then
        'Clean all the Projectjournal entries made for this invoice
        Dim lst_sqlString As String = "DELETE FROM ProjectJournal " &
                      " WHERE JType = 5 AND LinkID Like 'ManInv{}' AND EmployeeID='" & Replace(Session("gs_UserID").ToString, "'", "''") & "'"
        gf_ExecuteQuery(Session("cnGlobal"), lst_sqlString)

        fb_DeleteJournalEntries = False
      End If


    Catch ex As Exception
      gp_ExceptionHandler(ex, False, "")
    Finally
    End Try

    ' These run after the Try block, so they apply even when the reset above failed partway.
    lnkMemorize.Visible = False
    lnkProjJournal.Visible = False
    Session("gs_MIFocusID") = "txtProjectID"
  End Sub
  ''' <summary>
  ''' Releases time entries and expense rows that this session reserved. Rows whose BRID is the
  ''' session GUID and whose status is 'L' or 'N' go back to 'N' with no BRID. Each table is touched
  ''' only if its details were opened or its processed counter is -1.
  ''' </summary>
  Private Sub fp_ProcessTEELforN()
    Dim lst_sqlString As String = ""

    ' Set the Status Properties of the TimeEntry 
    ' and the ExpenseLog
    If fb_TEDetailsClicked Or fi_CurrTEProcessed = -1 Then
      lst_sqlString = "UPDATE TimeEntry SET TEBillStatus = 'N', "
      lst_sqlString &= "BRID= NULL "
      lst_sqlString &= "WHERE ((TEBillStatus = 'L')"
      lst_sqlString &= " OR (TEBillStatus= 'N')) "
      ' Jet needs the {guid {...}} literal to compare a GUID column. Other providers compare
      ' against the braced GUID as a quoted string.
      Select Case UCase(Session("gs_DataProvider"))
        Case "JET"
          lst_sqlString = lst_sqlString & " AND BRID = {guid {" & Session("ManInv_SessionGUID").ToString() & "}};"

        Case Else
          lst_sqlString = lst_sqlString & " AND BRID = '{" & Session("ManInv_SessionGUID").ToString() & "}';"
      End Select

      gf_ExecuteQuery(Session("cnGlobal"), lst_sqlString)

    End If

    If fb_ELDetailsClicked Or fi_CurrExpProcessed = -1 Then
      lst_sqlString = ""
      lst_sqlString = "UPDATE ExpenseLog SET ELBilled = 'N', "
      lst_sqlString &= "BRID= NULL "
      lst_sqlString &= "WHERE ((ELBilled = 'L')"
      lst_sqlString &= " OR (ELBilled= 'N')) "
      Select Case UCase(Session("gs_DataProvider"))
        Case "JET"
          lst_sqlString &= " AND BRID = {guid {" & Session("ManInv_SessionGUID").ToString() & "}};"
        Case Else
          lst_sqlString &= " AND BRID = '{" & Session("ManInv_SessionGUID").ToString() & "}';"
      End Select
      gf_ExecuteQuery(Session("cnGlobal"), lst_sqlString)

    End If

  End Sub

#End Region

  ''' <summary>
  ''' SelectedValue only works if each dropdown already contains today's month, day and year as item
  ''' values.
  ''' </summary>
  Private Sub fp_SetDateToToday(ByVal ddMM As DropDownList, ByVal ddDD As DropDownList, ByVal ddYY As DropDownList)
    'Reset the date fields
    ddMM.SelectedValue = Today.Month
    ddDD.SelectedValue = Today.Day
    ddYY.SelectedValue = Today.Year
  End Sub

  Private Sub fp_FillInvCombo()
    'Load datatables and fill with data from database
    Dim bFino As Boolean
    Dim dr As IDataReader = Nothing

    Dim dv As DataView
    Dim sSQL As String
    ' The invoice list is read from the database once and cached in Session("MInvdtInvoice").
    ' After that, later calls only re-filter the cached table.
    If Session("MInvdtInvoice") Is Nothing Then
      sSQL = "SELECT TransactionID,TransactionInvNum, InvoiceDate, ProjectID, TransactionInvBillAmt "
      ' For non-supervisor users under security, when employee control is not skipped, only
      ' invoices on projects listed for the user in EmployeeControl are loaded.
      If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
        sSQL += "FROM TransactionTable "
        sSQL += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType=1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') EC "
        sSQL += "ON TransactionTable.ProjectID = EC.ControlID "
      Else
        sSQL += "FROM TransactionTable "
      End If
      sSQL += "WHERE (TransactionManInv = -1 or TransactionManInv = 1) AND (IsLateFeeInvoice IS NULL Or IsLateFeeInvoice=0) "
      sSQL += "ORDER BY TransactionInvNum;"

      Try
        dr = gf_ExecuteReader(sSQL, Session("cnGlobal"))

        dtInvoice.Clear()
        dtInvoice.Load(dr)
        'Add a blank row as the first row
        dtInvoice.Rows.Add(System.Guid.NewGuid, "", Nothing, "", Nothing)

        With ddInvNum
          .DataSource = Nothing
          .DataSource = dtInvoice
          .DataTextField = "TransactionInvNum"
          .DataValueField = "TransactionID"
          .DataBind()
        End With

        bFino = True
        Session("MInvdtInvoice") = dtInvoice
      Catch ex As Exception
        gp_ExceptionHandler(ex, False, "")
        ' On a load failure the method returns before ddPrevInvoice is bound, and nothing is
        ' cached, so the next call tries again.
        Exit Sub
      End Try

    End If

    ' The filter is set on the cached table's DefaultView, so it persists between calls. When the
    ' project box is empty, the earlier filter is left as it was.
    dv = CType(Session("MInvdtInvoice"), DataTable).DefaultView
    If txtProjectID.Text <> "" Then
      ' The OR ProjectID='' clause keeps the blank row visible under any project filter.
      dv.RowFilter = "ProjectId='" & Replace(txtProjectID.Text, "'", "''") & "' OR ProjectID =''"
    End If
    With ddPrevInvoice
      .DataSource = Nothing
      .DataSource = dv
      .DataTextField = "TransactionInvNum"
      .DataValueField = "TransactionInvNum"
      .DataBind()
    End With
    ddPrevInvoice.SelectedValue = ""
  End Sub


  ''' <summary>
  ''' Lists the project's billing-schedule lines that are still open (status Null, 'N' or 'L') by
  ''' bill number. A blank row is put first and the table is cached in Session("MInvdtBS").
  ''' </summary>
  Private Sub FillBillingScheduleCombo(ByVal ProjectID As String)
    Dim sSQL As String
    Try

      sSQL = "SELECT BSDCounter, ProjectID, BSDBillNum, BSDPercent, BSDAmount, BSDDate, TransactionID, BSDStatus, TransNumOld, BSDRetainerAppliedAmt, BSDInclExp, "
      sSQL += "BSDInclExtra, BSDRetainerAppliedPerc, BSDBillSchedAmtPerc, calc_BSDNetBill, BSShowNotesonInv, BSDNotes, LastUpdated FROM BillingScheduleDetail "
      sSQL += "WHERE ((BillingScheduleDetail.BSDStatus Is Null) OR (BillingScheduleDetail.BSDStatus ='N') OR (BillingScheduleDetail.BSDStatus ='L')) AND "
      sSQL += "ProjectID = '" & Replace(ProjectID, "'", "''") & "' ORDER BY BSDBillNum"

      dtBS.Clear()
      ' dtBS is replaced by the newly loaded table, so the Clear above affects only the table it
      ' held before.
      dtBS = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 0, 0, 0, True)

      'Add a blank row as the first row
      Dim dr As DataRow = dtBS.NewRow
      dr("BSDBillNum") = DBNull.Value
      dtBS.Rows.InsertAt(dr, 0)

      With ddBillingSchedule
        .DataSource = dtBS
        .DataTextField = "BSDBillNum"
        .DataValueField = "BSDBillNum"
        .DataBind()
      End With

      Session("MInvdtBS") = dtBS

    Catch ex As Exception
      gp_ExceptionHandler(ex, False, "")
    End Try
  End Sub


End Class
