' Loads display captions and default activity codes into the ASP.NET session so that later pages
' can read them by key. gp_GetCustomLabels runs a fixed series of scalar lookups against the
' CustomLabel table, and gp_GetCustomActivities does the same against BQSTable parameters. Every
' block follows one pattern: it writes a built-in default to a session key, runs the query, and
' overwrites the key only when a non-blank value comes back. Both subs need an active request with
' session state. Session("cnGlobal") must be set before they run, because each lookup passes it to
' gf_ExecuteQueryScalar.
Imports System.Web
Imports System.Globalization

Partial Public Module mdlGProc
    '-----------------------------------------
    '-- GetCustomLabels
    '--
    Public Sub gp_GetCustomLabels()
        ' Fills one session key per caption. The default is written before each query, so every
        ' key named here holds a usable string when the sub returns, even if no lookup succeeds.
        Dim lcResult As String = ""
        Dim lcQuery As String

        'Company
        HttpContext.Current.Session("CompanyCustomLabel") = "Company"
        ' The empty Catch keeps each lookup independent. If the query throws, or its result cannot
        ' be trimmed, the default just written stays in place and the sub moves on to the next
        ' caption.
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='CAPTION';"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            ' A caption made only of whitespace counts as missing, so a row holding only spaces
            ' leaves Company in place. The trim is used only for this test; on a hit the untrimmed
            ' result is what gets stored.
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("CompanyCustomLabel") = lcResult
        Catch

        End Try

        'Main Expense Tax
        HttpContext.Current.Session("CMainExpenseTax") = "Main Expense Tax"
        Try
            ' The cFieldName text, including the parenthesised suffix, must match the stored row
            ' exactly, or the lookup falls back to the default.
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='Main Expense Tax (MET)';"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("CMainExpenseTax") = lcResult
        Catch

        End Try

        'Main Service Tax
        HttpContext.Current.Session("CMainServiceTax") = "Main Service Tax"
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='Main Service Tax (MST)';"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("CMainServiceTax") = lcResult
        Catch

        End Try

        'Check
        If RegionInfo.CurrentRegion.DisplayName.ToString.ToUpper = "UNITED STATES" Then
            ' The default follows RegionInfo.CurrentRegion, which comes from the current thread
            ' culture. Under an en-US culture DisplayName reads United States and the label
            ' becomes Check. Under en-GB it reads United Kingdom and the label becomes Cheque.
            HttpContext.Current.Session("CMainCheck") = "Check"
        Else
            HttpContext.Current.Session("CMainCheck") = "Cheque"
        End If
        ' This lookup runs after the region choice, so a configured caption replaces either
        ' culture-based default.
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='Check';"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("CMainCheck") = lcResult
        Catch

        End Try

        'Time Entry
        HttpContext.Current.Session("TECustomLabel") = "Time Entry"
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='CAPTION';"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("TECustomLabel") = lcResult
        Catch

        End Try

        ' The three flag captions and B-Hrs are further rows under the same Time Entry table name,
        ' each told apart only by its cFieldName.
        HttpContext.Current.Session("TECustomLabelFlag1") = "Flag 1"
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='Flag1';"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("TECustomLabelFlag1") = lcResult
        Catch

        End Try

        HttpContext.Current.Session("TECustomLabelFlag2") = "Flag 2"
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='Flag2';"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("TECustomLabelFlag2") = lcResult
        Catch

        End Try

        HttpContext.Current.Session("TECustomLabelFlag3") = "Flag 3"
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='Flag3';"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("TECustomLabelFlag3") = lcResult
        Catch

        End Try

        ' The session key and its default text are the same string, so Session("B-Hrs") reads
        ' B-Hrs unless a caption is configured.
        HttpContext.Current.Session("B-Hrs") = "B-Hrs"
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='B-Hrs';"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("B-Hrs") = lcResult
        Catch

        End Try

        'Vendor
        HttpContext.Current.Session("VNDRCustonLabel") = "Vendor"
        ' The caption is stored under the key VNDRCustonLabel, and readers must use that exact
        ' spelling to find it.
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Vendor' AND cFieldName='CAPTION';"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("VNDRCustonLabel") = lcResult
        Catch

        End Try

        'Expense Log
        HttpContext.Current.Session("ELCustomLabel") = "Expense Log"
        Try
            ' This query has no trailing semicolon, but it has the same shape as the ones before
            ' it and its result is handled the same way.
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName='CAPTION'"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("ELCustomLabel") = lcResult
        Catch

        End Try

        'Project
        HttpContext.Current.Session("gs_Project_CusLabels_0") = "Project"
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='CAPTION'"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("gs_Project_CusLabels_0") = lcResult
        Catch

        End Try

        'Employee
        HttpContext.Current.Session("gs_Employee_CusLabels_0") = "Employee"
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Employee' AND cFieldName='CAPTION'"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("gs_Employee_CusLabels_0") = lcResult
        Catch

        End Try

        'Expense Code
        HttpContext.Current.Session("EC_CustomLabel") = "Expense"
        ' The default text is Expense, shorter than the cTableName 'Expense Code' used for the
        ' lookup. The Activity block below follows the same pattern.
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Code' AND cFieldName='CAPTION'"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("EC_CustomLabel") = lcResult
        Catch

        End Try

        'Client
        HttpContext.Current.Session("Client_CustomLabel") = "Client"
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName='CAPTION'"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("Client_CustomLabel") = lcResult
        Catch

        End Try

        'Client Contact
        HttpContext.Current.Session("ClientCon_CustomLabel") = "Client Contact"
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client Contact' AND cFieldName='CAPTION'"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("ClientCon_CustomLabel") = lcResult
        Catch

        End Try

        'Activity Code
        HttpContext.Current.Session("Activity_CustomLabel") = "Activity"
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Activity Code' AND cFieldName='CAPTION'"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("Activity_CustomLabel") = lcResult
        Catch

        End Try

        'Budget
        HttpContext.Current.Session("Budget_CustomLabel") = "Budget"
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Budget' AND cFieldName='CAPTION'"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("Budget_CustomLabel") = lcResult
        Catch

        End Try

        'Estimate
        HttpContext.Current.Session("Estimate_CustomLabel") = "Estimate"
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Estimate' AND cFieldName='CAPTION'"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("Estimate_CustomLabel") = lcResult
        Catch

        End Try

        'Company
        HttpContext.Current.Session("CompanyCustomLabel") = "Company"
        ' CompanyCustomLabel is reset to Company and looked up a second time, so the session ends
        ' with the outcome of this later lookup. If this one throws, the key ends as Company even
        ' when the first lookup had found a caption.
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='CAPTION'"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("CompanyCustomLabel") = lcResult
        Catch

        End Try

        'Net Bill Label
        HttpContext.Current.Session("NetBill_CustomLabel") = "Net Bill"
        ' Net Bill, Late Fee, Hours and Invoice are stored as extra rows under cTableName
        ' 'Company', each told apart only by its cFieldName.
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName = 'Net Bill';"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("NetBill_CustomLabel") = lcResult
        Catch

        End Try

        'Late Fee Label
        HttpContext.Current.Session("LateFee_CustomLabel") = "Late Fee"
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName = 'Late Fee';"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("LateFee_CustomLabel") = lcResult
        Catch

        End Try

        'Hours Label
        HttpContext.Current.Session("Hours_CustomLabel") = "Hours"
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName = 'Hours';"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("Hours_CustomLabel") = lcResult
        Catch

        End Try

        'Invoice Label
        HttpContext.Current.Session("Invoice_CustomLabel") = "Invoice"
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName = 'Invoice';"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("Invoice_CustomLabel") = lcResult
        Catch

        End Try

        ' The service tax caption is also kept under a second key. On a hit it rewrites
        ' CMainServiceTax too, so both keys end with the same caption. On a miss, CMainServiceTax
        ' keeps whatever the earlier block set.
        HttpContext.Current.Session("gs_Company_CusLabels_12") = "Main Service Tax"
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName = 'Main Service Tax (MST)';"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then
                HttpContext.Current.Session("gs_Company_CusLabels_12") = lcResult
                HttpContext.Current.Session("CMainServiceTax") = lcResult
            End If
        Catch

        End Try

        ' This is the same two-key handling for the expense tax caption. On a hit both
        ' gs_Company_CusLabels_13 and CMainExpenseTax get the stored text. Otherwise
        ' CMainExpenseTax keeps its earlier value.
        HttpContext.Current.Session("gs_Company_CusLabels_13") = "Main Expense Tax"
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName = 'Main Expense Tax (MET)';"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then
                HttpContext.Current.Session("gs_Company_CusLabels_13") = lcResult
                HttpContext.Current.Session("CMainExpenseTax") = lcResult
            End If
        Catch

        End Try

        'Purchase order
        HttpContext.Current.Session("PurchaseOrder_CustomLabel") = "Purchase Orders"
        ' The default is the plural Purchase Orders, while the lookup uses the singular table name
        ' Purchase Order.
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Purchase Order' AND cFieldName='CAPTION'"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("PurchaseOrder_CustomLabel") = lcResult
        Catch

        End Try

        'Vendor Bill
        HttpContext.Current.Session("Vendor Bill_CustomLabel") = "Vendor Bill"
        ' The session key contains a space, Vendor Bill_CustomLabel, so callers must build the key
        ' with that space for the read to match.
        Try
            lcQuery = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Vendor Bill' AND cFieldName='CAPTION'"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("Vendor Bill_CustomLabel") = lcResult
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Reads default activity codes and the decimal-place setting from BQSTable rows chosen by
    ''' ParamName. It uses the same default-then-override pattern as gp_GetCustomLabels. After it
    ''' returns, the four activity keys hold strings and No_Decimals holds an integer.
    ''' </summary>
    Public Sub gp_GetCustomActivities()
        Dim lcResult As String
        Dim lcQuery As String = ""

        'gs_DefaultGENCOMP
        HttpContext.Current.Session("gs_DefaultGENCOMP") = "GEN:COMP"
        ' Each ParamName feeds exactly one session key. If BQSTable has several rows for a name,
        ' the value kept is whichever one the scalar call returns.
        Try
            lcQuery = "SELECT ParamValue FROM BQSTable WHERE ParamName = 'ACTIVITY_COMP' ;"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("gs_DefaultGENCOMP") = lcResult
        Catch

        End Try

        'gs_DefaultGENHOL
        HttpContext.Current.Session("gs_DefaultGENHOL") = "GEN:HOL"
        Try
            lcQuery = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_HOL';"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("gs_DefaultGENHOL") = lcResult
        Catch

        End Try

        'gs_DefaultGENSICK
        HttpContext.Current.Session("gs_DefaultGENSICK") = "GEN:SICK"
        Try
            lcQuery = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_SICK';"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("gs_DefaultGENSICK") = lcResult
        Catch

        End Try

        'gs_DefaultGENVAC
        HttpContext.Current.Session("gs_DefaultGENVAC") = "GEN:VAC"
        Try
            lcQuery = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_VAC';"
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("gs_DefaultGENVAC") = lcResult
        Catch

        End Try

        'Number of decimal places
        HttpContext.Current.Session("No_Decimals") = 2
        ' No_Decimals is stored as an Integer, not a string, so readers get a number. The default
        ' of 2 is written first so it survives a failed lookup.
        Try
            lcQuery = "SELECT ParamValue FROM BQSTable WHERE ParamName ='MISC_DECIMAL_PLACES';"

            'Executing query and storing value in lcResult variable
            lcResult = gf_ExecuteQueryScalar(lcQuery, HttpContext.Current.Session("cnGlobal"))

            ' CInt converts the text: '3' becomes 3, and '2.5' becomes 2 under VB's
            ' round-half-to-even rule. A non-numeric value such as 'abc' throws, the empty Catch
            ' absorbs it, and No_Decimals stays 2.
            If lcResult.Trim() <> "" Then HttpContext.Current.Session("No_Decimals") = CInt(lcResult)
        Catch

        End Try

    End Sub
End Module
