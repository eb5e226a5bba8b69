' Declares part of the partial page class Payment, which derives from BasePage. The declarations
' are server controls (form, panels, link buttons, amount and balance labels, images), two OleDb
' data adapters, a command builder, and two Boolean flags that start False. The constructor only
' calls the BasePage constructor.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Web.Mail
Imports System.Net.Mail
Imports System.Drawing.Color
Imports System.Web
Imports System.Web.Script.Serialization

Namespace BQWS_Payments


Partial Public Class Payment
    Inherits BasePage

    ''' <summary>
    ''' Declaring these fields WithEvents lets Handles clauses bind to the controls' events, and
    ''' ASP.NET fills each field from the markup control whose ID matches its name.
    ''' </summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlTB As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkRefresh As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkCancel As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblRows As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ImageProgressBars As Global.System.Web.UI.WebControls.Image
    Protected WithEvents pnlMain As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblReference As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblProjectID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblMemo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblClientRetainerAvailable As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblProjectRetainerAvailable As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblBalance As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblUnUsedPayment As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblPreviousPayments As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblPaymethod As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents imgbtnReference As Global.System.Web.UI.WebControls.Image
    Protected WithEvents imgbtnmemo As Global.System.Web.UI.WebControls.Image

    Protected da_applypayments As OleDbDataAdapter
    Protected da_Transaction As OleDbDataAdapter
    ''' <summary>
    ''' An OleDbCommandBuilder generates insert, update and delete commands from the select command
    ''' of the adapter it is attached to.
    ''' </summary>
    Protected cb_Transaction As OleDbCommandBuilder


    ''' <summary>
    ''' ASP.NET creates a new page instance for each request, so both flags are False again at the
    ''' start of every request.
    ''' </summary>
    Protected obj_PM As Boolean = False
    Protected obj_PreviousPayment As Boolean = False
    Private designerPlaceholderDeclaration As System.Object

    Public Sub New()
        MyBase.New()
    End Sub
End Class
End Namespace
