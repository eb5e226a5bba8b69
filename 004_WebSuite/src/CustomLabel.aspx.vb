Option Explicit On
Imports System.Web.UI.WebControls

''' <summary>
''' Code-behind for the custom label settings page. It shows a tree of table nodes with field nodes
''' under them, and lets the user edit a stored CustomLabel row for the field that was clicked: its
''' caption, data type, mask, size, UI type and custom list. It then saves or deletes that row and
''' refreshes the caption values kept in Session.
''' </summary>
Public Class CustomLabel
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Runs on every request in a fixed order. The session check and the permission check come
    ''' first, and each can end the response. The client-side handlers are then re-added on every
    ''' request, because attributes added in code are not kept across postbacks. Full initialisation
    ''' runs only on the first GET. On a postback raised with the "fillCustomListCombo" event
    ''' source, only the custom list combo is re-bound.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' When the stored "ID" differs from the live session id, the session is treated as
        ' expired. Response.End stops the page, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' The value is read from Session as an Object and compared late-bound, so a missing entry
        ' also compares equal to False and denies access.
        If Session("MainSecurity_CL") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Resets to "0" on every request. The Add New List link's client script sets it to 1 just
        ' before opening the popup, so a value of 1 can only come from that click.
        HiddenField1.Value = CType(0, String)
        ' Both links first return false when the rendered link is disabled, which blocks the
        ' postback. Otherwise chkIsGlobal decides, with 'reset' for delete and 'update' for save.
        ' Its return value decides whether the postback goes ahead.
        lnkDelete.Attributes.Add("onclick", "javascript:if(document.getElementById('lnkDelete').disabled==true){ return false; } else{  return chkIsGlobal('reset');}")
        lnkUpdate.Attributes.Add("onclick", "javascript:if(document.getElementById('lnkUpdate').disabled==true){ return false; } else{return chkIsGlobal('update');}")
        ' The mask text box and the mask combo both call MaskItems on key release. A click on the
        ' combo runs FillMask.
        txtMask.Attributes.Add("onkeypress", "javascript:return GetItemsCL(event)")
        txtMask.Attributes.Add("onkeyup", "javascript:return MaskItems(event)")
        cmbMask.Attributes.Add("onkeyup", "javascript:return MaskItems(event)")
        cmbMask.Attributes.Add("onclick", "javascript:FillMask()")

        If IsPostBack = False Then
            ' Must run before fp_ImlementSecurities, because it writes the giCL_AllowRead and
            ' giCL_AllowUpdate session flags that the next call reads.
            fp_getUserSecurityACtivity(Session("gs_UserID"))
            fp_ImlementSecurities()

            ' Tooltip that lists the mask characters, one per line. The vbLf separators render as
            ' line breaks in the browser tooltip.
            Dim Maskstring As String = "Use these characters to create custom masks:"
            Maskstring += vbLf + " (  - Left Parenthesis."
            Maskstring += vbLf + " )  - Right Parenthesis."
            Maskstring += vbLf + "&&&  - Ampersand: For Alpha Numeric characters."
            Maskstring += vbLf + " ?  - Question Mark: For Alpha characters."
            Maskstring += vbLf + " 9  - Number Nine: For Numeric characters."
            Maskstring += vbLf + " -  - Hypen."
            Maskstring += vbLf + " :  - Colon."

            txtMask.ToolTip = Maskstring
            ' Disables the edit controls on the server and wires up the help, popup and size
            ' handlers before the combos and the tree are filled.
            fp_setControlAttributes()
            fillDataTypeCombo()
            fillCustomListCombo()

            fillPreDefinedMasks()
            ' Builds the tree's javascript links from the stored rows. It must follow the combo
            ' fills only in the sense that every control is ready before the page renders.
            getCustomLabelStatus()
            ' Added only on the first load. It survives postbacks because the tree keeps its
            ' attributes through view state.
            trvCustomLabel.Attributes.Add("onclick", "javascript:return GetTreeVwNodeId(event)")

        ElseIf Request.Form(postEventSourceID).Equals("fillCustomListCombo") Then
            ' Re-reads the list table after the popup has added or removed a list, so that the
            ' combo shows the current names.
            fillCustomListCombo()
            ' A one-shot flag set elsewhere. When a list was deleted, the UI type falls back to
            ' "ddListAuto", and the flag is cleared so the reset happens once.
            If Not Session("CustomListDeleted") Is Nothing Then
                If Session("CustomListDeleted") = True Then
                    cmbUIType.SelectedValue = "ddListAuto"
                    Session("CustomListDeleted") = False
                End If
            End If
        End If

        ' The tree gets focus on every request, including postbacks.
        trvCustomLabel.Focus()
    End Sub

    ''' <summary>
    ''' Client-side wiring for the help link, the Add New List popup and the size box. It also turns
    ''' off the edit controls, which start disabled until a field is chosen.
    ''' </summary>
    Private Sub fp_setControlAttributes()
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/custom_labels.htm',false)")
        ' Sets HiddenField1 to 1, opens CustomList.aspx in a named window and returns false so
        ' that the link itself does not post back.
        lnkAddNewList.Attributes.Add("onclick", "JavaScript:document.getElementById('HiddenField1').value=1;var Nwnd= window.open('CustomList.aspx','CustomList','status=0,top=100,left=250,toolbar=0,scrollbars=1,resizable=0,width=440, Height=580'); Nwnd.focus();return false;")
        txtSize.Attributes.Add("onkeypress", "javascript:return NumericPhoneOnly(event)")
        ' Clamps the size on blur. An empty box becomes 50, and any value above 50 becomes 50; for
        ' example 75 becomes 50 and 30 stays 30. fp_saveCustomLabel repeats the same clamp on the
        ' server.
        txtSize.Attributes.Add("onblur", "javascript:if(document.getElementById('txtSize').value=='')document.getElementById('txtSize').value='50';else if(parseInt(document.getElementById('txtSize').value) > 50)document.getElementById('txtSize').value='50';")
        txtMask.Enabled = False
        cmbMask.Enabled = False
        cmbDataType.Enabled = False
        txtcaption.Enabled = False
        cmbCustomList.Enabled = False
        cmbUIType.Enabled = False
        lblMsg.Text = ""
    End Sub

    ''' <summary>
    ''' Binds the custom list combo from CustomddList, showing ListName and using ListID as the
    ''' value.
    ''' </summary>
    Private Sub fillCustomListCombo()
        Dim objCon As OleDbConnection
        Dim objdRow As DataRow
        Dim objdTable As DataTable
        objCon = CType(Session("cnGlobal"), OleDbConnection)
        objdTable = gf_GetDataTable2(objCon, "SELECT ListID, ListName FROM CustomddList", True)
        objdRow = Nothing
        ' Inserts a blank first row with the value Guid.Empty, so the combo has an empty choice.
        ' fp_saveCustomLabel stores Guid.Empty.ToString() whenever the UI type is not
        ' "ddListCustom", so saved rows without a list match this entry.
        objdRow = objdTable.NewRow()
        objdRow.Item(0) = Guid.Empty
        objdRow.Item(1) = ""
        objdTable.Rows.InsertAt(objdRow, 0)
        cmbCustomList.DataTextField = "ListName"
        cmbCustomList.DataValueField = "ListID"
        cmbCustomList.DataSource = objdTable
        cmbCustomList.DataBind()
    End Sub

    Private Sub fillDataTypeCombo()
        Dim strDataType As String()
        ' New String(3) gives an upper bound of 3, so the array holds exactly the four names
        ' listed.
        strDataType = New String(3) {"Text", "Numeric", "Date", "Currency"}
        cmbDataType.DataSource = strDataType
        cmbDataType.DataBind()
    End Sub

    ''' <summary>
    ''' Builds the mask combo from the built-in masks, then appends each distinct non-empty mask
    ''' already stored in CustomLabel that is not one of the built-ins. With the 26 built-ins and
    ''' one stored mask "99/99", iCount becomes 27, the array grows to 27 slots and "99/99" lands at
    ''' index 26.
    ''' </summary>
    Private Sub fillPreDefinedMasks()
        Dim iCount As Integer
        Dim strPreDefinedMasks As String()
        Dim objDr As IDataReader
        Dim strQry As String
        Dim structPreDefinedMasks As String() = {"None(Default)", "999-99-9999", "99-999-9999", "9-9999-9999", "999-999-999", "99-9999-999", "999.99.9999", "99.999.9999", "999.999.999", "(999)-999-9999", "(99)-999-9999", "(9)-999-9999", "9-999-9999", "999-999-9999", "9.999.9999", "9-999-9999", "999-9999", "99-9999999", "&&&", "&&-&", "??-?", "???", "?-??", "&-&&", "&-&-&", "?-?-?"}
        objDr = Nothing
        iCount = structPreDefinedMasks.Length
        ' Both variables first point at one array. ReDim Preserve allocates a new array for
        ' strPreDefinedMasks, so structPreDefinedMasks keeps only the built-ins and IndexOf keeps
        ' testing against them alone.
        strPreDefinedMasks = structPreDefinedMasks

        ' Cleared before the query runs. If reading fails, the empty Catch skips DataBind, so the
        ' combo keeps the items it already had, and Finally still closes the reader.
        cmbMask.DataSource = Nothing
        Try
            strQry = "SELECT DISTINCT cFieldMask FROM CustomLabel WHERE cFieldMask IS NOT Null AND cFieldMask <> ''"
            objDr = gf_ExecuteReader(strQry, CType(Session("cnGlobal"), OleDbConnection))
            While objDr.Read()
                ' Array.IndexOf compares with Equals, so a match must be exact and case-sensitive.
                ' A stored mask that differs from a built-in only in case is appended as a
                ' separate entry.
                If Array.IndexOf(structPreDefinedMasks, objDr.Item("cFieldMask")) = -1 Then
                    iCount = iCount + 1
                    ReDim Preserve strPreDefinedMasks(iCount - 1)
                    strPreDefinedMasks.SetValue(objDr.Item("cFieldMask"), iCount - 1)
                End If
            End While
            cmbMask.DataSource = strPreDefinedMasks
            cmbMask.DataBind()
        Catch
        Finally
            gp_CloseReader(objDr)
        End Try
    End Sub

    ''' <summary>
    ''' Loads every CustomLabel row into memory and walks the tree two levels deep: root, then table
    ''' nodes, then field nodes. Each field node gets a tick image when a row exists for that table
    ''' and field, and a javascript link that carries the row's values to fillCustomLabels. It is
    ''' called again after each save or delete so that the ticks and values stay current.
    ''' </summary>
    Private Sub getCustomLabelStatus()
        Try
            Dim sFieldName As String
            Dim objDa As OleDbDataAdapter
            Dim objdtCustomLabel As DataTable
            Dim iTableIndex As Integer
            Dim iNodeindex As Integer
            Dim sTableCaption As String
            Dim tnParent As TreeNode
            Dim tnChild As TreeNode
            Dim tnRoot As TreeNode
            Dim sTempURLForAdd As String
            Dim sTempURLforRemove As String
            Dim drTemp() As DataRow
            Dim ssql As String
            ' Any exception is swallowed. Nodes already processed keep their new links and images,
            ' and the rest keep whatever they had before.
            Try
                objdtCustomLabel = New DataTable
                ssql = "SELECT cFieldCaption, cFieldMask, cFieldName, cFieldType, cTableName, CustomLabelID, FieldSize, UIType, ListID FROM CustomLabel"
                objDa = New OleDbDataAdapter(ssql, CType(Session("cnGlobal"), OleDbConnection))
                objDa.Fill(objdtCustomLabel)
                ' Assumes the tree markup defines at least one root node.
                tnRoot = trvCustomLabel.Nodes(0)
                ' Clicking the root clears the edit controls with the label "Custom Label".
                tnRoot.NavigateUrl = "javascript:clearControls(""Custom Label"",this)"
                For iTableIndex = 0 To tnRoot.ChildNodes.Count - 1
                    tnParent = tnRoot.ChildNodes(iTableIndex)
                    tnParent.ToolTip = tnParent.Text
                    For iNodeindex = 0 To tnParent.ChildNodes.Count - 1
                        tnChild = tnParent.ChildNodes(iNodeindex)
                        sFieldName = tnChild.Value
                        sTableCaption = tnChild.Parent.Text
                        ' Fields whose value starts with "Custom" are stored under "Other" names,
                        ' for example "Custom1" becomes "Other1". The StartsWith test ignores
                        ' case, but Replace matches only the exact text "Custom".
                        If sFieldName.ToUpper.StartsWith("CUSTOM") Then
                            sFieldName = sFieldName.Replace("Custom", "Other")
                        End If
                        ' The filter uses the parent node's text as the table name and the mapped
                        ' name as the field name. A quote inside either value ends the filter
                        ' literal early.
                        drTemp = objdtCustomLabel.Select("cTableName = '" & tnParent.Text.Trim & "' And cFieldName ='" & sFieldName.Trim & "'")
                        If drTemp.Length > 0 Then
                            tnChild.ImageUrl = "Check.gif"
                            ' Packs six columns, selected by position in the SELECT order:
                            ' caption, mask, type, size, UI type and list id, joined with "||".
                            ' Field name, table name and id are left out. A caption "Supplier"
                            ' with no mask, type "Text", size 30 and UI type "ddListAuto" begins
                            ' "Supplier||||Text||30||ddListAuto||".
                            sTempURLForAdd = drTemp(0).Item(0).ToString & "||" & drTemp(0).Item(1).ToString & "||" & drTemp(0).Item(3).ToString & "||" & drTemp(0).Item(6).ToString & "||" & drTemp(0).Item(7).ToString & "||" & drTemp(0).Item(8).ToString
                        Else
                            ' With no stored row, the add string is empty and the tick image is
                            ' removed, so the client sees the field as having no custom label.
                            sTempURLForAdd = ""
                            tnChild.ImageUrl = ""
                        End If
                        ' The second argument identifies the node as the parent caption and the
                        ' field text joined with "||".
                        sTempURLforRemove = sTableCaption & "||" & tnChild.Text
                        ' Every value is encoded before it is placed inside single-quoted
                        ' JavaScript literals in the javascript: URL, so quotes and other special
                        ' characters cannot break the call.
                        tnChild.NavigateUrl = "javascript:fillCustomLabels('" & fp_jsEncode(sTempURLForAdd) & "','" & fp_jsEncode(sTempURLforRemove) & "','" & fp_jsEncode(trvCustomLabel.ClientID) & "')"
                        tnChild.ToolTip = tnChild.Text
                    Next
                    ' Clicking a table node clears the controls with that table's name.
                    tnParent.NavigateUrl = "javascript:clearControls('" & fp_jsEncode(tnParent.Text) & "',this)"
                Next
            Catch ex As Exception

            End Try
        Finally
        End Try
    End Sub

    Private Function fp_jsEncode(ByVal sValue As String) As String
        Return System.Web.HttpUtility.JavaScriptStringEncode(sValue).Replace("%", "\u0025")
    End Function

    ''' <summary>
    ''' Applies the flags written by fp_getUserSecurityACtivity. Without read permission the
    ''' response ends with the permission message. Without update permission, both action links are
    ''' disabled, and the client guards added in Page_Load then block their clicks.
    ''' </summary>
    Private Sub fp_ImlementSecurities()
        If Session("giCL_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Session("giCL_AllowUpdate") = False Then
            lnkUpdate.Enabled = False
            lnkDelete.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Starts with read and update allowed and all three slots set to 1. It then parses the
    ''' security string returned for this page and, when security is switched on, clears the session
    ''' flags for slots 0 and 1 wherever they hold 0. The function never assigns a return value, so
    ''' it returns False.
    ''' </summary>
    Private Function fp_getUserSecurityACtivity(ByVal UID As String) As Boolean
        Dim sSql As String
        Dim arrUserSecurity(2) As Byte
        Dim iCount As Short
        Dim iSecOn As Short
        Dim iPermCntr As Short
        Session("giCL_AllowRead") = True
        Session("giCL_AllowUpdate") = True
        For iCount = 0 To 2
            arrUserSecurity(iCount) = CByte("1")
        Next

        ' Only the shape of the result is relied on here: single-character values separated by
        ' "|".
        sSql = gf_GetSecuritySettings(30, Session("gs_UserID"), CType(Session("cnGlobal"), OleDbConnection), True, False)
        ' An empty slot becomes "1", which means allowed. Replace does not rescan its own output,
        ' so adjacent empty slots need repeated passes: "0|||1" becomes "0|1||1" after the first
        ' pass and "0|1|1|1" after the second.
        sSql = sSql.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' Steps by 2 to read the characters at even positions, skipping the separators: "0|1|1"
        ' gives 0, 1 and 1. iPermCntr starts at the Short default of 0.
        For iSecOn = 0 To Len(Trim(sSql)) - 1 Step 2
            Try
                ' The slot is preset to 1 first, so a character that CByte cannot convert leaves
                ' the slot allowed. Once iPermCntr passes 2, both writes go out of range and are
                ' swallowed, so only the first three values count.
                arrUserSecurity(iPermCntr) = CByte("1")
            Catch
            End Try
            Try
                arrUserSecurity(iPermCntr) = CByte(sSql.Substring(iSecOn, 1))
            Catch
            End Try
            iPermCntr = iPermCntr + 1
        Next iSecOn
        ' With security switched off, both flags stay True whatever the string holds.
        If Session("gb_SecurityOn") = True Then
            If arrUserSecurity(0) = 0 Then
                Session("giCL_AllowRead") = False
            End If
            If arrUserSecurity(1) = 0 Then
                Session("giCL_AllowUpdate") = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Writes the edited label to CustomLabel through a command builder and returns True only after
    ''' Update, the session refresh and the log call all succeed. In global mode ("1") one field
    ''' name is written to a fixed set of tables. Otherwise one table and field pair is written.
    ''' Each target row is updated if found and added if not.
    ''' </summary>
    Private Function fp_saveCustomLabel() As Boolean
        Dim objCmd As OleDbCommandBuilder
        Dim dtable As DataTable
        Dim dao As OleDbDataAdapter
        Dim sOprStatus As String
        Dim sSqlStmt As String
        Dim nosOfTableIndex As Integer
        Dim sFieldName As String
        Dim sDataType As String
        Dim sCaption As String
        Dim sFieldMask As String
        Dim sTableName As String
        Dim sArrTables() As String
        Dim drChild As DataRow
        Dim drCopy As DataRow
        Dim iTemp As Integer
        Dim dr() As DataRow
        Dim sFieldSize As String
        Dim sUITyep As String
        Dim sListID As String
        ' Posted mode value: "1" selects the multi-table branch, and anything else selects the
        ' single table named in lblTableName.
        sOprStatus = Request.Form("hidoprstatus")
        If Not Request.Form("lblFieldName") Is Nothing Then
            If Request.Form("lblFieldName") <> "" Then
                ' The label shown as "(Label)" is stored under the field name "Caption", which is
                ' also the key fp_updateCustomSession looks for.
                If Request.Form("lblFieldName") = "(Label)" Then
                    sFieldName = "Caption"
                Else
                    sFieldName = Request.Form("lblFieldName").ToString
                End If
            End If
        End If
        sTableName = Request.Form("lblTableName")
        sCaption = txtcaption.Text.Trim
        sDataType = cmbDataType.Text
        sFieldMask = txtMask.Text.Trim
        ' Same clamp as the client onblur: empty or above 50 becomes 50. CInt needs a numeric
        ' value at this point.
        If txtSize.Text.Trim = "" Then
            txtSize.Text = "50"
        ElseIf CInt(txtSize.Text.Trim) > 50 Then
            txtSize.Text = "50"
        End If
        sFieldSize = txtSize.Text
        sUITyep = cmbUIType.SelectedValue
        sListID = cmbCustomList.SelectedValue
        ' Dates always get the "Date" UI type, whatever was chosen in the combo.
        If sDataType = "Date" Or sDataType = "ddDate" Then
            sUITyep = "Date"
        End If
        ' The list id is kept only for "ddListCustom". Every other UI type stores Guid.Empty as a
        ' string, which matches the blank first entry of the list combo.
        If Not sUITyep = "ddListCustom" Then
            sListID = Guid.Empty.ToString()
        End If
        ' Concatenating "" lets a field name that was never assigned pass the test as an empty
        ' string.
        If (sFieldName & "").ToUpper.StartsWith("CUSTOM") Then
            sFieldName = sFieldName.Replace("Custom", "Other")
        End If

        sSqlStmt = "SELECT * FROM CustomLabel;"
        ' Loads the whole table. The session key is spelled "CnGlobal" here, and session keys are
        ' case-insensitive, so it reads the same connection as "cnGlobal".
        dao = New OleDbDataAdapter(sSqlStmt, CType(Session("CnGlobal"), OleDbConnection))
        dtable = New DataTable
        ' The builder generates the INSERT and UPDATE commands that dao.Update uses. This requires
        ' the SELECT to return the table's key column.
        objCmd = New OleDbCommandBuilder(dao)
        dao.Fill(dtable)
        Try
            If sOprStatus = "1" Then
                ' Ten slots, all empty. A field name with no Case below leaves iTemp at 0, so the
                ' loop runs once with an empty table name.
                ReDim sArrTables(9)
                sArrTables(0) = ""
                sArrTables(1) = ""
                sArrTables(2) = ""
                sArrTables(3) = ""
                sArrTables(4) = ""
                sArrTables(5) = ""
                sArrTables(6) = ""
                sArrTables(7) = ""
                sArrTables(8) = ""
                sArrTables(9) = ""
                iTemp = 0
                ' Each global field name maps to the tables that share it; for example "Phone"
                ' maps to four tables, so iTemp becomes 3 and the loop covers indexes 0 to 3.
                Select Case sFieldName
                    Case "State Label"
                        Dim sTables() As String = {"Project", "Employee", "Client", "Vendor", "Client Contact", "Company"}
                        sTables.CopyTo(sArrTables, 0)
                        iTemp = sTables.Length - 1
                    Case "Zip Label"
                        Dim sTables() As String = {"Project", "Employee", "Client", "Vendor", "Client Contact", "Company"}
                        sTables.CopyTo(sArrTables, 0)
                        iTemp = sTables.Length - 1
                    Case "State"
                        Dim sTables() As String = {"Project", "Employee", "Client", "Vendor", "Client Contact", "Company"}
                        sTables.CopyTo(sArrTables, 0)
                        iTemp = sTables.Length - 1
                    Case "Zip"
                        Dim sTables() As String = {"Project", "Employee", "Client", "Vendor", "Client Contact", "Company"}
                        sTables.CopyTo(sArrTables, 0)
                        iTemp = sTables.Length - 1
                    Case "Phone"
                        Dim sTables() As String = {"Employee", "Client", "Vendor", "Company"}
                        sTables.CopyTo(sArrTables, 0)
                        iTemp = sTables.Length - 1
                    Case "Fax"
                        Dim sTables() As String = {"Employee", "Client", "Vendor", "Company"}
                        sTables.CopyTo(sArrTables, 0)
                        iTemp = sTables.Length - 1
                    Case "FedID Label"
                        Dim sTables() As String = {"Client"}
                        sTables.CopyTo(sArrTables, 0)
                        iTemp = sTables.Length - 1
                    Case "SSN Label"
                        Dim sTables() As String = {"Employee"}
                        sTables.CopyTo(sArrTables, 0)
                        iTemp = sTables.Length - 1
                    Case "CoTaxID"
                        Dim sTables() As String = {"Company"}
                        sTables.CopyTo(sArrTables, 0)
                        iTemp = sTables.Length - 1
                    Case "Check"
                        Dim sTables() As String = {"Company"}
                        sTables.CopyTo(sArrTables, 0)
                        iTemp = sTables.Length - 1
                End Select
                For nosOfTableIndex = 0 To iTemp
                    dr = dtable.Select("cTableName = '" & sArrTables(nosOfTableIndex).Trim & "' And cFieldName ='" & sFieldName.Trim & "'")
                    If dr.Length = 0 Then
                        drChild = dtable.NewRow
                        ' drCopy and drChild refer to the same row, so the values set through
                        ' drCopy are the ones added to the table.
                        drCopy = drChild
                        drCopy.Item("CustomLabelID") = System.Guid.NewGuid()
                        drCopy.Item("cTableName") = sArrTables(nosOfTableIndex).Trim
                        drCopy.Item("cFieldName") = sFieldName
                        ' Empty inputs leave the column unset on a new row, or unchanged on an
                        ' existing one. A mask of "None(Default)" is treated as no mask, so
                        ' choosing it does not clear a stored mask. ListID and LastUpdated are
                        ' always written.
                        If sDataType <> "" Then
                            drCopy.Item("cFieldtype") = sDataType
                        End If
                        If sCaption <> "" Then
                            drCopy.Item("cFieldCaption") = sCaption
                        End If
                        If Not (sFieldMask = "" Or sFieldMask = "None(Default)") Then
                            drCopy.Item("cFieldMask") = sFieldMask
                        End If
                        If sFieldSize <> "" Then
                            drCopy.Item("FieldSize") = sFieldSize
                        End If
                        If sUITyep <> "" Then
                            drCopy.Item("UIType") = sUITyep
                        End If
                        drCopy.Item("ListID") = sListID
                        ' Converts the server's local time to UTC before storing it.
                        drCopy.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                        dtable.Rows.Add(drChild)
                        drCopy = Nothing
                    Else
                        If sDataType <> "" Then
                            dr(0).Item("cFieldtype") = sDataType
                        End If
                        If sCaption <> "" Then
                            dr(0).Item("cFieldCaption") = sCaption
                        End If
                        If Not (sFieldMask = "" Or sFieldMask = "None(Default)") Then
                            dr(0).Item("cFieldMask") = sFieldMask
                        End If
                        If sFieldSize <> "" Then
                            dr(0).Item("FieldSize") = sFieldSize
                        End If
                        If sUITyep <> "" Then
                            dr(0).Item("UIType") = sUITyep
                        End If
                        dr(0).Item("ListID") = sListID
                        dr(0).Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                    End If
                Next
            Else
                ' Single-table mode: the same find-or-add logic, applied to the posted table name.
                dr = dtable.Select("cTableName = '" & sTableName.Trim & "' And cFieldName ='" & sFieldName.Trim & "'")
                If dr.Length = 0 Then
                    drChild = dtable.NewRow
                    drCopy = drChild
                    drCopy.Item("CustomLabelID") = System.Guid.NewGuid()
                    drCopy.Item("cTableName") = sTableName
                    drCopy.Item("cFieldName") = sFieldName
                    If sDataType <> "" Then
                        drCopy.Item("cFieldtype") = sDataType
                    End If
                    If sCaption <> "" Then
                        drCopy.Item("cFieldCaption") = sCaption
                    End If
                    If Not (sFieldMask = "" Or sFieldMask = "None(Default)") Then
                        drCopy.Item("cFieldMask") = sFieldMask
                    End If
                    If sFieldSize <> "" Then
                        drCopy.Item("FieldSize") = sFieldSize
                    End If
                    If sUITyep <> "" Then
                        drCopy.Item("UIType") = sUITyep
                    End If
                    drCopy.Item("ListID") = sListID
                    drCopy.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                    dtable.Rows.Add(drChild)
                    drCopy = Nothing
                Else
                    If sDataType <> "" Then
                        dr(0).Item("cFieldtype") = sDataType
                    End If
                    If sCaption <> "" Then
                        dr(0).Item("cFieldCaption") = sCaption
                    End If
                    If Not (sFieldMask = "" Or sFieldMask = "None(Default)") Then
                        dr(0).Item("cFieldMask") = sFieldMask
                    End If
                    If sFieldSize <> "" Then
                        dr(0).Item("FieldSize") = sFieldSize
                    End If
                    If sUITyep <> "" Then
                        dr(0).Item("UIType") = sUITyep
                    End If
                    dr(0).Item("ListID") = sListID
                    dr(0).Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                End If
            End If
            ' Sends the added and modified rows to the database. If it throws, the Catch returns
            ' False and the session refresh and log entry are skipped.
            dao.Update(dtable)
            ' Refreshes only the session captions for the posted table name, even in global mode.
            ' An empty caption restores that field's default text.
            fp_updateCustomSession(sTableName.Trim, sFieldName.Trim, sCaption)
            fp_saveCustomLabel = True
            WriteToEventLogFile(Session("gs_UserID").ToString, "Settings", "Modify", "Custom Label")
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Maps a table and field pair to the session key that holds its displayed caption. Matching
    ''' ignores case and surrounding spaces. A non-empty newValue is stored; an empty one restores
    ''' the default text. A field of "ALL" resets that table's keys, and a table of "ALL" resets the
    ''' whole set.
    ''' </summary>
    Private Sub fp_updateCustomSession(ByVal sParentText As String, ByVal sText As String, ByVal newValue As String)
        Try
            Select Case UCase(sParentText.Trim)
                Case "COMPANY"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION"
                            If newValue <> "" Then
                                Session("CompanyCustomLabel") = newValue
                            Else
                                Session("CompanyCustomLabel") = "Company"
                            End If
                        Case "MAIN EXPENSE TAX (MET)"
                            If newValue <> "" Then
                                Session("CMainExpenseTax") = newValue
                            Else
                                Session("CMainExpenseTax") = "Main Expense Tax"
                            End If
                        Case "MAIN SERVICE TAX (MST)"
                            If newValue <> "" Then
                                Session("CMainServiceTax") = newValue
                            Else
                                Session("CMainServiceTax") = "Main Service Tax"
                            End If
                        Case "NET BILL"
                            If newValue <> "" Then
                                Session("NetBill_CustomLabel") = newValue
                            Else
                                Session("NetBill_CustomLabel") = "Net Bill"
                            End If
                        Case "HOURS"
                            If newValue <> "" Then
                                Session("Hours_CustomLabel") = newValue
                            Else
                                Session("Hours_CustomLabel") = "Hours"
                            End If
                        Case "INVOICE"
                            If newValue <> "" Then
                                Session("Invoice_CustomLabel") = newValue
                            Else
                                Session("Invoice_CustomLabel") = "Invoice"
                            End If
                        Case "LATE FEE"
                            If newValue <> "" Then
                                Session("LateFee_CustomLabel") = newValue
                            Else
                                Session("LateFee_CustomLabel") = "Late Fee"
                            End If
                        Case "CHECK"
                            If newValue <> "" Then
                                Session("CMainCheck") = newValue
                            Else
                                ' An empty Check caption falls back by server region: "Check" when
                                ' the current region's display name is "United States", and
                                ' "Cheque" otherwise.
                                If System.Globalization.RegionInfo.CurrentRegion.DisplayName.ToString.ToUpper = "UNITED STATES" Then
                                    System.Web.HttpContext.Current.Session("CMainCheck") = "Check"
                                Else
                                    System.Web.HttpContext.Current.Session("CMainCheck") = "Cheque"
                                End If
                            End If
                        ' Resets this table's captions to their defaults. CMainCheck is not among
                        ' them.
                        Case "ALL"
                            Session("CompanyCustomLabel") = "Company"
                            Session("CMainExpenseTax") = "Main Expense Tax"
                            Session("CMainServiceTax") = "Main Service Tax"
                            Session("NetBill_CustomLabel") = "Net Bill"
                            Session("Hours_CustomLabel") = "Hours"
                            Session("Invoice_CustomLabel") = "Invoice"
                            Session("LateFee_CustomLabel") = "Late Fee"
                    End Select
                Case "EMPLOYEE"
                    Select Case UCase(sText.Trim)
                        ' For single-caption tables, "ALL" shares the Caption branch. The delete
                        ' path passes an empty newValue, so a table-wide delete restores the
                        ' default.
                        Case "CAPTION", "ALL"
                            If newValue <> "" Then
                                Session("gs_Employee_CusLabels_0") = newValue
                            Else
                                Session("gs_Employee_CusLabels_0") = "Employee"
                            End If
                    End Select
                Case "TIME ENTRY"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION"
                            If newValue <> "" Then
                                Session("TECustomLabel") = newValue
                            Else
                                Session("TECustomLabel") = "Time Entry"
                            End If
                        Case "FLAG1"
                            If newValue <> "" Then
                                Session("TECustomLabelFlag1") = newValue
                            Else
                                Session("TECustomLabelFlag1") = "Flag 1"
                            End If
                        Case "FLAG2"
                            If newValue <> "" Then
                                Session("TECustomLabelFlag2") = newValue
                            Else
                                Session("TECustomLabelFlag2") = "Flag 2"
                            End If
                        Case "FLAG3"
                            If newValue <> "" Then
                                Session("TECustomLabelFlag3") = newValue
                            Else
                                Session("TECustomLabelFlag3") = "Flag 3"
                            End If
                        Case "B-HRS"
                            If newValue <> "" Then
                                Session("B-Hrs") = newValue
                            Else
                                Session("B-Hrs") = "B-Hrs"
                            End If
                        Case "C-TIME"
                            If newValue <> "" Then
                                Session("C-Time") = newValue
                            Else
                                Session("C-Time") = "CTime"
                            End If
                        ' Resets the caption and the three flags. B-Hrs and C-Time keep their
                        ' current values.
                        Case "ALL"
                            Session("TECustomLabel") = "Time Entry"
                            Session("TECustomLabelFlag1") = "Flag 1"
                            Session("TECustomLabelFlag2") = "Flag 2"
                            Session("TECustomLabelFlag3") = "Flag 3"
                    End Select
                Case "VENDOR"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If newValue <> "" Then
                                Session("VNDRCustonLabel") = newValue
                            Else
                                Session("VNDRCustonLabel") = "Vendor"
                            End If
                    End Select
                Case "EXPENSE LOG"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If newValue <> "" Then
                                Session("ELCustomLabel") = newValue
                            Else
                                Session("ELCustomLabel") = "Expense Log"
                            End If
                        Case "FLAG1"
                            If newValue <> "" Then
                                Session("ELCustomLabelFlag1") = newValue
                            Else
                                Session("ELCustomLabelFlag1") = "Flag1"
                            End If
                        Case "FLAG2"
                            If newValue <> "" Then
                                Session("ELCustomLabelFlag2") = newValue
                            Else
                                Session("ELCustomLabelFlag2") = "Flag2"
                            End If
                        Case "FLAG3"
                            If newValue <> "" Then
                                Session("ELCustomLabelFlag3") = newValue
                            Else
                                Session("ELCustomLabelFlag3") = "Flag3"
                            End If
                    End Select
                Case "PROJECT"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If newValue <> "" Then
                                Session("gs_Project_CusLabels_0") = newValue
                            Else
                                Session("gs_Project_CusLabels_0") = "Project"
                            End If
                    End Select
                Case "EXPENSE CODE"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If newValue <> "" Then
                                Session("EC_CustomLabel") = newValue
                            Else
                                Session("EC_CustomLabel") = "Expense"
                            End If
                    End Select
                Case "CLIENT"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If newValue <> "" Then
                                Session("Client_CustomLabel") = newValue
                            Else
                                Session("Client_CustomLabel") = "Client"
                            End If
                    End Select
                Case "ACTIVITY CODE"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If newValue <> "" Then
                                Session("Activity_CustomLabel") = newValue
                            Else
                                Session("Activity_CustomLabel") = "Activity"
                            End If
                    End Select
                Case "BUDGET"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If newValue <> "" Then
                                Session("Budget_CustomLabel") = newValue
                            Else
                                Session("Budget_CustomLabel") = "Budget"
                            End If
                    End Select
                Case "ESTIMATE"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If newValue <> "" Then
                                Session("Estimate_CustomLabel") = newValue
                            Else
                                Session("Estimate_CustomLabel") = "Estimate"
                            End If
                    End Select
                Case "PURCHASE ORDER"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If newValue <> "" Then
                                Session("PurchaseOrder_CustomLabel") = newValue
                            Else
                                Session("PurchaseOrder_CustomLabel") = "Purchase Order"
                            End If
                    End Select
                Case "CLIENT CONTACT"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If newValue <> "" Then
                                Session("ClientCon_CustomLabel") = newValue
                            Else
                                Session("ClientCon_CustomLabel") = "Client Contact"
                            End If
                    End Select
                ' Used after every row has been deleted. It restores the defaults for each key
                ' listed here; CMainCheck, the Time Entry B-Hrs and C-Time keys, and the Expense
                ' Log flags are not reset.
                Case "ALL"
                    Session("CompanyCustomLabel") = "Company"
                    Session("CMainExpenseTax") = "Main Expense Tax"
                    Session("CMainServiceTax") = "Main Service Tax"
                    Session("NetBill_CustomLabel") = "Net Bill"
                    Session("Hours_CustomLabel") = "Hours"
                    Session("Invoice_CustomLabel") = "Invoice"
                    Session("LateFee_CustomLabel") = "Late Fee"
                    Session("gs_Employee_CusLabels_0") = "Employee"
                    Session("TECustomLabel") = "Time Entry"
                    Session("TECustomLabelFlag1") = "Flag 1"
                    Session("TECustomLabelFlag2") = "Flag 2"
                    Session("TECustomLabelFlag3") = "Flag 3"
                    Session("VNDRCustonLabel") = "Vendor"
                    Session("ELCustomLabel") = "Expense Log"
                    Session("gs_Project_CusLabels_0") = "Project"
                    Session("EC_CustomLabel") = "Expense"
                    Session("Client_CustomLabel") = "Client"
                    Session("Activity_CustomLabel") = "Activity"
                    Session("Budget_CustomLabel") = "Budget"
                    Session("Estimate_CustomLabel") = "Estimate"
                    Session("ClientCon_CustomLabel") = "Client Contact"
                    Session("PurchaseOrder_CustomLabel") = "Purchase Order"
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' On a successful save, shows the message and rebuilds the tree and the mask list, so a newly
    ''' used mask appears in the combo. On failure no message is set.
    ''' </summary>
    Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkUpdate.Click
        If fp_saveCustomLabel() Then
            lblMsg.Text = "Data Updated Successfully"
            getCustomLabelStatus()
            fillPreDefinedMasks()
        End If
    End Sub

    ''' <summary>
    ''' Builds one DELETE from the posted mode. Mode 0 removes one table and field pair, 1 removes
    ''' the field from its fixed table list, 2 removes every row and 3 removes one table's rows. It
    ''' then restores the matching session defaults. Returns True only when the query does not
    ''' return -1 and nothing throws.
    ''' </summary>
    Private Function fp_deleteCustomLabel() As Boolean
        Dim sOprStatus As String
        Dim sDeleteQry As String = String.Empty
        Dim sFieldName As String
        Dim sTableName As String
        Dim sGetTables As String = String.Empty
        sOprStatus = Request.Form("hidoprstatus")
        sFieldName = Request.Form("lblFieldName")
        sTableName = Request.Form("lblTableName")
        If Not Request.Form("lblFieldName") Is Nothing Then
            If Request.Form("lblFieldName") <> "" Then
                If Request.Form("lblFieldName") = "(Label)" Then
                    sFieldName = "Caption"
                Else
                    sFieldName = Request.Form("lblFieldName").ToString
                End If
            End If
        End If
        ' The same Custom-to-Other mapping as the tree and the save path, so the delete targets
        ' the stored name. sFieldName must be set here.
        If sFieldName.ToUpper.StartsWith("CUSTOM") Then
            sFieldName = sFieldName.Replace("Custom", "Other")
        End If
        Try
            Select Case sOprStatus
                Case "1"
                    Select Case sFieldName
                        Case "State Label"
                            ' Same table lists as the global save branch, written as a quoted list
                            ' for the IN clause.
                            sGetTables = "'Project','Employee','Client','Vendor','Client Contact','Company'"
                        Case "Zip Label"
                            sGetTables = "'Project','Employee','Client','Vendor','Client Contact','Company'"
                        Case "State"
                            sGetTables = "'Project','Employee','Client','Vendor','Client Contact','Company'"
                        Case "Zip"
                            sGetTables = "'Project','Employee','Client','Vendor','Client Contact','Company'"
                        Case "Phone"
                            sGetTables = "'Employee','Client','Vendor','Company'"
                        Case "Fax"
                            sGetTables = "'Employee','Client','Vendor','Company'"
                        Case "FedID Label"
                            sGetTables = "'Client'"
                        Case "SSN Label"
                            sGetTables = "'Employee'"
                        Case "CoTaxID"
                            sGetTables = "'Company'"
                        Case "Check"
                            sGetTables = "'Company'"
                    End Select
                    ' Single quotes in the field name are doubled so the value stays inside its
                    ' SQL literal.
                    sDeleteQry = "DELETE FROM CustomLabel WHERE cTableName IN (" & sGetTables & ") AND cFieldName = '" & Replace(sFieldName, "'", "''") & "'"
                Case "0"
                    sDeleteQry = "DELETE FROM CustomLabel WHERE cTableName = '" & Replace(sTableName, "'", "''") & "' AND cFieldName = '" & Replace(sFieldName, "'", "''") & "'"
                Case "2"
                    sDeleteQry = "DELETE FROM CustomLabel"
                    ' Setting both names to "ALL" sends fp_updateCustomSession to its table-level
                    ' "ALL" branch.
                    sTableName = "ALL"
                    sFieldName = "ALL"
                Case "3"
                    sDeleteQry = "DELETE FROM CustomLabel WHERE cTableName='" & Replace(sTableName, "'", "''") & "'"
                    ' Field "ALL" resets only the session captions of the named table.
                    sFieldName = "ALL"
            End Select
            ' A result of -1 exits with the default return value False, and the session is not
            ' touched.
            If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sDeleteQry) = -1 Then Exit Function
            ' An empty caption restores the default session text for whatever was deleted.
            fp_updateCustomSession(sTableName.Trim, sFieldName.Trim, "")
            fp_deleteCustomLabel = True
            WriteToEventLogFile(Session("gs_UserID").ToString, "Settings", "Delete", "Custom Label")
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Sets a success or error message, then always rebuilds the tree and the mask list, so the
    ''' page matches what is in the table.
    ''' </summary>
    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkDelete.Click
        If fp_deleteCustomLabel() Then lblMsg.Text = "Data Deleted Successfully" Else lblMsg.Text = "Error Deleting Data"
        getCustomLabelStatus()
        fillPreDefinedMasks()
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrint.Click
        ' Opens the custom labels report through the shared report helper, passing the session and
        ' this page.
        gp_OpenReport("\Company\Custom Labels.rpt", Session, Page, True, False)
    End Sub
End Class
