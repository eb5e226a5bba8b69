' Loads display captions and default settings for the current user's session from the database,
' keeping built-in defaults wherever no value is found. Both procedures repeat one pattern for
' every session key. They first write a hard-coded default, then run a single-value query against
' the CustomLabel or BQSTable table over the connection held in Session("cnGlobal"). They
' overwrite the default only when the result is non-blank. All state lives in the ASP.NET session,
' so the procedures must run inside a request that has session state and an already-stored
' "cnGlobal" before any page reads these keys.
Imports System
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.DateTime
Imports System.Globalization
Imports System.Math
Imports System.Web.HttpContext
Imports System.Web.UI.Page
Imports Microsoft.VisualBasic
Imports System.Net.Mail
Partial Public Module mdlGProc

    ''' <summary>
    ''' Fills about two dozen session keys with entity and field captions, one Try block per key.
    ''' Every block runs even if earlier ones fail, because each failure is swallowed locally. Some
    ''' keys are written by more than one block, so the value that survives is the one from the last
    ''' block that touches the key. The session writes of the defaults sit outside the Try blocks,
    ''' so a missing HttpContext or session raises an error to the caller.
    ''' </summary>
    Public Sub gp_GetCustomLabels()
        ' Reused by every block. After a failed query it still holds the previous block's caption,
        ' but no block reads it once its own query has thrown.
        Dim strCaption As String = ""
        ' Despite its name, this holds the SQL text for whichever caption is being fetched, and is
        ' reassigned before each query.
        Dim objCustomLabelCompany As String
        ' Set Company Object Custom Caption
        Current.Session("CompanyCustomLabel") = "Company"
        ' An empty Catch means any error leaves the default written just above. That includes a
        ' failed query, or Trim on a result that is Nothing. The page then shows the built-in
        ' wording instead of failing.
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='CAPTION';"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            ' A caption of only spaces counts as absent. For example, a stored value of "   "
            ' trims to "" and keeps "Company", while "Firm" replaces it.
            If strCaption.Trim <> "" Then
                Current.Session("CompanyCustomLabel") = strCaption
            End If
        Catch
        End Try

        ' Set Main Expense Tax Object Custom Caption
        Current.Session("CMainExpenseTax") = "Main Expense Tax"
        ' The lookup key for tax captions is the full field name including the abbreviation in
        ' parentheses, so the stored cFieldName must match that text exactly.
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='Main Expense Tax (MET)';"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("CMainExpenseTax") = strCaption
            End If
        Catch
        End Try


        ' Set Main Service Tax Object Custom Caption
        Current.Session("CMainServiceTax") = "Main Service Tax"
        ' These two tax captions are fetched again further down, where the same keys are
        ' overwritten a second time.
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='Main Service Tax (MST)';"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("CMainServiceTax") = strCaption
            End If
        Catch
        End Try

        ' Picks the default spelling from the server thread's current region. Only a display name
        ' that uppercases to exactly "UNITED STATES" yields "Check"; any other region yields
        ' "Cheque". A CustomLabel row for 'Check' overrides either spelling.
        If RegionInfo.CurrentRegion.DisplayName.ToString.ToUpper = "UNITED STATES" Then
            Current.Session("CMainCheck") = "Check"
        Else
            Current.Session("CMainCheck") = "Cheque"
        End If
        ' Runs regardless of region, so a non-blank stored caption always wins over the
        ' region-based default.
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='Check';"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("CMainCheck") = strCaption
            End If
        Catch
        End Try

        ' Set Time Entry Object Custom Caption
        Current.Session("TECustomLabel") = "Time Entry"
        ' Time entry captions use cTableName 'Time Entry' with a space, unlike the session key
        ' prefixes; the SQL strings and the keys are independent, and the caller reads only the
        ' keys.
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='CAPTION';"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("TECustomLabel") = strCaption
            End If
        Catch
        End Try

        ' The three flag captions follow the same pattern with fieldnames Flag1 to Flag3. Each
        ' defaults to "Flag N" when its row is missing or blank.
        Current.Session("TECustomLabelFlag1") = "Flag 1"
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='Flag1';"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("TECustomLabelFlag1") = strCaption
            End If
        Catch

        End Try

        Current.Session("TECustomLabelFlag2") = "Flag 2"
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='Flag2';"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("TECustomLabelFlag2") = strCaption
            End If
        Catch

        End Try

        Current.Session("TECustomLabelFlag3") = "Flag 3"
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='Flag3';"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("TECustomLabelFlag3") = strCaption
            End If
        Catch

        End Try

        ' The session key and the default caption are the same string here. A stored caption
        ' changes only the value, while readers still use the key "B-Hrs".
        Current.Session("B-Hrs") = "B-Hrs"
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='B-Hrs';"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("B-Hrs") = strCaption
            End If
        Catch

        End Try

        ' Key spelling is used as written, so code reading this caption must use "VNDRCustonLabel"
        ' exactly.
        Current.Session("VNDRCustonLabel") = "Vendor"
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Vendor' AND cFieldName='CAPTION';"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("VNDRCustonLabel") = strCaption
            End If
        Catch

        End Try

        ' From here on some queries omit the trailing semicolon; the statement text is otherwise
        ' the same shape, so both forms go through the same scalar call.
        Current.Session("ELCustomLabel") = "Expense Log"
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName='CAPTION'"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("ELCustomLabel") = strCaption
            End If
        Catch

        End Try


        ' The "_0" suffix is part of the key name and is read by other code as written.
        Current.Session("gs_Project_CusLabels_0") = "Project"
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='CAPTION'"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("gs_Project_CusLabels_0") = strCaption
            End If
        Catch

        End Try


        Current.Session("gs_Employee_CusLabels_0") = "Employee"
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Employee' AND cFieldName='CAPTION'"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("gs_Employee_CusLabels_0") = strCaption
            End If
        Catch

        End Try

        ' The table name in CustomLabel is 'Expense Code' while the default caption is "Expense".
        ' A stored caption for the code table replaces the shorter default.
        Current.Session("EC_CustomLabel") = "Expense"
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Code' AND cFieldName='CAPTION'"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("EC_CustomLabel") = strCaption
            End If
        Catch

        End Try

        Current.Session("Client_CustomLabel") = "Client"
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName='CAPTION'"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("Client_CustomLabel") = strCaption
            End If
        Catch

        End Try

        Current.Session("ClientCon_CustomLabel") = "Client Contact"
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client Contact' AND cFieldName='CAPTION'"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("ClientCon_CustomLabel") = strCaption
            End If
        Catch

        End Try

        ' Reads the 'Activity Code' caption row but stores it under Activity_CustomLabel with
        ' default "Activity".
        Current.Session("Activity_CustomLabel") = "Activity"
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Activity Code' AND cFieldName='CAPTION'"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("Activity_CustomLabel") = strCaption
            End If
        Catch

        End Try

        Current.Session("Budget_CustomLabel") = "Budget"
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Budget' AND cFieldName='CAPTION'"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("Budget_CustomLabel") = strCaption
            End If
        Catch

        End Try

        Current.Session("Estimate_CustomLabel") = "Estimate"
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Estimate' AND cFieldName='CAPTION'"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("Estimate_CustomLabel") = strCaption
            End If
        Catch

        End Try

        ' Repeats the company caption lookup done at the top of the procedure. Because the key is
        ' reset to "Company" first, a failure here discards a caption the first lookup may have
        ' found.
        Current.Session("CompanyCustomLabel") = "Company"
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='CAPTION'"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("CompanyCustomLabel") = strCaption
            End If
        Catch

        End Try

        ' Net Bill, Late Fee, Hours and Invoice captions all sit under cTableName 'Company' with
        ' the field name equal to the default caption text.
        Current.Session("NetBill_CustomLabel") = "Net Bill"
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName = 'Net Bill';"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("NetBill_CustomLabel") = strCaption
            End If
        Catch

        End Try

        Current.Session("LateFee_CustomLabel") = "Late Fee"
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName = 'Late Fee';"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("LateFee_CustomLabel") = strCaption
            End If
        Catch

        End Try

        Current.Session("Hours_CustomLabel") = "Hours"
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName = 'Hours';"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("Hours_CustomLabel") = strCaption
            End If
        Catch

        End Try

        ' A blank or missing row leaves "Invoice"; a row with "Bill" would make
        ' Session("Invoice_CustomLabel") = "Bill".
        Current.Session("Invoice_CustomLabel") = "Invoice"
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName = 'Invoice';"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("Invoice_CustomLabel") = strCaption
            End If
        Catch

        End Try

        ' GLOBAL settings objcts' custom lables.
        Current.Session("gs_Company_CusLabels_12") = "Main Service Tax"
        ' Fills the numbered global-settings key and, on success, also rewrites CMainServiceTax.
        ' Both keys then end with the same caption, matching what the earlier block set.
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName = 'Main Service Tax (MST)';"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("gs_Company_CusLabels_12") = strCaption
                ' Writing the older key again keeps the two names in step. If this query fails,
                ' CMainServiceTax keeps whatever the earlier block stored, while the numbered key
                ' keeps its default.
                Current.Session("CMainServiceTax") = strCaption
            End If
        Catch

        End Try

        ' Same pairing as above for the expense tax caption: gs_Company_CusLabels_13 and
        ' CMainExpenseTax both receive the stored caption when it is non-blank.
        Current.Session("gs_Company_CusLabels_13") = "Main Expense Tax"
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName = 'Main Expense Tax (MET)';"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("gs_Company_CusLabels_13") = strCaption
                Current.Session("CMainExpenseTax") = strCaption
            End If
        Catch

        End Try
        ' The default here is plural ("Purchase Orders") although the CustomLabel row is looked up
        ' as 'Purchase Order'.
        Current.Session("PurchaseOrder_CustomLabel") = "Purchase Orders"
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Purchase Order' AND cFieldName='CAPTION'"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("PurchaseOrder_CustomLabel") = strCaption
            End If
        Catch

        End Try


        ' The session key contains a space; readers must use "Vendor Bill_CustomLabel" verbatim.
        Current.Session("Vendor Bill_CustomLabel") = "Vendor Bill"
        Try
            objCustomLabelCompany = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Vendor Bill' AND cFieldName='CAPTION'"
            strCaption = mdlGDataAccess.gf_ExecuteQueryScalar(objCustomLabelCompany, Current.Session("cnGlobal"))
            If strCaption.Trim <> "" Then
                Current.Session("Vendor Bill_CustomLabel") = strCaption
            End If
        Catch

        End Try


    End Sub

    ''' <summary>
    ''' Stores the default activity codes and the number of decimal places in the session, read from
    ''' name/value rows in BQSTable. It uses the same default-then-override pattern and error
    ''' swallowing as the caption loader.
    ''' </summary>
    Public Sub gp_GetCustomActivities()
        Dim strSQL As String
        ' Holds the query text; strSQL, despite its name, receives the query's result value.
        Dim SQL As String = ""

        ' Default codes use the "GEN:" prefix form. A ParamValue such as "GENERAL:COMP" would
        ' replace this one when its row exists and is non-blank.
        Current.Session("gs_DefaultGENCOMP") = "GEN:COMP"
        Try
            ' Each parameter is one row keyed by ParamName; the first column of the first row
            ' returned by the query is taken as the value.
            SQL = "SELECT ParamValue FROM BQSTable WHERE ParamName = 'ACTIVITY_COMP' ;"
            strSQL = mdlGDataAccess.gf_ExecuteQueryScalar(SQL, Current.Session("cnGlobal"))
            If strSQL.Trim <> "" Then
                Current.Session("gs_DefaultGENCOMP") = strSQL
            End If
        Catch

        End Try

        Current.Session("gs_DefaultGENHOL") = "GEN:HOL"
        Try
            SQL = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_HOL';"
            strSQL = mdlGDataAccess.gf_ExecuteQueryScalar(SQL, Current.Session("cnGlobal"))
            If strSQL.Trim <> "" Then
                Current.Session("gs_DefaultGENHOL") = strSQL
            End If
        Catch

        End Try

        Current.Session("gs_DefaultGENSICK") = "GEN:SICK"
        Try
            SQL = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_SICK';"
            strSQL = mdlGDataAccess.gf_ExecuteQueryScalar(SQL, Current.Session("cnGlobal"))
            If strSQL.Trim <> "" Then
                Current.Session("gs_DefaultGENSICK") = strSQL
            End If
        Catch

        End Try


        Current.Session("gs_DefaultGENVAC") = "GEN:VAC"
        Try
            SQL = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_VAC';"
            strSQL = mdlGDataAccess.gf_ExecuteQueryScalar(SQL, Current.Session("cnGlobal"))
            If strSQL.Trim <> "" Then
                Current.Session("gs_DefaultGENVAC") = strSQL
            End If
        Catch

        End Try

        ' Stored as an Integer, unlike every other key in this module, which holds a String.
        Current.Session("No_Decimals") = 2
        ' BQSTable: ParamName=MISC_DECIMAL_PLACES
        Try
            ' A missing row, a blank value or a value that cannot be converted all keep 2 decimal
            ' places.
            SQL = "SELECT ParamValue FROM BQSTable WHERE ParamName ='MISC_DECIMAL_PLACES';"
            strSQL = mdlGDataAccess.gf_ExecuteQueryScalar(SQL, Current.Session("cnGlobal"))
            If strSQL.Trim <> "" Then
                ' CInt converts and rounds the text. For example, "3" gives 3 and "2.5" gives 2
                ' through banker's rounding. Text such as "two" throws, and the empty Catch leaves
                ' the default of 2.
                Current.Session("No_Decimals") = CInt(strSQL)
            End If
        Catch

        End Try

    End Sub


End Module
