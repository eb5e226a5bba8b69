Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports vb = Microsoft.VisualBasic
Imports System.Web
Imports System.Drawing
Imports System.Web.Services

Partial Public Class Estimate
    Inherits BasePage

#Region " "

    'Service Tab Variable Declared

    'Custom Variables Start
    'Custom Variables End

#End Region

    '-------------------------------------------------------------------------------------
    ' Page Initializition.  
    '-------------------------------------------------------------------------------------
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs on Init, before Load and before view state is restored, so the custom-field helper
    ''' exists before any Load-time code can use it.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        ' Must equal the number of text boxes passed in below. Adding a fourth custom field
        ' means raising this count and extending the array together.
        gi_CustomCount = 3
        ' The page object, and this helper with it, is built fresh for each request, so no
        ' custom-field state carries over between requests through this field.
        objCustomUIEstimate = New clsCustomFields
        ' All three boxes are already created from the markup when Init fires, so none of
        ' these array entries is Nothing. The array follows the TxtOther suffix order, 1 to 3.
        objCustomUIEstimate.CustomTextBoxes = New TextBox() {TxtOther1, TxtOther2, TxtOther3}
        objCustomUIEstimate.CustomModuleID = "Estimate"
        ' Page.IsPostBack is already known during Init. The Boolean is copied here once per
        ' request, and it cannot change later in the same request.
        objCustomUIEstimate.IsPagePostBack = Page.IsPostBack
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub
End Class
