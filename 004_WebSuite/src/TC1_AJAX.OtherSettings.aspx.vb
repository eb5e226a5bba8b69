' Reads per-user and global settings through gf_GetSettings on the session connection and caches
' them in Session and ViewState for the rest of the page. It also shows, hides or enables
' timesheet entry controls to match those settings. Per-user values are looked up with True and
' the upper-cased user ID, and global ones with False and an empty key. The method sets visibility
' on existing controls and reads cmbViewBy and txtEmpProj, so their current state affects the
' project control flag.
#Region "Import Statements"

Option Strict Off
Option Explicit On

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports BQA.Decrypt
Imports WebSuite.ws2015
Imports WebSuite.DevExpressCode
Imports installer.clsInstall
Imports System.Web.HttpContext
Imports System.Web.Configuration
Imports System.Math
Imports System.Web.UI.HtmlControls
Imports System.Web.Services

#End Region

Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

#Region "Declarations"


#End Region

#Region "Settings Subs"

    ''' <summary>
    ''' Loads the timesheet grid, list sort, field visibility, time increment, date limit and
    ''' history display settings in one pass, and applies some of them to controls as it goes.
    ''' </summary>
    Private Sub fp_GetOtherSettings()
        Dim sOrderBy As String
        Dim strCompanyID As String

        strCompanyID = UCase(Session("gs_UserID"))

        ' Loaded only once per session, so later calls keep the cached autocomplete flag.
        If Session("TURN_OFF_AUTOCOMPLETE") Is Nothing Then
            Session("TURN_OFF_AUTOCOMPLETE") = CBool(gf_GetSettings(Session("cnGlobal"), "TURN_OFF_AUTOCOMPLETE", "0", True, Session("gs_UserID").ToUpper))
        End If

        sOrderBy = gf_GetSettings(Session("cnGlobal"), "TCSV_GRID_SORTFLD", "TEDate", True, strCompanyID) ' Get from global settings.

        ' Builds a ready-made clause with a trailing space for appending, e.g. the default gives
        ' "ORDER BY TEDate ".
        Session("TCSV_OrderBy") = "ORDER BY " & sOrderBy & " " ' SmartSort initialization code.

        Session("TCSV_EmployeeListSortField") = gf_GetSettings(Session("cnGlobal"), "TCSV_EMP_SORTFLD", "EmployeeID", True, strCompanyID)
        Session("TCSV_ProjectListSortField") = gf_GetSettings(Session("cnGlobal"), "TCSV_PROJ_SORTFLD", "ProjectID", True, strCompanyID)
        Session("TCSV_ActivityListSortField") = gf_GetSettings(Session("cnGlobal"), "TCSV_ACTIVITY_SORTFLD", "ActivityID", True, strCompanyID)
        Session("ShowVendors") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_VENDORS", True, True, strCompanyID))

        Session("RBAddNewModeTE") = CBool(gf_GetSettings(Session("cnGlobal"), "RETURN_NEW_MODE_TE", True, True, strCompanyID))

        ' Tax Field Setttings
        Session("ShowTax1FieldforTE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TAX1_FLD_TE", False, True, strCompanyID))
        ' When shown, both controls use Visible; when hidden, the textbox goes through
        ' SetVisibilityCssStyle while the label is set to Visible = False. The same pattern
        ' repeats for Tax2 and Tax3.
        If Session("ShowTax1FieldforTE") = True Then
            txtTETax1.Visible = True
            lblTETax1.Visible = True
        Else
            SetVisibilityCssStyle(txtTETax1, False)
            lblTETax1.Visible = False
        End If

        Session("ShowTax2FieldforTE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TAX2_FLD_TE", False, True, strCompanyID))
        If Session("ShowTax2FieldforTE") = True Then
            txtTETax2.Visible = True
            lblTETax2.Visible = True
        Else
            SetVisibilityCssStyle(txtTETax2, False)
            lblTETax2.Visible = False
        End If

        Session("ShowTax3FieldforTE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TAX3_FLD_TE", False, True, strCompanyID))
        If Session("ShowTax3FieldforTE") = True Then
            txtTETax3.Visible = True
            lblTETax3.Visible = True
        Else
            SetVisibilityCssStyle(txtTETax3, False)
            lblTETax3.Visible = False
        End If

        ' Approval can be ticked only when the session flag is True; any other value disables the
        ' checkbox.
        If Session("giAllowToApproveTEs") = True Then
            chkApproved.Enabled = True
        Else
            chkApproved.Enabled = False
        End If
        'get whether to show A Hrs and B Hrs fields.
        Session("ShowAHrs") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_A_HRS", True, False, ""))
        Session("ShowBHrs") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_B_HRS", False, False, ""))

        If Session("ShowAHrs") = False Then
            SetVisibilityCssStyle(txtaHours, False)
            lblaHours.Visible = False
        End If

        If Session("ShowBHrs") = False Then
            SetVisibilityCssStyle(txtTEHours, False)
            lblTEHours.Visible = False
        End If

        Session("DoNotShowTotalsSys") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TOTALS_SYS", False, False, ""))

        ' get the Maximum Records that can be viewd at a time
        Session("MaximumRecords") = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", "10000", False, "")

        ' Defaults to True and is looked up only when the view-by combo is on index 1 and an
        ' employee/project value has been typed.
        Session("UseProjectCtrl") = True
        If cmbViewBy.SelectedIndex = 1 Then
            If Not txtEmpProj.Text = "" Then
                Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj.Text.Trim, Session("cnGlobal"))
            End If
        End If

        ' The fallback is the current culture's first day name (index 0 of DayNames), which is
        ' then turned into a number.
        Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(Session("cnGlobal"), "WEEK_WEEKBEGINDAY", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))

        'get the timesheet time increment
        Session("MinTimeIncrement") = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TIMEINCR", "0.25", False, "")
        ' The setting is stored in US form such as "0.25" and is passed through
        ' gf_ConvertUSNumToGlobalDecimal before it is cached.
        Session("MinTimeIncrement") = gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement"))

        Session("SSTimeIncr") = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_SSTIMEINCR", "15", False, "")
        ' Both date limits are kept as strings, with a default of 365 each.
        Session("DATE_ENT_OLDER") = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMIT", "365", False, "")
        Session("DATE_ENT_GREATER") = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMITFORWARD", "365", False, "")

        Session("SHOW_START_STOP") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_START_STOP", "0", True, strCompanyID))
        Session("AUTOFILL_START_TIME_FLAG") = CBool(gf_GetSettings(Session("cnGlobal"), "AUTOFILL_START_TIME_FLAG", "0", True, strCompanyID))
        Session("DEFAULT_TC_START_TIME_FLAG") = CBool(gf_GetSettings(Session("cnGlobal"), "DEFAULT_TC_START_TIME_FLAG", "0", True, strCompanyID))
        Session("DEFAULT_TC_STOP_TIME_FLAG") = CBool(gf_GetSettings(Session("cnGlobal"), "DEFAULT_TC_STOP_TIME_FLAG", "0", True, strCompanyID))

        Session("AllowNegTE") = CBool(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", "0", False, ""))

        '-------------History Display-----------------
        'Get the comma seperated history display settings from the DBMS.
        sOrderBy = gf_GetSettings(Session("cnGlobal"), "TCSV_DisplaySettings", "0", True, strCompanyID)

        Dim arrDispSetting() As String

        ' e.g. "1,a,b,c,d,e,f,True,False" gives UBound 8, so item 0 selects the view-by index and
        ' items 7 and 8 set the checkboxes. The default "0" gives UBound 0, and the block is
        ' skipped.
        arrDispSetting = Split(sOrderBy, ",")

        If UBound(arrDispSetting) > 2 Then
            cmbViewBy.SelectedIndex() = arrDispSetting(0)
            ' The Try covers only items 7 and 8. If the list is shorter, or an item can't be
            ' converted, the exception is swallowed, and a failure on item 7 also skips item 8.
            ' Item 0 sits outside the Try.
            Try
                chkFilters.Checked() = arrDispSetting(7)
                chkMatchByName.Checked() = arrDispSetting(8)
            Catch ex As Exception
            End Try
        End If

        ' These six flags live in ViewState rather than Session, so they follow this page's
        ' postbacks; the string default "False" converts to False.
        ViewState("ShowCustomTE_1_UserPref") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER1_FLD_TE", "False", True, strCompanyID))
        ViewState("ShowCustomTE_2_UserPref") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER2_FLD_TE", "False", True, strCompanyID))
        ViewState("ShowCustomTE_3_UserPref") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER3_FLD_TE", "False", True, strCompanyID))
        ViewState("ShowCustomTE_4_UserPref") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER4_FLD_TE", "False", True, strCompanyID))
        ViewState("ShowCustomTE_5_UserPref") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER5_FLD_TE", "False", True, strCompanyID))
        ViewState("ShowCustomTE_6_UserPref") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER6_FLD_TE", "False", True, strCompanyID))

        ' The compliance flag is global and read from GENERAL_CMPT, defaulting to "0", which
        ' converts to False.
        ViewState("DCAA_Compliant") = CBool(gf_GetSettings(Session("cnGlobal"), "GENERAL_CMPT", "0", False, ""))


    End Sub
#End Region

End Class
