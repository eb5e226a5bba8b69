Imports System.Web.UI
Imports System.Web.UI.WebControls

' The four-argument form of gf_HandleMissingComboItem that most pages call, written from its
' callers: terms pass False, False (select the stored ID only when the list holds it); salutes,
' classes, times and activities pass False, True (add the stored value first, then select it).
Partial Public Module mdlWebUI

    Public Sub gf_HandleMissingComboItem(ByRef pCombo As DropDownList, ByVal SearchItem As String, ByVal pByText As Boolean, ByVal pAddMissing As Boolean)
        Dim lst As ListItem
        If pByText Then
            lst = pCombo.Items.FindByText(SearchItem)
        Else
            lst = pCombo.Items.FindByValue(SearchItem)
        End If
        If lst Is Nothing Then
            If Not pAddMissing Then Exit Sub
            lst = New ListItem(SearchItem)
            pCombo.Items.Add(lst)
        End If
        pCombo.SelectedIndex = -1
        pCombo.SelectedValue = lst.Value
    End Sub

End Module
