Imports System.Web
Imports System.Data.OleDb

Module mdlDatabaseChange
    Public Const ACCESS_ARCHIVE_FILE_EXTENSION As String = ".ar15"

    Public Sub gp_DBChangeTransactionTable()
        Dim ls_Temp As String
        Dim ls_Query As String
        Try
            ls_Temp = ""
            ls_Query = ""

            ' Reads the CHANGE_TRANSACTIONTABLE flag with "FALSE" as the default, so the block
            ' below runs only while the stored value is not exactly "TRUE". Once the flag row
            ' exists, every later call skips the migration.
            ls_Temp = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "CHANGE_TRANSACTIONTABLE", "FALSE", False, "")

            If ls_Temp <> "TRUE" Then

                gp_cnGlobal(True)

                ' The new columns go into both the live and the archive transaction tables. They
                ' must exist before the join UPDATE below fills PaymentDate and PaymentMethod from
                ' Payment.
                ls_Query = "ALTER TABLE TransactionTable  ADD  PaymentDate datetime NULL;"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Query)

                ls_Query = "ALTER TABLE TransactionTable  ADD  PaymentMethod varchar(2) NULL;"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Query)

                ls_Query = "ALTER TABLE TransactionArchive  ADD  PaymentDate datetime NULL;"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Query)

                ls_Query = "ALTER TABLE TransactionArchive  ADD  PaymentMethod varchar(2) NULL;"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Query)

                ' ReminderFor is widened to varchar(255) as part of the same one-time step.
                ls_Query = "ALTER TABLE Employee ALTER COLUMN ReminderFor varchar(255);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Query)

                ' The provider decides the UPDATE-with-join dialect. The SQL branch puts the join
                ' in a FROM clause after SET, while the other branch places the join before SET,
                ' as OLE DB Access databases expect. Both copy the same two Payment columns
                ' matched on PayID.
                If HttpContext.Current.Session("gs_DataProvider") & "".ToUpper = "SQL" Then
                    ls_Query = "UPDATE T SET T.PaymentDate=P.PayDate,T.PaymentMethod=P.PayMethod FROM TransactionTable T INNER JOIN Payment P ON T.PayID=P.PayID;"
                Else
                    ls_Query = "UPDATE  TransactionTable T INNER JOIN Payment P ON T.PayID=P.PayID  SET T.PaymentDate=P.PayDate,T.PaymentMethod=P.PayMethod ;"
                End If
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Query)


                ' The flag row is written last. If any earlier statement throws, the flag stays
                ' unset and the whole sequence is tried again on the next call.
                ls_Query = "INSERT INTO BQSTable(ParamName,ParamValue) VALUES('CHANGE_TRANSACTIONTABLE','TRUE');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Query)
            End If
        Catch ex As Exception
            ' Exceptions from any step end here and are not rethrown, so the caller cannot tell
            ' whether the migration finished.
            gp_ExceptionHandler(ex)
        End Try

    End Sub
    Public Sub gp_DBUpdateAccountTypeDisplayOrder()
        Dim ls_Temp As String
        Dim ls_Query As String
        Try
            ' Runs only when the session Mode is "HOST". In any other mode the flag is neither
            ' read nor written.
            If HttpContext.Current.Session("Mode") = "HOST" Then


                ls_Temp = ""
                ls_Query = ""

                ls_Temp = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "UPDATE_ACCOUNTYPELIST", "FALSE", False, "")

                If ls_Temp <> "TRUE" Then

                    gp_cnGlobal(True)

                    ' The CASE gives each account type ID from 0 to 15 a fixed sort value. For
                    ' example, type 2 gets 0 and sorts first, type 1 gets 10, and type 10 gets
                    ' 1000 and sorts last. The CASE has no ELSE, so any other ID gets NULL.
                    ls_Query = "UPDATE  AL SET DisplayOrder = CASE AccountTypeID WHEN 0 THEN 100 WHEN 1 THEN 10 WHEN 2 THEN 0 WHEN 3 THEN 520"
                    ls_Query &= " WHEN 4 THEN 110 WHEN 5 THEN 300 WHEN 6 THEN 600 WHEN 7 THEN 20 WHEN 8 THEN 500 WHEN 9 THEN 130"
                    ls_Query &= " WHEN 10 THEN 1000 WHEN 11 THEN 30 WHEN 12 THEN 40 WHEN 13 THEN 120 WHEN 14 THEN 700 WHEN 15 THEN 510 END"
                    ls_Query &= " FROM AccountTypeList AL;"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Query)

                    ' This copies the new type orders onto every account of that type, so it must
                    ' run after the AccountTypeList update above. Like that update, it uses only
                    ' the UPDATE ... FROM form, with no provider branch.
                    ls_Query = "UPDATE  AL SET DisplayOrder =ATL.DisplayOrder FROM AccountList AL"
                    ls_Query &= " INNER JOIN AccountTypeList ATL ON AL.AccountTypeID=ATL.AccountTypeID;"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Query)

                    ' The flag is stored only after both updates, which keeps this step one-time
                    ' per database.
                    ls_Query = "INSERT INTO BQSTable(ParamName,ParamValue) VALUES('UPDATE_ACCOUNTYPELIST','TRUE');"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Query)
                End If
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub
    Public Sub gp_DBUpdateLinkedFileTable()
        Dim ls_Temp As String
        Dim ls_Query As String
        Try
            If HttpContext.Current.Session("Mode") = "HOST" Then


                ls_Temp = ""
                ls_Query = ""

                ls_Temp = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "UPDATE_LINKEDFILETABLE", "FALSE", False, "")

                If ls_Temp <> "TRUE" Then

                    gp_cnGlobal(True)


                    ' The year-specific prefixes are replaced before the generic one. A path under
                    ' the 2012 subfolder therefore loses both the base folder and the year
                    ' segment. If the generic replace ran first, the year segment would remain
                    ' after the share prefix and the later replaces would no longer match.
                    ls_Query = "UPDATE LinkedFiles SET FileURL= REPLACE([FileURL],'C:\BillQuickData\2010\','\\10.209.131.187\Storage\')"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Query)


                    ls_Query = "UPDATE LinkedFiles SET FileURL= REPLACE([FileURL],'C:\BillQuickData\2012\','\\10.209.131.187\Storage\')"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Query)


                    ls_Query = "UPDATE LinkedFiles SET FileURL= REPLACE([FileURL],'C:\BillQuickData\2014\','\\10.209.131.187\Storage\')"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Query)


                    ls_Query = "UPDATE LinkedFiles SET FileURL= REPLACE([FileURL],'C:\BillQuickData\','\\10.209.131.187\Storage\')"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Query)


                    ' This flag marks the path rewrite as done, so repeated calls do not run the
                    ' replaces again.
                    ls_Query = "INSERT INTO BQSTable(ParamName,ParamValue) VALUES('UPDATE_LINKEDFILETABLE','TRUE');"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Query)
                End If
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub

End Module
