' Lets a user copy one employee's security settings onto another employee. Each load checks the
' session, caches the employee list in Session("EmpCloneData") and wires the client-side pickers
' and autocomplete on both text boxes. Saving runs fp_CreateClone. It loads SecurityTable into
' memory, merges the source employee's rows into the target's by ModuleID and writes the changes
' back through a command builder. It then copies the EmpNSS value and the report security. The
' same session connection serves every step.
Imports System
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.OleDb
Imports System.Collections.Generic

Partial Public Class CopyTo
    Inherits System.Web.UI.Page

#Region "Web Form Designer Generated Code"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Check for Valid Session
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
     
        ' Runs on postbacks too, so the cached list is rebuilt under the same name the keyup
        ' handlers pass to GetItems.
        fp_PopulateCopyTo()

        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")

        imgList1.Attributes.Add("onclick", "JavaScript:GetFullList('txtBx=2&ReqObj=1&reqtextbxName=txtCopyFrom&EmpMNGR=True&status=1&CRul=False&flts=True','divFullList','txtCopyFrom');") 'True; hide open layer
        imgLst2.Attributes.Add("onclick", "JavaScript:GetFullList('txtBx=2&ReqObj=1&reqtextbxName=txtCopyTo&EmpMNGR=True&status=1&CRul=False&flts=True','divFullList','txtCopyTo');") 'True; hide open layer

        'Autocomplete. Get the details when you tries to type
        txtCopyFrom.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'EmpCloneData',true)")
        txtCopyFrom.Attributes.Add("autocomplete", "off")
        txtCopyFrom.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtCopyFrom')")

        txtCopyTo.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'EmpCloneData',true)")
        txtCopyTo.Attributes.Add("autocomplete", "off")
        txtCopyTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtCopyTo')")
    End Sub

    Private Sub lnkSave_Click(sender As Object, e As System.EventArgs)
        fp_CreateClone()
    End Sub


    Private Sub fp_CreateClone()

        Dim lsRep As String = String.Empty
        Dim lsSett As String = String.Empty

        Dim lsSecSetings As String = ""

        ' The check uses trimmed text, so IDs that differ only by surrounding spaces count as the
        ' same. The target box is cleared before returning.
        If txtCopyFrom.Text.Trim = txtCopyTo.Text.Trim Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(CopyTo), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Security cannot be copied to itself.') </script>")
            txtCopyTo.Text = ""
            Return
        End If

        Dim sql As String
        Dim obj As String

        Dim dr As IDataReader = Nothing
        Dim da As OleDbDataAdapter = Nothing
        Dim dt As DataTable

        Try
            ' In HOST mode an owner may not pick their own user ID as the target. The comparison
            ' ignores case.
            If HttpContext.Current.Session("Mode") = "HOST" AndAlso HttpContext.Current.Session("IsOwner") = "-1" AndAlso _
            (txtCopyTo.Text.Trim.ToUpper = Session("gs_UserID").ToString.ToUpper) Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(CopyTo), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Owner account security cannot be overwritten. Please provide valid Employee ID.') </script>")
                Return
            End If


            '************************
            '*** Copy Module Right

            sql = "SELECT SecurityTable.* FROM SecurityTable"
            ' The whole table is filled so that target rows can be found and edited in memory. The
            ' command builder derives the insert and update commands that da.Update uses from this
            ' SELECT.
            da = New OleDbDataAdapter(sql, CType(Session("CnGlobal"), OleDbConnection))
            dt = New DataTable
            Dim cb As New OleDbCommandBuilder(da)
            da.Fill(dt)

            'SELECT Security Records of Copy From Employee
            obj = txtCopyFrom.Text.Replace("'", "''")
            sql = "SELECT SecurityTable.* FROM SecurityTable WHERE EmployeeID='" & obj & "';"

            dr = gf_ExecuteReader(sql, Session("cnGlobal"))

            While dr.Read
                Dim drow() As DataRow
                ' ModuleID is placed unquoted, so it is matched as a number. EmployeeID is quoted
                ' and matched against the trimmed target ID.
                drow = dt.Select("ModuleID=" & CType(dr, IDataReader)("ModuleId") & _
                                    " and EmployeeID='" & txtCopyTo.Text.Trim.Replace("'", "''") & "'")

                If Not drow Is Nothing AndAlso drow.Length > 0 Then


                    ' For module 0 the target keeps its own text before the first "|" and takes
                    ' the source's text from that "|" on. For example, target "a|x" and source
                    ' "b|y" give "a|y". A value without "|" makes Substring or Remove throw, which
                    ' ends in the Catch. lsSett and lsRep live outside the loop, so a blank side
                    ' adds whatever they last held.
                    If drow(0)("ModuleID") = 0 Then 'If the ModuleId=0 then go ahead with special settings that need to be excluded

                        If drow(0)("Settings") <> "" Then 'Code to Copy user and Password changes attempts
                            lsSett = CType(drow(0)("Settings"), String).Substring(0, CType(drow(0)("Settings"), String).IndexOf("|"))
                        End If

                        If CType(dr, IDataReader)("Settings") <> "" Then
                            lsRep = CType(dr, IDataReader)("Settings")
                            lsRep = lsRep.Remove(0, lsRep.IndexOf("|"))
                        End If

                        drow(0)("Settings") = lsSett & lsRep
                    Else
                        ' Every other module takes the source's Settings unchanged.
                        drow(0)("Settings") = CType(dr, IDataReader)("Settings")
                    End If
                Else

                    Dim drNew As DataRow

                    ' Columns are set by position (0 ModuleID, 1 EmployeeID, 2 Settings), so this
                    ' depends on the column order returned by SecurityTable.*.
                    drNew = dt.NewRow()
                    drNew(0) = CType(dr, IDataReader)("ModuleID")
                    drNew(1) = txtCopyTo.Text.Trim
                    drNew(2) = CType(dr, IDataReader)("Settings")

                    dt.Rows.Add(drNew)

                End If

            End While

            ' The reader uses the same session connection as the adapter, so it is closed before
            ' Update runs.
            gp_CloseReader(dr)


            ' Only added and modified rows are sent, so other employees' rows stay as they were.
            da.Update(dt)


            'None of the members will be able to clone Account Specific Paramaters back

            ''Copy report Security settings (the target takes the source's security template, EmpNSS)
            Dim sqlMoveEmpNSS As String
            ' The IDs are uppercased here but only trimmed in the security rows above.
            sqlMoveEmpNSS = "SELECT EmpNSS FROM Employee WHERE EmployeeID='" & txtCopyFrom.Text.ToUpper.Replace("'", "''") & "';"

            Dim cnSecuritysettings As String = gf_ExecuteQueryScalar(sqlMoveEmpNSS, Session("cnGlobal"))
            sqlMoveEmpNSS = "UPDATE Employee SET EmpNSS= '" & Replace(cnSecuritysettings, "'", "''") & "' WHERE EmployeeID='" & txtCopyTo.Text.ToUpper.Replace("'", "''") & "';"

            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sqlMoveEmpNSS)

            'Copying reports settings into savedreports.
            If gf_CopyReportSecurity(txtCopyFrom.Text.Trim, txtCopyTo.Text.Trim) Then
                ' The success message appears only if the report security copy returns True. A
                ' False result ends the save silently.
                Page.ClientScript.RegisterClientScriptBlock(GetType(CopyTo), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data saved successfully','MID'); </script>")
            End If

            '****************************************************
        Catch ex As Exception
            ' The Finally block closes the reader a second time, so gp_CloseReader is relied on to
            ' accept a reader that is already closed.
            gp_ExceptionHandler(ex, False, "")
        Finally
            If da IsNot Nothing Then
                da.Dispose()
            End If
            gp_CloseReader(dr)
        End Try

    End Sub

    ''' <summary>
    ''' Re-applies the same txtCopyFrom attributes as Page_Load. Attributes.Add replaces existing
    ''' keys, so nothing is duplicated.
    ''' </summary>
    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        'Autocomplete. Get the details when you tries to type
        txtCopyFrom.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'EmpCloneData',true)")
        txtCopyFrom.Attributes.Add("autocomplete", "off")
        txtCopyFrom.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtCopyFrom')")
    End Sub

    Protected Sub lnkSave_Click1(sender As Object, e As EventArgs) Handles lnkSave.Click
        fp_CreateClone()
    End Sub
    Private Sub fp_PopulateCopyTo()
        Dim lsSQl As String


        ' SQL Server concatenates with + and needs coalesce so that a null name does not blank the
        ' whole label. The other branch uses the & operator. A row renders like "E1 |. Smith |.
        ' John".
        Select Case UCase(Session("gs_DataProvider"))
            Case Is = "SQL"
                lsSQl = "SELECT EmployeeID, EmployeeID + ' |. ' + coalesce(EmpLName,'')  + ' |. ' + coalesce(EmpFName,'') as ID "
            Case Else
                lsSQl = "SELECT EmployeeID, EmployeeID & ' |. ' & EmpLName  & ' |. ' & EmpFName as ID "
        End Select

        lsSQl = lsSQl & " FROM Employee "

        Session("EmpCloneData") = gf_GetDataTable(Session("cnGlobal"), lsSQl, 0, 10,
                                            Session("MaximumRecords"),
                                            True)

    End Sub

End Class
