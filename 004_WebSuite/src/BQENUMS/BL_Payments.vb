' Loads payment-screen data for the selected client, project, invoice or reference number. It
' returns open invoices, previous payments and retainer totals, plus lookup lists of payment
' references, memos, clients, projects, invoices and reference numbers. The class inherits its
' query builders from BL_Payments_Queries. Each retrieval picks a GenerateQuery_ method by ViewBy,
' runs it on the session's "cnGlobal" connection and reshapes the rows. RetrievePaymentDetails
' refills one DataTable whose schema the constructor builds, and it also sets NetBalance and the
' retainer-available fields, so read those only after calling it. Errors go to
' gp_ExceptionHandler, and several methods then return Nothing.
Imports System.Data.OleDb
Imports BQAccounts.AccountsWriter
Imports System.Data.SqlTypes
Imports System.Math
Imports System.Linq
Imports System.Web.HttpContext

Namespace BQENUMS


''' <summary>
''' The base class supplies the SQL text for the current selection and the shared ID fields such as
''' m_ProjectClientID. This class runs that SQL and turns the results into DataTables and string
''' arrays.
''' </summary>
Public Class BL_Payments
    Inherits BL_Payments_Queries

#Region "Declarations"

    ''' <summary>
    ''' Retainer totals filled by the Get...Retainer... subs. For both client and project, Available
    ''' is always Paid minus Applied from the latest queries.
    ''' </summary>
    Private m_ClientRetainerAvailable As Double
    Private m_ProjectRetainerAvailable As Double
    Private m_ProjectRetainerPaid As Double
    Private m_ClientRetainerPaid As Double
    Private m_ProjectRetainerApplied As Double
    Private m_ClientRetainerApplied As Double

    ''' <summary>
    ''' Both tables are created once per instance and cleared and refilled on each retrieval. Every
    ''' call returns the same DataTable object, so a caller that kept an earlier result sees it
    ''' replaced.
    ''' </summary>
    Private Dt_PrevPaymentTable As DataTable
    Private DT_PaymentTable As DataTable
    ''' <summary>
    ''' Defaults to True, so invoices whose balance lies within 0.01 of zero are left out unless a
    ''' caller sets HidePaidInvoices to False.
    ''' </summary>
    Private m_HidePaidInvoices As Boolean = True
    '27/01/2016
    Private fdbl_NetBal As Double
    ''' <summary>
    ''' Parallel arrays indexed by fi_TotRows, one slot per kept invoice row, holding every value as
    ''' a string. RetrievePaymentDetails resizes them on each call.
    ''' </summary>
    Private fs_ProjectID() As String
    Private fs_InvNum() As String
    Private fs_Date() As String
    Private fs_BillAmt() As String
    Private fs_ProjectName() As String
    Private fs_NetBillAmt() As String
    Private fs_Paid() As String
    Private fs_Bal() As String
    Private fs_AmtApplied() As String
    '03/10/2016
    Private fs_RetainageAmount() As String
    '03/07/2017
    Private fs_IsLateFeeInvoice() As String
    '02/04/2020
    Private fs_InvRetainerAmountApplied() As String
    '05/01/2016
    Private fs_Discount() As String
    '15/08/2017
    Private fs_Foreign() As String
    '24/08/2017
    Private fs_CurMult() As String
    Private fs_Row() As String

    '27/01/2016
    Private fi_TotRows As Int16
    Private fi_AddNew As Int16

    ''' <summary>
    ''' Set by the constructor. Only the RetrieveProjectClient overload that takes a project ID runs
    ''' queries on it; every other query uses the session's "cnGlobal" connection.
    ''' </summary>
    Private m_OledbConnection As OleDbConnection = Nothing
    Private m_OledbCommand As OleDbCommand
    Private m_NetBalance As Double = 0.0R
    Private m_CurrentPage As Int16 = 0
    ''' <summary>
    ''' Default cap, separate from the session "MaximumRecords" value that the retrieval methods
    ''' actually pass to gf_GetDataTable.
    ''' </summary>
    Private m_MaxRecord As Int32 = 100
    Private m_PageSize As Int32 = 100

    ''' <summary>
    ''' Created only when the constructor is called with pGetSchema = True.
    ''' </summary>
    Private _obj_DL_ProjCtrl As WebSuite.BQWebSuite_ProjectControl.DL_ProjectControl

#End Region

#Region "PROPERTIES"
    '**
    Public ReadOnly Property GetProjectClient() As String
        Get
            ' Runs the client lookup query on every read and stores the result in the base field
            ' before returning it.
            RetrieveProjectClient()
            Return MyBase.m_ProjectClientID
        End Get
    End Property
    '**
    Public ReadOnly Property GetProjectClient(ByVal ProjID As String) As DataTable
        Get
            ' Also sets m_ProjectID as a side effect, so later queries built from that field use
            ' this project.
            Return RetrieveProjectClient(ProjID)
        End Get
    End Property
    '27/02/2016
    '19/08/2017
    Public ReadOnly Property ClientRetainerAvailable() As Double
        Get
            ' Each read runs two scalar queries, the paid total and the applied total, before
            ' returning the difference.
            GetClientRetainerAvailable()
            Return m_ClientRetainerAvailable
        End Get
    End Property
    '19/08/2017
    Public ReadOnly Property ProjectRetainerAvailable() As Double
        Get
            ' Like ClientRetainerAvailable, this re-queries on every read rather than returning a
            ' cached value.
            GetProjectRetainerAvailable()
            Return m_ProjectRetainerAvailable
        End Get
    End Property
    '19/08/2017
    Public ReadOnly Property ProjectRetainerPaid() As Double
        Get
            GetProjectRetainerPaid()
            Return m_ProjectRetainerPaid
        End Get
    End Property
    '19/08/2017
    Public ReadOnly Property ClientRetainerPaid() As Double
        Get
            GetClientRetainerPaid()
            Return m_ClientRetainerPaid
        End Get
    End Property
    '19/08/2017
    Public ReadOnly Property ProjectRetainerApplied() As Double
        Get
            GetProjectRetainerApplied()
            Return m_ProjectRetainerApplied
        End Get
    End Property
    '19/08/2017
    Public ReadOnly Property ClientRetainerApplied() As Double
        Get
            GetClientRetainerApplied()
            Return m_ClientRetainerApplied
        End Get
    End Property
    '**
    Public Property NetBalance() As Double
        Get
            Return m_NetBalance
        End Get
        Set(ByVal value As Double)
            m_NetBalance = value
        End Set
    End Property
    '**
    Public Property ViewBy As BQWS_ViewBY
        Get
            Return m_ViewBy
        End Get
        Set(ByVal value As BQWS_ViewBY)
            m_ViewBy = value
        End Set
    End Property
    '**
    Public Property MaximumRecords As Int32
        Get
            Return m_MaxRecord
        End Get
        Set(ByVal value As Int32)
            ' Zero is replaced by 1000. Negative values are stored unchanged.
            If value = 0 Then value = 1000
            m_MaxRecord = value
        End Set
    End Property
    '**
    Public Property CurrentPage As Int32
        Get
            Return m_CurrentPage
        End Get
        Set(ByVal value As Int32)
            m_CurrentPage = value
        End Set
    End Property
    '**
    Public Property PageSize As Int32
        Get
            Return m_PageSize
        End Get
        Set(ByVal value As Int32)
            m_PageSize = value
        End Set
    End Property
    '13/10/2016
    Public Property HidePaidInvoices As Boolean
        Get
            Return m_HidePaidInvoices
        End Get
        Set(ByVal value As Boolean)
            m_HidePaidInvoices = value
        End Set
    End Property
    '**
    Public Property SkipEmployeeControl() As Boolean
        Get
            Return m_SkipEmployeeControl
        End Get
        Set(ByVal value As Boolean)
            m_SkipEmployeeControl = value
        End Set
    End Property

#End Region

#Region "Constructor"
    '**
    Public Sub New(ByVal Connection As OleDbConnection, Optional ByVal pGetSchema As Boolean = False)
        ''----------------------------------------------------------------------------------------------
        ''
        ''
        '' Description:The class constructor.
        ''
        '' Parameters:	none
        '' Returns:    nothing
        '' Created:    20/08/2009
        '' Modified:  
        ''
        ''
        ''----------------------------------------------------------------------------------------------
        If Connection Is Nothing Then
            ' A connection built here gets only its connection string from session
            ' "gs_ConnectString" and is not opened.
            Connection = New OleDbConnection
            Connection.ConnectionString = Current.Session("gs_ConnectString")
        End If
        '**
        m_OledbConnection = Connection
        '**
        If m_OledbCommand Is Nothing Then m_OledbCommand = New OleDbCommand
        ' The command is bound to whichever connection was finally chosen: the one passed in or
        ' the one just built.
        m_OledbCommand.CommandType = Data.CommandType.Text
        m_OledbCommand.Connection = Connection
        ' Both table schemas are built before any retrieval, because the retrieval methods add
        ' rows to them without checking for Nothing.
        If DT_PaymentTable Is Nothing Then GeneratePaymentTableStructure()
        If Dt_PrevPaymentTable Is Nothing Then GeneratePreviousPaymentTableStructure()

        If pGetSchema = True Then
            'items to init if using for schema only
            _obj_DL_ProjCtrl = New WebSuite.BQWebSuite_ProjectControl.DL_ProjectControl
        End If

    End Sub

    Private Sub RetrieveProjectClient()
        ''----------------------------------------------------------------------------------
        ''
        ''
        '' Description: Retrieves the ProjectClient property Value from the database.
        ''
        '' Parameters:	none
        '' Returns:    nothing
        '' Created:   28/03/2008
        '' Modified:   
        ''
        ''
        ''-----------------------------------------------------------------------------------
        Dim ls_Sql As String
        Dim ls_ProjectClient As String
        Try
            ls_Sql = GenerateQuery_GetProjectClient()
            ' Runs on the session "cnGlobal" connection, not m_OledbConnection. On failure the
            ' base field keeps its previous value.
            ls_ProjectClient = gf_ExecuteQueryScalar(ls_Sql, CType(Current.Session("cnGlobal"), OleDbConnection))
            MyBase.m_ProjectClientID = ls_ProjectClient

        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets m_ProjectID before building the query, then fills a new table through
    ''' m_OledbConnection. Returns Nothing on any error.
    ''' </summary>
    Private Function RetrieveProjectClient(ByVal ProjId As String) As DataTable
        ''----------------------------------------------------------------------------------
        ''
        ''
        '' Description: Retrieves the ProjectClient Based on the Project ID
        ''
        '' Parameters:	none
        '' Returns:    nothing
        '' Created:  
        '' Modified:   
        ''
        ''
        ''-----------------------------------------------------------------------------------
        Dim DT_ProjClient As DataTable = New DataTable
        Dim WebDataAdapter As OleDbDataAdapter = Nothing
        Try
            '**
            m_ProjectID = ProjId
            '**

            WebDataAdapter = New OleDbDataAdapter(GenerateQuery_GetProjectClient(), m_OledbConnection)

            ' The data adapter opens and closes the connection itself if it is closed.
            WebDataAdapter.Fill(DT_ProjClient)

        Catch ex As Exception
            gp_ExceptionHandler(ex)
            Return Nothing
        End Try
        Return DT_ProjClient
    End Function

    Private Sub GetClientRetainerAvailable()
        ''-------------------------------------------------------------------------------------
        ''
        ''
        '' Description:	Gets the Received Retainer Amount Available for this Client.
        ''
        '' Parameters:   nothing
        '' Returns:		nothing
        '' Created:	    27/02/2016
        '' Modified:   
        ''-------------------------------------------------------------------------------------  
        Me.GetClientRetainerPaid()
        Me.GetClientRetainerApplied()
        ' Refreshes both totals first, so the result never uses stale fields unless one query
        ' failed. For example, 500 paid and 320 applied give 180 available.
        Me.m_ClientRetainerAvailable = Me.m_ClientRetainerPaid - Me.m_ClientRetainerApplied
    End Sub
    '19/08/2017
    Private Sub GetProjectRetainerAvailable()
        ''-------------------------------------------------------------------------------------
        ''
        ''
        '' Description:	Gets the Received Retainer Amount Available on this Project.
        ''
        '' Parameters:   nothing
        '' Returns:		nothing
        '' Created:	    19/08/2017
        '' Modified:   
        ''-------------------------------------------------------------------------------------              
        Me.GetProjectRetainerPaid()
        Me.GetProjectRetainerApplied()
        ' Same pattern as the client version. For example, 1000 paid and 1000 applied give 0
        ' available.
        Me.m_ProjectRetainerAvailable = Me.m_ProjectRetainerPaid - Me.m_ProjectRetainerApplied
    End Sub
    '19/08/2017
    Private Sub GetClientRetainerPaid()
        ''-------------------------------------------------------------------------------------
        ''
        ''
        '' Description:	Gets the Received Retainer Amount for this Client.
        ''
        '' Parameters:   nothing
        '' Returns:		nothing
        '' Created:	    19/08/2017
        '' Modified:   
        ''-------------------------------------------------------------------------------------              
        Dim ls_Sql As String = ""
        Dim lDbl_ClientRetainerPaid As Double

        Try
            ls_Sql = GenerateQuery_GetClientRetainerPaid()
            ' If the query throws, m_ClientRetainerPaid is not assigned and keeps its value from
            ' the previous read.
            lDbl_ClientRetainerPaid = gf_ExecuteQueryScalar(ls_Sql, CType(Current.Session("cnGlobal"), OleDbConnection), "Double")
            Me.m_ClientRetainerPaid = lDbl_ClientRetainerPaid
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try

    End Sub
    '19/08/2017
    Private Sub GetClientRetainerApplied()
        ''-------------------------------------------------------------------------------------
        ''
        ''
        '' Description:	Gets the Applied Retainer Amount for this Client.
        ''
        '' Parameters:   nothing
        '' Returns:		nothing
        '' Created:	    19/08/2017
        '' Modified:   
        ''-------------------------------------------------------------------------------------              
        Dim ls_Sql As String
        Dim lDbl_ClientRetainerApplied As Double
        Try
            ls_Sql = GenerateQuery_GetClientRetainerApplied()
            ' On failure m_ClientRetainerApplied keeps its old value, and the available figure is
            ' then computed from it.
            lDbl_ClientRetainerApplied = gf_ExecuteQueryScalar(ls_Sql, CType(Current.Session("cnGlobal"), OleDbConnection), "Double")
            Me.m_ClientRetainerApplied = lDbl_ClientRetainerApplied
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub
    '19/08/2017
    Private Sub GetProjectRetainerPaid()
        ''-------------------------------------------------------------------------------------
        ''
        ''
        '' Description:	Gets the Received Retainer Amount for this Project.
        ''
        '' Parameters:   nothing
        '' Returns:		nothing
        '' Created:	    17/08/2017
        '' Modified:   
        ''-------------------------------------------------------------------------------------                
        Dim ls_Sql As String
        Dim lDbl_RetainerPaid As Double

        Try
            '**
            ls_Sql = GenerateQuery_GetProjectRetainerPaid()
            ' The result is read as a Double, so it can go straight into the subtraction in
            ' GetProjectRetainerAvailable.
            lDbl_RetainerPaid = gf_ExecuteQueryScalar(ls_Sql, CType(Current.Session("cnGlobal"), OleDbConnection), "Double")
            Me.m_ProjectRetainerPaid = lDbl_RetainerPaid
            '**


        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub
    '19/08/2017
    Private Sub GetProjectRetainerApplied()
        ''-------------------------------------------------------------------------------------
        ''
        ''
        '' Description:	Gets the RetainerApplied Amount for this Project.
        ''
        '' Parameters:   nothing
        '' Returns:		nothing
        '' Created:	    17/08/2017
        '' Modified:   
        ''-------------------------------------------------------------------------------------                
        Dim ls_Sql As String
        Dim lDbl_RetainerApplied As Double

        Try
            ls_Sql = GenerateQuery_GetProjectRetainerApplied()
            lDbl_RetainerApplied = gf_ExecuteQueryScalar(ls_Sql, CType(Current.Session("cnGlobal"), OleDbConnection), "Double")
            ' The field is only written on success, as in the other retainer readers.
            Me.m_ProjectRetainerApplied = lDbl_RetainerApplied
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub
    '**

    Private Sub GeneratePreviousPaymentTableStructure()
        ''-----------------------------------------------------------------------------------------------
        ''
        ''
        '' Description: Creates and Configures the PrevPaymentTable
        ''
        '' Parameters:	Nothing
        '' Returns:    	Nothing
        '' Created:		17/06/2009
        '' Modified:	
        ''
        ''
        ''----------------------------------------------------------------------------------------------
        Try

            Dt_PrevPaymentTable = New DataTable
            ''
            ''Define The Columns
            ''
            With Dt_PrevPaymentTable.Columns
                ' A column added with an empty name gets a default name from the DataTable. No
                ' code here writes to it.
                .Add("")
                .Add("TransactionInvNum", Type.GetType("System.String"))
                ' PayID is typed as a Guid and receives the source value as-is in
                ' RetrievePreviousPayment.
                .Add("PayID", Type.GetType("System.Guid"))
                .Add("ClientID", Type.GetType("System.String"))
                .Add("PayDate", Type.GetType("System.DateTime"))
                .Add("PayAmt", Type.GetType("System.Double"))
                .Add("TransactionPayAmtApplied", Type.GetType("System.Double"))
                ' PaymentID holds the 1-based row position assigned during retrieval, not a
                ' database key.
                .Add("PaymentID", Type.GetType("System.Double"))
                .Add("PayRef", Type.GetType("System.String"))
                .Add("PayMethod", Type.GetType("System.String"))
                .Add("PayMemo", Type.GetType("System.String"))
                .Add("PayRetainer", Type.GetType("System.Double"))
                .Add("IsVoid", Type.GetType("System.String"))
            End With
            ' IsVoid is a string column, so this default is stored as "0".
            Dt_PrevPaymentTable.Columns("IsVoid").DefaultValue = 0

        Catch ex As Exception
        End Try
    End Sub

    Private Sub GeneratePaymentTableStructure()
        ''-----------------------------------------------------------------------------------------------
        ''
        ''
        '' Description: Creates and Configures the DT_PaymentTable Schema
        ''
        '' Parameters:	Nothing
        '' Returns:    	Nothing
        '' Created:		27/01/2016
        '' Modified:	
        ''
        ''
        ''----------------------------------------------------------------------------------------------

        DT_PaymentTable = New DataTable
        Try

            'Define The Columns
            With DT_PaymentTable.Columns
                ' Three unnamed leading columns receive default names and are never filled here.
                .Add("")
                .Add("")
                .Add("")
                .Add("ProjectID", Type.GetType("System.String"))
                .Add("ProjectName", Type.GetType("System.String"))
                .Add("InvNum", Type.GetType("System.String"))
                ' InvDate is kept as text, copied from the source with & "", so no date parsing
                ' happens.
                .Add("InvDate", Type.GetType("System.String"))
                .Add("NetBill", Type.GetType("System.Double"))
                .Add("Paid", Type.GetType("System.Double"))
                .Add("Bal", Type.GetType("System.Double"))
                .Add("Foreign", Type.GetType("System.Double"))
                .Add("RetainageAmount", Type.GetType("System.Double"))
                ' IsLateFeeInvoice is an Int32 column, so the "0" or "1" strings from the arrays
                ' are converted when a row is assigned.
                .Add("IsLateFeeInvoice", Type.GetType("System.Int32"))
                .Add("cInvRetainerAmtApplied", Type.GetType("System.Double"))
                .Add("cTransactionInvDiscount", Type.GetType("System.Double"))
            End With

            With DT_PaymentTable
                ' The defaults mean a new row never holds DBNull in these columns before values
                ' are copied in.
                .Columns("ProjectID").DefaultValue = ""
                .Columns("ProjectName").DefaultValue = ""
                .Columns("InvNum").DefaultValue = ""
                .Columns("NetBill").DefaultValue = 0
                .Columns("Paid").DefaultValue = 0
                .Columns("Bal").DefaultValue = 0
                .Columns("Foreign").DefaultValue = 0
                .Columns("RetainageAmount").DefaultValue = 0
                '03/02/2017
                .Columns("IsLateFeeInvoice").DefaultValue = 0
                .Columns("cInvRetainerAmtApplied").DefaultValue = 0
                .Columns("cTransactionInvDiscount").DefaultValue = 0
            End With


        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub

#End Region

    '**
    Public Function RetrievePaymentDetails() As DataTable
        ''----------------------------------------------------------------------------------------------
        ''
        ''
        '' Description: Retrieves The Payment Details
        ''
        '' Parameters:	none
        '' Returns:		none
        '' Created:		17/06/2009
        '' Modified:
        ''
        ''
        ''---------------------------------------------------------------------------------------------
        Dim Dr_NewRow As DataRow
        Dim ls_Sql As String = String.Empty
        Dim Dt_InvSelect As String = String.Empty
        Dim DS_PaymentDetails As New DataSet
        Dim dt_PaymentDetails As New DataTable
        Dim WebDataAdapter As OleDbDataAdapter = Nothing
        '27/01/2016
        Dim lDr_Row As DataRow
        Dim li_Num As Int16


        Try
            '***
            fdbl_NetBal = 0.0
            li_Num = 0
            Dt_InvSelect = ""


            ' If ViewBy matches none of the four values, ls_Sql stays empty and the fetch fails
            ' into the outer Catch.
            If ViewBy = BQWS_ViewBY.Client Then
                ls_Sql = GenerateQuery_InvoicesByClient()

            ElseIf ViewBy = BQWS_ViewBY.Project Then
                ls_Sql = GenerateQuery_InvoicesByProject()
            ElseIf ViewBy = BQWS_ViewBY.Invoice Then
                ls_Sql = GenerateQuery_InvoicesByInvoiceNo()
            ElseIf ViewBy = BQWS_ViewBY.ReferenceNum Then
                ls_Sql = GenerateQuery_InvoicesByRefereneceNum()
            End If

            ' Uses the session "cnGlobal" connection and the session "MaximumRecords" value, not
            ' the instance's MaximumRecords property.
            dt_PaymentDetails = gf_GetDataTable(CType(Current.Session("cnGlobal"), OleDbConnection), ls_Sql, 0, 1000, Current.Session("MaximumRecords"), True)

            With dt_PaymentDetails
                If .Rows.Count > 0 Then
                    li_Num = li_Num + dt_PaymentDetails.Rows.Count
                End If
            End With

            '***Size the arrays for the invoices returned
            ReDim fs_ProjectID(li_Num)
            ReDim fs_ProjectName(li_Num)
            ReDim fs_InvNum(li_Num)
            ReDim fs_Date(li_Num)
            ReDim fs_BillAmt(li_Num)
            ReDim fs_NetBillAmt(li_Num)
            ReDim fs_Paid(li_Num)
            ReDim fs_Bal(li_Num)
            ReDim fs_AmtApplied(li_Num)
            ReDim fs_Row(li_Num)
            ReDim fs_Foreign(li_Num)
            ReDim fs_CurMult(li_Num)
            ReDim fs_RetainageAmount(li_Num)
            ReDim fs_IsLateFeeInvoice(li_Num)
            '10/04/2020
            ReDim fs_InvRetainerAmountApplied(li_Num)
            ReDim fs_Discount(li_Num)
            fi_TotRows = 0
            '27/01/2016
            If DT_PaymentTable IsNot Nothing Then
                ' The table is the same object returned last time, so its old rows must be removed
                ' before refilling.
                If DT_PaymentTable.Rows.Count > 0 Then DT_PaymentTable.Rows.Clear()
            End If

            For i = 0 To dt_PaymentDetails.Rows.Count - 1
                lDr_Row = dt_PaymentDetails.Rows(i)
                ' A null NetBill becomes "" through & "", which is then replaced with "0" so CDbl
                ' succeeds.
                fs_BillAmt(fi_TotRows) = lDr_Row("NetBill") & ""

                If fs_BillAmt(fi_TotRows) = "" Then fs_BillAmt(fi_TotRows) = "0"
                '***
                fs_Paid(fi_TotRows) = lDr_Row("Paid") & ""
                If fs_Paid(fi_TotRows) = "" Then fs_Paid(fi_TotRows) = "0"
                '***
                fs_Bal(fi_TotRows) = CDbl(fs_BillAmt(fi_TotRows)) - CDbl(fs_Paid(fi_TotRows))

                fs_InvNum(fi_TotRows) = lDr_Row("InvNum") & ""

                '***********    
                fs_CurMult(fi_TotRows) = lDr_Row("Multiplier") & ""
                ' The foreign amount is the balance times the row's multiplier. For example, 750 ×
                ' 1.25 gives 937.5. A null Multiplier leaves "", which CDbl rejects, sending the
                ' whole call to the outer Catch.
                fs_Foreign(fi_TotRows) = CDbl(fs_Bal(fi_TotRows)) * CDbl(fs_CurMult(fi_TotRows))

                ' A null late-fee flag is recorded as 0.
                If IsDBNull(lDr_Row("IsLateFeeInvoice")) Then
                    '04/04/2017
                    'If setting is false definitely no late fee invoices
                    fs_IsLateFeeInvoice(fi_TotRows) = 0
                Else
                    fs_IsLateFeeInvoice(fi_TotRows) = lDr_Row("IsLateFeeInvoice") & ""
                End If
                '***********    
                If IsDBNull(lDr_Row("cInvRetainerAmtApplied")) Then
                    '10/04/2020
                    fs_InvRetainerAmountApplied(fi_TotRows) = 0
                Else
                    fs_InvRetainerAmountApplied(fi_TotRows) = lDr_Row("cInvRetainerAmtApplied") & ""
                End If


                ' Null discounts become 0, so the Double column always gets a number.
                If IsDBNull(lDr_Row("cTransactionInvDiscount")) Then
                    fs_Discount(fi_TotRows) = 0
                Else
                    fs_Discount(fi_TotRows) = lDr_Row("cTransactionInvDiscount") & ""
                End If


                '***
                If fs_InvNum(fi_TotRows) = "0" Then Continue For
                '13/10/2016
                If (m_HidePaidInvoices) Then
                    'The toolbar option to hide paid invoices is set to true so do not return paid invoices.
                    If Abs(CDbl(fs_Bal(fi_TotRows))) >= 0 And Abs(CDbl(fs_Bal(fi_TotRows))) <= 0.01 Then Continue For
                    If fs_InvNum(fi_TotRows) = "0" Then Continue For
                End If
                '25/10/2016
                fs_ProjectID(fi_TotRows) = lDr_Row("ProjectID") & ""
                '***********
                fs_ProjectName(fi_TotRows) = lDr_Row("ProjectName") & ""
                fs_Date(fi_TotRows) = lDr_Row("InvDate") & ""
                '***********
                fs_NetBillAmt(fi_TotRows) = lDr_Row("NetBill") & ""

                If fs_NetBillAmt(fi_TotRows) = "" Then fs_NetBillAmt(fi_TotRows) = "0"
                '***01/10/2016_A********
                fs_RetainageAmount(fi_TotRows) = lDr_Row("RetainageAmount") & ""
                If fs_RetainageAmount(fi_TotRows) = "" Then fs_RetainageAmount(fi_TotRows) = "0"
                '***
                If fs_Paid(fi_TotRows) = "" Then fs_Paid(fi_TotRows) = "0"
                fs_AmtApplied(fi_TotRows) = "0"
                fs_Row(fi_TotRows) = CStr(fi_TotRows)
                '*** Added 31/01/2013 ************
                '29/08/2019 no need to do trimming 
                fdbl_NetBal = fdbl_NetBal + CDbl(fs_Bal(fi_TotRows))


                ' String values are converted to each column's type when assigned, so a
                ' non-numeric amount throws here.
                Dr_NewRow = DT_PaymentTable.NewRow()
                Dr_NewRow("ProjectID") = fs_ProjectID(fi_TotRows)
                Dr_NewRow("ProjectName") = fs_ProjectName(fi_TotRows)
                Dr_NewRow("InvNum") = fs_InvNum(fi_TotRows)
                Dr_NewRow("InvDate") = fs_Date(fi_TotRows)
                Dr_NewRow("NetBill") = fs_NetBillAmt(fi_TotRows)
                Dr_NewRow("Paid") = fs_Paid(fi_TotRows)
                Dr_NewRow("Bal") = fs_Bal(fi_TotRows)
                Dr_NewRow("Foreign") = fs_Foreign(fi_TotRows)
                Dr_NewRow("RetainageAmount") = fs_RetainageAmount(fi_TotRows)
                Dr_NewRow("IsLateFeeInvoice") = fs_IsLateFeeInvoice(fi_TotRows)
                '30/03/2020
                Dr_NewRow("cInvRetainerAmtApplied") = fs_InvRetainerAmountApplied(fi_TotRows)
                Dr_NewRow("cTransactionInvDiscount") = fs_Discount(fi_TotRows)

                '
                DT_PaymentTable.Rows.Add(Dr_NewRow)

                '*******
                '**
                fi_TotRows = fi_TotRows + 1

            Next
            '

            '**
            If Abs(fdbl_NetBal) >= 0 And Abs(fdbl_NetBal) <= 0.01 Then fdbl_NetBal = 0

            '23/03/2016
            Me.m_NetBalance = fdbl_NetBal
            '19/08/2017
            Try
                ' The inner Try keeps a retainer-query failure from losing the invoice table. In
                ' Invoice and ReferenceNum views both available fields keep their earlier values.
                If Me.m_ViewBy = BQWS_ViewBY.Project Then
                    ' we won't loop get retainer avaiable in this case
                    Me.m_ClientRetainerAvailable = Me.ClientRetainerAvailable
                    Me.m_ProjectRetainerAvailable = Me.ProjectRetainerAvailable

                ElseIf Me.m_ViewBy = BQWS_ViewBY.Client Then
                    '19/08/2017
                    Me.m_ClientRetainerAvailable = Me.ClientRetainerAvailable
                    ' A client view can span several projects, so no single project retainer
                    ' applies and the value is zeroed.
                    Me.m_ProjectRetainerAvailable = 0 ' in this case not applicable, there can be  more then one at mixed view
                End If

            Catch ex As Exception
                gp_ExceptionHandler(ex)
            End Try


            ' Returns the shared instance field, not a copy.
            Return DT_PaymentTable

        Catch ex As Exception
            gp_ExceptionHandler(ex)
            Return Nothing
        Finally
            ' Only the local dataset and adapter are disposed. DT_PaymentTable stays alive for the
            ' caller.
            If Not DS_PaymentDetails Is Nothing Then
                DS_PaymentDetails.Dispose()
            End If
            If Not WebDataAdapter Is Nothing Then
                WebDataAdapter.Dispose()
            End If
            lDr_Row = Nothing
            '--------------------------------
            Dr_NewRow = Nothing


        End Try
        '***

    End Function
    '**
    Public Function RetrievePreviousPayment() As DataTable
        ''-----------------------------------------------------------------------------------------
        ''
        ''
        '' Description:	Retrieves Previous Payment Details.
        ''
        '' Parameters:   nothing
        '' Returns:		nothing
        '' Created:	    17/06/2009
        '' Modified:   
        ''-------------------------------------------------------------------------------------------   
        Dim DS_PrevPayment As New DataSet
        Dim ldt_PrevPayment As New DataTable
        Dim ldr_NewRow As DataRow
        Dim li_Row As Integer
        ''
        If m_ViewBy = BQWS_ViewBY.Client Then
            ' Invoice view and any unmatched ViewBy fall to the invoice-number query. Exceptions
            ' from these fetches sit outside the Try and reach the caller.
            ldt_PrevPayment = gf_GetDataTable(CType(Current.Session("cnGlobal"), OleDbConnection), GenerateQuery_PreviousPaymentByClientID(), 0, 1000, Current.Session("MaximumRecords"), True)
        ElseIf m_ViewBy = BQWS_ViewBY.Project Then
            ldt_PrevPayment = gf_GetDataTable(CType(Current.Session("cnGlobal"), OleDbConnection), GenerateQuery_PreviousPaymentByProjectID(), 0, 1000, Current.Session("MaximumRecords"), True)
        ElseIf m_ViewBy = BQWS_ViewBY.ReferenceNum Then
            ldt_PrevPayment = gf_GetDataTable(CType(Current.Session("cnGlobal"), OleDbConnection), GenerateQuery_PreviousPaymentByReferenceNum(), 0, 1000, Current.Session("MaximumRecords"), True)
        Else
            ldt_PrevPayment = gf_GetDataTable(CType(Current.Session("cnGlobal"), OleDbConnection), GenerateQuery_PreviousPaymentByInvoiceNo(), 0, 1000, Current.Session("MaximumRecords"), True)
        End If
        ' Clears the rows of the shared table that the previous call returned.
        Dt_PrevPaymentTable.Clear()
        Try
            With ldt_PrevPayment
                For li_Row = 0 To .Rows.Count - 1
                    ldr_NewRow = Dt_PrevPaymentTable.NewRow
                    ' Numbers rows 1, 2, 3… in query order.
                    ldr_NewRow("PaymentID") = li_Row + 1
                    ldr_NewRow("ClientID") = .Rows(li_Row).Item("ClientID") & ""
                    ldr_NewRow("PayID") = .Rows(li_Row).Item("PayID")
                    ldr_NewRow("PayDate") = .Rows(li_Row).Item("PayDate") & ""
                    ' Client, Invoice and ReferenceNum views show the full payment amount. Project
                    ' view shows only the part applied to this project's invoices.
                    If m_ViewBy = BQWS_ViewBY.Client Or m_ViewBy = BQWS_ViewBY.Invoice Or m_ViewBy = BQWS_ViewBY.ReferenceNum Then
                        ldr_NewRow("PayAmt") = .Rows(li_Row).Item("PayAmt") & ""
                    Else
                        ldr_NewRow("PayAmt") = .Rows(li_Row).Item("TransactionPayAmtApplied") & ""
                    End If
                    ldr_NewRow("PayRef") = .Rows(li_Row).Item("PayRef") & ""
                    ldr_NewRow("PayMethod") = .Rows(li_Row).Item("PayMethod") & ""

                    ldr_NewRow("PayMemo") = .Rows(li_Row).Item("PayMemo") & ""
                    ldr_NewRow("TransactionInvNum") = .Rows(li_Row).Item("TransactionInvNum") & ""
                    ldr_NewRow("TransactionPayAmtApplied") = .Rows(li_Row).Item("TransactionPayAmtApplied") & ""
                    '
                    If Not IsDBNull(.Rows(li_Row).Item("PayRetainer")) Then
                        ldr_NewRow("PayRetainer") = .Rows(li_Row).Item("PayRetainer") & ""
                    End If

                    '23/03/2017
                    ldr_NewRow("IsVoid") = .Rows(li_Row).Item("IsVoid") & ""

                    Dt_PrevPaymentTable.Rows.Add(ldr_NewRow)
                    ' Accepting after each add marks every row Unchanged, so the returned table
                    ' reports no pending changes.
                    Dt_PrevPaymentTable.AcceptChanges()
                Next
            End With

        Catch ex As Exception
            ' Rows added before a failure stay in the table that is returned.
            gp_ExceptionHandler(ex)

        End Try
        Return Dt_PrevPaymentTable

    End Function
    '***
    Public Function GetReferences() As String()
        Dim ls_Sql As String
        Dim ldr_Reader As IDataReader = Nothing
        Dim VarPayRef As Object
        Dim ls_PayRefs() As String

        ls_Sql = GenerateQuery_References()
        ' Keeps the generated query's text after its leading characters and puts a COUNT select in
        ' front, so the count runs against the same source and filter as the later reader.
        ls_Sql = "SELECT DISTINCT COUNT(PayRef) " & ls_Sql.Substring(23)

        ls_PayRefs = Nothing

        Try
            VarPayRef = gf_ExecuteQueryScalar(ls_Sql, CType(Current.Session("cnGlobal"), OleDbConnection))

            ' An empty scalar means no count; ls_PayRefs stays Nothing. Otherwise the array is
            ' sized to the count.
            If VarPayRef = "" Then
                VarPayRef = 0
            Else
                ReDim ls_PayRefs(VarPayRef - 1)
            End If
            '***Populate the LookupList Values Array
            VarPayRef = 0
            ' The full references query runs a second time to read the values themselves.
            ldr_Reader = gf_ExecuteReader(GenerateQuery_References(), CType(Current.Session("cnGlobal"), OleDbConnection))

            While ldr_Reader.Read()
                Dim VarPayRRef = ldr_Reader.Item("PayRef")
                ' Blank references are skipped without using a slot, so the filled entries stay
                ' contiguous.
                If VarPayRRef <> String.Empty Then
                    ls_PayRefs(VarPayRef) = ldr_Reader.Item("PayRef")
                    VarPayRef = VarPayRef + 1
                End If

            End While

            ' Trims the array to the references actually stored. For example, a count of 5 with 4
            ' non-blank values leaves indices 0 to 3. If the reader yields more non-blank values
            ' than the count, indexing throws and the Catch returns Nothing.
            ReDim Preserve ls_PayRefs(VarPayRef - 1)
            Return ls_PayRefs
        Catch ex As Exception
            gp_ExceptionHandler(ex)
            Return Nothing
        Finally
            ' The reader is closed whether the method returns normally or through the Catch.
            gp_CloseReader(ldr_Reader)
        End Try
    End Function
    '***
    Public Function GetMemo() As String()
        Dim ls_Sql As String
        Dim ldr_Reader As IDataReader = Nothing
        Dim VarPayMemo As Object
        Dim ls_PayMemo() As String

        ls_Sql = GenerateQuery_Memos()
        ' Built the same way as the references count: the memos query text after its leading
        ' characters, behind a COUNT select.
        ls_Sql = "SELECT DISTINCT COUNT(PayMemo) " & ls_Sql.Substring(24)

        ls_PayMemo = Nothing

        Try
            VarPayMemo = gf_ExecuteQueryScalar(ls_Sql, CType(Current.Session("cnGlobal"), OleDbConnection))

            ' Same sizing rule as GetReferences: an empty scalar leaves the array Nothing.
            If VarPayMemo = "" Then
                VarPayMemo = 0
            Else
                ReDim ls_PayMemo(VarPayMemo - 1)
            End If

            VarPayMemo = 0
            ldr_Reader = gf_ExecuteReader(GenerateQuery_Memos(), CType(Current.Session("cnGlobal"), OleDbConnection))

            While ldr_Reader.Read()
                Dim VarPayMemo1 = ldr_Reader.Item("PayMemo")
                ' Blank memos are skipped, so the array holds only non-empty ones in reader order.
                If VarPayMemo1 <> String.Empty Then
                    ls_PayMemo(VarPayMemo) = ldr_Reader.Item("PayMemo")
                    VarPayMemo = VarPayMemo + 1
                End If
            End While

            ' Shrinks the array to the number of memos stored.
            ReDim Preserve ls_PayMemo(VarPayMemo - 1)
            Return ls_PayMemo


        Catch ex As Exception
            gp_ExceptionHandler(ex)
            Return Nothing
        Finally
            gp_CloseReader(ldr_Reader)
        End Try

    End Function
    Public Function GetClients() As DataTable
        Dim Dt_Clients As DataTable = Nothing

        Try
            Dt_Clients = gf_GetDataTable(CType(Current.Session("cnGlobal"), OleDbConnection), GenerateQuery_ClientIDs(), 0, 1000, Current.Session("MaximumRecords"), True)

        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
            If Dt_Clients IsNot Nothing Then
                ' Assigning the function name in Finally sets the return value. After a Catch,
                ' Dt_Clients is still Nothing, so Nothing is returned.
                GetClients = Dt_Clients
            Else
                GetClients = Nothing
            End If
        End Try
    End Function
    Public Function GetProjects() As DataTable
        Dim Dt_ProjectIDs As DataTable

        ' The fetch runs before the Try, so its errors reach the caller. The Try wraps only the
        ' Return.
        Dt_ProjectIDs = gf_GetDataTable(CType(Current.Session("cnGlobal"), OleDbConnection), GenerateQuery_ProjectIds(), 0, 1000, Current.Session("MaximumRecords"), True)

        Try
            Return Dt_ProjectIDs
        Catch ex As Exception
            gp_ExceptionHandler(ex)
            Return Nothing
        End Try

    End Function


    Public Function GetInvoiceNumbers() As DataTable
        Dim Dt_Invoices As DataTable

        ' Same structure as GetProjects: errors from the fetch are not handled here.
        Dt_Invoices = gf_GetDataTable(CType(Current.Session("cnGlobal"), OleDbConnection), GenerateQuery_GetInvoiceNumbers(), 0, 1000, Current.Session("MaximumRecords"), True)

        Try
            Return Dt_Invoices
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Function
    Public Function GetReferenceNumbers() As DataTable

        Dim Dt_ReferenceNumbers As DataTable

        ' As in GetInvoiceNumbers, only the Return sits inside the Try.
        Dt_ReferenceNumbers = gf_GetDataTable(CType(Current.Session("cnGlobal"), OleDbConnection), GenerateQuery_GetReferenceNumbers(), 0, 1000, Current.Session("MaximumRecords"), True)


        Try
            Return Dt_ReferenceNumbers
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Function
End Class
End Namespace
