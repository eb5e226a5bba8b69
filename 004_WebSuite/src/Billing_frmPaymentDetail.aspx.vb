#Region " === NameSpace ==="
Imports System.Data.OleDb
Imports System.Globalization
#End Region
Partial Public Class Billing_frmPaymentDetail
    Inherits BasePage
#Region " === Page Event Handles === "
    ''' <summary>
    ''' Runs on every request: checks the session, fills defaults on the first load, checks the
    ''' amounts passed in the query, and keeps the invoice total in session state.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A mismatch between the stored ID and the current session ID writes the expiry message,
        ' and Response.End stops the rest of the page from running.
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        If Not Page.IsPostBack Then
            txtDate.Text = Today.Date
            fp_FillUnboundCombos()
        End If
        ' In VB, comparing a string with <> Nothing also treats an empty string as missing, so
        ' both values must be non-empty before they are converted with CDbl.
        If Request.Params("pPaidToday") <> Nothing And Request.Params("pTotal") <> Nothing Then
            If CDbl(Request.Params("pPaidToday").ToString) > CDbl(Request.Params("pTotal").ToString) Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_frmPaymentDetail), "Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','Paid amount must be less than invoice amount') </script>")
                ' When the paid amount exceeds the total, the alert script and a window-close
                ' script are both registered on the same response.
                lnkClose_Click(Nothing, Nothing)
            End If
        End If

        ' The paid amount is prefilled only on the first load, so a value the user edits survives
        ' a postback.
        If Not Page.IsPostBack AndAlso Request.Params("pPaidToday") <> Nothing Then
            txtPayAmt.Text = Request.Params("pPaidToday").ToString
        End If

        If Request.Params("pTotal") <> Nothing Then
            ' The total is kept in session so fp_SendValueToMI can compute the balance after a
            ' postback, when the query values are no longer read.
            Session("slblTotal") = Request.Params("pTotal").ToString
        End If

        currentDateString.Value = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
        ' The client gets a lowercase, two-digit-year pattern, for example "M/d/yyyy" becomes
        ' "m/d/yy".
        currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

    End Sub

    Private Sub fp_FillUnboundCombos()
        ' Two of the method entries are built from the session value CMainCheck.
        Dim lst() As String = New String() {"Cash", Session("CMainCheck"), "Credit Card", "EFT", "Money Order", "Other", "Paypal", "E-" & Session("CMainCheck"), "Wire Transfer"}
        cmbMethod.DataSource = Nothing
        cmbMethod.DataSource = lst
        cmbMethod.DataBind()

        Try
            cmbRef.DataSource = Nothing
            Dim lsSql As String = "SELECT distinct PayID,PayRef FROM Payment Where (PayRef Is Not Null And  PayRef <> '');"
            cmbRef.DataValueField = "PayID"
            cmbRef.DataTextField = "PayRef"
            cmbRef.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lsSql, True)
            cmbRef.DataBind()
            ' The blank entry is inserted after DataBind, so the list starts with no reference
            ' selected.
            cmbRef.Items.Insert(0, "")

            cmbMemo.DataSource = Nothing
            lsSql = "SELECT distinct PayID,PayMemo FROM Payment Where (PayMemo Is Not Null And  PayMemo <> '');"
            cmbMemo.DataValueField = "PayID"
            cmbMemo.DataTextField = "PayMemo"
            cmbMemo.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lsSql, True)
            cmbMemo.DataBind()
            cmbMemo.Items.Insert(0, "")
        Catch ex As Exception

        End Try
    End Sub
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        ' The timestamp link passes the session's date-time pattern to the client-side
        ' insertTimeStamp function.
        memoTimeStamp.Attributes.Add("onclick", "javascript:insertTimeStamp('txtCliNotes','" & Session("ShortDateTimePattern") & "')")
    End Sub
#End Region
#Region " === function === "
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkClose.Click
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_frmPaymentDetail), "MyWin", "<script language=Javascript>window.close();</script>")
    End Sub
    ''' <summary>
    ''' Copies the form values into session state for other pages to read; an empty date is stored
    ''' as DBNull.
    ''' </summary>
    Private Sub fp_SendValueToMI()
        Session("Pay_Memo") = txtMemo.Text
        Session("PayCliNote") = txtCliNotes.Text
        Session("paymethod") = cmbMethod.Text
        Session("PayRef") = txtRef.Text
        If txtDate.Text.Trim.Length < 1 Then
            Session("PaymentDate") = DBNull.Value
        Else
            Session("PaymentDate") = CDate(gf_ConvertDateToString(CStr(CDate(txtDate.Text).Day), CStr(CDate(txtDate.Text).Month), CStr(CDate(txtDate.Text).Year)))
        End If
        If Not txtPayAmt.Text = "" Then
            Session("mskPaidToday") = FormatCurrency(txtPayAmt.Text, Session("Decimal_Places"))
            ' Balance equals the stored total minus the amount paid, for example 100 - 40 gives
            ' 60, so Session("slblTotal") must already be set by Page_Load.
            Session("slblBalDue") = CDbl(Session("slblTotal").ToString) - CDbl(txtPayAmt.Text)
        End If
    End Sub
#End Region
#Region " === Click Tolbar Save List === "
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSave.Click
        ' Values are copied to session before the window-close script is registered.
        fp_SendValueToMI()
        lnkClose_Click(Nothing, Nothing)
    End Sub
#End Region
End Class
