' Builds two caption lists for the Reviewer page's six "Other" fields: one for Time Entry and one
' for Expense Log. It reads each caption through gf_GetSingleCustomLabelSetting and writes the
' results into the hidden fields hdnTEOtherCustomLabels and hdnELOtherCustomLabels. Each list is a
' single string whose entries are joined by Chr(254). Entry N always corresponds to setting
' OtherN, and a numbered default fills any slot with no configured caption.
Imports BringIt2.Common
Imports BQTracker2015
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System
Imports System.Web
Imports System.Windows.Forms
Imports BQTracker2015.Common
Imports ClassLibrary1.Common
Imports Bring2mind

Partial Public Class Reviewer
    Inherits BasePage

    ''' <summary>
    ''' Runs twelve lookups, Other1 to Other6 for each module, in fixed order, so the position of an
    ''' entry in the joined string matches its field number.
    ''' </summary>
    Private Sub fp_SetCustomLabels()

        Dim strCustomLabelSetting As String = ""
        ' Clears both fields first; the Other1 step then assigns with "=" and every later step
        ' appends, so no earlier value carries into the result.
        hdnTEOtherCustomLabels.Value = ""
        hdnELOtherCustomLabels.Value = ""

        ' An empty return is treated as "no caption configured", which selects the "Custom N:"
        ' default below.
        strCustomLabelSetting = gf_GetSingleCustomLabelSetting("Time Entry", "Other1", "cFieldCaption", "")

        If strCustomLabelSetting <> "" Then
            ' A configured caption gets " :" (space, colon) appended, while the default has no
            ' space: "Project" becomes "Project :", but an empty setting gives "Custom 1:".
            hdnTEOtherCustomLabels.Value = strCustomLabelSetting + " :"
        Else
            hdnTEOtherCustomLabels.Value = "Custom 1:"
        End If

        strCustomLabelSetting = gf_GetSingleCustomLabelSetting("Time Entry", "Other2", "cFieldCaption", "")

        If strCustomLabelSetting <> "" Then
            ' Chr(254) separates entries; with Other1 = "Project" and Other2 empty, the value
            ' becomes "Project :" + Chr(254) + "Custom 2:".
            hdnTEOtherCustomLabels.Value += Chr(254) + strCustomLabelSetting + " :"
        Else
            hdnTEOtherCustomLabels.Value += Chr(254) + "Custom 2:"
        End If

        strCustomLabelSetting = gf_GetSingleCustomLabelSetting("Time Entry", "Other3", "cFieldCaption", "")

        If strCustomLabelSetting <> "" Then
            hdnTEOtherCustomLabels.Value += Chr(254) + strCustomLabelSetting + " :"
        Else
            hdnTEOtherCustomLabels.Value += Chr(254) + "Custom 3:"
        End If

        strCustomLabelSetting = gf_GetSingleCustomLabelSetting("Time Entry", "Other4", "cFieldCaption", "")

        If strCustomLabelSetting <> "" Then
            hdnTEOtherCustomLabels.Value += Chr(254) + strCustomLabelSetting + " :"
        Else
            hdnTEOtherCustomLabels.Value += Chr(254) + "Custom 4:"
        End If

        strCustomLabelSetting = gf_GetSingleCustomLabelSetting("Time Entry", "Other5", "cFieldCaption", "")

        If strCustomLabelSetting <> "" Then
            hdnTEOtherCustomLabels.Value += Chr(254) + strCustomLabelSetting + " :"
        Else
            hdnTEOtherCustomLabels.Value += Chr(254) + "Custom 5:"
        End If

        strCustomLabelSetting = gf_GetSingleCustomLabelSetting("Time Entry", "Other6", "cFieldCaption", "")

        If strCustomLabelSetting <> "" Then
            hdnTEOtherCustomLabels.Value += Chr(254) + strCustomLabelSetting + " :"
        Else
            hdnTEOtherCustomLabels.Value += Chr(254) + "Custom 6:"
        End If

        strCustomLabelSetting = ""
        ' The Expense Log list follows the same pattern as the Time Entry list, but goes into its
        ' own hidden field, so the two lists never mix.
        strCustomLabelSetting = gf_GetSingleCustomLabelSetting("Expense Log", "Other1", "cFieldCaption", "")
        If strCustomLabelSetting <> "" Then
            hdnELOtherCustomLabels.Value = strCustomLabelSetting + " :"
        Else
            hdnELOtherCustomLabels.Value = "Custom 1:"
        End If

        strCustomLabelSetting = gf_GetSingleCustomLabelSetting("Expense Log", "Other2", "cFieldCaption", "")

        If strCustomLabelSetting <> "" Then
            hdnELOtherCustomLabels.Value += Chr(254) + strCustomLabelSetting + " :"
        Else
            hdnELOtherCustomLabels.Value += Chr(254) + "Custom 2:"
        End If

        strCustomLabelSetting = gf_GetSingleCustomLabelSetting("Expense Log", "Other3", "cFieldCaption", "")

        If strCustomLabelSetting <> "" Then
            hdnELOtherCustomLabels.Value += Chr(254) + strCustomLabelSetting + " :"
        Else
            hdnELOtherCustomLabels.Value += Chr(254) + "Custom 3:"
        End If

        strCustomLabelSetting = gf_GetSingleCustomLabelSetting("Expense Log", "Other4", "cFieldCaption", "")

        If strCustomLabelSetting <> "" Then
            hdnELOtherCustomLabels.Value += Chr(254) + strCustomLabelSetting + " :"
        Else
            hdnELOtherCustomLabels.Value += Chr(254) + "Custom 4:"
        End If

        strCustomLabelSetting = gf_GetSingleCustomLabelSetting("Expense Log", "Other5", "cFieldCaption", "")

        If strCustomLabelSetting <> "" Then
            hdnELOtherCustomLabels.Value += Chr(254) + strCustomLabelSetting + " :"
        Else
            hdnELOtherCustomLabels.Value += Chr(254) + "Custom 5:"
        End If

        strCustomLabelSetting = gf_GetSingleCustomLabelSetting("Expense Log", "Other6", "cFieldCaption", "")

        If strCustomLabelSetting <> "" Then
            ' After this step each field holds exactly six entries separated by five Chr(254)
            ' characters, whichever settings exist.
            hdnELOtherCustomLabels.Value += Chr(254) + strCustomLabelSetting + " :"
        Else
            hdnELOtherCustomLabels.Value += Chr(254) + "Custom 6:"
        End If

    End Sub


End Class
