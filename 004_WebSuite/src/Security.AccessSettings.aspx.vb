#Region " Imports "

Imports System.Data.OleDb

#End Region
Partial Public Class Security
    Inherits System.Web.UI.Page

#Region "Procedure: fp_CreateAccessSettings() - Add access settings to datatable"

    ''' <summary>
    ''' Adds one row per access right of the named module to f_DtAccessName, pairing each caption
    ''' with its on/off flag, then rebinds the grid. pModName picks the module. pSettingValue holds
    ''' the flags as "1|" or "0|" pairs in caption order, and by default every flag is "1"
    ''' (allowed). pSettingValue is ByVal, so the supervisor override and the padding below never
    ''' reach the caller's string.
    ''' </summary>
    Private Sub fp_CreateAccessSettings(ByVal pModID As String, ByVal pModName As String, Optional ByVal pSettingValue As String = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|")
        ' Gets a fresh row from f_DtAccessName.NewRow on each pass of the loop below, so no row
        ' object is ever shared between two captions.
        Dim dRow As DataRow
        ' Zero-based position of the caption being added. Added to nCap_Len, it also picks the
        ' flag position in pSettingValue.
        Dim nSettingIdx As Integer
        ' Holds only 0 or 1, set after the Select from pModID. It is the distance between a
        ' caption's position in sAccCaption and its flag's position in pSettingValue.
        Dim nCap_Len As Short
        ' Collects the whole ";"-separated caption list of the matched module. The loop after the
        ' Select splits it into one grid row per entry, so a stray trailing ";" would add an extra
        ' blank row.
        Dim sAccCaption As String
        Dim sModID As String
        ' Every exception is swallowed. Rows added before a failure stay in f_DtAccessName,
        ' BindGrid is skipped, and the caller gets no signal. Failures that end up here include a
        ' session label missing when its Case is reached, a non-numeric pModID, and a flag
        ' position past the end of pSettingValue.
        Try
            ' If pModName matches no case, sAccCaption stays empty. Split then yields one empty
            ' entry, so one row with a blank caption is still added and reads the flag at position
            ' nCap_Len.
            sAccCaption = String.Empty
            sModID = String.Empty
            sModID = pModID
            ' Cases are tried top to bottom and the first match wins. A custom label equal to a
            ' fixed name further down (for example a label set to "Billing") therefore takes that
            ' module's captions. Each Session(...).ToString in a Case is evaluated only when the
            ' Select reaches it. A label missing from the session throws there, and the catch
            ' leaves the module without rows even if a later case would have matched.
            Select Case pModName.Trim
                ' The Activity module's captions, flags and the ViewState entry below all come
                ' from this case.
                Case Session("Activity_CustomLabel").ToString.Trim
                    ' The captions form one ";"-separated string. The position of an entry in that
                    ' string decides which flag it shows, not the "01."–"12." text. Inserting or
                    ' removing an entry in the middle moves every later caption onto a different
                    ' stored flag. A custom label that contains ";" splits into extra entries and
                    ' shifts the flags the same way.
                    sAccCaption = "01. Allow Read; 02. Allow Update; 03. Allow Delete;04. Allow Add New; " & _
                                  "05. Allow Print;06. " & Session("Activity_CustomLabel") & " Group Read;" & _
                                  "07. " & Session("Activity_CustomLabel") & " Group Update;08. Allow Group " & _
                                  "Delete;09. " & Session("Activity_CustomLabel") & " Group Add New;10. Allow" & _
                                  " Group Print;11. Access to BR and CR;12. Disable " & _
                                  Session("gs_Employee_CusLabels_0") & " Control"

                    ' The supervisor test reads the name currently in txtEmployee, trimmed and
                    ' upper-cased, so "supervisor " also matches. The fixed value replaces
                    ' whatever was stored, and because of the ElseIf it is never padded.
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Twelve "1|" pairs, one per Activity caption.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 24 Then
                        ' Padding assumes one character per flag followed by "|", so the length is
                        ' twice the flag count: 24 characters is 12 flags. A stored "1|0|" (2
                        ' flags) gets ten "1|" appended, so flags 3–12 come out allowed. Values
                        ' already 24 characters or longer pass through unchanged, and flags beyond
                        ' the last caption are never read.
                        Do Until pSettingValue.Length >= 24 : pSettingValue += "1|" : Loop
                    End If
                    ' Only the Activity module records its final value here, after the supervisor
                    ' override or the padding. Other modules leave the entry holding whatever an
                    ' earlier call stored.
                    Me.ViewState("lsPrevSettingsRightGrid") = pSettingValue
                ' Modules matched on a literal name keep that name whatever the custom labels say.
                ' The labels only change the caption text.
                Case "Billing Schedule"
                    ' Seven captions against 14 characters below, which is 7 flags.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;" & _
                                  "05. Allow access to data of all " & Session("gs_Employee_CusLabels_0").ToString.Trim & _
                                  "s;06. Disable " & Session("gs_Employee_CusLabels_0") & " Control;" & _
                                  "07. Allow Edit Billed"
                    ' Seven "1|" pairs for the seven Billing Schedule captions.
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' For a supervisor the stored flags are discarded. With pModID 0 the
                        ' seventh caption reads the empty entry after the final "|", and that
                        ' entry still reads as allowed.
                        pSettingValue = "1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 14 Then
                        ' Padding compares lengths and does not count flags, so it assumes the
                        ' stored value ends with "|". Seven flags written without the final bar
                        ' are 13 characters long, so "1|" is still appended, and the seventh flag
                        ' becomes "11" or "01" instead of "1" or "0".
                        Do Until pSettingValue.Length >= 14 : pSettingValue += "1|" : Loop
                    End If
                ' Three captions, 3 flags, 6 characters.
                Case "Archive"
                    ' Three captions and no session label. Each entry becomes column 2 of its row
                    ' exactly as split, including any spaces.
                    sAccCaption = "01. Allow Read;02. Allow Archive;03. Allow Restore"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Split gives "1", "1", "1" and a trailing "". With pModID 0, caption 03
                        ' reads that trailing blank, which still shows as allowed.
                        pSettingValue = "1|1|1|"
                    ElseIf pSettingValue.Length < 6 Then
                        ' A stored "0|" is 2 characters and becomes "0|1|1|". Read stays off,
                        ' while Archive and Restore come out allowed.
                        Do Until pSettingValue.Length >= 6 : pSettingValue += "1|" : Loop
                    End If
                ' Thirteen captions against 26 characters, which is 13 flags.
                Case "Billing"
                    ' Thirteen captions, 01 to 13. Only caption 13 inserts a session label, the
                    ' employee label as stored.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow to Bill;04. View Time Details;" & _
                                  "05. Allow Billing of Other Manager's Projects;06. View Expense Details;" & _
                                  "07. Update / Clear Memo;08. Allow Print / Process;09. Allow Print Reports;" & _
                                  "10. Allow Apply Retainer;11. Allow Apply Disc;12. Allow to Create Draft Invoices;" & _
                                  "13. Disable " & Session("gs_Employee_CusLabels_0") & " Control"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Fixed Billing value. Whatever the caller stored for this module is not
                        ' used for a supervisor.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 26 Then
                        ' 26 characters is 13 flags, one per caption when pModID is not 0. With
                        ' pModID 0, caption 13 reads the blank after the last bar.
                        Do Until pSettingValue.Length >= 26 : pSettingValue += "1|" : Loop
                    End If
                ' The Budget label is compared trimmed, while the captions insert it as stored.
                Case Session("Budget_CustomLabel").ToString.Trim  '"Budget"
                    ' Captions 03, 05 and 08 insert the Budget label as stored. Caption 06 uses
                    ' the trimmed employee label with "s" appended. Caption 09 ends in a space,
                    ' which stays part of its grid text.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Delete " & Session("Budget_CustomLabel") & _
                                  ";04. Allow Add New;05. Delete " & Session("Budget_CustomLabel") & " Row;" & _
                                  "06. Allow Access to " & Session("gs_Employee_CusLabels_0").ToString.Trim & _
                                  "s I manage;07. Allow Print;08. Allow Update Approved " & _
                                  Session("Budget_CustomLabel") & ";09. Disable " & _
                                  Session("gs_Employee_CusLabels_0") & " Control "
                    ' The appended part starts with ";" because the first string ends without one.
                    ' Dropping it would merge captions 09 and 10 into a single entry.
                    sAccCaption &= ";10. Allow Submit;11. Allow Approve"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Nine flags for eleven captions. Captions 10 and 11 land on the trailing
                        ' blank or past the end of the split, so both read as allowed for a
                        ' supervisor.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 18 Then
                        ' Padding stops at 18 characters, which is 9 flags. On a short stored
                        ' value captions 10 and 11 therefore fall to the blank default. A stored
                        ' value long enough to carry their flags passes through unchanged and sets
                        ' them.
                        Do Until pSettingValue.Length >= 18 : pSettingValue += "1|" : Loop
                    End If
                ' Captions 09–12 use a second label, ClientCon_CustomLabel, so it must also be in
                ' the session for this module's captions to read correctly.
                Case Session("Client_CustomLabel").ToString.Trim  '"Account"
                    ' Captions 05 to 08 carry the Client label and 09 to 12 the ClientCon label,
                    ' both as stored. Caption 13 uses fixed wording.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;" & _
                                "05. Allow " & Session("Client_CustomLabel") & " Group Read;" & _
                                "06. Allow " & Session("Client_CustomLabel") & " Group Update;" & _
                                "07. Allow " & Session("Client_CustomLabel") & " Group Delete;" & _
                                "08. Allow " & Session("Client_CustomLabel") & " Group New;" & _
                                "09. Allow " & Session("ClientCon_CustomLabel") & " Read;" & _
                                "10. Allow " & Session("ClientCon_CustomLabel") & " Update;" & _
                                "11. Allow " & Session("ClientCon_CustomLabel") & " Delete;" & _
                                "12. Allow " & Session("ClientCon_CustomLabel") & " New;" & _
                                "13. Allow Access to Account Tab;14. Allow Auto Add Project;15. Allow Access to Transaction History;" & _
                                "16. Disable " & Session("gs_Employee_CusLabels_0") & " Control;" & _
                                "17. Show cost related information on the Account tab"
                    ' Same leading ";" rule as the Budget case: caption 17 ends without a
                    ' separator.
                    sAccCaption += ";18. Allow Access to " & Session("Client_CustomLabel") & " Notes"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Fixed Client value. The caller's stored flags are discarded for a
                        ' supervisor.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 36 Then
                        ' 36 characters is 18 flags, one per Client caption with pModID not 0.
                        Do Until pSettingValue.Length >= 36 : pSettingValue += "1|" : Loop
                    End If
                ' Two captions, 2 flags, 4 characters.
                Case Session("CompanyCustomLabel").ToString.Trim
                    ' Two captions, and the Company label does not appear in either of them. It
                    ' only selects this case.
                    sAccCaption = "01. Allow Read;02. Allow Update"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Two flags, one per caption.
                        pSettingValue = "1|1|"
                    ElseIf pSettingValue.Length < 4 Then
                        ' A blank stored value is padded to "1|1|", so both rights come out
                        ' allowed.
                        Do Until pSettingValue.Length >= 4 : pSettingValue += "1|" : Loop
                    End If
                ' The Time Entry label is compared trimmed. Captions 05, 07, 14, 17, 20 and 43
                ' insert it as stored, and caption 39 inserts it with every "y" replaced.
                Case Session("TECustomLabel").ToString.Trim
                    ' Six scalar queries on Session("cnGlobal") run on every call for this module
                    ' before any caption is built. Each one only names one of the captions 29–31
                    ' and 40–42.
                    Dim strcustom1 As String = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName = 'Other1'", Session("cnGlobal"))
                    ' The second Time Entry custom caption, shown in caption 30.
                    Dim strcustom2 As String = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName = 'Other2'", Session("cnGlobal"))
                    ' The third custom caption, shown in caption 31.
                    Dim strcustom3 As String = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName = 'Other3'", Session("cnGlobal"))
                    ' The fourth custom caption. It is not shown until caption 40, after the fixed
                    ' captions 32 to 39.
                    Dim strcustom4 As String = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName = 'Other4'", Session("cnGlobal"))
                    ' The fifth custom caption, shown in caption 41.
                    Dim strcustom5 As String = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName = 'Other5'", Session("cnGlobal"))
                    ' The sixth custom caption, shown in caption 42.
                    Dim strcustom6 As String = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName = 'Other6'", Session("cnGlobal"))
                    ' A custom field with an empty caption is listed as "Custom 1" to "Custom 6",
                    ' so the entry keeps its place in the list. VB string comparison treats
                    ' Nothing as equal to "", so a Nothing result takes the fallback too.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;" & _
                                "05. Allow Access to " & Session("TECustomLabel") & " of all " & Session("gs_Employee_CusLabels_0").ToString.Trim & "s;06. Disable Sending " & _
                                "Time Entries to Excel;07. Allow to Approve " & Session("TECustomLabel") & ";" & _
                                "08. Allow Change Billable/Non-Billable;09. Allow Change Feature;" & _
                                "10. Show Amount Spent During Entry;11. Allow Print;12. Allow Copy & Paste;" & _
                                "13. Allow Adjust Date beyond Global Setting restriction;14. Allow Edit Billed " & Session("TECustomLabel") & ";" & _
                                "15. Allow Edit Memo;16. Show Bill Rate and Cost Rates;" & _
                                "17. Allow Edit Approved " & Session("TECustomLabel") & ";" & _
                                "18. Allow Edit " & Session("Activity_CustomLabel") & " Description;" & _
                                "19. Allow Access to " & Session("gs_Employee_CusLabels_0").ToString.Trim & "s I manage;" & _
                                "20. Allow Mark " & Session("TECustomLabel") & " as Over Time;" & _
                                "21. Show Submit options when submitting Time;" & _
                                "22. Allow Approve My time entries;23. Disable " & Session("gs_Employee_CusLabels_0") & _
                                " Control;24. Show WUD;25. Show Amount;26. Allow Edit Amount;27. Hide Cost Rate;28. Show Classification;" & _
                                "29. Allow Access to " & IIf(strcustom1 = "", "Custom 1", strcustom1) & _
                                ";30. Allow Access to " & IIf(strcustom2 = "", "Custom 2", strcustom2) & _
                                ";31. Allow Access to " & IIf(strcustom3 = "", "Custom 3", strcustom3) & _
                                ";32. Allow Access to Sheet View;33. Allow Access to Simple Time Card" & _
                                ";34. Allow Access to Calendar View" & _
                                ";35. Apply " & Session("gs_Project_CusLabels_0").ToString & " Control on top of " & Session("gs_Employee_CusLabels_0").ToString & " Control" & _
                                ";36. Limit Editing to Self Only" & _
                                ";37. Hide Income Account" & _
                                ";38. Hide Expense Account;"
                    ' No leading ";" here because the preceding string already ends with "Hide
                    ' Expense Account;". Replace swaps every lowercase "y" in the label, not just
                    ' a final one: "Time Entry" becomes "Time Entries".
                    sAccCaption &= "39. Allow access only to " & Session("TECustomLabel").ToString.Replace("y", "ies") & _
                                    " of " & Session("gs_Project_CusLabels_0").ToString & "s I Manage"
                    ' Captions 40 to 42 take the fourth to sixth custom names. The first three
                    ' custom names sit at 29 to 31, so moving either group shifts every flag after
                    ' it.
                    sAccCaption += ";40. Allow Access to " & IIf(strcustom4 = "", "Custom 4", strcustom4) & _
                                ";41. Allow Access to " & IIf(strcustom5 = "", "Custom 5", strcustom5) & _
                                ";42. Allow Access to " & IIf(strcustom6 = "", "Custom 6", strcustom6)
                    ' Each of the last three appends starts with ";" because the text before it
                    ' ends without a separator.
                    sAccCaption += ";43. Allow To Mark " & Session("TECustomLabel") & " as Xtra"
                    ' Caption 44, fixed wording.
                    sAccCaption += ";44. Allow Edit Classification"
                    ' Caption 45 is the final entry. Nothing is appended after it, so no trailing
                    ' ";" adds an empty row.
                    sAccCaption += ";45. Allow Edit Submitted Entry"
                    ' The fixed supervisor value holds a single "0", so that right shows off even
                    ' for a supervisor.
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Fixed Time Entry value, used instead of anything the caller passed.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|0|1|1|1|1|"
                    ElseIf pSettingValue.Length < 76 Then
                        ' 76 characters is 38 flags for 45 captions. On a short stored value
                        ' captions 39 to 45 read the trailing blank or past the end and show
                        ' allowed. A stored value with 45 or more flags is left as it is.
                        Do Until pSettingValue.Length >= 76 : pSettingValue += "1|" : Loop
                    End If
                ' This label also appears in the "Disable ... Control" caption of most other
                ' modules, so its value changes captions throughout this method.
                Case Session("gs_Employee_CusLabels_0").ToString().Trim()  '"Employee"
                    ' Fifteen captions. Captions 05 and 13 use the trimmed employee label with "s"
                    ' appended, while captions 06 to 10 insert it as stored.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;" & _
                                "05. Allow Access to all " & Session("gs_Employee_CusLabels_0").ToString.Trim & "s data;06. Allow " & _
                                Session("gs_Employee_CusLabels_0") & " Group Read;07. Allow " & Session("gs_Employee_CusLabels_0") & _
                                " Group Update;08. Allow " & Session("gs_Employee_CusLabels_0") & " Group Delete;09. Allow " & _
                                Session("gs_Employee_CusLabels_0") & " Group New;10. Allow " & Session("gs_Employee_CusLabels_0") & _
                                " Group Print;11. Show Reminders;12. Allow Read Rate;13. Allow Access to " & Session("gs_Employee_CusLabels_0").ToString.Trim & _
                                "s I manage;14. Show cost related information on the Performance tab"
                    ' Appended with a leading ";" because caption 14 ends without one. The label
                    ' here is inserted as stored.
                    sAccCaption += ";15. Allow Access to " & Session("gs_Employee_CusLabels_0") & " Notes"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Fixed Employee value, replacing the stored flags for a supervisor.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 28 Then
                        ' 28 characters is 14 flags for 15 captions. On a padded value caption 15
                        ' reads the blank after the last bar and shows allowed.
                        Do Until pSettingValue.Length >= 28 : pSettingValue += "1|" : Loop
                    End If
                ' Same layout as the Time Entry case, but the six custom captions are read from
                ' the Expense Log table.
                Case Session("ELCustomLabel").ToString.Trim
                    ' The first Expense Log custom caption, shown in caption 29.
                    Dim strcustom1 As String = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName = 'Other1'", Session("cnGlobal"))
                    ' The second Expense Log custom caption, shown in caption 30.
                    Dim strcustom2 As String = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName = 'Other2'", Session("cnGlobal"))
                    ' The third, shown in caption 31.
                    Dim strcustom3 As String = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName = 'Other3'", Session("cnGlobal"))
                    ' The fourth, shown in caption 40 after the fixed captions 32 to 39.
                    Dim strcustom4 As String = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName = 'Other4'", Session("cnGlobal"))
                    ' The fifth, shown in caption 41.
                    Dim strcustom5 As String = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName = 'Other5'", Session("cnGlobal"))
                    ' The sixth, shown in caption 42.
                    Dim strcustom6 As String = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName = 'Other6'", Session("cnGlobal"))
                    ' Caption 06 trims the Expense Log label and adds "(s)". Captions 32 and 33
                    ' insert it untrimmed through ToString. Caption 07 uses fixed wording rather
                    ' than the label.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;" & _
                                "05. Allow Access to " & Session("ELCustomLabel").ToString.Trim & " of all " & Session("gs_Employee_CusLabels_0").ToString.Trim & "s;06. Disable Sending " & _
                                Session("ELCustomLabel").ToString.Trim & "(s) to Excel;07. Allow Approve Expense" & _
                                " Entries;08. Allow Change Billable/Non-Billable;09. Allow Change;" & _
                                "10. Allow Reimburse;11. Allow Mark Paid;12. Allow Copy & Paste;" & _
                                "13. Show Amount Spent during Entry;" & _
                                "14. Allow Adjust Date beyond Global Setting restriction;" & _
                                "15. Allow Edit Billed Expense Entries;" & _
                                "16. Allow Edit Approved Expense Entry;" & _
                                "17. Allow Edit Memos;18. Allow Print;" & _
                                "19. Allow Edit Expense Description;" & _
                                "20. Allow Access to " & Session("gs_Employee_CusLabels_0").ToString.Trim & "s I manage;" & _
                                "21. Show Submit options when submiting Expense;" & _
                                "22. Allow Approve My expense entries;" & _
                                "23. Disable " & Session("gs_Employee_CusLabels_0") & " Control;24. Show Markup;" & _
                                "25. Show Charge Amount;26. Show Cost Amount;27. Show Cost;28. Show Classification;" & _
                                "29. Allow Access to " & IIf(strcustom1 = "", "Custom 1", strcustom1) & _
                                ";30. Allow Access to " & IIf(strcustom2 = "", "Custom 2", strcustom2) & _
                                ";31. Allow Access to " & IIf(strcustom3 = "", "Custom 3", strcustom3) & _
                                ";32. Allow Access to " & Session("ELCustomLabel").ToString() & _
                                ";33. Allow Access to Simple " & Session("ELCustomLabel").ToString() & _
                                ";34. Allow Edit Currency Multiplier" & _
                                ";35. Apply " & Session("gs_Project_CusLabels_0").ToString & " Control on top of " & Session("gs_Employee_CusLabels_0").ToString & " Control" & _
                                ";36. Limit Editing to Self Only" & _
                                ";37. Hide Income Account" & _
                                ";38. Hide Expense Account"
                    ' A leading ";" is needed here because caption 38 ends without one, unlike the
                    ' Time Entry case where the separator sits before this line.
                    sAccCaption &= ";39. Allow access only to " & Session("ELCustomLabel").ToString & _
                                    " of " & Session("gs_Project_CusLabels_0").ToString & "s I Manage"
                    ' The fourth to sixth Expense Log custom names fill captions 40 to 42,
                    ' matching the Time Entry positions.
                    sAccCaption += ";40. Allow Access to " & IIf(strcustom4 = "", "Custom 4", strcustom4) & _
                                ";41. Allow Access to " & IIf(strcustom5 = "", "Custom 5", strcustom5) & _
                                ";42. Allow Access to " & IIf(strcustom6 = "", "Custom 6", strcustom6)
                    ' Caption 43 inserts the Expense Log label as stored.
                    sAccCaption += ";43. Allow To Mark " & Session("ELCustomLabel") & " as Xtra"
                    sAccCaption += ";44. Allow Edit Classification"
                    ' Caption 45 ends the list with no trailing ";", so no empty row is added.
                    sAccCaption += ";45. Allow Edit Submitted Entry"
                    ' Same fixed value as the Time Entry case, including its single "0".
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|0|1|1|1|1|"
                    ElseIf pSettingValue.Length < 76 Then
                        ' 76 characters, 38 flags, for 45 captions. This is the same gap as in the
                        ' Time Entry case, so captions 39 to 45 on a short stored value show
                        ' allowed.
                        Do Until pSettingValue.Length >= 76 : pSettingValue += "1|" : Loop
                    End If
                ' Literal key. It only matches a name that reads exactly "Service Fee Schedule"
                ' after Trim.
                Case "Service Fee Schedule"
                    ' Seven captions. Only caption 07 uses a session label.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Delete SFS;04. Allow Add New;" & _
                                "05. Allow Delete SFS Row;06. Allow Print;07. Disable " & Session("gs_Employee_CusLabels_0") & " Control"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Seven flags. With pModID 0, caption 07 reads the trailing blank.
                        pSettingValue = "1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 14 Then
                        ' 14 characters, 7 flags, one per caption.
                        Do Until pSettingValue.Length >= 14 : pSettingValue += "1|" : Loop
                    End If
                ' Literal key with the same seven-caption layout as Service Fee Schedule. "EFS"
                ' replaces "SFS" in captions 03 and 05.
                Case "Expense Fee Schedule"
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Delete EFS;04. Allow Add New;" & _
                                "05. Allow Delete EFS Row;06. Allow Print;07. Disable " & Session("gs_Employee_CusLabels_0") & " Control"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Fixed value of seven flags, as in the Service Fee Schedule case.
                        pSettingValue = "1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 14 Then
                        ' 14 characters, 7 flags.
                        Do Until pSettingValue.Length >= 14 : pSettingValue += "1|" : Loop
                    End If
                ' Twenty captions against 40 characters, which is 20 flags.
                Case "Invoice Review"
                    ' Twenty captions. Caption 06 uses the trimmed employee label with "s"
                    ' appended, and caption 12 inserts the label as stored.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow to Reverse Invoices;04. Allow Print & Preview Invoices;" & _
                                  "05. Allow Edit Memo;06. Allow Access to Data of all " & Session("gs_Employee_CusLabels_0").ToString.Trim & "s;" & _
                                  "07. Allow Email Invoices;08. Allow Print Statements;09. Allow Change Invoice Number;" & _
                                  "10. Allow Editing of Description and Memo fields for Billed Entries;" & _
                                  "11. Allow Change Invoice Date;12. Disable " & Session("gs_Employee_CusLabels_0") & " Control;13. Allow Editing of Posted Invoice;14. Allow to Post Invoices;" & _
                                  "15. Allow Approve;16. Allow Edit Approved Invoices;17. Allow to Create Late Fee Invoices;" & _
                                  "18. Allow Reverse Draft Invoices;19. Allow Reverse Posted Invoice;20. Allow edit Net Bill Amount on Late Fee Invoices"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Fixed Invoice Review value, replacing the caller's flags.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 40 Then
                        ' A stored value of 40 characters or more passes through untouched, so its
                        ' extra flags are simply never read.
                        Do Until pSettingValue.Length >= 40 : pSettingValue += "1|" : Loop
                    End If

                ' Eleven captions, 22 characters, 11 flags.
                Case "Payment"
                    ' Eleven captions. Caption 11 spans three source lines but is still one entry,
                    ' because only ";" separates entries.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;" & _
                                  "05. Allow Access to Data of all " & Session("gs_Employee_CusLabels_0").ToString.Trim & _
                                  "s;06. Access to Prev Payment;07. Allow Print;08. Allow Download Credit Card Payments;" & _
                                  "09. Allow Apply Payments via Credit Card;10. Allow Credit Card Processing;11. Disable " & _
                                  Session("gs_Employee_CusLabels_0") & _
                                  " Control"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Fixed Payment value.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 22 Then
                        ' 22 characters, 11 flags, one per caption.
                        Do Until pSettingValue.Length >= 22 : pSettingValue += "1|" : Loop
                    End If
                ' Two captions, 2 flags, 4 characters.
                Case "User Preferences"
                    ' Literal key. Its two captions are worded the same as those of the Company
                    ' and Custom Labels cases.
                    sAccCaption = "01. Allow Read;02. Allow Update"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Two flags, one per caption.
                        pSettingValue = "1|1|"
                    ElseIf pSettingValue.Length < 4 Then
                        ' 4 characters, 2 flags.
                        Do Until pSettingValue.Length >= 4 : pSettingValue += "1|" : Loop
                    End If
                ' The Project label also builds the compound keys of the later Notes, Notes
                ' Category, Center and Control cases. Changing it renames all of those modules at
                ' once.
                Case Session("gs_Project_CusLabels_0").ToString().Trim()  '"Project"
                    ' Nineteen captions. Captions 06 to 09 insert the Project label untrimmed, and
                    ' caption 15 inserts the employee label untrimmed.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;" & _
                                "05. Allow Access to other Manager's data;06. Allow " & _
                                Session("gs_Project_CusLabels_0").ToString() & " Group Read;07. Allow " & _
                                Session("gs_Project_CusLabels_0").ToString() & " Group Update;08. Allow " & _
                                Session("gs_Project_CusLabels_0").ToString() & " Group Delete;09. Allow " & _
                                Session("gs_Project_CusLabels_0").ToString() & " Group Add New;10. Allow View Accounts;" & _
                                "11. Allow set Billing Information;12. Allow set Details Tab;13. Allow merge;" & _
                                "14. Allow Access to Transaction History;15. Disable " & Session("gs_Employee_CusLabels_0") & _
                                " Control;16. Show Contract Amount;17. Show cost related information on the Account tab"
                    ' Appended with a leading ";" because caption 17 ends without one.
                    sAccCaption &= ";18. Allow Edit " & _
                                Session("gs_Project_CusLabels_0").ToString() & " Accounts;" & _
                                "19. Allow Edit " & Session("gs_Project_CusLabels_0").ToString() & " Class"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Fixed Project value. With pModID 0, each caption reads the flag one
                        ' position later in it.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 34 Then
                        ' 34 characters is 17 flags for 19 captions. On a padded short value
                        ' captions 18 and 19 read the blank after the last bar or past the end,
                        ' and show allowed.
                        Do Until pSettingValue.Length >= 34 : pSettingValue += "1|" : Loop
                    End If
                ' Fourteen captions against 28 characters, which is 14 flags.
                Case "Standard Reports"
                    ' Fourteen captions. Captions 03, 04, 06, 07 and 08 each carry a different
                    ' module label, inserted untrimmed, and a missing one only leaves a gap in the
                    ' text.
                    sAccCaption = "01. Allow Read;02. Aging Report;03. " & Session("Activity_CustomLabel") & _
                        " Reports;04. " & Session("EC_CustomLabel") & " Report;05. Billing Reports;" & _
                        "06. " & Session("Client_CustomLabel") & " Reports;07. " & Session("CompanyCustomLabel") & _
                        " Reports;08. " & Session("gs_Employee_CusLabels_0") & " Reports;09. Project " & _
                        "Reports;10. Payment Reports;11. Analysis Reports;12. Recent Reports (Navigator);13. Disable " & _
                        Session("gs_Employee_CusLabels_0") & " Control;14. Accounts Payable"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Fixed Standard Reports value.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 28 Then
                        ' 28 characters, 14 flags, one per caption.
                        Do Until pSettingValue.Length >= 28 : pSettingValue += "1|" : Loop
                    End If
                ' Literal key. It is reached only after every earlier case has failed to match.
                Case "Custom Reports"
                    ' Five captions. Only caption 05 uses a session label.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;05. Disable " & Session("gs_Employee_CusLabels_0") & " Control"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Five flags. With pModID 0, caption 05 reads the trailing blank.
                        pSettingValue = "1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 10 Then
                        ' 10 characters, 5 flags.
                        Do Until pSettingValue.Length >= 10 : pSettingValue += "1|" : Loop
                    End If
                Case "Report Center"
                    ' By the time this case is reached, the Select has already called ToString on
                    ' the Time Entry, Expense Log and Budget labels while testing earlier cases.
                    ' It has not done so on the Estimate label, whose case comes later. A missing
                    ' Estimate label therefore throws here, and the module gets no rows.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;05. Disable " & _
                         Session("gs_Employee_CusLabels_0") & " Control;06. Show Master Screen Cost Rates on Reports;" & _
                         "07. Show " & Session("TECustomLabel").ToString() & " Cost Rate on Reports;" & _
                         "08. Show " & Session("ELCustomLabel").ToString() & " Cost Rate on Reports;" & _
                         "09. Show " & Session("Budget_CustomLabel").ToString() & " / " & _
                         Session("Estimate_CustomLabel").ToString() & " Cost Rate on Reports"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Fixed Report Center value.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 18 Then
                        ' 18 characters, 9 flags, one per caption.
                        Do Until pSettingValue.Length >= 18 : pSettingValue += "1|" : Loop
                    End If
                ' Literal key with four captions and no session label.
                Case "Global Settings"
                    ' Four captions, fixed wording.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Restore;04. Allow Change Database Password"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Four flags, one per caption.
                        pSettingValue = "1|1|1|1|"
                    ElseIf pSettingValue.Length < 8 Then
                        ' 8 characters, 4 flags.
                        Do Until pSettingValue.Length >= 8 : pSettingValue += "1|" : Loop
                    End If
                ' This label is compared without Trim, unlike the others. Since pModName is
                ' trimmed, it only matches when the label is stored without leading or trailing
                ' spaces.
                Case Session("EC_CustomLabel")
                    ' The EC label is inserted untrimmed in captions 06, 07 and 09. Captions 08
                    ' and 10 use fixed wording.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;" & _
                                  "05. Allow Print;06. " & _
                                  Session("EC_CustomLabel") & " Group Read;07. " & Session("EC_CustomLabel") & _
                                  " Group Update;08. Allow Group Delete;09. " & Session("EC_CustomLabel") & _
                                  " Group Add New;10. Allow Group Print;11. Access to Cost Rate and Markup;" & _
                                  "12. Disable " & Session("gs_Employee_CusLabels_0") & " Control"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Fixed value for this module.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 24 Then
                        ' 24 characters, 12 flags, one per caption.
                        Do Until pSettingValue.Length >= 24 : pSettingValue += "1|" : Loop
                    End If
                ' Literal key.
                Case "Utilities Menu"
                    ' Nine captions. Caption 09 ends with the employee label and nothing after it.
                    sAccCaption = "01. Allow Repair Compact;02. Allow to Repair " & Session("TECustomLabel") & " Table;" & _
                                  "03. Allow to Repair " & Session("ELCustomLabel") & " Table;" & _
                                  "04. Allow Recalc Acc Summ;05. Allow Change ID Codes;" & _
                                  "06. Allow Backup;" & _
                                  "07. Allow QuickUpdate;08. Allow Import Industry Codes;" & _
                                  "09. Allow to Reassign " & Session("gs_Employee_CusLabels_0")
                    ' Ten flags for nine captions. With pModID 0 the captions read flags 2–10, so
                    ' this value covers both offsets.
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 20 Then
                        ' 20 characters is 10 flags, one more than the nine captions, so the
                        ' padded value also covers the pModID 0 shift.
                        Do Until pSettingValue.Length >= 20 : pSettingValue += "1|" : Loop
                    End If
                Case "Timer"
                    ' Eleven captions. The "Employee" in caption 09 is fixed text and not the
                    ' session label. Caption 10 uses both the Project and employee labels through
                    ' ToString.
                    sAccCaption = "01. Allow to Run Timer;02. Allow to Log;03. Allow multiple timers;" & _
                                  "04. Allow access to all " & Session("gs_Employee_CusLabels_0").ToString.Trim & "s data;" & _
                                  "05. Allow to Change Billable/NonBillable;" & _
                                  "06. Allow adjust Time;07. Allow Adjust Date beyond Global Setting restriction;" & _
                                  "08. Hide B-Hours;09. Disable Employee Control;10. Apply " & _
                                  Session("gs_Project_CusLabels_0").ToString & _
                                  " Control on top of " & _
                                  Session("gs_Employee_CusLabels_0").ToString & _
                                  " Control;11. Limit editing to Self Only"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Fixed Timer value.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 22 Then
                        ' 22 characters, 11 flags, one per caption.
                        Do Until pSettingValue.Length >= 22 : pSettingValue += "1|" : Loop
                    End If
                ' Literal key. Import and Export share the same two-caption layout.
                Case "Import"
                    ' Caption 02 inserts the employee label as stored.
                    sAccCaption = "01. Allow Import;02. Disable " & Session("gs_Employee_CusLabels_0") & " Control"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Two flags, one per caption.
                        pSettingValue = "1|1|"
                    ElseIf pSettingValue.Length < 4 Then
                        ' 4 characters, 2 flags.
                        Do Until pSettingValue.Length >= 4 : pSettingValue += "1|" : Loop
                    End If
                Case "Export"
                    ' The same layout as Import with "Export" in caption 01.
                    sAccCaption = "01. Allow Export;02. Disable " & Session("gs_Employee_CusLabels_0") & " Control"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Two flags.
                        pSettingValue = "1|1|"
                    ElseIf pSettingValue.Length < 4 Then
                        ' 4 characters, 2 flags.
                        Do Until pSettingValue.Length >= 4 : pSettingValue += "1|" : Loop
                    End If
                ' Literal key.
                Case "Reminder"
                    ' The body reads no session value, so once this case is matched, the only
                    ' failures left are in the row loop.
                    sAccCaption = "01. Allow Read;02. Allow Remove"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Two flags.
                        pSettingValue = "1|1|"
                    ElseIf pSettingValue.Length < 4 Then
                        ' 4 characters, 2 flags.
                        Do Until pSettingValue.Length >= 4 : pSettingValue += "1|" : Loop
                    End If
                ' Caption text is kept exactly as written, so caption 01 shows "01.Allow Read"
                ' with no space and caption 20 shows a double space.
                Case "Find"
                    ' Some labels here (Estimate, PurchaseOrder, VNDR) are only concatenated, not
                    ' compared. A missing one leaves a blank in the caption rather than throwing.
                    sAccCaption = "01.Allow Read;02. Allow " & Session("Activity_CustomLabel") & ";03. Allow " & Session("Budget_CustomLabel") & _
                                  ";04. Allow " & Session("Client_CustomLabel") & ";05. Allow " & Session("ClientCon_CustomLabel") & ";" & _
                                  "06. Allow " & Session("gs_Employee_CusLabels_0") & ";07. Allow " & Session("EC_CustomLabel") & ";08. Allow " & Session("ELCustomLabel") & ";09. Allow Fee Schedule" & ";" & _
                                  "10. Allow Payment" & ";11. Allow Project" & ";12. Allow " & Session("TECustomLabel") & ";" & _
                                  "13. Allow Transaction;" & _
                                  "14. Allow " & Session("Estimate_CustomLabel") & ";15. Allow " & Session("VNDRCustonLabel") & ";" & _
                                  "16. Allow " & Session("PurchaseOrder_CustomLabel") & ";17. Allow " & Session("VNDRCustonLabel") & " Bill;" & _
                                  "18. Allow Chart Of Accounts;19. Allow Personal TimeOff;" & _
                                  "20.  Allow " & Session("EC_CustomLabel") & " Fee Schedule"

                    ' Twenty-two flags for twenty captions. The two extra flags are never shown,
                    ' and both offsets stay within the value.
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 44 Then
                        ' 44 characters, 22 flags. Two flags beyond the twenty captions are never
                        ' read.
                        Do Until pSettingValue.Length >= 44 : pSettingValue += "1|" : Loop
                    End If
                Case "Security"
                    ' Six captions. The sixth is written "6." rather than "06.", which changes
                    ' only its text, since its position picks the flag.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Change Password;" & _
                                  "04. Allow Turn Security on/off;05. Allow Self Only;6. Allow Change Password [Password Tab]"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' The fourth flag is "0". With pModID other than 0, "04. Allow Turn
                        ' Security on/off" shows off for a supervisor. With pModID 0 the
                        ' one-position shift puts that "0" on caption 03 instead. Seven flags for
                        ' six captions keep either offset within the value.
                        pSettingValue = "1|1|1|0|1|1|1|"
                    ElseIf pSettingValue.Length < 14 Then
                        ' 14 characters, 7 flags for six captions, enough for either offset.
                        Do Until pSettingValue.Length >= 14 : pSettingValue += "1|" : Loop
                    End If
                ' Compared trimmed, while the "Bill" and "Pay ... Bills" cases further down build
                ' their keys from the same label plus fixed text.
                Case Session("VNDRCustonLabel").ToString.Trim
                    ' Sixteen captions. Caption 05 uses the trimmed employee label, and captions
                    ' 06 to 10 insert the VNDR label as stored.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;" & _
                                "05. Allow access to all " & Session("gs_Employee_CusLabels_0").ToString.Trim & "s data;06. Allow " & _
                                Session("VNDRCustonLabel") & " Group Read;07. Allow " & Session("VNDRCustonLabel") & _
                                " Group Update;08.  Allow " & Session("VNDRCustonLabel") & " Group Delete;" & _
                                "09. Allow " & Session("VNDRCustonLabel") & " Group New;" & _
                                "10. Allow " & Session("VNDRCustonLabel") & " Group Print;" & _
                                "11. Show Reminders;" & _
                                "12. Allow Read Rate;13. Allow to Read History tab;14. Allow to Read Detail tab;" & _
                                "15. Show cost related information on the Account tab"
                    ' Leading ";" because caption 15 ends without one.
                    sAccCaption += ";16. Allow Access to " & Session("VNDRCustonLabel") & " Notes"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Fixed value for this module.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 30 Then
                        ' 30 characters is 15 flags for 16 captions. On a padded short value
                        ' caption 16 reads the blank after the last bar and shows allowed.
                        Do Until pSettingValue.Length >= 30 : pSettingValue += "1|" : Loop
                    End If
                ' Literal key.
                Case "Custom Labels"
                    ' Two captions, the same wording as User Preferences.
                    sAccCaption = "01. Allow Read;02. Allow Update"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Two flags.
                        pSettingValue = "1|1|"
                    ElseIf pSettingValue.Length < 4 Then
                        ' 4 characters, 2 flags.
                        Do Until pSettingValue.Length >= 4 : pSettingValue += "1|" : Loop
                    End If
                ' Built by plain concatenation with no Trim, so both labels must be stored without
                ' surrounding spaces to match the trimmed pModName, for example "Project/Employee
                ' Control".
                Case Session("gs_Project_CusLabels_0") & "/" & _
                                Session("gs_Employee_CusLabels_0") & " Control"
                    ' Five captions. The "Projects" in caption 05 is fixed text and not the
                    ' Project label.
                    sAccCaption = "01. Allow Read;02. Allow Update;03.  Allow Delete;04. Allow Add New;" & _
                                  "05. Allow to View All Projects"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Five flags. With pModID 0, caption 05 reads the trailing blank.
                        pSettingValue = "1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 10 Then
                        ' 10 characters, 5 flags.
                        Do Until pSettingValue.Length >= 10 : pSettingValue += "1|" : Loop
                    End If
                Case "Integration"
                    ' Six captions and no session label.
                    sAccCaption = "01. Allow Sync Settings;02. Allow Send;03. Allow Get;04. Allow Sync;" & _
                                  "05. Allow Wizard;06. Allow Access to Sync Reports"

                    ' Seven flags for six captions. With pModID 0, captions 01–06 read flags 2–7.
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 14 Then
                        ' 14 characters, 7 flags, one more than the captions.
                        Do Until pSettingValue.Length >= 14 : pSettingValue += "1|" : Loop
                    End If
                ' The Estimate label is compared trimmed. The captions below insert it as stored
                ' in captions 03, 05 and 08.
                Case Session("Estimate_CustomLabel").ToString.Trim()  '"Estimate"
                    ' The same eleven-caption layout as Budget, with the Estimate label. Unlike
                    ' Budget, caption 09 ends without a trailing space.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Delete " & Session("Estimate_CustomLabel") & _
                                  ";04. Allow Add New;05. Allow Delete " & Session("Estimate_CustomLabel") & " Row;" & _
                                  "06. Allow Access to " & Session("gs_Employee_CusLabels_0").ToString.Trim & _
                                  "s I manage;07. Allow Print;08. Allow Update Approved " & _
                                  Session("Estimate_CustomLabel") & ";09. Disable " & _
                                  Session("gs_Employee_CusLabels_0") & " Control"
                    ' Leading ";" because caption 09 ends with "Control" and no separator.
                    sAccCaption &= ";10. Allow Submit;11. Allow Approve"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Nine flags for eleven captions, as in the Budget case. Captions 10 and
                        ' 11 read the blank default.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 18 Then
                        ' 18 characters, 9 flags.
                        Do Until pSettingValue.Length >= 18 : pSettingValue += "1|" : Loop
                    End If
                ' Literal key.
                Case "Document Management"
                    ' Five captions. Caption 05 inserts the employee label as stored.
                    sAccCaption = "01. Allow Read;02. Allow Create Folder;03. Allow View Files;04. Allow View Email;" & _
                                  "05. Disable " & Session("gs_Employee_CusLabels_0") & " Control"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Five flags.
                        pSettingValue = "1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 10 Then
                        ' 10 characters, 5 flags.
                        Do Until pSettingValue.Length >= 10 : pSettingValue += "1|" : Loop
                    End If
                ' Literal key.
                Case "Log Viewer"
                    ' Three captions with fixed wording.
                    sAccCaption = "01. Allow Read;02. Allow Delete;03. Allow Print"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Three flags.
                        pSettingValue = "1|1|1|"
                    ElseIf pSettingValue.Length < 6 Then
                        ' 6 characters, 3 flags.
                        Do Until pSettingValue.Length >= 6 : pSettingValue += "1|" : Loop
                    End If
                ' Literal key.
                Case "Currency Manager"
                    ' Five captions, fixed wording.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;" & _
                        "05. Allow Print"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Five flags.
                        pSettingValue = "1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 10 Then
                        ' 10 characters, 5 flags.
                        Do Until pSettingValue.Length >= 10 : pSettingValue += "1|" : Loop
                    End If
                ' Literal key.
                Case "Message"
                    ' Three captions. The double space in caption 03 stays in its grid text.
                    sAccCaption = "01. Allow Read;02. Allow Send Messages;03.  Allow Delete"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Three flags.
                        pSettingValue = "1|1|1|"
                    ElseIf pSettingValue.Length < 6 Then
                        ' 6 characters, 3 flags.
                        Do Until pSettingValue.Length >= 6 : pSettingValue += "1|" : Loop
                    End If
                ' Literal key.
                Case "Terms"
                    ' Five captions, fixed wording.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;05. Allow Print"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Five flags.
                        pSettingValue = "1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 10 Then
                        ' 10 characters, 5 flags.
                        Do Until pSettingValue.Length >= 10 : pSettingValue += "1|" : Loop
                    End If
                ' Literal key.
                Case "Retainer History"
                    ' Two captions. Caption 02 inserts the employee label.
                    sAccCaption = "01. Allow Delete Retainer Invoice;02. Disable " & Session("gs_Employee_CusLabels_0") & " Control"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Two flags.
                        pSettingValue = "1|1|"
                    ElseIf pSettingValue.Length < 4 Then
                        ' 4 characters, 2 flags.
                        Do Until pSettingValue.Length >= 4 : pSettingValue += "1|" : Loop
                    End If
                ' Literal key.
                Case "Auto Complete"
                    ' Six captions, fixed wording.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;" & _
                                    "05. Allow Update Shared;06. Allow Delete Shared"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' A single flag for six captions. Caption 01 reads it, and captions 02 to
                        ' 06 fall on the trailing blank or past the end, so all read as allowed.
                        ' With pModID 0, even caption 01 reads the blank.
                        pSettingValue = "1|"
                    ElseIf pSettingValue.Length < 12 Then
                        ' 12 characters, 6 flags, one per caption.
                        Do Until pSettingValue.Length >= 12 : pSettingValue += "1|" : Loop
                    End If
                ' Literal key.
                Case "Credit Memo"
                    ' Six captions. Caption 06 inserts the employee label.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Print;" & _
                                    "05. Allow Create New Credit Memo;06. Disable " & Session("gs_Employee_CusLabels_0") & " Control"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Six flags.
                        pSettingValue = "1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 12 Then
                        ' 12 characters, 6 flags.
                        Do Until pSettingValue.Length >= 12 : pSettingValue += "1|" : Loop
                    End If
                ' An exact match, so "<label> Notes Category" does not fall in here; it has its
                ' own case further down.
                Case Session("gs_Project_CusLabels_0").ToString.Trim & " Notes"
                    ' Five rights in the order Read, Update, Delete, Print, Add New.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Print;" & _
                                    "05. Allow Add New"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Five flags.
                        pSettingValue = "1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 10 Then
                        ' 10 characters, 5 flags.
                        Do Until pSettingValue.Length >= 10 : pSettingValue += "1|" : Loop
                    End If
                ' Ten captions against 20 characters, which is 10 flags.
                Case "Navigators"
                    ' Ten captions. Captions 01 and 05 insert the Company label as stored.
                    sAccCaption = "01. Allow Access to " & Session("CompanyCustomLabel") & " Navigator;02. Allow Access " & _
                                "to Billing Navigator;03. Allow Access to Time and Expense Navigator;04. Allow Access " & _
                                "to Management Navigator;05. Show Charts on " & Session("CompanyCustomLabel") & " Navigator;" & _
                                "06. Show Charts on Billing Navigator;07. Show Charts on Time and Expense Navigator;" & _
                                "08. Show Charts on Management Navigator;" & _
                                "09. Allow Access to accounting Navigator;" & _
                                "10. Show charts on Accounting Navigator"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Fixed Navigators value.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 20 Then
                        ' 20 characters, 10 flags, one per caption.
                        Do Until pSettingValue.Length >= 20 : pSettingValue += "1|" : Loop
                    End If
                ' The PurchaseOrder label is compared trimmed but never appears in the captions
                ' below.
                Case Session("PurchaseOrder_CustomLabel").ToString.Trim
                    ' Thirteen captions. Caption 13 keeps a trailing space, and the "Employee" in
                    ' caption 07 is fixed text.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Add New;04. Allow Delete;" & _
                                  "05. Allow Print;06. Allow Recieve Items;07. Disable Employee Control;" & _
                                  "08. Allow Approve;09. Allow Edit Approve;10. Allow Change;" & _
                                  "11. Allow Import Feature;12. Allow Submit;13. Allow View Transaction History "
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Fixed value for this module.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 26 Then
                        ' 26 characters, 13 flags, one per caption.
                        Do Until pSettingValue.Length >= 26 : pSettingValue += "1|" : Loop
                    End If
                ' Literal key.
                Case "Chart of Accounts"
                    ' Five captions, with Add New second and Delete fourth.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Add New;04. Allow Delete;05. Allow Print"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Five flags.
                        pSettingValue = "1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 10 Then
                        ' 10 characters, 5 flags.
                        Do Until pSettingValue.Length >= 10 : pSettingValue += "1|" : Loop
                    End If
                ' The trimmed VNDR label plus " Bill". A module name with extra spaces between the
                ' two parts does not match.
                Case Session("VNDRCustonLabel").ToString.Trim & " Bill"
                    ' Twelve captions. Caption 06 inserts the employee label, and caption 12
                    ' inserts both the Project and employee labels as stored.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Add New;04. Allow Delete;" & _
                                  "05. Allow Print;06. Disable " & Session("gs_Employee_CusLabels_0") & " Control;" & _
                                  "07. Allow Change Feature;" & _
                                  "08. Allow Import Feature;" & _
                                  "09. Allow Submit;" & _
                                  "10. Allow Approve;" & _
                                  "11. Allow Edit Approved;" & _
                                  "12. Apply " & Session("gs_Project_CusLabels_0") & " Control on top of " & Session("gs_Employee_CusLabels_0") & " Control"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Fixed value for this module.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 24 Then
                        ' 24 characters, 12 flags, one per caption.
                        Do Until pSettingValue.Length >= 24 : pSettingValue += "1|" : Loop
                    End If
                ' Sixteen captions against 32 characters, which is 16 flags.
                Case "Dashboard"
                    ' Sixteen captions, one per dashboard item. Captions 10, 11 and 12 append "s"
                    ' to a label, and 07 to 16 insert labels as stored.
                    sAccCaption = _
                    "01. Monthly Cash Flow;" & _
                    "02. Monthly Billing;" & _
                    "03. Monthly Aging;" & _
                    "04. Billable Hours;" & _
                    "05. Non-Billable Hours;" & _
                    "06. UnBilled Time;" & _
                    "07. Top Ten " & Session("gs_Employee_CusLabels_0") & ";" & _
                    "08. Top Ten " & Session("Activity_CustomLabel") & ";" & _
                    "09. Top Ten " & Session("EC_CustomLabel") & ";" & _
                    "10. Top Ten " & Session("Client_CustomLabel") & "s;" & _
                    "11. Top Ten " & Session("gs_Project_CusLabels_0") & "s;" & _
                    "12. Money Owed by " & Session("Client_CustomLabel") & "s;" & _
                    "13. " & Session("gs_Project_CusLabels_0") & " Account Balance;" & _
                    "14. Aged Receivables;" & _
                    "15. Gross Margins by " & Session("gs_Project_CusLabels_0") & ";" & _
                    "16. Gross Margins by " & Session("Client_CustomLabel")
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Fixed Dashboard value.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 32 Then
                        ' 32 characters, 16 flags.
                        Do Until pSettingValue.Length >= 32 : pSettingValue += "1|" : Loop
                    End If
                ' The key is the trimmed Project label plus " Notes Category", so it is distinct
                ' from the " Notes" key above even though both start alike.
                Case Session("gs_Project_CusLabels_0").ToString.Trim & " Notes Category"
                    ' The same five rights as Project Notes, but with Add New second instead of
                    ' fifth. A flag string saved for one module therefore lines up differently
                    ' under the other.
                    sAccCaption = "01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete;" & _
                                    "05. Allow Print"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Five flags.
                        pSettingValue = "1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 10 Then
                        ' 10 characters, 5 flags.
                        Do Until pSettingValue.Length >= 10 : pSettingValue += "1|" : Loop
                    End If
                ' Literal key.
                Case "Personal Time Off"
                    ' Six captions. The double spaces in captions 01 to 03 and the missing space
                    ' in caption 05 stay in the grid text.
                    sAccCaption = "01.  Allow Read;" & _
                                  "02.  Allow Update/Delete;" & _
                                  "03.  Allow Print;" & _
                                  "04. Allow Approve/unapproved/Reject;" & _
                                  "05.Allow access to data of all " & Session("gs_Employee_CusLabels_0").ToString.Trim & "s;" & _
                                  "06. Allow access to " & Session("gs_Employee_CusLabels_0").ToString.Trim & "s I manage"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Six flags.
                        pSettingValue = "1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 12 Then
                        ' 12 characters, 6 flags.
                        Do Until pSettingValue.Length >= 12 : pSettingValue += "1|" : Loop
                    End If
                Case "Reviewer"
                    ' The Reviewer captions reuse the Time Entry custom fields, not the Expense
                    ' Log ones.
                    Dim strcustom1 As String = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName = 'Other1'", Session("cnGlobal"))
                    ' The second Time Entry custom name, shown in caption 06.
                    Dim strcustom2 As String = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName = 'Other2'", Session("cnGlobal"))
                    ' The third, shown in caption 07.
                    Dim strcustom3 As String = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName = 'Other3'", Session("cnGlobal"))
                    ' The fourth, shown in caption 08.
                    Dim strcustom4 As String = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName = 'Other4'", Session("cnGlobal"))
                    ' The fifth, shown in caption 09.
                    Dim strcustom5 As String = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName = 'Other5'", Session("cnGlobal"))
                    ' The sixth, shown in caption 10.
                    Dim strcustom6 As String = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName = 'Other6'", Session("cnGlobal"))
                    ' Caption 01 names both the employee and VNDR labels, and caption 03 the
                    ' Project label with "s" appended. The first custom name lands at caption 05.
                    ' Captions 06 and 09 begin with a space because they follow "; " rather than
                    ' ";".
                    sAccCaption = "01.  Restrict " & Session("gs_Employee_CusLabels_0") & " and " & Session("VNDRCustonLabel") & " List to the ones I Manage;02. Allow Read;03.Allow view time and expense only of " & _
                                               Session("gs_Project_CusLabels_0") & "s I manage;04.  Allow Update Rates;05. Allow Access to " & _
                                               IIf(strcustom1 = "", "Custom 1", strcustom1) & "; 06. Allow Access to " & _
                                               IIf(strcustom2 = "", "Custom 2", strcustom2) & ";07. Allow Access to " & _
                                               IIf(strcustom3 = "", "Custom 3", strcustom3)

                    ' Appended with a leading ";" because caption 07 ends without one.
                    sAccCaption += ";08. Allow Access to " & IIf(strcustom4 = "", "Custom 4", strcustom4) & _
                                   "; 09. Allow Access to " & IIf(strcustom5 = "", "Custom 5", strcustom5) & _
                                   ";10. Allow Access to " & IIf(strcustom6 = "", "Custom 6", strcustom6)

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Fixed Reviewer value.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 14 Then
                        ' 14 characters, 7 flags, for 10 captions. On a padded short value
                        ' captions 08 to 10 read the blank or past the end and show allowed.
                        Do Until pSettingValue.Length >= 14 : pSettingValue += "1|" : Loop
                    End If
                ' Literal key.
                Case "Attachments"
                    ' Four captions. Caption 04 inserts the employee label.
                    sAccCaption = "01. Allow Read;02. Allow Update Description;03. Allow Delete;04. Allow Access to other " & Session("gs_Employee_CusLabels_0") & " Files"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Four flags.
                        pSettingValue = "1|1|1|1|"
                    ElseIf pSettingValue.Length < 8 Then
                        ' 8 characters, 4 flags.
                        Do Until pSettingValue.Length >= 8 : pSettingValue += "1|" : Loop
                    End If
                ' Literal key.
                Case "Assign"
                    ' Seven captions. Captions 06 and 07 insert the Budget and Estimate labels,
                    ' and caption 07 ends with a space.
                    sAccCaption = "01. Allow Read;02. Allow Assign;03. Allow Unassign;04. Allow Assign Service Fee Schedule;05. Allow Assign Expense Fee Schedule;06. Allow Assign " & Session("Budget_CustomLabel") & ";07. Allow Assign " & Session("Estimate_CustomLabel") & " "
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Seven flags.
                        pSettingValue = "1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 14 Then
                        ' 14 characters, 7 flags.
                        Do Until pSettingValue.Length >= 14 : pSettingValue += "1|" : Loop
                    End If
                ' Literal key.
                Case "Memorized Invoices"
                    ' Four captions, fixed wording.
                    sAccCaption = "01. Allow Read;02. Allow New;03. Allow Update;04. Allow Delete"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Four flags.
                        pSettingValue = "1|1|1|1|"
                    ElseIf pSettingValue.Length < 8 Then
                        ' 8 characters, 4 flags.
                        Do Until pSettingValue.Length >= 8 : pSettingValue += "1|" : Loop
                    End If
                Case "Allocate Hours and Units"
                    ' Captions 01 to 07. The append below adds 08 to 11.
                    sAccCaption = "01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete;05. Allow Print;06. Allow to view all projects;07. Disable " & Session("gs_Employee_CusLabels_0") & " Control"
                    ' Concatenated with "+". The session value holds a string here, so this joins
                    ' text the same way "&" does.
                    sAccCaption += ";08. Allow Access to Allocation of All " + Session("gs_Employee_CusLabels_0") + _
                                   "s;09. Allow Update Percent Complete;10. Allow Update Memo;11. Allow Access to Notifications"


                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Fixed value for this module.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 14 Then
                        ' 14 characters is 7 flags for 11 captions. On a padded short value
                        ' captions 08 to 11 read the blank or past the end and show allowed.
                        Do Until pSettingValue.Length >= 14 : pSettingValue += "1|" : Loop
                    End If
                Case "To-Do-List"
                    ' Five captions. Caption 05 uses the trimmed employee label with "s" appended.
                    sAccCaption = "01.  Allow Read;02.  Allow Add New;" & _
                                  "03.  Allow Update;04.  Allow Delete;" & _
                                  "05. Allow access to data of all " & Session("gs_Employee_CusLabels_0").ToString.Trim & "s"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Five flags.
                        pSettingValue = "1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 10 Then
                        ' 10 characters, 5 flags.
                        Do Until pSettingValue.Length >= 10 : pSettingValue += "1|" : Loop
                    End If

                Case "Workflow"
                    ' Three captions, fixed wording.
                    sAccCaption = "01.  Allow Read;02.  Allow Delete;" & _
                                 "03.  Allow Delete for All"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Three flags.
                        pSettingValue = "1|1|1|"
                    ElseIf pSettingValue.Length < 6 Then
                        ' 6 characters, 3 flags.
                        Do Until pSettingValue.Length >= 6 : pSettingValue += "1|" : Loop
                    End If
                Case "Deposits"
                    ' Four captions, fixed wording.
                    sAccCaption = "01.  Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Four flags.
                        pSettingValue = "1|1|1|1|"
                    ElseIf pSettingValue.Length < 8 Then
                        ' 8 characters, 4 flags.
                        Do Until pSettingValue.Length >= 8 : pSettingValue += "1|" : Loop
                    End If

                    'Accounting Access Rights
                Case "Pay " & Session("VNDRCustonLabel") & " Bills"
                    ' This key joins the VNDR label as stored, while the " Bill" key above joins
                    ' it trimmed. A label with surrounding spaces can match one of the two and not
                    ' the other.
                    sAccCaption = "01.  Allow Read;02. Allow Pay Bills;03. Allow Discount / Credits"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Three flags.
                        pSettingValue = "1|1|1|"
                    ElseIf pSettingValue.Length < 6 Then
                        ' 6 characters, 3 flags.
                        Do Until pSettingValue.Length >= 6 : pSettingValue += "1|" : Loop
                    End If
                ' Literal key.
                Case "Write Checks"
                    ' Five captions, fixed wording.
                    sAccCaption = "01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete;05. Allow Discount"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Five flags.
                        pSettingValue = "1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 10 Then
                        ' 10 characters, 5 flags.
                        Do Until pSettingValue.Length >= 10 : pSettingValue += "1|" : Loop
                    End If
                Case "Transfer Funds"
                    ' Four captions, fixed wording.
                    sAccCaption = "01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Four flags.
                        pSettingValue = "1|1|1|1|"
                    ElseIf pSettingValue.Length < 8 Then
                        ' 8 characters, 4 flags.
                        Do Until pSettingValue.Length >= 8 : pSettingValue += "1|" : Loop
                    End If
                Case "General Journal"
                    ' Six captions, fixed wording.
                    sAccCaption = "01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete;05. Allow Clone;06. Allow Reverse"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Six flags.
                        pSettingValue = "1|1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 12 Then
                        ' 12 characters, 6 flags.
                        Do Until pSettingValue.Length >= 12 : pSettingValue += "1|" : Loop
                    End If
                Case "Accounts Payable"
                    ' Five captions. The same wording appears in Account Journal and Bank Account
                    ' Journal.
                    sAccCaption = "01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete;05. Allow View Details"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Five flags.
                        pSettingValue = "1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 10 Then
                        ' 10 characters, 5 flags.
                        Do Until pSettingValue.Length >= 10 : pSettingValue += "1|" : Loop
                    End If
                Case "Accounts Receivable"
                    ' Four captions, fixed wording.
                    sAccCaption = "01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Four flags.
                        pSettingValue = "1|1|1|1|"
                    ElseIf pSettingValue.Length < 8 Then
                        ' 8 characters, 4 flags.
                        Do Until pSettingValue.Length >= 8 : pSettingValue += "1|" : Loop
                    End If
                Case "Account Journal"
                    ' Five captions, worded like Accounts Payable.
                    sAccCaption = "01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete;05. Allow View Details"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Five flags.
                        pSettingValue = "1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 10 Then
                        ' 10 characters, 5 flags.
                        Do Until pSettingValue.Length >= 10 : pSettingValue += "1|" : Loop
                    End If

                Case "Bank Account Journal"
                    ' Five captions, worded like Accounts Payable.
                    sAccCaption = "01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete;05. Allow View Details"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Five flags.
                        pSettingValue = "1|1|1|1|1|"
                    ElseIf pSettingValue.Length < 10 Then
                        ' 10 characters, 5 flags.
                        Do Until pSettingValue.Length >= 10 : pSettingValue += "1|" : Loop
                    End If

                Case "Credit Card"
                    ' Four captions, fixed wording.
                    sAccCaption = "01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Four flags.
                        pSettingValue = "1|1|1|1|"
                    ElseIf pSettingValue.Length < 8 Then
                        ' 8 characters, 4 flags.
                        Do Until pSettingValue.Length >= 8 : pSettingValue += "1|" : Loop
                    End If
                Case "Credit Card Payment"
                    ' Four captions, with Discount in place of Add New.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Discount"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Four flags.
                        pSettingValue = "1|1|1|1|"
                    ElseIf pSettingValue.Length < 8 Then
                        ' 8 characters, 4 flags.
                        Do Until pSettingValue.Length >= 8 : pSettingValue += "1|" : Loop
                    End If
                Case "Enter Credit"
                    ' Four captions, fixed wording.
                    sAccCaption = "01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Four flags.
                        pSettingValue = "1|1|1|1|"
                    ElseIf pSettingValue.Length < 8 Then
                        ' 8 characters, 4 flags.
                        Do Until pSettingValue.Length >= 8 : pSettingValue += "1|" : Loop
                    End If
                Case "Print Checks"
                    ' Three captions, fixed wording.
                    sAccCaption = "01. Allow Read;02. Allow Print;03. Allow Alignment"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Three flags.
                        pSettingValue = "1|1|1|"
                    ElseIf pSettingValue.Length < 6 Then
                        ' 6 characters, 3 flags.
                        Do Until pSettingValue.Length >= 6 : pSettingValue += "1|" : Loop
                    End If
                Case "Reconcile"
                    ' Three captions, fixed wording.
                    sAccCaption = "01. Allow Read;02. Allow New;03. Allow Print"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Three flags.
                        pSettingValue = "1|1|1|"
                    ElseIf pSettingValue.Length < 6 Then
                        ' 6 characters, 3 flags.
                        Do Until pSettingValue.Length >= 6 : pSettingValue += "1|" : Loop
                    End If
                ' The key is the trimmed Project label plus " Center". It is tested after the
                ' Notes and Notes Category keys built from the same label.
                Case Session("gs_Project_CusLabels_0").ToString.Trim & " Center"
                    ' Four captions. Caption 03 inserts the Project label as stored, and its
                    ' double space stays in the text.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow access to  other " & Session("gs_Project_CusLabels_0") & " Manager's data;04. Allow Access to Profit Analysis"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Four flags, one per caption.
                        pSettingValue = "1|1|1|1|"
                    ElseIf pSettingValue.Length < 6 Then
                        ' 6 characters is 3 flags for 4 captions. On a padded short value caption
                        ' 04 reads the blank after the last bar and shows allowed.
                        Do Until pSettingValue.Length >= 6 : pSettingValue += "1|" : Loop
                    End If
                Case "Collections"
                    ' Three captions. Captions 02 and 03 insert the Client label through ToString.
                    sAccCaption = "01. Allow Read;02. Allow Access to " & Session("Client_CustomLabel").ToString & " Stats;03. Allow Access to " & Session("Client_CustomLabel").ToString & " Details"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Three flags.
                        pSettingValue = "1|1|1|"
                    ElseIf pSettingValue.Length < 6 Then
                        ' 6 characters, 3 flags.
                        Do Until pSettingValue.Length >= 6 : pSettingValue += "1|" : Loop
                    End If
                Case "Overtime Calculator"
                    ' Three captions. Caption 03 joins the employee and Time Entry labels with a
                    ' space.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow update other " & Session("gs_Employee_CusLabels_0").ToString & " " & Session("TECustomLabel").ToString
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Three flags.
                        pSettingValue = "1|1|1|"
                    ElseIf pSettingValue.Length < 6 Then
                        ' 6 characters, 3 flags.
                        Do Until pSettingValue.Length >= 6 : pSettingValue += "1|" : Loop
                    End If
                Case "Class"
                    ' Four captions, fixed wording.
                    sAccCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Four flags with no final bar, so Split gives exactly four entries. With
                        ' pModID 0, caption 04 reads past the end and shows allowed.
                        pSettingValue = "1|1|1|1"
                    ElseIf pSettingValue.Length < 6 Then
                        ' 6 characters is 3 flags for 4 captions. On a padded short value caption
                        ' 04 reads the blank after the last bar.
                        Do Until pSettingValue.Length >= 6 : pSettingValue += "1|" : Loop
                    End If
            End Select

            ' pModID is a String compared with 0, so VB converts it to a number. "0" and "00" both
            ' count as 0, and an empty or non-numeric ID throws into the catch before any row is
            ' added.
            If pModID = 0 Then
                ' With pModID 0 the flags are read one position later: caption k takes flag k+1,
                ' so pSettingValue needs one more flag than there are captions. Example:
                ' Integration's "1|1|1|1|1|1|1|" has 7 flags, and its 6 captions read positions
                ' 1–6.
                nCap_Len = 1
            Else
                ' Caption k reads flag k. For Archive with a stored "1|0|1|", caption 02 reads "0"
                ' and shows Archive off.
                nCap_Len = 0
            End If
            ' The flag is cleared before the table is emptied, so only the first call after
            ' arriving from the employee security link starts a fresh table. Later calls append to
            ' it, which is how several modules end up in one grid.
            If Session("FromEmployeeSecurityLink") IsNot Nothing AndAlso Session("FromEmployeeSecurityLink") = True Then
                ' Set to Nothing rather than False, so the IsNot Nothing test skips this block on
                ' later calls.
                Session("FromEmployeeSecurityLink") = Nothing
                ' Only the rows go. The columns stay, and the loop below relies on them.
                f_DtAccessName.Rows.Clear()
            End If

            ' One row per caption entry. The caption count, not the flag count, drives the loop,
            ' so surplus flags are ignored. sAccCaption is split again on each pass and gives the
            ' same entries every time.
            For nSettingIdx = 0 To sAccCaption.Split(";").Length - 1
                ' NewRow only builds a row with the table's columns. The row joins the table when
                ' Rows.Add runs below.
                dRow = f_DtAccessName.NewRow()
                ' Columns 0–3 are module ID, module name, caption and flag, so f_DtAccessName must
                ' already define at least these four columns in this order.
                dRow(0) = pModID
                ' Stored as passed, without Trim, even though matching used the trimmed name. The
                ' grid shows the caller's exact text.
                dRow(1) = pModName
                ' Each entry keeps its surrounding spaces. Activity's "; 02. Allow Update" gives "
                ' 02. Allow Update" with a leading space.
                dRow(2) = sAccCaption.Split(";")(nSettingIdx)
                ' Split("|") on "1|0|" gives "1", "0" and a trailing empty string. CType turns "1"
                ' into True and "0" into False. A flag that is blank or past the end reads as "1",
                ' as the padding above and the caller's blanks do.
                Dim lsFlag As String = If(nSettingIdx + nCap_Len < pSettingValue.Split("|").Length, pSettingValue.Split("|")(nSettingIdx + nCap_Len).Trim, "")
                ' CType follows the VB string-to-Boolean rules. Text "True" or "False" is also
                ' accepted, and any nonzero number such as "2" gives True. Other text throws, and
                ' the rows added so far stay in the table.
                dRow(3) = CType(If(lsFlag = "", "1", lsFlag), Boolean)
                ' Rows from earlier calls stay ahead of these. Each keeps its own module ID and
                ' name in columns 0 and 1.
                f_DtAccessName.Rows.Add(dRow)
            Next
            ' Binds the whole table, including rows from earlier calls that were not cleared.
            Call BindGrid(f_DtAccessName)
        Catch ex As Exception
        End Try
    End Sub
#End Region

End Class
