' Turns an encrypted report request in the query string into one or more calls to
' mdlReports.gp_PrintReportNET, then opens the matching viewer, email window or alert in the
' browser. Page_Load passes control to fp_PrintContextReport. That method shows a loading banner
' and decrypts the request into key/value pairs. It may replace the selection formula with a
' stored setting, then splits the formula names and values into arrays. Next it either loops once
' per transaction when mdlGProc.gbAttachInvtoSingleEmail is set, or makes a single print call and
' reacts to the string that call returns. It reads Session("cnGlobal"), Session("EmailTo") and
' Session("pSubject"), and writes Session("IR_TransNum").
Option Explicit On
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Web.Security
Imports System.Data.OleDb
Imports System.Text.Encoding
Imports System.IO
Public Class ContextReportLanding
  Inherits System.Web.UI.Page

  Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

  ''' <summary>
  ''' Runs the whole report flow on every load, postbacks included; inside, IsPostBack only decides
  ''' whether the banner and its hide script are emitted.
  ''' </summary>
  Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    fp_PrintContextReport()
  End Sub

  Public Sub fp_PrintContextReport()
    Dim EmailString As String = ""
    Dim strFormulaNames As String = ""
    Dim strFormulaValues As String = ""
    Dim strFormulaCount As String = ""
    Dim strAppendFormula As String = ""
    Dim strPreview As String = ""
    Dim strInvNumber As String = ""

    strFormulaCount = ""
    strFormulaNames = ""
    strFormulaValues = ""

    Dim strReportSelectionFormula As String = ""

    Dim FormulaNameArr() As String
    Dim FormulaValueArr() As String


    Dim strRptName As String = ""
    Dim sDestinationFileName As String
    Dim strReportName As String
    Dim strFileExtension As String
    Dim strFootnoteMessage As String
    Dim strReportCloseURL As String

    Try
      ' Holds Nothing when the current handler is not a Page; it is used later to register the
      ' viewer and email window scripts.
      Dim currentPage As Page = TryCast(System.Web.HttpContext.Current.Handler, Page)
      ' With no query string the parsing block is skipped and every value keeps its empty initial
      ' value.
      If System.Web.HttpContext.Current.Request.QueryString IsNot Nothing Then
        If System.Web.HttpContext.Current.Request.QueryString.Count > 0 Then
          '--> Infinity Report - New Code
          If Not Page.IsPostBack Then
            ' The banner is written straight into the response and flushed so the browser can show
            ' it before the slow report work; the script registered later hides it by the id
            ' LoadingDivC.
            Response.Write("<center><div id='LoadingDivC'  Style='top:100px;background-color: #FF9933;color: White;font-size: large;border: dotted 1px White;padding: 9px;margin-left: auto;margin-right: auto;'> Processing Request... Please Wait! </div></center>")
            Response.Flush()
          End If
          Dim strReportCenterReportInfo As String
          Dim nvcReportCenterReportInfoCol As System.Collections.Specialized.NameValueCollection
          strReportCenterReportInfo = Request.QueryString("ReportCenterReportInfo")
          ' Response.End raises ThreadAbortException, which the abortEx handler below absorbs, so
          ' none of the later steps run.
          If strReportCenterReportInfo Is Nothing Then
            Response.Write("Report Center Application needs calling application")
            Response.End()
          End If
          ' A request that fails to decrypt to any text is refused with the same message as a
          ' missing one.
          strReportCenterReportInfo = mdlEncryption.DoDecryptSafeMode(strReportCenterReportInfo)
          If strReportCenterReportInfo = "" Then
            Response.Write("Report Center Application needs calling application")
            Response.End()
          End If
          ' The decrypted text is itself a query-string style list. Each lookup below takes only
          ' the first value of a key and falls back to a default when the key is absent, such as
          ' "PV" for PRorPV, "0" for FormulaCount and "True" for AppendFormula.
          nvcReportCenterReportInfoCol = HttpUtility.ParseQueryString(strReportCenterReportInfo)

          ''--> Get Preview Code 
          strPreview = If((Not nvcReportCenterReportInfoCol.GetValues("PRorPV") Is Nothing), nvcReportCenterReportInfoCol.GetValues("PRorPV")(0), "PV")


          ''--> Get Report Names 
          strRptName = Uri.UnescapeDataString(If((Not nvcReportCenterReportInfoCol.GetValues("ReportName") Is Nothing), nvcReportCenterReportInfoCol.GetValues("ReportName")(0), ""))

          ''--> Get Selection Formula 
          strReportSelectionFormula = If((Not nvcReportCenterReportInfoCol.GetValues("SelectionFormula") Is Nothing), nvcReportCenterReportInfoCol.GetValues("SelectionFormula")(0), "")

          ' The selection formula is encrypted on its own inside the request, so it is decrypted
          ' and URL-decoded here, while ReportName above is only unescaped.
          strReportSelectionFormula = System.Web.HttpUtility.UrlDecode(mdlEncryption.DoDecryptSafeMode(strReportSelectionFormula))
          ' A formula containing BR_SELFOR_ is a settings key, not a formula. The prefix drops its
          ' last two characters, so a 14-character key yields a 12-character prefix.
          If strReportSelectionFormula.Contains("BR_SELFOR_") Then
            Dim strPrefix As String = strReportSelectionFormula.Substring(0, strReportSelectionFormula.Length - 2)
            Dim TempCnGlobal As OleDbConnection = CType(Session("cnGlobal"), OleDbConnection)
            ' The stored formula must be read before the delete below, because the delete removes
            ' every BQSTable row whose ParamName starts with that prefix. Single quotes are
            ' doubled so the prefix stays inside the SQL literal.
            strReportSelectionFormula = mdlGProc.gf_GetSettings(TempCnGlobal, strReportSelectionFormula, String.Empty, False, "")
            mdlGDataAccess.gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "DELETE FROM BQSTable WHERE ParamName LIKE '" & strPrefix.Replace("'", "''") & "%'")
          End If

          ''--> Get Formula Count, Names, Values & Print Flag
          strFormulaCount = If((Not nvcReportCenterReportInfoCol.GetValues("FormulaCount") Is Nothing), nvcReportCenterReportInfoCol.GetValues("FormulaCount")(0), "0")
          ' Formula names are used as they come, while formula values are decrypted and
          ' URL-decoded a few lines below.
          strFormulaNames = If((Not nvcReportCenterReportInfoCol.GetValues("FormulaName") Is Nothing), nvcReportCenterReportInfoCol.GetValues("FormulaName")(0), "")
          strFormulaValues = If((Not nvcReportCenterReportInfoCol.GetValues("FormulaValue") Is Nothing), nvcReportCenterReportInfoCol.GetValues("FormulaValue")(0), "")

          ''--> Get Email String
          EmailString = If((Not nvcReportCenterReportInfoCol.GetValues("EmailString") Is Nothing), nvcReportCenterReportInfoCol.GetValues("EmailString")(0), "")

          ''--> Get AppendFormula Flag
          strAppendFormula = If((Not nvcReportCenterReportInfoCol.GetValues("AppendFormula") Is Nothing), nvcReportCenterReportInfoCol.GetValues("AppendFormula")(0), "True")

          strInvNumber = If((Not nvcReportCenterReportInfoCol.GetValues("pInvNumber") Is Nothing), nvcReportCenterReportInfoCol.GetValues("pInvNumber")(0), "")

          ''-->Format strings
          strFormulaValues = System.Web.HttpUtility.UrlDecode(mdlEncryption.DoDecryptSafeMode(strFormulaValues))

          ' The email string and transaction number are decrypted only when present, so an absent
          ' key stays an empty string.
          If EmailString <> "" Then
            EmailString = System.Web.HttpUtility.UrlDecode(mdlEncryption.DoDecryptSafeMode(EmailString))
          End If

         
          If strInvNumber <> "" Then
            strInvNumber = System.Web.HttpUtility.UrlDecode(mdlEncryption.DoDecryptSafeMode(strInvNumber))
          End If

          '--> Infinity Report - New Code
          If strInvNumber <> String.Empty Then
            ' Keeps the decoded transaction number in the session under IR_TransNum for later
            ' requests in the same session.
            Session("IR_TransNum") = strInvNumber
          End If
        End If
      End If


      ''-->Convert string to array, to easier manipulate data for each report

      FormulaNameArr = Nothing
      ' Both arrays stay Nothing when their strings are empty and are passed to the print call
      ' that way. Otherwise names and values pair up by position, so "A|B" with "1|2" gives A=1
      ' and B=2.
      FormulaValueArr = Nothing

      If strFormulaNames <> "" Then
        FormulaNameArr = strFormulaNames.Split(CType("|", Char))
      End If


      If strFormulaValues <> "" Then
        FormulaValueArr = strFormulaValues.Split(CType("|", Char))
      End If
      strReportName = strRptName
      strFootnoteMessage = ""
      sDestinationFileName = ""
      ' The footnote and destination name are built only for single-report mode. For example,
      ' "Reports/Invoice.rpt" becomes "Invoice" before gf_CleanReportFilePathName cleans it.
      If mdlGProc.gbAttachInvtoSingleEmail = False Then
        strFootnoteMessage = Path.GetFileNameWithoutExtension(strRptName)
        sDestinationFileName = mdlGProcOnline.gf_CleanReportFilePathName(strFootnoteMessage)
      End If
      strReportCloseURL = ""

      If mdlGProc.gbAttachInvtoSingleEmail Then
        ' In single-email mode the report names, selection formulas, email addresses and
        ' transaction numbers are parallel "|" lists indexed by the same position.
        Dim RptArr As String() = strRptName.Split(CType("|", Char))
        Dim strTempReportSelectionFormula As String() = strReportSelectionFormula.Split(CType("|", Char))

        Dim PrevArr As String() = EmailString.Split(CType("|", Char))
        Dim TransNumArr As String() = strInvNumber.Split(CType("|", Char))

        ' The loop stops one short of the array length because the transaction list ends with "|".
        ' For example, "T1|T2|" splits into three parts and only i = 0 and 1 are printed, so the
        ' other lists need at least that many entries.
        For i As Integer = 0 To TransNumArr.Length - 2
          Dim ReportName As String = CStr(RptArr(i))
          Dim SelectionFormula As String = CStr(strTempReportSelectionFormula(i))
          Dim nCopies As Short = 0
          Dim sEmailAddress As String = CStr(PrevArr(i))
          Dim sForceAutoView As Boolean = True
          Dim sPDFFileName As String = ""
          Dim bForceAutoPrint As Boolean = False
          strFileExtension = ""
          Dim bTestPrintAndView As Boolean = False
          Dim bAppendFormulaToSF As Boolean = False
          Dim sFPCName As String = ""
          Dim sTransNumber As String = CStr(TransNumArr(i))
          Dim sCallingObject As String = ""
          ' Each call's return value overwrites the previous one and is not examined in this mode.
          strReportCloseURL = mdlReports.gp_PrintReportNET(strPreview, ReportName, SelectionFormula, nCopies, FormulaNameArr, FormulaValueArr, sEmailAddress, _
                                                         sForceAutoView, sPDFFileName, bForceAutoPrint, Nothing, strFileExtension, bTestPrintAndView, _
                                                         bAppendFormulaToSF, sFPCName, Nothing, sTransNumber, sCallingObject, False)

        Next
        If mdlGProc.gbAttachInvtoSingleEmail Then
          ' The session recipient and subject are URL-encoded for the query string, then
          ' JavaScript-escaped so they fit inside the single-quoted window.open argument.
          currentPage.ClientScript.RegisterClientScriptBlock(GetType(mdlReports), "MyWin", "<script language=Javascript> var RptWnd=window.open('ReportCenter/frmGlobalEmail.aspx?EmailType=0&pReportType=INVOICE&EmailTo=" & System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(CStr(Session("EmailTo")))) & "&pSubject=" & System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(CStr(Session("pSubject")))) & "','Email Multiple Invoice','status=0,top=300,left=250,toolbar=0,height=450,scrollbars=0,resizable=0, width=563,scrollbars=0,resizable=0');if(RptWnd!=null){RptWnd.focus()} </script>")
        End If

        ' Leaving here still runs the Finally block, which hides the loading banner.
        Exit Sub
      End If

      ''-->Call Print Report Function with applicable inputs
      Dim ReportName2 As String = strReportName
      Dim SelectionFormula1 As String = strReportSelectionFormula
      ' FormulaCount supplies the copies count for the single print call.
      Dim nCopies1 As Short = CShort(strFormulaCount)
      Dim sEmailAddress1 As String = EmailString
      Dim sForceAutoView1 As Boolean = True
      Dim sPDFFileName1 As String = ""
      Dim bForceAutoPrint1 As Boolean = False
      strFileExtension = ""
      Dim bTestPrintAndView1 As Boolean = False
      Dim bAppendFormulaToSF1 As Boolean = False
      Dim sFPCName1 As String = ""
      Dim sTransNumber1 As String = strInvNumber
      Dim sCallingObject1 As String = ""

      Dim strTmpRC As String
      strTmpRC = mdlReports.gp_PrintReportNET(strPreview, ReportName2, SelectionFormula1, nCopies1, FormulaNameArr, FormulaValueArr, sEmailAddress1, _
                                                       sForceAutoView1, sPDFFileName1, bForceAutoPrint1, Nothing, strFileExtension, bTestPrintAndView1, _
                                                       bAppendFormulaToSF1, sFPCName1, Nothing, sTransNumber1, sCallingObject1, False)

      ' The copies value is read back after the call and stored in strFormulaCount.
      strFormulaCount = CStr(nCopies1)
      strReportCloseURL = strTmpRC
      ''--The print report function will return a string under the following conditions
      ''--> If preview parameter is given, the report file path will be returned
      ''--> If emailing parameter is given, with no preview, the function will either return "" or "False"
      ''--> The function will allways return a value in the event of an error, NOTE Formula's do not throw an error.
      If strReportCloseURL <> "" Then
        ''--> If the returned value equals "False" nothing is shown
        If strReportCloseURL <> "False" Then
          ' The returned message is JavaScript-escaped before being handed to the alert panel.
          Alert.Show(System.Web.HttpUtility.JavaScriptStringEncode(strReportCloseURL), "alert", False, "MID", "Alert Panel")
        End If
      Else
        ' An empty return means the report was produced. "PDF" opens it through
        ' gf_OpenReportInvoiceAsPDF, and any other preview code opens Report_View.aspx in a window
        ' named after the cleaned report name.
        If strPreview = "PDF" Then
          mdlGProc.gf_OpenReportInvoiceAsPDF(sDestinationFileName, Me.Page, "ContextPDF", "PDF")
        Else
          currentPage.Page.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "MyWin", "<script language=Javascript> var ContextRptWnd=window.open('ReportCenter/Report_View.aspx','" & System.Web.HttpUtility.JavaScriptStringEncode(sDestinationFileName) & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1,width=1024');if(ContextRptWnd!=null){ContextRptWnd.focus()}</script>")
        End If
      End If
      ' This uses the same type and key as the Finally block, so ASP.NET emits the hide script
      ' only once even though both places register it.
      If Not Page.IsPostBack Then
        Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalEmail), "RemoveLoadingDivC", "<script language=Javascript> document.getElementById('LoadingDivC').style.visibility = 'hidden'; </script>")
      End If
    Catch abortEx As System.Threading.ThreadAbortException
      ' Response.End is a normal stop; the exception is raised again when this block ends.
    Catch ex As Exception
      ' Any other failure goes to the shared exception handler, and the Finally block still hides
      ' the banner.
      mdlGProc.gp_ExceptionHandler(ex, False)
    Finally
      If Not Page.IsPostBack Then
        Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalEmail), "RemoveLoadingDivC", " <script language=Javascript> document.getElementById('LoadingDivC').style.visibility = 'hidden'; </script>")
      End If
    End Try
  End Sub
End Class
