' Rewrites a report column heading so that built-in entity words and numbered "Other" field tokens
' show the labels stored in the user's session. The single routine edits the caller's string in
' place through a ByRef parameter, running a fixed sequence of case-sensitive find-and-replace
' steps. Step order matters: specific tokens such as "ProjectOther1" are expanded before the bare
' entity words, and each step scans the whole current string, including text inserted by earlier
' steps.
#Region "Imports"
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Drawing
Imports System.Web.UI.DataVisualization.Charting
Imports GaltaRo.WebChartFX20
Imports System.DateTime
Imports System.Math
Imports GaltaRo.galtaRo_pa
Imports Jayrock.Json
Imports System.Web.Script.Serialization
#End Region

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

#Region "Sub Procedures"

    ''v16.0.16.3 custom labels issues
    Private Sub fp_CustomLabelFieldHeadings(ByRef pColumnHeader As String)
        ' Each numbered project token becomes the project label plus the matching numbered label,
        ' separated by a space. For "ProjectOther3 Hours" with gs_Project_CusLabels_0 = "Job" and
        ' gs_Project_CusLabels_3 = "Phase", the result is "Job Phase Hours". These steps run
        ' before the bare "Project" step further down; in the reverse order "ProjectOther3" would
        ' become "JobOther3" and never match here. A missing session value concatenates as an
        ' empty string, leaving a stray leading or trailing space.
        If pColumnHeader.Contains("ProjectOther1") = True Then
            pColumnHeader = pColumnHeader.Replace("ProjectOther1", Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_1"))
        End If
        If pColumnHeader.Contains("ProjectOther2") = True Then
            pColumnHeader = pColumnHeader.Replace("ProjectOther2", Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_2"))
        End If
        If pColumnHeader.Contains("ProjectOther3") = True Then
            pColumnHeader = pColumnHeader.Replace("ProjectOther3", Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_3"))
        End If
        If pColumnHeader.Contains("ProjectOther4") = True Then
            pColumnHeader = pColumnHeader.Replace("ProjectOther4", Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_4"))
        End If
        If pColumnHeader.Contains("ProjectOther5") = True Then
            pColumnHeader = pColumnHeader.Replace("ProjectOther5", Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_5"))
        End If
        If pColumnHeader.Contains("ProjectOther6") = True Then
            pColumnHeader = pColumnHeader.Replace("ProjectOther6", Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_6"))
        End If
        If pColumnHeader.Contains("ProjectOther7") = True Then
            pColumnHeader = pColumnHeader.Replace("ProjectOther7", Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_7"))
        End If

        ' Client tokens follow the same pattern with Client_CustomLabel as the prefix. Only
        ' ClientOther1 to ClientOther5 are handled, so any other number is left for the later
        ' "Client" step, which rewrites only the leading word.
        If pColumnHeader.Contains("ClientOther1") = True Then
            pColumnHeader = pColumnHeader.Replace("ClientOther1", Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_1"))
        End If
        If pColumnHeader.Contains("ClientOther2") = True Then
            pColumnHeader = pColumnHeader.Replace("ClientOther2", Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_2"))
        End If
        If pColumnHeader.Contains("ClientOther3") = True Then
            pColumnHeader = pColumnHeader.Replace("ClientOther3", Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_3"))
        End If
        If pColumnHeader.Contains("ClientOther4") = True Then
            pColumnHeader = pColumnHeader.Replace("ClientOther4", Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_4"))
        End If
        If pColumnHeader.Contains("ClientOther5") = True Then
            pColumnHeader = pColumnHeader.Replace("ClientOther5", Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_5"))
        End If

        ' Employee tokens use the "EmpOther" prefix, which does not contain "Employee". Their
        ' position relative to the "Employee" step therefore does not affect how the token itself
        ' is expanded.
        If pColumnHeader.Contains("EmpOther1") = True Then
            pColumnHeader = pColumnHeader.Replace("EmpOther1", Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_1"))
        End If
        If pColumnHeader.Contains("EmpOther2") = True Then
            pColumnHeader = pColumnHeader.Replace("EmpOther2", Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_2"))
        End If
        If pColumnHeader.Contains("EmpOther3") = True Then
            pColumnHeader = pColumnHeader.Replace("EmpOther3", Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_3"))
        End If
        If pColumnHeader.Contains("EmpOther4") = True Then
            pColumnHeader = pColumnHeader.Replace("EmpOther4", Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_4"))
        End If
        If pColumnHeader.Contains("EmpOther5") = True Then
            pColumnHeader = pColumnHeader.Replace("EmpOther5", Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_5"))
        End If

        ' Single-word steps pass the session object straight to String.Replace. When the session
        ' entry is absent the new value is Nothing, and String.Replace with a null new value
        ' deletes every occurrence rather than leaving the word in place.
        If pColumnHeader.Contains("Activity") = True Then
            pColumnHeader = pColumnHeader.Replace("Activity", Session("Activity_CustomLabel"))
        End If

        If pColumnHeader.Contains("Expense") = True Then
            pColumnHeader = pColumnHeader.Replace("Expense", Session("EC_CustomLabel"))
        End If

        ' Matching is ordinal and case-sensitive, so "project" or "PROJECT" is left untouched. The
        ' word is also replaced inside longer words, so "SubProject" becomes "Sub" followed
        ' directly by the label.
        If pColumnHeader.Contains("Project") = True Then
            pColumnHeader = pColumnHeader.Replace("Project", Session("gs_Project_CusLabels_0"))
        End If
        If pColumnHeader.Contains("Client") = True Then
            pColumnHeader = pColumnHeader.Replace("Client", Session("Client_CustomLabel"))
        End If
        If pColumnHeader.Contains("Employee") = True Then
            pColumnHeader = pColumnHeader.Replace("Employee", Session("gs_Employee_CusLabels_0"))
        End If
        If pColumnHeader.Contains("Vendor") = True Then
            pColumnHeader = pColumnHeader.Replace("Vendor", Session("VNDRCustonLabel"))
        End If
        If pColumnHeader.Contains("Budget") = True Then
            pColumnHeader = pColumnHeader.Replace("Budget", Session("Budget_CustomLabel"))
        End If
        If pColumnHeader.Contains("TimeEntry") = True Then
            pColumnHeader = pColumnHeader.Replace("TimeEntry", Session("TECustomLabel"))
        End If
        ' The spaced spelling is handled separately from "TimeEntry" because neither pattern
        ' matches the other; "Exp Log" below works the same way.
        If pColumnHeader.Contains("Time Entry") = True Then
            pColumnHeader = pColumnHeader.Replace("Time Entry", Session("TECustomLabel"))
        End If
        If pColumnHeader.Contains("ExpLog") = True Then
            pColumnHeader = pColumnHeader.Replace("ExpLog", Session("ELCustomLabel"))
        End If
        If pColumnHeader.Contains("Exp Log") = True Then
            pColumnHeader = pColumnHeader.Replace("Exp Log", Session("ELCustomLabel"))
        End If
        If pColumnHeader.Contains("Expense") = True Then
            pColumnHeader = pColumnHeader.Replace("Expense", Session("EC_CustomLabel"))
        End If
        ' This is the final step, so the heading it sees already includes every label inserted by
        ' the steps above, and the caller's variable holds the result once the routine returns.
        If pColumnHeader.Contains("Purchase Order") Then
            pColumnHeader = pColumnHeader.Replace("Purchase Order", Session("PurchaseOrder_CustomLabel"))
        End If

    End Sub

#End Region


End Class
