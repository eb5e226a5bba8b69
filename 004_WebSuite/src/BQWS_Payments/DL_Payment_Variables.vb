' Holds the values of one payment as protected fields, each exposed by a property, with no saving
' or validation of its own. Every property passes its value straight through except PreviousPayId,
' whose setter wraps the value in SQL quote characters chosen by DatabaseType, so DatabaseType
' must be set before it. Construction gives Guid.Empty for PayID, today's date for PayDate and
' PayInvDate, zero for the amounts and empty strings for the text fields. Derived classes can
' reach the fields directly, which skips that quoting.
Imports System
Imports System.Web
Imports WebSuite.BQENUMS
Imports BQLI
Imports System.Web.UI.WebControls
Namespace BQWS_Payments
Public Class DL_Payment_Variables
  ''' <summary>
  ''' Stays Guid.Empty until PayID is assigned, because nothing in the class generates an
  ''' identifier.
  ''' </summary>
  Protected m_PayID As System.Guid = System.Guid.Empty
  Protected m_PrevPayID As String = String.Empty
  ''' <summary>
  ''' Now.Date is evaluated each time an instance is created, so the default is the current local
  ''' date with its time at midnight.
  ''' </summary>
  Protected m_PayDate As Date = Now.Date
  Protected m_PayAmtApplied As Double = 0
  Protected m_TotalPaid As Double = 0
  Protected m_PayRemainder As Double = 0
  Protected m_PayRef As String = String.Empty
  Protected m_PayMemo As String = String.Empty
  Protected m_PayRetainer As Double = 0
  ''' <summary>
  ''' It has no initializer, so it starts at 0. The PayMethod property stores and returns it as a
  ''' BQWS_PayMethod value, converting between Int16 and the enumeration on each get and set.
  ''' </summary>
  Protected m_payMethod As Int16
  Protected m_ClientID As String = String.Empty
  Protected m_ProjectID As String = String.Empty
  Protected m_InvoiceNo As String = String.Empty
  Protected m_ReferenceNum As String = String.Empty
  Protected m_PayLateFee As Double = 0
  Protected m_payInvDate As Date = Now.Date
  Protected m_PayEnteredBy As String = String.Empty
  Protected m_PayModifiedBy As String = String.Empty
  ''' <summary>
  ''' Kept as a String, so whatever text is assigned comes back unchanged, with no date parsing or
  ''' formatting.
  ''' </summary>
  Protected m_PayLastModifiedOn As String = String.Empty
  Protected m_PayOldID As Integer = 0
  ''' <summary>
  ''' Unlike the other dates it has no initializer, so it holds Date.MinValue until LastUpdated is
  ''' set.
  ''' </summary>
  Protected m_LastUpdated As Date
  Protected m_PayNotes As String = String.Empty
  Protected m_TransactionID As String = String.Empty
  ''' <summary>
  ''' Defaults to MSAccess. PreviousPayId reads it at the moment a value is assigned to choose the
  ''' quoting.
  ''' </summary>
  Protected m_DatabaseType As BQENUMS.BQWS_DataBaseType = BQWS_DataBaseType.MSAccess
  Protected m_CurrentPRA As Double = 0
  Protected m_CurrentCRA As Double = 0
  Protected m_RetainagePayAmt As Double = 0
  ''' <summary>
  ''' An Integer rather than a Boolean, and the class accepts any value for it.
  ''' </summary>
  Protected m_IsLateFeeInvoice As Integer = 0
  Protected m_IncomeAccount As String = String.Empty
  Protected m_ARAccountID As String = String.Empty
#Region " Properties "

  Public Property CurrentPRA() As Double
    Get
      Return m_CurrentPRA
    End Get
    Set(ByVal Value As Double)
      m_CurrentPRA = Value
    End Set
  End Property
  Public Property CurrentCRA() As Double
    Get
      Return m_CurrentCRA
    End Get
    Set(ByVal Value As Double)
      m_CurrentCRA = Value
    End Set
  End Property
  Public Property DatabaseType() As BQENUMS.BQWS_DataBaseType
    Get
      Return m_DatabaseType
    End Get
    Set(ByVal Value As BQENUMS.BQWS_DataBaseType)
      m_DatabaseType = Value
    End Set
  End Property
  ''' <summary>
  ''' The getter returns the already quoted text. Reading the value and assigning it back therefore
  ''' quotes it twice: under MSAccess, abc becomes 'abc' and then ''abc''.
  ''' </summary>
  Public Property PreviousPayId() As String
    Get
      Return m_PrevPayID
    End Get
    Set(ByVal Value As String)
      ' For MSAccess, abc is stored as 'abc'; for any other DatabaseType it is stored as '{abc}'.
      ' An empty value gives '' or '{}'. Changing DatabaseType later does not re-quote a value
      ' already stored.
      If m_DatabaseType = BQWS_DataBaseType.MSAccess Then
        Value = "'" & Value & "'"
      Else
        Value = "'{" & Value & "}'"
      End If
      m_PrevPayID = Value
    End Set
  End Property
  Public Property TotalPaid() As Double
    Get
      Return m_TotalPaid
    End Get
    Set(ByVal Value As Double)
      m_TotalPaid = Value
    End Set
  End Property
  Public Property PayMethod() As BQENUMS.BQWS_PayMethod
    Get
      Return m_payMethod
    End Get
    Set(ByVal Value As BQENUMS.BQWS_PayMethod)
      m_payMethod = Value
    End Set
  End Property
  Public Property PayID() As System.Guid
    Get
      Return m_PayID
    End Get
    Set(ByVal Value As System.Guid)
      m_PayID = Value
    End Set
  End Property

  Public Property PayDate() As Date
    Get
      Return m_PayDate
    End Get
    Set(ByVal Value As Date)
      m_PayDate = Value
    End Set
  End Property

  Public Property PayInvDate() As Date
    Get
      Return m_payInvDate
    End Get
    Set(ByVal Value As Date)
      m_payInvDate = Value
    End Set
  End Property
  Public Property PayAmtApplied() As Double
    Get
      Return m_PayAmtApplied
    End Get
    Set(ByVal Value As Double)
      m_PayAmtApplied = Value
    End Set
  End Property
  Public Property PayRemainder() As Double
    Get
      Return m_PayRemainder
    End Get
    Set(ByVal Value As Double)
      m_PayRemainder = Value
    End Set
  End Property
  Public Property PayRef() As String
    Get
      Return m_PayRef
    End Get
    Set(ByVal Value As String)
      m_PayRef = Value
    End Set
  End Property
  Public Property PayMemo() As String
    Get
      Return m_PayMemo
    End Get
    Set(ByVal Value As String)
      m_PayMemo = Value
    End Set
  End Property
  Public Property PayRetainer() As Double
    Get
      Return m_PayRetainer
    End Get
    Set(ByVal Value As Double)
      m_PayRetainer = Value
    End Set
  End Property
  Public Property ClientID() As String
    Get
      Return m_ClientID
    End Get
    Set(ByVal Value As String)
      m_ClientID = Value
    End Set
  End Property
  Public Property PayLateFee() As Double
    Get
      Return m_PayLateFee
    End Get
    Set(ByVal Value As Double)
      m_PayLateFee = Value
    End Set
  End Property

  Public Property ProjectID() As String
    Get
      Return m_ProjectID
    End Get
    Set(ByVal Value As String)
      m_ProjectID = Value
    End Set
  End Property

  Public Property InvoiceNo() As String
    Get
      Return m_InvoiceNo
    End Get
    Set(ByVal Value As String)
      m_InvoiceNo = Value
    End Set
  End Property
  Public Property ReferenceNum() As String
    Get
      Return m_ReferenceNum
    End Get
    Set(ByVal Value As String)
      m_ReferenceNum = Value
    End Set
  End Property
  Public Property PayEnteredBy() As String
    Get
      Return m_PayEnteredBy
    End Get
    Set(ByVal Value As String)
      m_PayEnteredBy = Value
    End Set
  End Property

  Public Property PayModifiedBy() As String
    Get
      Return m_PayModifiedBy
    End Get
    Set(ByVal Value As String)
      m_PayModifiedBy = Value
    End Set
  End Property

  Public Property PayLastModifiedOn() As String
    Get
      Return m_PayLastModifiedOn
    End Get
    Set(ByVal Value As String)
      m_PayLastModifiedOn = Value
    End Set
  End Property
  Public Property PayOldID() As Integer
    Get
      Return m_PayOldID
    End Get
    Set(ByVal Value As Integer)
      m_PayOldID = Value
    End Set
  End Property
  Public Property LastUpdated() As Date
    Get
      Return m_LastUpdated
    End Get
    Set(ByVal Value As Date)
      m_LastUpdated = Value
    End Set
  End Property
  Public Property PayNotes() As String
    Get
      Return m_PayNotes
    End Get
    Set(ByVal Value As String)
      m_PayNotes = Value
    End Set
  End Property
  Public Property RetainagePayAmt() As Double
    Get
      Return m_RetainagePayAmt
    End Get
    Set(ByVal Value As Double)
      m_RetainagePayAmt = Value
    End Set
  End Property
  Public Property IsLateFeeInvoice() As Integer
    Get
      Return m_IsLateFeeInvoice
    End Get
    Set(ByVal Value As Integer)
      m_IsLateFeeInvoice = Value
    End Set
  End Property
  Public Property IncomeAccount() As String
    Get
      Return m_IncomeAccount
    End Get
    Set(ByVal Value As String)
      m_IncomeAccount = Value
    End Set
  End Property
  Public Property ARAccountID() As String
    Get
      Return m_ARAccountID
    End Get
    Set(ByVal Value As String)
      m_ARAccountID = Value
    End Set
  End Property
#End Region

End Class
End Namespace
