' Adds lookup and date helpers next to a page's custom "Other" text boxes and validates what users
' type into them. The field settings come from the CustomLabel table for the current module ID and
' are cached in session state. Set CustomTextBoxes, CustomModuleID and IsPagePostBack first, then
' call CreateCustomList, then RenderCustomFields. CreateCustomList builds a dropdown, an image
' button and a calendar image for each text box and clears the cached settings. RenderCustomFields
' reloads those settings, keeps the helpers each UI type needs and fills the dropdowns.
' ValidateOtherFieldsForTypes checks entered values against the cached field types.
Imports System.Web
Imports System.Web.UI.Page
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.Control
Imports System.Web.UI.WebControls
Imports System.Data.OleDb

Public Class clsCustomFields
    ''' <summary>
    ''' Per-request copies of the CustomLabel rows and the CustomddListDetail rows, used for custom
    ''' dropdown lists; they are refreshed from session in RenderCustomFields.
    ''' </summary>
    Private _dtCustomLabel As DataTable = Nothing
    Private _dtCustomListDetail As DataTable = Nothing
    Private _CustomModuleID As String = ""
    ''' <summary>
    ''' Text box at index i holds custom field OTHER(i+1); every per-field array below is indexed
    ''' the same way.
    ''' </summary>
    Private _arrCustomTextBoxes As TextBox()
    Private _arrCustomUITypes As String()
    Private _arrCustomFieldTypes As String()
    Private _arrCustomFieldSize As String()
    Private _bIsPagePostBack As Boolean
    ''' <summary>
    ''' Field initializers run in order, so this value is set before the control arrays below are
    ''' sized from it.
    ''' </summary>
    Private _MaxCustomFields As Integer = mdlGProc.gi_CustomCount
    ''' <summary>
    ''' A VB array bound of n gives n+1 slots (0..n), so there can be at most _MaxCustomFields+1
    ''' text boxes. The three arrays are public, and an entry becomes Nothing once
    ''' RenderCustomFields discards that helper.
    ''' </summary>
    Public _ctrlCustomDDL(_MaxCustomFields) As DropDownList
    Public _ctrlImageButton(_MaxCustomFields) As ImageButton
    Public _ctrlCustomImage(_MaxCustomFields) As Image

    ''' <summary>
    ''' Must be assigned before CreateCustomList, RenderCustomFields or ValidateOtherFieldsForTypes;
    ''' each one loops over this array.
    ''' </summary>
    Property CustomTextBoxes() As TextBox()
        Get
            Return (_arrCustomTextBoxes)
        End Get
        Set(ByVal value As TextBox())
            _arrCustomTextBoxes = value
        End Set
    End Property

    Property CustomUITypes() As String()
        Get
            Return (_arrCustomUITypes)
        End Get
        Set(ByVal value As String())
            _arrCustomUITypes = value
        End Set
    End Property

    ''' <summary>
    ''' Value matched against CustomLabel.cTableName; it also selects the source table for auto
    ''' lists and tags the session cache.
    ''' </summary>
    Property CustomModuleID() As String
        Get
            Return (_CustomModuleID)
        End Get
        Set(ByVal value As String)
            _CustomModuleID = value
        End Set
    End Property

    ''' <summary>
    ''' When False, RenderCustomFields always rereads field settings from the database instead of
    ''' trusting the session.
    ''' </summary>
    Property IsPagePostBack() As Boolean
        Get
            Return (_bIsPagePostBack)
        End Get
        Set(ByVal value As Boolean)
            _bIsPagePostBack = value
        End Set
    End Property

    ''' <summary>
    ''' In the default layout, each helper is absolutely positioned beside its text box. With
    ''' pIsGrid set, each text box is moved into a small table so the helpers flow inline. In both
    ''' modes, RenderCustomFields later hides or disposes the helpers the field's UI type doesn't
    ''' need.
    ''' </summary>
    Public Sub CreateCustomList(Optional ByVal pIsGrid As Boolean = False)

        Dim intCtr As Integer
        Dim intLeftPos As Integer
        Dim intWidth As Integer
        Dim strLeft As String
        Dim intTopPos As Integer


        If Not pIsGrid Then
            ' Each text box must carry "top" and "left" styles in px; Integer.Parse throws if
            ' either is missing or not numeric.
            For intCtr = 0 To _arrCustomTextBoxes.Length - 1
                _ctrlCustomDDL(intCtr) = New DropDownList()
                'Intializes each DropDownList with the ID of the Control
                _ctrlCustomDDL(intCtr).ID = "ddlDynamic" & intCtr
                _ctrlCustomDDL(intCtr).EnableViewState = True
                _ctrlCustomDDL(intCtr).DataValueField = "description"

                ' Strips "px" to get a number, e.g. "120px" becomes 120, so the helper controls
                ' can share the text box's row.
                intTopPos = Integer.Parse(_arrCustomTextBoxes(intCtr).Style.Item("top").ToString().Replace("px", ""))
                intTopPos = intTopPos
                _ctrlCustomDDL(intCtr).Style.Add("position", "absolute")
                _ctrlCustomDDL(intCtr).Style.Add("top", intTopPos & "px")
                ' The dropdown sits exactly over the text box; client script toggles which of the
                ' two is shown.
                _ctrlCustomDDL(intCtr).Style.Add("left", _arrCustomTextBoxes(intCtr).Style.Item("left"))
                ' Uses the inline width style when present, otherwise the Width property's string
                ' form (such as "150px").
                _ctrlCustomDDL(intCtr).Style.Add("width", IIf(IsNothing(_arrCustomTextBoxes(intCtr).Style.Item("width")), _arrCustomTextBoxes(intCtr).Width.ToString(), _arrCustomTextBoxes(intCtr).Style.Item("width")))
                ' Appended as the last entry so it follows any data-bound values added later.
                _ctrlCustomDDL(intCtr).Items.Insert(_ctrlCustomDDL(intCtr).Items.Count, "Add New Item")
                ' Adds the dropdown as a sibling of the text box so it shares the same positioning
                ' context.
                _arrCustomTextBoxes(intCtr).Parent.Controls.Add(_ctrlCustomDDL(intCtr))


                _ctrlImageButton(intCtr) = New ImageButton
                _ctrlImageButton(intCtr).ID = "LnkBtn" & intCtr
                _ctrlImageButton(intCtr).ImageUrl = "~/Theme/CustomImages/overlays.png"
                _ctrlImageButton(intCtr).ToolTip = "Select item from the List"
                _ctrlImageButton(intCtr).Style.Add("position", "absolute")
                _ctrlImageButton(intCtr).Style.Add("top", intTopPos & "px")

                ' Uses the same width source as the dropdown, as a number. For example, width
                ' "150px" and left "200px" give 150 + 200 + 5 = 355, so the button starts at
                ' "355px", 5px right of the box.
                intWidth = Integer.Parse(IIf(IsNothing(_arrCustomTextBoxes(intCtr).Style.Item("width")), _arrCustomTextBoxes(intCtr).Width.ToString(), _arrCustomTextBoxes(intCtr).Style.Item("width")).Replace("px", ""))
                intLeftPos = Integer.Parse(_arrCustomTextBoxes(intCtr).Style.Item("left").ToString().Replace("px", ""))
                strLeft = intWidth + intLeftPos + 5

                _ctrlImageButton(intCtr).Style.Add("left", strLeft & "px")
                _ctrlImageButton(intCtr).Style.Add("visibility", "visible")
                _arrCustomTextBoxes(intCtr).Parent.Controls.Add(_ctrlImageButton(intCtr))


                _ctrlCustomImage(intCtr) = New Image()
                _ctrlCustomImage(intCtr).ID = "imgCustom1" & intCtr
                ' The calendar image takes the same left position as the image button;
                ' RenderCustomFields keeps at most one of them visible.
                _ctrlCustomImage(intCtr).ImageUrl = "../Theme/CustomImages/calendar24x24.gif"
                strLeft = strLeft
                _ctrlCustomImage(intCtr).Style.Add("position", "absolute")
                _ctrlCustomImage(intCtr).Style.Add("top", intTopPos & "px")
                _ctrlCustomImage(intCtr).Style.Add("left", strLeft & "px")
                _ctrlCustomImage(intCtr).Style.Add("visibility", "visible")
                _arrCustomTextBoxes(intCtr).Parent.Controls.Add(_ctrlCustomImage(intCtr))
                ' Ten characters is a provisional limit; RenderCustomFields replaces it with the
                ' configured field size or 50.
                _arrCustomTextBoxes(intCtr).MaxLength = 10

                ' Passes the client IDs of the text box, dropdown and button so the client-side
                ' handler can switch between typed and picked input.
                _ctrlCustomDDL(intCtr).Attributes.Add("onchange", "javascript:JSfunc_HandleCustomComboAttributes('" & _arrCustomTextBoxes(intCtr).ClientID & "','" & _ctrlCustomDDL(intCtr).ClientID & "','" & _ctrlImageButton(intCtr).ClientID & "');")
                ' Returning false stops the image button from posting the page back, so only the
                ' client handler runs.
                _ctrlImageButton(intCtr).Attributes.Add("onclick", "javascript:JSfunc_HandleCustomComboImageAttributes('" & _arrCustomTextBoxes(intCtr).ClientID & "','" & _ctrlCustomDDL(intCtr).ClientID & "','" & _ctrlImageButton(intCtr).ClientID & "'); return false;")
            Next intCtr
        Else
            ' Grid layout. Each field gets a one-row, three-cell borderless table: the text box,
            ' then the dropdown, then the button and calendar image.
            For intCtr = 0 To _arrCustomTextBoxes.Length - 1
                _ctrlCustomDDL(intCtr) = New DropDownList()
                _ctrlCustomDDL(intCtr).ID = "ddlDynamic" & intCtr
                _ctrlCustomDDL(intCtr).EnableViewState = True
                _ctrlCustomDDL(intCtr).DataValueField = "description"
                Dim lgTable As New Table
                Dim rwRow As TableRow = New TableRow()
                Dim lgTxt As TableCell = New TableCell()
                Dim lgDDl As TableCell = New TableCell()
                Dim lgImg As TableCell = New TableCell()
                lgTable.BorderStyle = BorderStyle.None
                lgTxt.Style.Add("Border-Style", "none")
                lgDDl.Style.Add("Border-Style", "none")
                lgImg.Style.Add("Border-Style", "none")

                rwRow.Cells.Add(lgTxt)
                rwRow.Cells.Add(lgDDl)
                rwRow.Cells.Add(lgImg)

                lgTable.Rows.Add(rwRow)

                _ctrlCustomDDL(intCtr).Items.Insert(_ctrlCustomDDL(intCtr).Items.Count, "Add New Item")

                ' The table joins the text box's parent first; adding the text box to a cell then
                ' moves it out of that parent into the table.
                _arrCustomTextBoxes(intCtr).Parent.Controls.Add(lgTable)
                lgTable.Rows(0).Cells(0).Controls.Add(_arrCustomTextBoxes(intCtr))
                lgTable.Rows(0).Cells(1).Controls.Add(_ctrlCustomDDL(intCtr))

                ' The text box cell starts shown and the dropdown cell hidden; the client handlers
                ' receive both cell IDs to swap them.
                lgTable.Rows(0).Cells(0).Style.Add("display", "block")
                lgTable.Rows(0).Cells(1).Style.Add("display", "none")

                _ctrlImageButton(intCtr) = New ImageButton
                _ctrlImageButton(intCtr).ID = "LnkBtn" & intCtr
                _ctrlImageButton(intCtr).ImageUrl = "~/Theme/CustomImages/overlays.png"
                _ctrlImageButton(intCtr).ToolTip = "Select item from the List"

                lgTable.Rows(0).Cells(2).Controls.Add(_ctrlImageButton(intCtr))

                _ctrlCustomImage(intCtr) = New Image()
                _ctrlCustomImage(intCtr).ID = "imgCustom1" & intCtr
                _ctrlCustomImage(intCtr).ImageUrl = "../Theme/CustomImages/calendar24x24.gif"

                lgTable.Rows(0).Cells(2).Controls.Add(_ctrlCustomImage(intCtr))
                ' Provisional limit, replaced by the field size in RenderCustomFields.
                _arrCustomTextBoxes(intCtr).MaxLength = 10

                ' Same handlers as the positioned layout, plus the two cell IDs, since here
                ' visibility is toggled on the cells.
                _ctrlCustomDDL(intCtr).Attributes.Add("onchange", "javascript:JSfunc_HandleCustomComboAttributes('" & _arrCustomTextBoxes(intCtr).ClientID & "','" & _ctrlCustomDDL(intCtr).ClientID & "','" & _ctrlImageButton(intCtr).ClientID & "','" & lgTable.Rows(0).Cells(0).ClientID & "','" & lgTable.Rows(0).Cells(1).ClientID & "');")
                _ctrlImageButton(intCtr).Attributes.Add("onclick", "javascript:JSfunc_HandleCustomComboImageAttributes('" & _arrCustomTextBoxes(intCtr).ClientID & "','" & _ctrlCustomDDL(intCtr).ClientID & "','" & _ctrlImageButton(intCtr).ClientID & "','" & lgTable.Rows(0).Cells(0).ClientID & "','" & lgTable.Rows(0).Cells(1).ClientID & "'); return false;")
            Next intCtr
        End If

        ' Clearing the cached arrays makes the next RenderCustomFields or
        ' ValidateOtherFieldsForTypes reload settings from CustomLabel.
        System.Web.HttpContext.Current.Session.Item("_arrCustomUITypes") = Nothing
        System.Web.HttpContext.Current.Session.Item("_arrCustomFieldTypes") = Nothing
        System.Web.HttpContext.Current.Session.Item("_arrCustomFieldSize") = Nothing

    End Sub


    ''' <summary>
    ''' Needs CreateCustomList to have run first, because every case uses the helper controls built
    ''' there. pTableType is used only by the Budget and Estimate modules: empty chooses
    ''' BudgetActivity, anything else BudgetExpense.
    ''' </summary>
    Public Sub RenderCustomFields(Optional ByVal pTableType As String = "")

        Dim strSQLQuery As String = ""
        Dim intCtr As Integer
        Dim dtCustomFields As DataTable = Nothing
        Dim dvListDetail As DataView = Nothing
        Dim strListID As String


        ' The database is read on the first load, or whenever the cached UI types are missing, as
        ' after CreateCustomList clears them, or were read for another module.
        If Not _bIsPagePostBack Or IsNothing(System.Web.HttpContext.Current.Session.Item("_arrCustomUITypes")) Or CStr(System.Web.HttpContext.Current.Session.Item("_arrCustomModuleID")) <> _CustomModuleID Then
            GetCustomLabelUIAndFieldTypes()
        Else
            _arrCustomUITypes = CType(System.Web.HttpContext.Current.Session.Item("_arrCustomUITypes"), String())
        End If

        ' Sizes are always taken from session, which GetCustomLabelUIAndFieldTypes has just filled
        ' or an earlier request stored.
        _arrCustomFieldSize = CType(System.Web.HttpContext.Current.Session.Item("_arrCustomFieldSize"), String())

        Dim _CurrentCustomTextBoxes As TextBox() = _arrCustomTextBoxes
        Dim _CurrentCustomUITypes As String() = _arrCustomUITypes
        Dim _CurrentCustomModuleID As String = _CustomModuleID
        Dim _CurrentIsPagePostBack As Boolean = _bIsPagePostBack

        ' Fresh empty tables; only the DDLISTCUSTOM case replaces them with the cached data.
        _dtCustomLabel = New DataTable
        _dtCustomListDetail = New DataTable

        For intCtr = 0 To _CurrentCustomTextBoxes.Length - 1

            ' Text boxes with an empty ID are skipped and keep the helpers CreateCustomList gave
            ' them.
            If _CurrentCustomTextBoxes(intCtr).ID <> "" Then
                _CurrentCustomTextBoxes(intCtr).Attributes.Add("onKeyDown", "javascript:return true;")

                ' Uses CustomLabel.FieldSize when set, e.g. "25" limits input to 25 characters;
                ' otherwise the limit is 50. A non-numeric size makes CInt throw.
                If _arrCustomFieldSize(intCtr) IsNot Nothing AndAlso _arrCustomFieldSize(intCtr) <> "" Then
                    _CurrentCustomTextBoxes(intCtr).MaxLength = CInt(_arrCustomFieldSize(intCtr))
                Else
                    _CurrentCustomTextBoxes(intCtr).MaxLength = CInt("50")
                End If

                ' Appending "" turns a missing UI type into "", so a field with no CustomLabel row
                ' renders as a plain text box.
                Select Case (_CurrentCustomUITypes(intCtr) & "").ToUpper
                    Case "TEXTBOX", ""

                        ' Plain text fields need no helpers, so all three are hidden, disposed and
                        ' cleared from the public arrays.
                        _ctrlCustomDDL(intCtr).Visible = False
                        _ctrlImageButton(intCtr).Visible = False
                        _ctrlCustomImage(intCtr).Visible = False

                        _ctrlCustomDDL(intCtr).Dispose()
                        _ctrlImageButton(intCtr).Dispose()
                        _ctrlCustomImage(intCtr).Dispose()
                        _ctrlCustomDDL(intCtr) = Nothing
                        _ctrlImageButton(intCtr) = Nothing
                        _ctrlCustomImage(intCtr) = Nothing

                        _CurrentCustomTextBoxes(intCtr).Style.Add("visibility", "visible")


                    ' Date fields keep only the calendar image, and hide it too when the text box
                    ' itself is hidden.
                    Case "DATE", "DDDATE"
                        _ctrlCustomDDL(intCtr).Visible = False
                        _ctrlImageButton(intCtr).Visible = False
                        _ctrlCustomImage(intCtr).Visible = True

                        If Not _CurrentCustomTextBoxes(intCtr).Visible Then _ctrlCustomImage(intCtr).Visible = False

                        _ctrlCustomDDL(intCtr).Dispose()
                        _ctrlImageButton(intCtr).Dispose()
                        _ctrlCustomDDL(intCtr) = Nothing
                        _ctrlImageButton(intCtr) = Nothing

                        _CurrentCustomTextBoxes(intCtr).Style.Add("visibility", "visible")
                        ' Focusing the box attaches the client calendar picker, and clicking the
                        ' image only focuses the box, so both routes open the same picker.
                        _CurrentCustomTextBoxes(intCtr).Attributes.Add("onfocus", "javascript:gf_AttachJQueryCalendar('#" & _CurrentCustomTextBoxes(intCtr).ClientID & "');")
                        _CurrentCustomTextBoxes(intCtr).ToolTip = "click to pick the calendar"
                        _ctrlCustomImage(intCtr).Attributes.Add("onclick", "javascript:document.getElementById('" & _CurrentCustomTextBoxes(intCtr).ClientID & "').focus();")
                        _ctrlCustomImage(intCtr).Style.Add("z-index", "1000")


                    ' Auto lists offer the distinct values already stored in this field's column
                    ' of the module's own table.
                    Case "DDLISTAUTO"
                        Dim strSourceField As String = Nothing
                        Dim strSourceTable As String = Nothing
                        Dim strAddWhere As String = ""

                        ' The column is a prefix plus the field number, e.g. index 2 in "Project"
                        ' gives ProjectOther3. Employee and Vendor share the Employee table and
                        ' differ only by IsSub (0 or -1).
                        Select Case _CurrentCustomModuleID
                            Case "Activity Code"
                                strSourceField = "Other" & intCtr + 1
                                strSourceTable = "Activity"

                            Case "Expense Code"
                                strSourceField = "Other" & intCtr + 1
                                strSourceTable = "Expense"


                            Case "Project"
                                strSourceField = "ProjectOther" & intCtr + 1
                                strSourceTable = "Project"


                            Case "Client"
                                strSourceField = "ClientOther" & intCtr + 1
                                strSourceTable = "Client"

                            Case "Client Contact"
                                strSourceField = "Other" & intCtr + 1
                                strSourceTable = "ClientContact"

                            Case "Employee"
                                strSourceField = "EmpOther" & intCtr + 1
                                strSourceTable = "Employee"
                                strAddWhere = " AND IsSub = 0 "

                            Case "Vendor"
                                strSourceField = "EmpOther" & intCtr + 1
                                strSourceTable = "Employee"
                                strAddWhere = " AND IsSub = -1 "

                            Case "Company"
                                strSourceField = "Other" & intCtr + 1
                                strSourceTable = "Company"


                            Case "Budget"
                                strSourceField = "Other" & intCtr + 1
                                'check for BudgetExpense-type table render in EBudget screen
                                If pTableType = "" Then
                                    strSourceTable = "BudgetActivity"
                                Else
                                    strSourceTable = "BudgetExpense"
                                End If

                            Case "Estimate"
                                strSourceField = "Other" & intCtr + 1
                                'check for BudgetExpense-type table render in EBudget screen
                                If pTableType = "" Then
                                    strSourceTable = "BudgetActivity"
                                Else
                                    strSourceTable = "BudgetExpense"
                                End If

                            Case "Time Entry"
                                strSourceField = "Other" & intCtr + 1
                                strSourceTable = "TimeEntry"

                            Case "Expense Log"
                                strSourceField = "Other" & intCtr + 1
                                strSourceTable = "ExpenseLog"

                            Case "Invoice"
                                strSourceField = "Other" & intCtr + 1
                                strSourceTable = "TransactionTable"

                        End Select

                        ' For index 0 in "Activity Code", the query reads: SELECT DISTINCT Other1
                        ' AS DESCRIPTION FROM Activity WHERE Other1 IS NOT NULL AND Other1<>''
                        ' ORDER BY Other1.
                        strSQLQuery = "SELECT DISTINCT " & strSourceField

                        strSQLQuery &= " AS DESCRIPTION FROM " & strSourceTable & " WHERE " & strSourceField & " IS NOT NULL AND " & strSourceField & "<>''" & strAddWhere

                        strSQLQuery = strSQLQuery & " ORDER BY " & strSourceField
                        Dim dtDropDownItems As DataTable = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection), strSQLQuery, True)
                        'Set data source to the DataTable and DataBind
                        _ctrlCustomDDL(intCtr).DataSource = dtDropDownItems
                        ' DataBind replaces the dropdown's items, so "Add New Item" from
                        ' CreateCustomList is lost and must be appended again.
                        _ctrlCustomDDL(intCtr).DataBind()
                        _ctrlCustomDDL(intCtr).Items.Insert(_ctrlCustomDDL(intCtr).Items.Count, "Add New Item")
                        'Cleanup

                        dtDropDownItems.Dispose()
                        dtDropDownItems = Nothing

                        ' Hidden by CSS rather than Visible so the dropdown is still rendered and
                        ' the client handler can reveal it.
                        _ctrlCustomDDL(intCtr).Style.Add("visibility", "hidden")
                        ' A count of 1 means only "Add New Item" is present (no stored values), so
                        ' the picker button is hidden.
                        _ctrlImageButton(intCtr).Visible = If((_ctrlCustomDDL(intCtr).Items.Count = 1), False, True)
                        _ctrlCustomImage(intCtr).Visible = False

                        If Not _CurrentCustomTextBoxes(intCtr).Visible Then _ctrlImageButton(intCtr).Visible = False

                        _CurrentCustomTextBoxes(intCtr).Style.Add("visibility", "visible")
                        ' Gives the dropdown the text box's tab position so keyboard order is the
                        ' same whichever one is shown.
                        _ctrlCustomDDL(intCtr).TabIndex = _CurrentCustomTextBoxes(intCtr).TabIndex


                    ' Custom lists show the entries defined in CustomddListDetail for the ListID
                    ' that CustomLabel assigns to this field.
                    Case "DDLISTCUSTOM"



                        ' Both tables are read on the first load or when missing, then kept in
                        ' session for later postbacks along with the module ID they were loaded
                        ' for; a different module ID reloads them.
                        If Not _CurrentIsPagePostBack Or IsNothing(System.Web.HttpContext.Current.Session.Item("dtCustomLabel")) Or CStr(System.Web.HttpContext.Current.Session.Item("dtCustomLabelModuleID")) <> _CurrentCustomModuleID Then
                            strSQLQuery = "SELECT cFieldName,ListID FROM Customlabel WHERE cTableName='" & (_CurrentCustomModuleID & "").Replace("'", "''") & "' ORDER BY cFieldName"
                            _dtCustomLabel = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection), strSQLQuery, True)
                            strSQLQuery = "SELECT ListID,description FROM CustomddListDetail ORDER BY description"
                            _dtCustomListDetail = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection), strSQLQuery, True)

                            System.Web.HttpContext.Current.Session.Item("dtCustomLabel") = _dtCustomLabel
                            System.Web.HttpContext.Current.Session.Item("dtCustomLabelModuleID") = _CurrentCustomModuleID
                            System.Web.HttpContext.Current.Session.Item("dtCusttomListDet") = _dtCustomListDetail

                        End If

                        ' Always read back from session, so the tables are the same whether or not
                        ' they were just loaded. The detail key must match its spelling where it
                        ' is stored.
                        _dtCustomLabel = CType(System.Web.HttpContext.Current.Session.Item("dtCustomLabel"), DataTable)
                        _dtCustomListDetail = CType(System.Web.HttpContext.Current.Session.Item("dtCusttomListDet"), DataTable)

                        ' Takes the ListID (second column) from the CustomLabel row named
                        ' Other(i+1). If there is no such row, indexing (0) throws.
                        strListID = _dtCustomLabel.Select("cFieldName='Other" & intCtr + 1 & "'")(0)(1).ToString

                        dvListDetail = _dtCustomListDetail.DefaultView
                        ' Keeps only this list's entries; ToTable copies them so the dropdown
                        ' binds to its own table.
                        dvListDetail.RowFilter = "ListID='" & strListID & "'"
                        dtCustomFields = dvListDetail.ToTable()

                        _ctrlCustomDDL(intCtr).DataSource = dtCustomFields
                        _ctrlCustomDDL(intCtr).DataBind()

                        _ctrlCustomDDL(intCtr).Visible = True
                        ' A blank first entry lets the user leave the field empty.
                        _ctrlCustomDDL(intCtr).Items.Insert(0, "")

                        _ctrlImageButton(intCtr).Visible = True

                        _ctrlImageButton(intCtr).ImageUrl = "~/Theme/CustomImages/edit.gif"
                        _ctrlImageButton(intCtr).ToolTip = "Select item from the Custom List"
                        _ctrlImageButton(intCtr).Style.Add("z-index", "1000")
                        _ctrlCustomDDL(intCtr).Style.Add("z-index", "1000")

                        _ctrlCustomDDL(intCtr).Style.Add("visibility", "hidden")
                        ' Removes "Add New Item" if it is present, so a custom list offers only
                        ' its defined entries.
                        _ctrlCustomDDL(intCtr).Items.Remove("Add New Item")
                        _ctrlCustomImage(intCtr).Visible = False

                        If Not _CurrentCustomTextBoxes(intCtr).Visible Then _ctrlImageButton(intCtr).Visible = False

                        _CurrentCustomTextBoxes(intCtr).Style.Add("visibility", "visible")

                        ' Any key typed into the box clears it, so the value can only come from
                        ' the custom list.
                        _CurrentCustomTextBoxes(intCtr).Attributes.Add("onKeyUp", "javascript:document.getElementById('" & _CurrentCustomTextBoxes(intCtr).ClientID & "').value='';")
                        _ctrlCustomDDL(intCtr).TabIndex = _CurrentCustomTextBoxes(intCtr).TabIndex

                End Select

            End If

        Next intCtr

    End Sub

    ''' <summary>
    ''' Reads the CustomLabel rows for the current module into UI type, field type and size arrays,
    ''' then stores them in session with the module ID they belong to. RenderCustomFields and
    ''' ValidateOtherFieldsForTypes use that ID to detect a stale cache.
    ''' </summary>
    Private Sub GetCustomLabelUIAndFieldTypes()
        Dim dbReader As IDataReader = Nothing
        Dim strSQLQuery As String

        ' The arrays hold at least the text box count and the seven mapped fields; index i holds
        ' the settings for OTHER(i+1).
        Dim UITypes As String() = New String(Math.Max(_arrCustomTextBoxes.Length, 7) - 1) {}
        ' Sized to the larger of the text box count and seven, so indexes 0..6 for OTHER1..OTHER7
        ' always exist. Fields without a row stay Nothing.
        Dim sFieldTypes As String() = New String(Math.Max(_arrCustomTextBoxes.Length, 7) - 1) {}
        Dim iSize As String() = New String(Math.Max(_arrCustomTextBoxes.Length, 7) - 1) {}
        strSQLQuery = ""

        ' Single quotes in the module ID are doubled so the value stays inside its SQL string
        ' literal.
        strSQLQuery = "SELECT cFieldName,cFieldType,UIType, FieldSize FROM CustomLabel WHERE cTableName = " & "'" & (_CustomModuleID & "").Replace("'", "''") & "'"
        Try
            dbReader = gf_ExecuteReader(strSQLQuery, CType(System.Web.HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection))

            While dbReader.Read()
                ' Field names are matched case-insensitively; names other than OTHER1 to OTHER7
                ' are ignored, and a repeated name overwrites the earlier row.
                Select Case CStr(dbReader("cFieldName")).ToUpper
                    Case "OTHER1"
                        ' Appending "" turns a DBNull column into an empty string before storing
                        ' it.
                        UITypes(0) = Convert.ToString(dbReader("UIType") & "")
                        sFieldTypes(0) = Convert.ToString(dbReader("cFieldType") & "")
                        iSize(0) = Convert.ToString(dbReader("FieldSize") & "")
                    Case "OTHER2"
                        UITypes(1) = Convert.ToString(dbReader("UIType") & "")
                        sFieldTypes(1) = Convert.ToString(dbReader("cFieldType") & "")
                        iSize(1) = Convert.ToString(dbReader("FieldSize") & "")
                    Case "OTHER3"
                        UITypes(2) = Convert.ToString(dbReader("UIType") & "")
                        sFieldTypes(2) = Convert.ToString(dbReader("cFieldType") & "")
                        iSize(2) = Convert.ToString(dbReader("FieldSize") & "")
                    Case "OTHER4"
                        UITypes(3) = Convert.ToString(dbReader("UIType") & "")
                        sFieldTypes(3) = Convert.ToString(dbReader("cFieldType") & "")
                        iSize(3) = Convert.ToString(dbReader("FieldSize") & "")
                    Case "OTHER5"
                        UITypes(4) = Convert.ToString(dbReader("UIType") & "")
                        sFieldTypes(4) = Convert.ToString(dbReader("cFieldType") & "")
                        iSize(4) = Convert.ToString(dbReader("FieldSize") & "")
                    Case "OTHER6"
                        UITypes(5) = Convert.ToString(dbReader("UIType") & "")
                        sFieldTypes(5) = Convert.ToString(dbReader("cFieldType") & "")
                        iSize(5) = Convert.ToString(dbReader("FieldSize") & "")
                    Case "OTHER7"
                        UITypes(6) = Convert.ToString(dbReader("UIType") & "")
                        sFieldTypes(6) = Convert.ToString(dbReader("cFieldType") & "")
                        iSize(6) = Convert.ToString(dbReader("FieldSize") & "")
                End Select

            End While
            'now store the Labels in the InstanceVariable
            _arrCustomUITypes = UITypes
            _arrCustomFieldTypes = sFieldTypes
            _arrCustomFieldSize = iSize
            ' Session is updated only after every row is read; on an exception the old cache, if
            ' any, is kept.
            System.Web.HttpContext.Current.Session.Item("_arrCustomUITypes") = _arrCustomUITypes
            System.Web.HttpContext.Current.Session.Item("_arrCustomFieldTypes") = _arrCustomFieldTypes
            System.Web.HttpContext.Current.Session.Item("_arrCustomFieldSize") = _arrCustomFieldSize
            System.Web.HttpContext.Current.Session.Item("_arrCustomModuleID") = _CustomModuleID

        Catch e As Exception
            gp_ExceptionHandler(e, False, "")

        Finally

            ' Runs on success and on failure, so the reader is always passed back for closing.
            gp_CloseReader(dbReader)
            strSQLQuery = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Stops at the first custom field whose value does not fit its CustomLabel field type. For
    ''' that field it registers a client alert, clears the box, focuses it and returns False. Empty
    ''' boxes and fields with no type are not checked. If the checks raise an exception, the handler
    ''' runs and the function returns VB's default, False.
    ''' </summary>
    Public Function ValidateOtherFieldsForTypes(ByVal pPage As Page) As Boolean
        Dim intCtr As Integer
        Try
            ' The types are loaded when the session lacks them, as after CreateCustomList, or holds
            ' another module's.
            If IsNothing(System.Web.HttpContext.Current.Session.Item("_arrCustomFieldTypes")) Or CStr(System.Web.HttpContext.Current.Session.Item("_arrCustomModuleID")) <> _CustomModuleID Then
                GetCustomLabelUIAndFieldTypes()
            End If
            ' Always read from session, whether or not the load above just ran.
            _arrCustomFieldTypes = CType(System.Web.HttpContext.Current.Session.Item("_arrCustomFieldTypes"), String())
            'for all the OTHER/CUSTOM Fields Validate the corresponding UI Type. If It is DATE/NUMERIC/CURRENCY chk and throw Message
            For intCtr = 0 To _arrCustomTextBoxes.Length - 1
                'If the Textbox is Not Empty
                If _arrCustomTextBoxes(intCtr).Text <> "" AndAlso Not IsNothing(_arrCustomFieldTypes(intCtr)) Then
                    ' Type names are compared in upper case; types other than NUMERIC, DATE and
                    ' CURRENCY pass unchecked.
                    Select Case _arrCustomFieldTypes(intCtr).ToUpper
                        Case "NUMERIC"
                            If IsNumeric(_arrCustomTextBoxes(intCtr).Text.Trim()) = False Then
                                ' The same type and key are used for every message; only one is
                                ' registered per call because the function returns right after.
                                pPage.ClientScript.RegisterClientScriptBlock(GetType(clsCustomFields), "Alert Message", _
                                 "<script language=Javascript> BRINOMEXShowModalAlert('Custom Fields','Please enter a valid Numeric Value.'); </script>")
                                _arrCustomTextBoxes(intCtr).Text = ""
                                _arrCustomTextBoxes(intCtr).Focus()
                                Return False
                            End If
                        Case "DATE"
                            If IsDate(_arrCustomTextBoxes(intCtr).Text.Trim()) = False Then
                                pPage.ClientScript.RegisterClientScriptBlock(GetType(clsCustomFields), "Alert Message", _
                                 "<script language=Javascript> BRINOMEXShowModalAlert('Custom Fields','Please enter a valid Date.'); </script>")
                                _arrCustomTextBoxes(intCtr).Text = ""
                                _arrCustomTextBoxes(intCtr).Focus()
                                Return False
                            End If
                        Case "CURRENCY"
                            Try
                                ' Accepts currency symbols, separators and parentheses in the
                                ' current culture; e.g. "$1,234.50" parses to 1234.5 in en-US. The
                                ' value is then rewritten in currency format, so valid input is
                                ' also normalised.
                                _arrCustomTextBoxes(intCtr).Text = Convert.ToString(Double.Parse(_arrCustomTextBoxes(intCtr).Text.Trim(), System.Globalization.NumberStyles.Currency))
                                _arrCustomTextBoxes(intCtr).Text = Format(_arrCustomTextBoxes(intCtr).Text.Trim(), "Currency")
                            Catch ex As Exception
                                pPage.ClientScript.RegisterClientScriptBlock(GetType(clsCustomFields), "Alert Message", _
                                 "<script language=Javascript> BRINOMEXShowModalAlert('Custom Fields','Please enter a valid Currency Value. '); </script>")
                                _arrCustomTextBoxes(intCtr).Text = ""
                                _arrCustomTextBoxes(intCtr).Focus()
                                Return False
                            End Try
                    End Select
                End If
            Next
            ' Reached only when every non-empty typed field has passed its check.
            Return True
        Catch e As Exception

            gp_ExceptionHandler(e, False, "")

        End Try

    End Function
End Class
