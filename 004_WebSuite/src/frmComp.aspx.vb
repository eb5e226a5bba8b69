Imports LORLEDEX
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Globalization
Imports System.IO

Partial Class frmComp
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared helper for the five custom text fields. FormCompany_Init builds it on every request.
    ''' fp_Save runs its type validation before any SQL is built. Page_PreRender uses it to build
    ''' and render the custom list after the click handlers have run.
    ''' </summary>
    Dim objCustomUICompany As clsCustomFields

    ''' <summary>
    ''' Runs in the Init stage, before any Load handler or click handler. That means
    ''' objCustomUICompany already exists when fp_Save or Page_PreRender uses it. Page.IsPostBack is
    ''' already known at this point, so it can be copied into the helper.
    ''' </summary>
    Protected Sub FormCompany_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles FormCompany.Init
        ' The global count of 5 matches the five text boxes handed to the helper just below:
        ' txtCust1 to txtcust5.
        gi_CustomCount = 5
        objCustomUICompany = New clsCustomFields

        ' The order of the array matters. txtCust1 to txtcust5 line up with the Other1 to Other5
        ' columns that fp_GetData fills and fp_Save writes.
        objCustomUICompany.CustomTextBoxes = New TextBox() {txtCust1, txtCust2, txtCust3, txtCust4, txtcust5}
        objCustomUICompany.CustomModuleID = "Company"
        objCustomUICompany.IsPagePostBack = Page.IsPostBack
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles FormCompany.Load
        ' A session whose stored ID does not match the live SessionID gets the expiry message.
        ' Response.End stops the request, so none of the loading below runs.
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' The second gate checks module-level permission. It is separate from the per-user
        ' read/update bits that fp_GetCompanySecurity works out from the security string further
        ' down.
        If Session("MainSecurity_COMPANY") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        gp_AddGlobalClientVar(Page)

        ' On the first request the form is filled, and the order of calls matters. fp_GetData
        ' enables lnkAdd or lnkRemove depending on whether a logo exists. fp_GetCompanySecurity
        ' may end the response and sets the AllowUpdate flag. fp_ImplementCompanySecurity then
        ' ANDs that flag into the link states fp_GetData already set. Running Implement before
        ' GetData would let GetData re-enable the links.
        If Not Page.IsPostBack Then
            ' In HOST mode the license link is hidden with CSS. The control stays on the page, so
            ' lnkLicense_Click can still be wired up.
            If HttpContext.Current.Session("Mode") = "HOST" Then
                lnkLicense.Style.Add("display", "none")
            End If

            fp_FillHomeCurrencyDD()
            fp_SetMasking()
            fp_GetData()
            fp_ControlAttributes()
            fp_GetCompanySecurity(Session("gs_UserID").ToString)
            fp_ImplementCompanySecurity()
            fp_GetCommpanyCustomLabel()
            fpGetCompanySettings()
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
            ' This compares against the URL of the logo error image. fp_GetData leaves ImageUrl
            ' untouched when no logo is stored, so this check only matters when the markup's
            ' default URL is the error image.
            If LogoPic.ImageUrl = "../Theme/CustomImages/LogoError.png" Then
                lnkRemove.Enabled = False
            End If
        End If
        ' This runs on every request, postbacks included, so the client always gets the current
        ' culture's date pattern. Worked example: a short pattern of "M/d/yyyy" becomes "m/d/yyyy"
        ' after ToLower, then "m/d/yy" after the Replace.
        currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
        currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
    End Sub


    ''' <summary>
    ''' Fills the home currency list with one item per CurrencyMultiplier row. The shown text has
    ''' the form "Country [ Symbol ]", and fp_Save later parses the symbol back out of that text.
    ''' </summary>
    Private Sub fp_FillHomeCurrencyDD()
        Dim sSQL As String = ""

        ' The concatenation syntax depends on the provider. The "SQL" provider joins strings with
        ' +. Every other provider gets the & form, with doubled quotes inside the VB literal.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            sSQL = "SELECT CurrencyID,Country + ' [ ' + CurrencySymbol  + ' ] ' AS Name from CurrencyMultiplier ORDER BY Country;"
        Else
            sSQL = "SELECT CurrencyID,Country & "" [ ""  & CurrencySymbol & "" ] ""  AS Name from CurrencyMultiplier ORDER BY Country;"
        End If

        Dim dt As DataTable = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), sSQL, True)

        ddHomeCurrency.DataTextField = "Name"
        ddHomeCurrency.DataValueField = "CurrencyID"
        ddHomeCurrency.DataSource = dt
        ddHomeCurrency.DataBind()

        ' A blank first entry, whose value is the all-zero Guid string, stands for "no home
        ' currency". fp_Save compares against this same value and writes an empty currency
        ' instead.
        ddHomeCurrency.Items.Insert(0, New ListItem("", System.Guid.Empty.ToString))

    End Sub

    ''' <summary>
    ''' Copies the first Company row into the form controls. Any exception, including a logo that
    ''' cannot be decoded, goes to gp_ExceptionHandler. When that happens, any controls not yet
    ''' filled keep their markup values.
    ''' </summary>
    Private Sub fp_GetData()
        Dim StartDate As Date
        Dim sSQL As String = "SELECT * FROM Company;"
        Try
            ' Only row 0 is read. The page treats Company as holding a single record, and both the
            ' UPDATE in fp_Save and the logo edits rely on that.
            Dim dt As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 0, 0, 100, True)
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then

                    ' Appending "" turns a DBNull column into an empty string, so a null never
                    ' reaches a Text property. The same pattern is used for every text column
                    ' below.
                    txtCompName.Text = dt.Rows(0)("CoName") & ""
                    ' Keeps the company name as it was loaded. On a later postback,
                    ' fp_SaveCompanyInfo compares the edited name against this value to decide
                    ' whether to ask for confirmation.
                    ViewState("CurrentCompany Name") = dt.Rows(0)("CoName") & ""
                    txtAddress.Text = dt.Rows(0)("CoAddress") & ""
                    txtCity.Text = dt.Rows(0)("CoCity") & ""
                    txtZip.Text = dt.Rows(0)("CoZip") & ""
                    txtState.Text = dt.Rows(0)("CoState") & ""
                    txtCountry.Text = dt.Rows(0)("CoCountry") & ""
                    txtEmail.Text = dt.Rows(0)("CoEmail") & ""
                    txtPhone.Text = dt.Rows(0)("CoPhone") & ""
                    txtEmpID.Text = dt.Rows(0)("CoEmployerID") & ""
                    txtAddress2.Text = dt.Rows(0)("CoAddress2") & ""
                    txtTaxID.Text = dt.Rows(0)("CoTaxID") & ""
                    txtFax.Text = dt.Rows(0)("CoFax") & ""
                    txtweb.Text = dt.Rows(0)("CoURL") & ""
                    txtCust1.Text = dt.Rows(0)("Other1") & ""
                    txtCust2.Text = dt.Rows(0)("Other2") & ""
                    txtCust3.Text = dt.Rows(0)("Other3") & ""
                    txtCust4.Text = dt.Rows(0)("Other4") & ""
                    txtcust5.Text = dt.Rows(0)("Other5") & ""
                    txtMsgOnInvoice.Text = dt.Rows(0)("MessageOnInvoice") & ""
                    txtMST.Text = dt.Rows(0)("MainServiceTax") & ""
                    txtMET.Text = dt.Rows(0)("MainExpenseTax") & ""

                    If Not IsDBNull(dt.Rows(0)("CoFYBeginDate")) Then
                        ' StartDate is reused for all three date columns. Assigning the Date to
                        ' Text converts it with the current culture. ff_GetStoredClosingDate
                        ' converts the same way, so an untouched closing date compares equal
                        ' there.
                        StartDate = dt.Rows(0)("CoFYBeginDate")
                        txtStartDate.Text = StartDate
                    Else
                        txtStartDate.Text = ""
                    End If

                    If Not IsDBNull(dt.Rows(0)("ClosingDate")) Then
                        StartDate = dt.Rows(0)("ClosingDate")
                        txtClosingDate.Text = StartDate
                    Else
                        txtClosingDate.Text = ""
                    End If

                    If Not IsDBNull(dt.Rows(0)("CoFYEndDate")) Then
                        StartDate = dt.Rows(0)("CoFYEndDate")
                        txtEndDate.Text = StartDate
                    Else
                        txtEndDate.Text = ""
                    End If

                    'Logo
                    If Not IsDBNull(dt.Rows(0)("CompanyLogo")) Then
                        ' The stored bytes are decoded once only to check that they form an image.
                        ' Image.FromStream throws on bad data, which sends control to the Catch.
                        ' The decoded image is then disposed. The picture itself is served by
                        ' frmCompanyLogo.aspx.
                        Dim logoDatas() As Byte = dt.Rows(0)("CompanyLogo")
                        Dim LogoMemoryStream As New System.IO.MemoryStream(logoDatas)
                        Dim LogoImage As System.Drawing.Image = System.Drawing.Image.FromStream(LogoMemoryStream)
                        LogoImage.Dispose()

                        LogoPic.ImageAlign = ImageAlign.Middle
                        LogoPic.ImageUrl = "~/Company/frmCompanyLogo.aspx"
                        ' With a logo stored, only Remove is offered; without one, only Add.
                        ' fp_ImplementCompanySecurity can still disable either link later.
                        lnkAdd.Enabled = False
                        lnkRemove.Enabled = True
                        LogoMemoryStream.Close()
                    Else
                        lnkAdd.Enabled = True
                        lnkRemove.Enabled = False
                    End If
                    ' This runs after fp_FillHomeCurrencyDD has bound the list, so the stored
                    ' CurrencyID can select its matching item. A null CurrencyID leaves the blank
                    ' first item selected.
                    If Not IsDBNull(dt.Rows(0)("CurrencyID")) Then
                        ddHomeCurrency.SelectedValue = dt.Rows(0)("CurrencyID").ToString
                    End If
                End If
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Attaches client-side handlers: keypress filters, clean-up on blur, and double-click actions
    ''' for the web address and e-mail boxes. These are added only on the first load, and the
    ''' controls keep their attributes across postbacks through view state.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/company.htm',0)")
        txtAddress.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event);")
        txtAddress.Attributes.Add("onblur", "javascript:CleanString(this);")
        txtAddress2.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event);")
        txtAddress2.Attributes.Add("onblur", "javascript:CleanString(this);")
        txtMsgOnInvoice.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event);")
        txtMsgOnInvoice.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this);")
        txtTaxID.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        ' The Tax ID box takes its mask from the Company/CoTaxID setting. When
        ' gf_SetMaskAttributes reports that no mask was applied, the checkPhoneFax keypress filter
        ' is attached.
        If Not gf_SetMaskAttributes(txtTaxID, gf_chkMask("Company", "CoTaxID")) Then
            txtTaxID.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        txtweb.Attributes.Add("ondblclick", "javascript:ValidateUrl(this,true)")
        txtweb.Attributes.Add("onblur", "javascript:ValidateUrlOnly(this,true)")
        txtweb.Attributes.Add("onkeypress", "javascript:return OpenURL(this,event)")
        txtweb.Attributes.Add("onmouseover", "this.style.cursor='hand'")
        txtweb.Attributes.Add("onmouseout", "this.style.cursor='default'")
        txtEmail.Attributes.Add("ondblclick", "javascript:validateEmail(this,true)")
        txtEmail.Attributes.Add("onblur", "javascript:validateEmail(this,true,false)")
        txtEmail.Attributes.Add("onkeypress", "javascript:return OpenDefaultEmailClient(this,event)")
        txtEmail.Attributes.Add("onmouseover", "this.style.cursor='hand'")
        txtEmail.Attributes.Add("onmouseout", "this.style.cursor='default'")
    End Sub
    ''' <summary>
    ''' Works out captions for the custom and fixed fields. Defaults are written first, so a field
    ''' with no CustomLabel row keeps its built-in caption. The results go into Session keys 0 to 14
    ''' and into per-field type entries in ViewState.
    ''' </summary>
    Private Sub fp_GetCommpanyCustomLabel()

        Dim objDs As DataTable = Nothing
        Dim sSql As String = String.Empty
        Session("gs_Company_CusLabels_0") = "Company"
        Session("gs_Company_CusLabels_1") = "Custom 1"
        Session("gs_Company_CusLabels_2") = "Custom 2"
        Session("gs_Company_CusLabels_3") = "Custom 3"
        Session("gs_Company_CusLabels_4") = "Custom 4"
        Session("gs_Company_CusLabels_5") = "Custom 5"
        Session("gs_Company_CusLabels_6") = "State Label"
        Session("gs_Company_CusLabels_7") = "Employer ID"
        Session("gs_Company_CusLabels_8") = "Zip"
        Session("gs_Company_CusLabels_9") = "State"
        Session("gs_Company_CusLabels_10") = "Fax "
        Session("gs_Company_CusLabels_11") = "Phone "
        Session("gs_Company_CusLabels_12") = "Main Service Tax"
        Session("gs_Company_CusLabels_13") = "Main Expense Tax"
        Session("gs_Company_CusLabels_14") = "Tax ID"
        ' Each custom field's type defaults to "Text". It is replaced only when a matching OTHERn
        ' row supplies cFieldType, and a null type becomes "" through the & "" append.
        ViewState("Other1TypeCompany") = "Text"
        ViewState("Other2TypeCompany") = "Text"
        ViewState("Other3TypeCompany") = "Text"
        ViewState("Other4TypeCompany") = "Text"
        ViewState("Other5TypeCompany") = "Text"
        Try
            sSql = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Company';"

            objDs = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSql, 0, 10, Session("MaximumRecords"), True)
            If Not objDs Is Nothing Then
                If objDs.Rows.Count > 0 Then
                    For Each row As DataRow In objDs.Rows
                        ' Field names are matched in upper case, so "Other1" and "OTHER1" both hit
                        ' the same Case. The "STATE " case includes a trailing space, so only a
                        ' stored name with that exact spacing sets index 6.
                        Select Case CStr(row("cFieldName")).ToUpper

                            Case "CAPTION"
                                ' Only the CAPTION row also rejects an empty caption. The other
                                ' cases accept an empty string, and that clears their label later,
                                ' because the labels are set only when the caption is not blank.
                                If (Not IsDBNull(row("cFieldCaption"))) And _
                                     ((row("cFieldCaption") & "") <> "") Then
                                    Session("gs_Company_CusLabels_0") = (row("cFieldCaption"))
                                End If

                            Case "OTHER1"
                                If Not IsDBNull(row("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_1") = (row("cFieldCaption"))
                                End If
                                ViewState("Other1TypeCompany") = (row("cFieldType") & "")
                            Case "OTHER2"
                                If Not IsDBNull(row("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_2") = (row("cFieldCaption"))
                                End If
                                ViewState("Other2TypeCompany") = (row("cFieldType") & "")
                            Case "OTHER3"
                                If Not IsDBNull(row("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_3") = (row("cFieldCaption"))
                                End If
                                ViewState("Other3TypeCompany") = (row("cFieldType") & "")
                            Case "OTHER4"
                                If Not IsDBNull(row("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_4") = (row("cFieldCaption"))
                                End If
                                ViewState("Other4TypeCompany") = (row("cFieldType") & "")
                            Case "OTHER5"
                                If Not IsDBNull(row("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_5") = (row("cFieldCaption"))
                                End If
                                ViewState("Other5TypeCompany") = (row("cFieldType") & "")
                            Case "STATE "
                                If Not IsDBNull(row("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_6") = (row("cFieldCaption"))
                                End If
                            Case "EMPLOYER ID"
                                If Not IsDBNull(row("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_7") = (row("cFieldCaption"))
                                End If
                            Case "ZIP LABEL"
                                If Not IsDBNull(row("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_8") = (row("cFieldCaption"))
                                End If
                            Case "STATE LABEL"
                                If Not IsDBNull(row("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_9") = (row("cFieldCaption"))
                                End If
                            Case "FAX"
                                If Not IsDBNull(row("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_10") = (row("cFieldCaption"))
                                End If
                            Case "PHONE"
                                If Not IsDBNull(row("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_11") = (row("cFieldCaption"))
                                End If
                            Case "MAIN SERVICE TAX (MST)"
                                If Not IsDBNull(row("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_12") = (row("cFieldCaption"))
                                End If
                            Case "MAIN EXPENSE TAX (MET)"
                                If Not IsDBNull(row("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_13") = (row("cFieldCaption"))
                                End If
                            Case "COTAXID"
                                If Not IsDBNull(row("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_14") = (row("cFieldCaption"))
                                End If
                        End Select
                    Next
                End If
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' The Finally block disposes the table whether the query succeeded or threw. The label
            ' assignments below then run from the Session values either way.
            If Not objDs Is Nothing Then
                objDs.Dispose() : objDs = Nothing
            End If

        End Try
        ' Each label gets the caption plus ":" only when the caption is non-blank after Trim. Keys
        ' 0, 6, 7, 10 and 11 are stored in the session but are not applied to any label on this
        ' page.
        If Not Trim((Session("gs_Company_CusLabels_1") & "")) = "" Then
            lblCustom1.Text = Session("gs_Company_CusLabels_1") & ":"
        End If

        If Not Trim((Session("gs_Company_CusLabels_2") & "")) = "" Then
            lblCustom2.Text = Session("gs_Company_CusLabels_2") & ":"
        End If

        If Not Trim((Session("gs_Company_CusLabels_3") & "")) = "" Then
            lblCustom3.Text = Session("gs_Company_CusLabels_3") & ":"
        End If

        If Not Trim((Session("gs_Company_CusLabels_4") & "")) = "" Then
            lblCustom4.Text = Session("gs_Company_CusLabels_4") & ":"
        End If

        If Not Trim((Session("gs_Company_CusLabels_5") & "")) = "" Then
            lblCustom5.Text = Session("gs_Company_CusLabels_5") & ":"
        End If
        If Not Trim((Session("gs_Company_CusLabels_8") & "")) = "" Then
            lblZip.Text = Session("gs_Company_CusLabels_8") & ":"
        End If
        If Not Trim((Session("gs_Company_CusLabels_9") & "")) = "" Then
            lblState.Text = Session("gs_Company_CusLabels_9") & ":"
        End If

        If Not Trim((Session("gs_Company_CusLabels_12") & "")) = "" Then
            Label2.Text = Session("gs_Company_CusLabels_12") & ":"
        End If

        If Not Trim((Session("gs_Company_CusLabels_13") & "")) = "" Then
            Label3.Text = Session("gs_Company_CusLabels_13") & ":"
        End If

        If Not Trim((Session("gs_Company_CusLabels_14") & "")) = "" Then
            lblTaxID.Text = Session("gs_Company_CusLabels_14") & ":"
        End If
    End Sub
    ''' <summary>
    ''' Applies the update permission that fp_GetCompanySecurity stored. Save and Apply follow the
    ''' flag directly. The logo links use AndAlso, so a link that fp_GetData disabled stays disabled
    ''' even when updates are allowed.
    ''' </summary>
    Private Sub fp_ImplementCompanySecurity()
        lnkSave.Enabled = CBool(Session("AllowUpdate_Company"))
        btnImgApply.Enabled = CBool(Session("AllowUpdate_Company"))
        lnkAdd.Enabled = lnkAdd.Enabled AndAlso CBool(Session("AllowUpdate_Company"))
        lnkRemove.Enabled = lnkRemove.Enabled AndAlso CBool(Session("AllowUpdate_Company"))
    End Sub

    ''' <summary>
    ''' Builds read and update permissions for the user from a pipe-separated security string. Every
    ''' slot starts at 1 (allow), and both flags start as True. So when security is off, or a slot
    ''' is missing from the string, access is granted.
    ''' </summary>
    Private Sub fp_GetCompanySecurity(ByVal UID As String)

        Dim SecurityArray(2) As Byte
        Dim iCounter As Int16
        Dim chracter As String
        Dim CurrentValue As Int16

        For CurrentValue = 0 To 2
            SecurityArray(CurrentValue) = CByte("1") ' Initialize array with 1=Allow
        Next CurrentValue

        Session("AllowRead_Company") = True
        Session("AllowUpdate_Company") = True

        'Finds the string containing the security allocated for the specific user
        If Session("gb_SecurityOn") = True Then
            chracter = gf_GetSecuritySettings(SecurityModuleID.Company, UID, Session("cnGlobal"), True, False)
            ' Replace does not match overlapping text, so it is applied three times to fill empty
            ' slots with 1. Worked example: "|||" becomes "|1||" after the first pass and "|1|1|"
            ' after the second.
            chracter = chracter.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            If (Left(chracter, 1) = "|") Then

                ' The first character and the last character are dropped. Worked example: "|1|0|"
                ' becomes "1|0".
                chracter = Mid(chracter, 2, chracter.Length - 2)
            End If

            Dim length As Int16 = 0
            ' Steps through the characters two at a time, so the digits sit at even positions.
            ' Continuing the example "1|0": index 0 gives slot 0 = 1 (read), and index 2 gives
            ' slot 1 = 0 (update denied).
            For iCounter = 0 To (Len(Trim(chracter)) - 1) Step 2

                ' Each slot is set to 1 first, so a character that CByte cannot convert leaves the
                ' slot allowed. Both Try blocks also swallow the index error once the string has
                ' more than three entries, because the array holds only slots 0 to 2.
                Try
                    SecurityArray(length) = CByte("1")
                Catch ex As Exception
                End Try

                Try
                    SecurityArray(length) = CByte(chracter.Substring(iCounter, 1))
                Catch exj As Exception
                End Try
                length = length + 1
            Next iCounter

            If SecurityArray(0) = 0 Then
                Session("AllowRead_Company") = False
            End If

            ' With no read permission, the root-level message is written and the response ends. No
            ' other part of the page is rendered.
            If Session("AllowRead_Company") = False Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessageRoot)
                Response.End()
            End If

            If SecurityArray(1) = 0 Then
                Session("AllowUpdate_Company") = False
            End If
        End If
    End Sub

    Private Sub fpGetCompanySettings()
        ' The closing-date password switch is stored as a Boolean, with "0" (False) as the default
        ' when the setting is absent. lnkSave_Click reads it to decide whether a changed closing
        ' date needs the password.
        Session("GENERAL_CLOSINGDATEPWD") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_CLOSINGDATEPWD", "0", False, ""))
    End Sub

    Private Sub lnkLicense_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkLicense.Click
        ' ReturnURL tells the license page where to come back to. Redirect with True ends this
        ' request straight away.
        Session("ReturnURL") = "../Company/frmComp.aspx"
        Response.Redirect("frmlicense.aspx", True)
    End Sub
    ''' <summary>
    ''' Writes the form into Company. It updates the existing row when COUNT(*) is above zero and
    ''' inserts one otherwise. It then refreshes the session closing date and fiscal-year start,
    ''' shows a confirmation, and logs the action as Modify or New.
    ''' </summary>
    Protected Sub fp_Save()
        Dim sDate As String = ""
        Dim sEndDate As String = ""
        Dim sClosingDate As String = ""
        Dim sClosingDateUnformatted As String = ""

        ' If the custom-field type check fails, the save stops before any SQL is built. Presumably
        ' the helper reports the problem itself.
        If objCustomUICompany.ValidateOtherFieldsForTypes(Page) = False Then Exit Sub

        Dim sExist As String
        Dim sSql As String = "SELECT COUNT(*) FROM Company;"
        Dim sCOTAXID As String
        Dim sCOMAXEXPTAX As String
        sExist = ""
        ' sExist holds the scalar result as a string. Later, the event-log branch reads it again
        ' to choose between "Modify" and "New".
        sExist = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))

        If Not sExist = "" Then
            If CType(sExist, Integer) > 0 Then
                ' The UPDATE has no WHERE clause, so it rewrites every row in Company, in keeping
                ' with the single-row use elsewhere. Each fragment ends with a comma, and the
                ' final LastUpdated clause ends with ";" so that no trailing comma is left.
                sSql = "UPDATE Company SET "

                If txtStartDate.Text.Trim = "" Then
                    sSql = sSql & "CoFYBeginDate = NULL,"
                Else
                    ' The typed date is split into day, month and year through CDate, turned into
                    ' a string by gf_ConvertDateToString, and parsed back before MakeUSDATE
                    ' formats it. Jet literals are wrapped in # and other providers in single
                    ' quotes.
                    sDate = gf_ConvertDateToString(CDate(txtStartDate.Text).Day, CDate(txtStartDate.Text).Month, CDate(txtStartDate.Text).Year)
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        sSql = sSql & "CoFYBeginDate = #" & MakeUSDATE(CDate(sDate), False) & "#, "
                    Else
                        sSql = sSql & "CoFYBeginDate = '" & MakeUSDATE(CDate(sDate), False) & "',"
                    End If
                End If
                If txtEndDate.Text.Trim = "" Then
                    sSql = sSql & "CoFYEndDate = NULL,"
                Else
                    sEndDate = gf_ConvertDateToString(CDate(txtEndDate.Text).Day, CDate(txtEndDate.Text).Month, CDate(txtEndDate.Text).Year)

                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        sSql = sSql & "CoFYEndDate = #" & MakeUSDATE(CDate(sEndDate), False) & "#, "
                    Else
                        sSql = sSql & "CoFYEndDate = '" & MakeUSDATE(CDate(sEndDate), False) & "',"
                    End If
                End If
                ' An empty closing date is stored as 1 January 1900 rather than NULL. sClosingDate
                ' keeps the unquoted form, which is copied below into the session closing date.
                If txtClosingDate.Text.Trim = "" Then
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        sClosingDate = "1/1/1900"
                        sSql = sSql & "ClosingDate = #01/01/1900#, "
                    Else
                        sClosingDate = "1/1/1900"
                        sSql = sSql & "ClosingDate = '01/01/1900',"
                    End If
                Else
                    sClosingDate = gf_ConvertDateToString(CDate(txtClosingDate.Text).Day, CDate(txtClosingDate.Text).Month, CDate(txtClosingDate.Text).Year)

                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        sSql = sSql & "ClosingDate = #" & MakeUSDATE(CDate(sClosingDate), False) & "#, "
                    Else
                        sSql = sSql & "ClosingDate = '" & MakeUSDATE(CDate(sClosingDate), False) & "',"
                    End If
                End If
                sClosingDateUnformatted = sClosingDate


                If txtCompName.Text <> "" Then
                    ' Text values pass through ff_SqlQuote so embedded apostrophes are doubled.
                    ' Empty boxes become NULL. The address goes through gf_CleanString instead.
                    sSql = sSql & "CoName = '" & ff_SqlQuote(txtCompName.Text) & "', "
                Else
                    sSql = sSql & "CoName = NULL, "
                End If
                If txtAddress.Text <> "" Then
                    sSql = sSql & "CoAddress = '" & gf_CleanString(txtAddress.Text) & "', "
                Else
                    sSql = sSql & "CoAddress = NULL, "
                End If
                If txtCity.Text <> "" Then
                    sSql = sSql & "CoCity ='" & ff_SqlQuote(txtCity.Text) & "', "
                Else
                    sSql = sSql & "CoCity = NULL, "
                End If
                If txtZip.Text <> "" Then
                    ' Zip, phone and fax go through gf_RemoveMasking before quoting, so the mask
                    ' characters added on the client are not stored.
                    sSql = sSql & "CoZip = '" & ff_SqlQuote(gf_RemoveMasking(txtZip.Text)) & "', "
                Else
                    sSql = sSql & "CoZip = NULL, "
                End If

                If txtState.Text <> "" Then
                    sSql = sSql & "CoState = '" & ff_SqlQuote(txtState.Text) & "', "
                Else
                    sSql = sSql & "CoState = NULL, "
                End If
                If txtCountry.Text <> "" Then
                    sSql = sSql & "CoCountry = '" & ff_SqlQuote(txtCountry.Text) & "', "
                Else
                    sSql = sSql & "CoCountry = NULL, "
                End If
                If txtEmail.Text <> "" Then
                    sSql = sSql & "CoEmail = '" & ff_SqlQuote(txtEmail.Text) & "', "
                Else
                    sSql = sSql & "CoEmail = NULL, "
                End If
                If txtPhone.Text <> "" Then
                    sSql = sSql & "CoPhone = '" & ff_SqlQuote(gf_RemoveMasking(txtPhone.Text)) & "', "
                Else
                    sSql = sSql & "CoPhone = NULL, "
                End If

                ' These columns are always written as quoted strings, even when empty. A blank box
                ' therefore stores '' rather than NULL.
                sSql = sSql & "CoEmployerID = '" & ff_SqlQuote(txtEmpID.Text) & "', "
                sSql = sSql & "CoAddress2 = '" & ff_SqlQuote(txtAddress2.Text) & "', "
                sSql = sSql & "CoTaxID = '" & ff_SqlQuote(txtTaxID.Text) & "', "
                If txtFax.Text <> "" Then
                    sSql = sSql & "CoFax = '" & ff_SqlQuote(gf_RemoveMasking(txtFax.Text)) & "', "
                Else
                    sSql = sSql & "CoFax = NULL, "
                End If
                sSql = sSql & "CoURL = '" & ff_SqlQuote(txtweb.Text) & "', "
                sSql = sSql & "Other1 = '" & ff_SqlQuote(txtCust1.Text) & "', "
                sSql = sSql & "Other2 = '" & ff_SqlQuote(txtCust2.Text) & "', "
                sSql = sSql & "Other3 = '" & ff_SqlQuote(txtCust3.Text) & "', "
                sSql = sSql & "Other4 = '" & ff_SqlQuote(txtCust4.Text) & "', "
                sSql = sSql & "Other5 = '" & ff_SqlQuote(txtcust5.Text) & "', "
                sSql = sSql & "MessageOnInvoice = '" & ff_SqlQuote(txtMsgOnInvoice.Text) & "', "
                If txtMST.Text <> "" Then
                    ' Tax rates are written unquoted, as numbers, after gf_ConvertNumToUSDecimal
                    ' turns the culture's number format into the US form. An empty box writes
                    ' NULL.
                    sSql = sSql & "MainServiceTax = " & gf_ConvertNumToUSDecimal(txtMST.Text) & ", "
                Else
                    sSql = sSql & "MainServiceTax = NULL, "
                End If
                If txtMET.Text <> "" Then
                    sSql = sSql & "MainExpenseTax = " & gf_ConvertNumToUSDecimal(txtMET.Text) & ", "
                Else
                    sSql = sSql & "MainExpenseTax = NULL, "
                End If


                ' The all-zero Guid marks the blank entry added in fp_FillHomeCurrencyDD. That
                ' case passes an empty value to gf_AppendSQLUpdateString, which chooses the
                ' provider-specific form.
                If ddHomeCurrency.SelectedItem.Value = System.Guid.Empty.ToString Then
                    sSql = sSql & gf_AppendSQLUpdateString("CurrencyID", String.Empty, "guid", Session("gs_DataProvider")) & ", "
                Else
                    sSql = sSql & gf_AppendSQLUpdateString("CurrencyID", ddHomeCurrency.SelectedValue.ToString, "guid", Session("gs_DataProvider")) & ", "
                End If

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ' The timestamp is converted to UTC before formatting, and the True argument
                    ' to MakeUSDATE is used only for this timestamp.
                    sSql = sSql & "LastUpdated= #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#;"
                Else
                    sSql = sSql & "LastUpdated= '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "';"
                End If


                If ddHomeCurrency.SelectedItem.Text & "" <> "" Then
                    ' Takes the symbol out of the "Country [ Symbol ]" text. Worked example: for
                    ' "Land [ ABC ]", "[" is at 5 and "]" is at 11. The substring starts at 6 with
                    ' length 11-5-1 = 5, giving " ABC ", which trims to "ABC". The blank entry is
                    ' skipped.
                    Session("HomeCurrencySymbol") = ddHomeCurrency.SelectedItem.Text.Substring(ddHomeCurrency.SelectedItem.Text.IndexOf("[") + 1, ((ddHomeCurrency.SelectedItem.Text.LastIndexOf("]")) - (ddHomeCurrency.SelectedItem.Text.LastIndexOf("[")) - 1)).Trim
                End If

            Else
                ' In the insert branch, the date variables carry their own # or quote delimiters,
                ' because they are pasted straight into the VALUES list. sClosingDateUnformatted
                ' keeps the plain form needed for the session value.
                If txtClosingDate.Text.Trim = "" Then
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        sClosingDate = "#1/1/1900#"
                        sClosingDateUnformatted = "1/1/1900"
                    Else
                        sClosingDate = "'1/1/1900'"
                        sClosingDateUnformatted = "1/1/1900"
                    End If
                Else
                    ' For day-first short patterns, the date is rebuilt as day/month/year and
                    ' parsed again. Otherwise the text is parsed once with CDate under the current
                    ' culture.
                    If DateTimeFormatInfo.CurrentInfo.ShortDatePattern = "d/MM/yyyy" Or DateTimeFormatInfo.CurrentInfo.ShortDatePattern = "dd/MM/yyyy" Then
                        sClosingDate = CStr(CDate(CDate(txtClosingDate.Text).Day & "/" & CDate(txtClosingDate.Text).Month & "/" & CDate(txtClosingDate.Text).Year))
                    Else
                        sClosingDate = CStr(CDate(txtClosingDate.Text))
                    End If

                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        sClosingDateUnformatted = MakeUSDATE(CDate(sClosingDate), False)
                        sClosingDate = "#" & MakeUSDATE(CDate(sClosingDate), False) & "# "
                    Else
                        sClosingDateUnformatted = MakeUSDATE(CDate(sClosingDate), False)
                        sClosingDate = "'" & MakeUSDATE(CDate(sClosingDate), False) & "' "
                    End If
                End If

                If txtStartDate.Text.Trim = "" Then
                    sDate = "NULL"
                Else
                    sDate = gf_ConvertDateToString(CDate(txtStartDate.Text).Day, CDate(txtStartDate.Text).Month, CDate(txtStartDate.Text).Year)
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        sDate = "#" & MakeUSDATE(CDate(sDate), False) & "# "
                    Else
                        sDate = "'" & MakeUSDATE(CDate(sDate), False) & "' "
                    End If
                End If

                If txtEndDate.Text.Trim = "" Then
                    sEndDate = "NULL"
                Else
                    sEndDate = gf_ConvertDateToString(CDate(txtEndDate.Text).Day, CDate(txtEndDate.Text).Month, CDate(txtEndDate.Text).Year)
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        sEndDate = " #" & MakeUSDATE(CDate(sEndDate), False) & "# "
                    Else
                        sEndDate = " '" & MakeUSDATE(CDate(sEndDate), False) & "' "
                    End If
                End If

                If txtMST.Text.Trim = "" Then
                    ' sCOTAXID carries the MainServiceTax value, and sCOMAXEXPTAX carries the
                    ' MainExpenseTax value. Each is either the string "NULL" or an unquoted US
                    ' decimal.
                    sCOTAXID = "NULL"
                Else
                    sCOTAXID = gf_ConvertNumToUSDecimal(txtMST.Text.Trim)
                End If

                If txtMET.Text.Trim = "" Then
                    sCOMAXEXPTAX = "NULL"
                Else
                    sCOMAXEXPTAX = gf_ConvertNumToUSDecimal(txtMET.Text.Trim)
                End If
                'at insertion time

                sSql = "INSERT INTO Company(CoName,CoAddress,CoCity, "
                sSql = sSql & " CoZip,CoState,CoCountry,CoEmail,CoPhone,CoEmployerID,CoAddress2, "
                sSql = sSql & " CoTaxID,CoFax,CoURL,Other1,Other2,Other3,Other4,Other5,MessageOnInvoice, "
                sSql = sSql & " MainServiceTax,MainExpenseTax,CoFYBeginDate,CoFYEndDate,ClosingDate,CurrencyID,LastUpdated) "
                ' In the insert, every text value is trimmed and quoted. Empty boxes become '' and
                ' masks are not removed. The column order in VALUES must match the column list
                ' built just above.
                sSql = sSql & " VALUES ( '" & ff_SqlQuote(txtCompName.Text.Trim) & "','" & gf_CleanString(txtAddress.Text.Trim) & "','"
                sSql = sSql & ff_SqlQuote(txtCity.Text.Trim) & "','" & ff_SqlQuote(txtZip.Text.Trim) & "','" & ff_SqlQuote(txtState.Text.Trim) & "','"
                sSql = sSql & ff_SqlQuote(txtCountry.Text.Trim) & "','" & ff_SqlQuote(txtEmail.Text.Trim) & "','" & ff_SqlQuote(txtPhone.Text.Trim) & "','"
                sSql = sSql & ff_SqlQuote(txtEmpID.Text.Trim) & "','" & ff_SqlQuote(txtAddress2.Text.Trim) & "','" & ff_SqlQuote(txtTaxID.Text.Trim) & "','"
                sSql = sSql & ff_SqlQuote(txtFax.Text.Trim) & "','" & ff_SqlQuote(txtweb.Text.Trim) & "','" & ff_SqlQuote(txtCust1.Text.Trim) & "','"
                sSql = sSql & ff_SqlQuote(txtCust2.Text.Trim) & "','" & ff_SqlQuote(txtCust3.Text.Trim) & "','" & ff_SqlQuote(txtCust4.Text.Trim) & "','"
                sSql = sSql & ff_SqlQuote(txtcust5.Text.Trim) & "','" & ff_SqlQuote(txtMsgOnInvoice.Text.Trim) & "'," & sCOTAXID & ","
                sSql = sSql & sCOMAXEXPTAX & "," & sDate & "," & sEndDate & "," & sClosingDate & ","

                If ddHomeCurrency.SelectedItem.Value = System.Guid.Empty.ToString Then
                    sSql = sSql & gf_AppendSQLInsertString(String.Empty, "guid", Session("gs_DataProvider")) & ", "
                Else
                    sSql = sSql & gf_AppendSQLInsertString(ddHomeCurrency.SelectedValue.ToString, "guid", Session("gs_DataProvider")) & ", "
                End If

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    sSql = sSql & " #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#);"
                Else
                    sSql = sSql & " '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "');"
                End If


                If ddHomeCurrency.SelectedItem.Text & "" <> "" Then
                    Session("HomeCurrencySymbol") = ddHomeCurrency.SelectedItem.Text.Substring(ddHomeCurrency.SelectedItem.Text.IndexOf("[") + 1, ((ddHomeCurrency.SelectedItem.Text.LastIndexOf("]")) - (ddHomeCurrency.SelectedItem.Text.LastIndexOf("[")) - 1)).Trim
                End If
            End If
        End If
        Try
            ' The statement runs inside the Try, so a database error skips the session refresh,
            ' the confirmation and the log entry, and goes to gp_ExceptionHandler instead.
            gf_ExecuteQuery(Session("cnGlobal"), sSql)
            If sClosingDateUnformatted <> "" Then
                ' The session closing date is refreshed from the plain date string. That string is
                ' never empty after either branch, because a blank box becomes 1/1/1900.
                Session("gs_ClosingDate") = CDate(sClosingDateUnformatted)
            End If

            If txtStartDate.Text.Trim = "" Then
                ' The session fiscal-year start is recalculated from the saved start date. An
                ' empty string is passed when the start date is blank.
                Session("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate("")
            Else
                sDate = gf_ConvertDateToString(CDate(txtStartDate.Text).Day, CDate(txtStartDate.Text).Month, CDate(txtStartDate.Text).Year)
                Session("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate(sDate)
            End If
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmComp), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data Updated successfully.','MID'); </script>")
            If CInt(sExist) > 0 Then
                WriteToEventLogFile(Session("gs_UserID").ToString, "Company", "Modify", txtCompName.Text.Trim)
            Else
                WriteToEventLogFile(Session("gs_UserID").ToString, "Company", "New", txtCompName.Text.Trim)
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal. Worked example:
    ''' "it's" becomes "it''s". An empty string stays empty.
    ''' </summary>
    Private Function ff_SqlQuote(ByVal sValue As String) As String
        Return Replace(sValue, "'", "''")
    End Function

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' When the closing-date password is required and the typed date differs from the stored
        ' one, a wrong password puts the stored date back and shows an alert. The save below still
        ' runs, and it writes the restored date.
        If CBool(Session("GENERAL_CLOSINGDATEPWD")) AndAlso txtClosingDate.Text.Trim <> ff_GetStoredClosingDate() AndAlso Not fp_ValidateClosingDatePassWord() Then
            txtClosingDate.Text = ff_GetStoredClosingDate()
            Alert.Show("Invalid Password!\nClosing date cannot be changed.", "", False, "", Page.Title)
        End If
        fp_SaveCompanyInfo()
    End Sub

    ''' <summary>
    ''' Saves straight away when the name is unchanged or was never loaded. A changed name in HOST
    ''' mode also saves straight away. Otherwise the confirmation panel is shown, and the save is
    ''' left to cmdPnlOk_Click.
    ''' </summary>
    Private Sub fp_SaveCompanyInfo()
        If Not ViewState("CurrentCompany Name") Is Nothing Then
            If ViewState("CurrentCompany Name") <> txtCompName.Text.Trim Then
                If HttpContext.Current.Session("Mode") = "HOST" Then
                    fp_Save()
                Else
                    PanelAlert.Visible = True
                    Panel2.Enabled = False
                    pnlBottom.Enabled = False
                    ' The date boxes are hidden while the confirmation panel is visible.
                    ' cmdPnlOk_Click and cmdPnlCancel_Click both show them again.
                    txtStartDate.Visible = False
                    txtEndDate.Visible = False
                    txtClosingDate.Visible = False
                End If
            Else
                fp_Save()
            End If
        Else
            fp_Save()
        End If
    End Sub

    ''' <summary>
    ''' Reads the phone, fax and zip masks from settings and keeps them in ViewState. Where
    ''' gf_SetMaskAttributes applies no mask, the checkPhoneFax keypress filter is attached instead.
    ''' </summary>
    Protected Sub fp_SetMasking()
        'Company phone
        ViewState("CompanyPhonFrmt") = gf_chkMask("Company", "Phone")

        If Not gf_SetMaskAttributes(txtPhone, ViewState("CompanyPhonFrmt")) Then
            txtPhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        'Company Fax
        ViewState("CompanyFaxFrmt") = gf_chkMask("Company", "Fax")

        If Not gf_SetMaskAttributes(txtFax, ViewState("CompanyFaxFrmt")) Then
            txtFax.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        'Company Zip
        ViewState("CompanyZipFrmt") = gf_chkMask("Company", "Zip")

        If Not gf_SetMaskAttributes(txtZip, ViewState("CompanyZipFrmt")) Then
            txtZip.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
    End Sub

    Protected Sub btnImgApply_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnImgApply.Click
        ' HiddenField1 carries the answer to the client-side prompt. "True" overwrites
        ' MessageOnInvoice on every Client and Project row, "False" does nothing, and an empty
        ' value moves conformationPanel to 250px. Database errors are swallowed.
        If HiddenField1.Value = "True" Then
            Dim sSql As String = String.Empty
            Try
                sSql = "UPDATE Client SET MessageOnInvoice = '" & ff_SqlQuote(txtMsgOnInvoice.Text) & "';"
                gf_ExecuteQuery(Session("cnGlobal"), sSql)
                sSql = "UPDATE Project SET MessageOnInvoice = '" & ff_SqlQuote(txtMsgOnInvoice.Text) & "';"
                gf_ExecuteQuery(Session("cnGlobal"), sSql)
            Catch ex As Exception
            End Try
        ElseIf HiddenField1.Value = "False" Then

        ElseIf HiddenField1.Value = "" Then
            conformationPanel.Style.Add("top", "250px")
            conformationPanel.Style.Add("left", "12px")
        End If
    End Sub

    ''' <summary>
    ''' This second Load handler is attached to the page itself, so currentDateString is set again
    ''' on every request, whichever handler runs first.
    ''' </summary>
    Private Sub Page_Load1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
        currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
    End Sub

    ''' <summary>
    ''' PreRender runs after the click handlers, so the custom fields are rendered with whatever a
    ''' save just changed. The Apply button gets its confirmation script on every request.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        btnImgApply.Attributes.Add("onclick", "javascript:chkBlankInvMsg('Message on invoice for all Clients will be reset. Do you want to continue?');")
        objCustomUICompany.CreateCustomList(False)
        objCustomUICompany.RenderCustomFields("")
    End Sub

    ''' <summary>
    ''' btnNo, btnYesToAll and btnYes all move conformationPanel to the same 550px position.
    ''' </summary>
    Protected Sub btnNo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNo.Click
        conformationPanel.Style.Add("top", "550px")
        conformationPanel.Style.Add("left", "12px")
    End Sub

    ''' <summary>
    ''' Overwrites the invoice message on every Client and Project row. Any error is swallowed, and
    ''' the panel is moved either way.
    ''' </summary>
    Protected Sub btnYesToAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYesToAll.Click
        Dim sSql As String = String.Empty
        Try
            sSql = "UPDATE Client SET MessageOnInvoice = '" & ff_SqlQuote(txtMsgOnInvoice.Text) & "';"
            gf_ExecuteQuery(Session("cnGlobal"), sSql)
            sSql = "UPDATE Project SET MessageOnInvoice = '" & ff_SqlQuote(txtMsgOnInvoice.Text) & "';"
            gf_ExecuteQuery(Session("cnGlobal"), sSql)
        Catch ex As Exception
        End Try
        conformationPanel.Style.Add("top", "550px")
        conformationPanel.Style.Add("left", "12px")
    End Sub


    Protected Sub btnYes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYes.Click
        Dim sSql As String = String.Empty
        Try
            ' btnYes fills only the Client and Project rows whose MessageOnInvoice is empty or
            ' NULL. Rows that already have their own message keep it.
            sSql = "UPDATE Client SET MessageOnInvoice = '" & ff_SqlQuote(txtMsgOnInvoice.Text) & "' WHERE MessageOnInvoice ='' OR MessageOnInvoice IS NULL;"
            gf_ExecuteQuery(Session("cnGlobal"), sSql)
            sSql = "UPDATE Project SET MessageOnInvoice = '" & ff_SqlQuote(txtMsgOnInvoice.Text) & "' WHERE MessageOnInvoice ='' OR MessageOnInvoice IS NULL;"
            gf_ExecuteQuery(Session("cnGlobal"), sSql)
        Catch ex As Exception
        End Try
        conformationPanel.Style.Add("top", "550px")
        conformationPanel.Style.Add("left", "12px")
    End Sub

    ''' <summary>
    ''' Runs after the confirmation that fp_SaveCompanyInfo raised for a changed company name. It
    ''' restores the controls that were hidden or disabled, then calls fp_Save directly, so the name
    ''' check is not repeated.
    ''' </summary>
    Protected Sub cmdPnlOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPnlOk.Click

        txtStartDate.Visible = True
        txtEndDate.Visible = True
        txtClosingDate.Visible = True
        PanelAlert.Visible = False
        Panel2.Enabled = True
        pnlBottom.Enabled = True
        fp_Save()
    End Sub

    Protected Sub cmdPnlCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPnlCancel.Click
        txtStartDate.Visible = True
        txtEndDate.Visible = True
        txtClosingDate.Visible = True
        PanelAlert.Visible = False
        Panel2.Enabled = True
        pnlBottom.Enabled = True
    End Sub

    Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        pnlAddLogo.Style("display") = "none"
    End Sub

    Protected Sub lnkAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAdd.Click
        fp_ShowAddLogoPanel()
    End Sub

    ''' <summary>
    ''' Shows the upload panel by setting display to block, at a fixed 160px offset. cmdCancel_Click
    ''' hides it again with display none.
    ''' </summary>
    Private Sub fp_ShowAddLogoPanel()
        pnlAddLogo.Style("display") = "block"
        pnlAddLogo.Style.Add("top", "160px")
        pnlAddLogo.Style.Add("left", "160px")
    End Sub

    Protected Sub cmdAddLogo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddLogo.Click
        fp_AddLogo()
    End Sub
    ''' <summary>
    ''' Saves the upload under the session's LinkedFilePath and accepts only .bmp or .jpg. The
    ''' picture is redrawn at its own size, encoded again, and stored in Company.CompanyLogo. After
    ''' that, only Remove is offered.
    ''' </summary>
    Private Sub fp_AddLogo()
        Dim sFilePath As String = ""
        Dim NewImageHeight As Integer
        Dim NewImageWidth As Integer

        ' These are the 96-pixel minimum sizes, used only in the width and height differences
        ' computed below.
        Const gc_MinImageHeight As Integer = 96
        Const gc_MinImageWidth As Integer = 96

        If Me.myFile.PostedFile Is Nothing Then
        Else
            Dim PostedLogoFile As System.Web.HttpPostedFile = myFile.PostedFile

            If Not PostedLogoFile.FileName = "" Then
                Dim SaveFilePath As String = Session("LinkedFilePath")
                ' A trailing backslash is added and written back to the session, so later uploads
                ' get a path that ends in a separator.
                If Not SaveFilePath.EndsWith("\") Then
                    SaveFilePath = SaveFilePath & "\"
                    Session("LinkedFilePath") = SaveFilePath
                End If

                Dim SaveFileName As String = System.IO.Path.GetFileName(PostedLogoFile.FileName)
                Dim SavePath As String = SaveFilePath & SaveFileName
                Dim Ext As String = System.IO.Path.GetExtension(SaveFileName)
                ' A file name with no extension is rejected before anything is written to disk.
                If Ext = "" Then
                    Alert.Show("This file does not have a program associated with it and therefore cannot be attached.", "", False, "", Page.Title)
                    Exit Sub
                End If
                Dim SaveFileNameNew As String
                Dim AppendCount As Integer = 0
                Dim FNameWithoutExtension As String = _
                                         System.IO.Path.GetFileNameWithoutExtension(SaveFileName)
                ' Adds a counter to the original base name until the path is free. Worked example:
                ' with logo.jpg and logo1.jpg already present, the file is saved as logo2.jpg, not
                ' logo12.jpg, because FNameWithoutExtension is fixed.
                Do While System.IO.File.Exists(SavePath)
                    SaveFileNameNew = FNameWithoutExtension
                    Ext = System.IO.Path.GetExtension(SaveFileName)
                    AppendCount = AppendCount + 1
                    SaveFileNameNew = SaveFileNameNew + CStr(AppendCount)
                    SaveFileName = SaveFileNameNew + Ext
                    SavePath = SaveFilePath & SaveFileName
                Loop
                Try
                    ' A failed SaveAs is swallowed and leaves sFilePath empty, so the method
                    ' returns below and shows no message.
                    PostedLogoFile.SaveAs(SavePath)
                    sFilePath = SavePath
                Catch ex As Exception
                End Try
            End If
        End If
        If sFilePath = "" Then Exit Sub

        Dim da As OleDbDataAdapter = Nothing
        Dim dt As DataTable = Nothing
        Dim daCmdBldr As OleDbCommandBuilder = Nothing
        Dim logoRow As DataRow = Nothing
        Dim sExt As String = ""
        Try
            ' LastIndexOf is zero-based and Mid is one-based, so adding 2 starts after the dot.
            ' Worked example: in "C:\x\logo.jpg" the dot is at 9, so Mid starts at 11 and returns
            ' "jpg". A ".jpeg" file does not match.
            sExt = Mid(sFilePath, sFilePath.LastIndexOf(".") + 2)
            If Not sExt.ToUpper = "BMP" And Not sExt.ToUpper = "JPG" Then
                System.IO.File.Delete(sFilePath)
                Alert.Show("Please select either .bmp or .jpg file.", "", False, "", Page.Title)
                Exit Sub
            End If
            ' Opened through System.IO, which maps the path's backslashes (MONO_IOMAP); GDI+ would take them as they stand.
            Dim LogoFileStream As System.IO.FileStream = System.IO.File.OpenRead(sFilePath)
            Dim ImageObj As System.Drawing.Image
            Try
                ImageObj = System.Drawing.Image.FromStream(LogoFileStream)
            Catch exImg As ArgumentException
                ' Not a picture: the upload is removed, as one of another extension is.
                LogoFileStream.Close()
                System.IO.File.Delete(sFilePath)
                ' The rethrown ArgumentException is caught by the general Catch below, which shows
                ' the permission message.
                Throw
            End Try
            ' A picture that names no resolution reads 0 dpi here, where Windows reads the screen's 96.
            If ImageObj.HorizontalResolution = 0 Then CType(ImageObj, Bitmap).SetResolution(96, 96)
            ' The target size is the source's own width and height, so ff_ShrinkLogoImage redraws
            ' the picture at the same pixel size.
            NewImageHeight = ImageObj.Height
            NewImageWidth = ImageObj.Width

            Dim dwdthOfImage As Integer = ImageObj.Width - gc_MinImageWidth
            Dim dwdthOfHeight As Integer = ImageObj.Height - gc_MinImageHeight
            If dwdthOfImage = 0 Then
                If ImageObj.HorizontalResolution < 96 Then
                    dwdthOfImage = ImageObj.Width - ImageObj.HorizontalResolution
                End If
            End If
            If dwdthOfHeight = 0 Then
                If ImageObj.VerticalResolution < 96 Then
                    dwdthOfHeight = ImageObj.Height - ImageObj.VerticalResolution
                End If
            End If
            ' The source image is disposed and its stream closed only after the copy is made,
            ' because GDI+ may read from the stream while drawing.
            Dim ShrunkImageObj As System.Drawing.Image = ff_ShrinkLogoImage(ImageObj, NewImageWidth, NewImageHeight)
            ImageObj.Dispose()
            LogoFileStream.Close()
            ImageObj = ShrunkImageObj

            Dim MStream As New System.IO.MemoryStream()
            LogoPic.ImageUrl = "~/Company/frmCompanyLogo.aspx"
            ' The encoding follows the upload's extension, so a .bmp is stored as BMP and a .jpg
            ' as JPEG.
            If UCase(sExt) = "BMP" Then
                ImageObj.Save(MStream, System.Drawing.Imaging.ImageFormat.Bmp)
            Else
                ImageObj.Save(MStream, System.Drawing.Imaging.ImageFormat.Jpeg)
            End If
            Dim MStreamImageData As Byte() = _
                        MStream.ToArray()
            MStream.Close()
            ImageObj.Dispose()

            Try
                ' SELECT * gives the command builder the columns it needs to generate the UPDATE.
                ' It can do so only when the result includes a primary key or unique column. Row 0
                ' is the single company row, and an empty table throws here, which is handled by
                ' gp_ExceptionHandler.
                da = New OleDbDataAdapter("SELECT * FROM Company;", CType(Session("cnGlobal"), OleDbConnection))
                dt = New DataTable
                daCmdBldr = New OleDbCommandBuilder(da)
                da.Fill(dt)
                logoRow = dt.Rows(0)
                With logoRow
                    .BeginEdit()
                    logoRow("CompanyLogo") = MStreamImageData
                    .EndEdit()
                End With
                da.Update(dt)
            Catch exu As Exception
                gp_ExceptionHandler(exu, False, "")
                Exit Sub
            End Try
            ' The links are switched only after the database update succeeds. An exception in the
            ' update exits earlier and leaves them as they were.
            lnkRemove.Enabled = True
            lnkAdd.Enabled = False

        Catch exbf As System.BadImageFormatException
            Alert.Show("Please select a correct picture formate", "", False, "", Page.Title)
            Exit Sub
        Catch ex As Exception

            Page.ClientScript.RegisterClientScriptBlock(GetType(frmComp), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','" & "Selected file does not have proper permissions or file has been removed." & "'); </script>")
            Exit Sub
        Finally
            ' The adapter and the command builder are disposed whichever path left the Try. The
            ' table and the row are only released.
            If Not da Is Nothing Then da.Dispose()
            da = Nothing
            If dt Is Nothing = False Then
                dt = Nothing
            End If
            If Not daCmdBldr Is Nothing Then daCmdBldr.Dispose()
            daCmdBldr = Nothing
            If logoRow Is Nothing = False Then
                logoRow = Nothing
            End If
        End Try
    End Sub

    Protected Sub lnkRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRemove.Click
        fp_RemoveLogo()
    End Sub
    ''' <summary>
    ''' Clears CompanyLogo on the company row and resets the links so that only Add is offered.
    ''' Errors are swallowed, but LogoPic.ImageUrl is cleared in the Finally block either way.
    ''' </summary>
    Private Sub fp_RemoveLogo()
        Dim da As New OleDbDataAdapter("SELECT CompanyLogo,CoName FROM Company;", CType(Session("cnGlobal"), OleDbConnection))
        Dim dt As New DataTable
        Dim daCmdBldr As New OleDbCommandBuilder(da)
        da.Fill(dt)
        Dim logoRow As DataRow = Nothing
        If dt.Rows.Count < 1 Then
            logoRow = dt.NewRow()
        Else
            logoRow = dt.Rows(0)
        End If
        Try
            With logoRow
                .BeginEdit()
                logoRow("CompanyLogo") = DBNull.Value
                .EndEdit()
            End With
            da.Update(dt)
            LogoPic.ImageUrl = ""

            lnkAdd.Enabled = True
            lnkRemove.Enabled = False
        Catch exLgo As Exception
        Finally
            LogoPic.ImageUrl = ""
            da.Dispose()
            da = Nothing
            dt = Nothing
            daCmdBldr.Dispose()
            daCmdBldr = Nothing
            logoRow = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Draws the whole source onto a new 24-bit RGB bitmap that is cleared to white first, so
    ''' transparent areas come out white. The caller disposes the source and owns the bitmap that is
    ''' returned.
    ''' </summary>
    Private Function ff_ShrinkLogoImage(ByVal pImgSource As System.Drawing.Image, ByVal pImgWidth As Integer, ByVal pImgHeight As Integer) As System.Drawing.Image

        Dim iSourceWidth As Integer = pImgSource.Width
        Dim iSourceHeight As Integer = pImgSource.Height

        Dim dx As Integer = 0
        Dim dy As Integer = 0

        Dim sx As Integer = 0
        Dim sy As Integer = 0

        Dim dWidth As Integer = pImgWidth
        Dim dHeight As Integer = pImgHeight

        Dim bmpRet As Bitmap = New Bitmap(pImgWidth, pImgHeight, Imaging.PixelFormat.Format24bppRgb)

        ' The new bitmap's dpi is set to the pixel sizes passed in. Worked example: a 200x100
        ' image gets 200 by 100 dpi.
        bmpRet.SetResolution(pImgWidth, pImgHeight)
        Dim graph As Graphics = Graphics.FromImage(bmpRet)

        graph.Clear(Color.White)
        graph.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        ' The source rectangle covers the whole image and the destination covers the whole new
        ' bitmap, so the picture is scaled to fit it exactly using bicubic interpolation.
        graph.DrawImage(pImgSource, New Rectangle(sx, sy, dWidth, dHeight), New Rectangle(dx, dy, iSourceWidth, iSourceHeight), GraphicsUnit.Pixel)
        graph.Dispose()

        ff_ShrinkLogoImage = bmpRet
    End Function


    Private Sub btnClosingDateOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClosingDateOk.Click
        ' A wrong password brings back the stored closing date before the save. fp_SaveCompanyInfo
        ' runs in both cases.
        If Not fp_ValidateClosingDatePassWord Then
            fp_RestorePreviousClosingDate()
            Alert.Show("Invalid Password!\nClosing date cannot be changed.", "", False, "", Page.Title)
        End If

        fp_SaveCompanyInfo()
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        fp_RestorePreviousClosingDate()
        fp_SaveCompanyInfo()
    End Sub

    ''' <summary>
    ''' Puts back the stored closing date. The box's visibility comes from the last ":"-separated
    ''' part of hdnSaveClosingDate, which CBool must be able to read. Worked example: a value ending
    ''' in ":False" hides the box.
    ''' </summary>
    Private Sub fp_RestorePreviousClosingDate()
        Dim sOldClosingDate As String = hdnSaveClosingDate.Value
        Dim sSplitHdDate() As String = sOldClosingDate.Split(CType(":", Char))
        txtClosingDate.Text = ff_GetStoredClosingDate()
        txtClosingDate.Visible = CBool(sSplitHdDate(sSplitHdDate.Length - 1))
    End Sub

    ''' <summary>
    ''' Returns the stored closing date converted with the current culture, or "" when there is no
    ''' row or the value is null. The result is compared with the text box, which fp_GetData fills
    ''' the same way.
    ''' </summary>
    Private Function ff_GetStoredClosingDate() As String
        Dim dt As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT ClosingDate FROM Company;", 0, 0, 100, True)
        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0)("ClosingDate")) Then
            Dim dStoredClosingDate As Date = dt.Rows(0)("ClosingDate")
            Return CStr(dStoredClosingDate)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' The stored password setting is decrypted, then compared with the typed value without regard
    ''' to case. Worked example: "abc" matches a stored "ABC".
    ''' </summary>
    Private Function fp_ValidateClosingDatePassWord() As Boolean
        Dim strPassWord As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_CLOSINGPASSWORD", "", False, "")
        strPassWord = DoDecrypt(strPassWord)
        If txtClosingDatePassword.Text.ToUpper = strPassWord.ToUpper Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
