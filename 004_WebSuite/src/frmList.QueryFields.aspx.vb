Imports System.Data
Imports System.Data.OleDb

Partial Public Class frmList

    ' Set from the query string by Page_Load; the list itself comes from mdlGProc.ff_Build_ddTables.
    Dim Reqfrm As String = ""
    ''' <summary>
    ''' Each Boolean field here starts False except status and SkipEmployeeControl, which start
    ''' True, so code that reads a flag before anything assigns it sees these values.
    ''' </summary>
    Dim RUD_EmpMNGR As Boolean = False
    Dim TERUDNUrTEs As Boolean = False
    Dim curr_EmpID As String = ""
    Dim curr_ProjID As String = ""
    Dim status As Boolean = True
    Dim projectcontrol As Boolean = False
    Dim curr_SortOrder As String = ""
    Dim clientRule As Boolean = False
    Dim filtersON As Boolean = False
    Dim reqtextbxName As String = ""
    Dim ClientProjects As Boolean = False
    Dim ClntID As String = ""
    Dim SkipEmployeeControl As Boolean = True
    Dim PConEcSecurity As Boolean = False
    Dim MIProjstatus As Boolean = False
    Dim ShowSupervisor As Boolean = False
    Dim ProjMngr As Boolean = False
    Dim CtrlID As String = ""
    Dim Submit As String = ""
    ''' <summary>
    ''' Index is a Short, so it can only hold values from -32768 to 32767.
    ''' </summary>
    Dim Index As Short = 0
    Dim ShowConsultants As Boolean = False
    Dim strVal As String = ""

End Class
