' Loads a user's saved calendar-view choices (view-by, interval and start date) into the page's
' controls, and rebuilds the calendar view whenever the mode dropdown changes.
Imports System
Imports System.Data.OleDb
Imports System.Web.HttpUtility
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.Strings

Imports BQTimeLock2015Netx64.BQTimeLock

Namespace AllocateHrsUnits
Partial Class Project_AllocateHrsUnits
    Inherits System.Web.UI.Page

    Protected WithEvents ddViewByCalView As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddInterval As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtPeriodIncluding As Global.System.Web.UI.WebControls.TextBox

    ''' <summary>
    ''' Each setting is read under its own key for the current user, with the user ID upper-cased.
    ''' Both dropdowns default to index "0" and the start date defaults to today.
    ''' </summary>
    Private Sub fp_GetCalViewUserSettings()
        ' The stored value becomes a SelectedIndex, so it must be a valid position in the list.
        ddViewByCalView.SelectedIndex = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "CALVIEW_VIEWBY_ALLOCATE", "0", True, Session("gs_UserID").ToUpper)
        ddInterval.SelectedIndex = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "CALVIEW_INTERVAL_ALLOCATE", "0", True, Session("gs_UserID").ToUpper)
        txtPeriodIncluding.Text = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "CALVIEW_STARTDATE_ALLOCATE", Today.Date, True, Session("gs_UserID").ToUpper)
    End Sub
    Private Sub ddMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddMode.SelectedIndexChanged
        Call fp_fillCalView()
    End Sub
End Class
End Namespace
