Imports System.Data.OleDb
Imports BQTimeLock2015Netx64
Imports System.Data
Imports System.Data.SqlClient
Imports System.Object
Imports System.Type
Imports System.Web.UI
Imports MeldaZa
Imports System.Web.UI.WebControls
Imports System.Web

Partial Public Class Security
    Inherits System.Web.UI.Page

    Dim GS_SEC_MODULE_IDS As String
    Dim GS_SEC_MODULE_NAMES As String

    Public Const GI_TOTAL_SEC_MODULES As Short = 72
    ''' <summary>
    ''' A new page instance serves each request, so these fields reset on every postback and carry
    ''' nothing between them.
    ''' </summary>
    Dim f_dsSecurity As New DataSet
    ''' <summary>
    ''' Stays Nothing until Page_Init runs InitializeComponent.
    ''' </summary>
    Dim f_daSecurity As OleDbDataAdapter = Nothing
    Private f_sSQl As String = String.Empty
    Dim f_Cmd As OleDbCommand = Nothing
    Dim f_DtModule As DataTable = New DataTable
    Dim f_DtAccessName As DataTable = New DataTable
    Dim f_dRowModules As DataRow
    Dim fs_pSettings As String = ""
    Dim fs_Pwd As String = ""
    Dim fs_SecurityBitPattern As String = ""
    Dim fs_Settings As String = String.Empty
    Dim f_DV As DataView = Nothing
    Dim fDV_ModName As DataView = Nothing
    Dim fDV_ModID As DataView = Nothing
    Dim fs_DataViewString As String = ""

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Public Sub New()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.f_daSecurity = New OleDbDataAdapter
    End Sub

    ''' <summary>
    ''' Init fires before Load and postback handlers, so the adapter already exists whenever they
    ''' run.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub
End Class
