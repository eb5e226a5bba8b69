Imports System.Data.OleDb
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports WebSuite.mdlGProc
Imports WebSuite.mdlGDataAccess
Imports System.Data.SqlClient
Public Class ServerEngines_empVen
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the rows whose single ID column is filtered and returned. It is built by
    ''' GenerateDataTable or taken from the session cache.
    ''' </summary>
    Private m_dt As DataTable

    Private m_InputDataString As String = String.Empty
    Private m_Sql As String = String.Empty
    Private m_lsCount As String = String.Empty
    Private m_budgetID As String = String.Empty
    Private m_projectID As String = String.Empty
    Private m_CurrentUserLogedIn As String = String.Empty
    Private m_FilterList As String = String.Empty
    Private m_FiltersON As Boolean = False
    Private m_ProjectControl As Boolean = False
    Private m_allEmpData As Boolean = False
    Private m_EmpManager As Boolean = False
    ''' <summary>
    ''' This row cap is passed to gf_GetDataTable. It is 1000 unless the session's MaximumRecords
    ''' value overrides it.
    ''' </summary>
    Private m_MaxRecords As Integer


    Private m_currentUserLoggedIn As String = String.Empty
    Private m_TableName As String = String.Empty
    Private m_Cn As OleDbConnection
    Private m_DV As DataView
    Private m_DV1 As DataView

    Private SnName As String = String.Empty


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        m_Cn = Session("cnGlobal")

        'Read the user input
        m_InputDataString = Request.QueryString("ids")
        ' An empty or whitespace-only ids value ends the request with an empty response, before
        ' any query runs.
        If m_InputDataString.Trim = String.Empty Then
            Exit Sub
        End If
        ' The input becomes part of a DataView LIKE filter. Quotes are doubled for the string
        ' literal. Brackets are dropped first so that the escaping brackets added next are kept.
        ' Then * and % are wrapped in brackets so they match literally instead of acting as
        ' wildcards. For example, input 5% becomes 5[%] and matches IDs that start with "5%".
        m_InputDataString = m_InputDataString.Replace("'", "''")
        m_InputDataString = m_InputDataString.Replace("[", "")
        m_InputDataString = m_InputDataString.Replace("]", "")
        m_InputDataString = m_InputDataString.Replace("*", "[*]")
        m_InputDataString = m_InputDataString.Replace("%", "[%]")
        ' Input made only of brackets, such as "[]", is empty after stripping and ends the request
        ' here.
        If m_InputDataString.Length <= 0 Then Exit Sub


        'Get the input parameters

        If Request.QueryString("flts") IsNot Nothing Then
            ' The flts text must convert to Boolean. It turns on the per-user EMP_FILTERS list,
            ' which applies only when no project control or budget restriction applies.
            m_FiltersON = CBool(Request.QueryString("flts").Trim)
        End If

        If Request.QueryString("cpid") IsNot Nothing Then
            m_projectID = Request.QueryString("cpid").Trim
        End If

        If Request.QueryString("tn") IsNot Nothing Then
            m_TableName = Request.QueryString("tn").Trim
        End If

        m_currentUserLoggedIn = Session("gs_UserID")

        SnName = Request.QueryString("SnName")

        If Request.QueryString("AED") IsNot Nothing Then
            ' AED is converted implicitly to Boolean. When it is absent, the list is not limited
            ' to the current user or the user's reports.
            m_allEmpData = Request.QueryString("AED")
        Else
            m_allEmpData = True
        End If

        ' Project control is on by default. An absent or empty pc therefore still limits the list
        ' to a project's controlled employees when such entries exist.
        If Request.QueryString("pc") IsNot Nothing AndAlso Request.QueryString("pc") <> "" Then
            m_ProjectControl = CBool(Request.QueryString("pc"))
        Else
            m_ProjectControl = True
        End If

        If Request.QueryString("emgr") IsNot Nothing Then
            ' emgr matters only when AED is False. True widens the list from the user alone to the
            ' user plus the employees they manage.
            m_EmpManager = Request.QueryString("emgr")
        End If

        m_CurrentUserLogedIn = Session("gs_UserID")

        m_MaxRecords = 1000
        If Session("MaximumRecords") IsNot Nothing Then m_MaxRecords = Session("MaximumRecords")

        GenerateDataTable()

        ' For requests from SimpleTE.aspx or SimpleEL.aspx, the table just built is used as is,
        ' and the session cache is neither read nor written. Other callers reuse the table cached
        ' under the SnName key and rebuild and store it on a miss. That cached list reflects the
        ' parameters of the request that first filled it.
        If Request.UrlReferrer IsNot Nothing AndAlso (Request.UrlReferrer.LocalPath.ToString.Contains("SimpleTE.aspx") Or Request.UrlReferrer.LocalPath.ToString.Contains("SimpleEL.aspx")) Then

        Else
            If Session(SnName) Is Nothing Then
                GenerateDataTable()
                Session(SnName) = m_dt
            Else
                m_dt = Session(SnName)
            End If

        End If

        'Read data from the data table.

        m_DV = New DataView(m_dt)
        ' This is a prefix match on the combined ID text. For example, input "12" keeps rows whose
        ' ID starts with "12", such as "12 |. First Last".
        m_DV.RowFilter = "ID Like '" & m_InputDataString & "%'"
        m_DV1 = m_DV

        'Prepare to convert the DataTable to a JSON Array
        Dim jsonWriter As New Jayrock.Json.JsonTextWriter(Response.Output)

        Dim iDS As String
        Dim I As Integer

        jsonWriter.WriteStartArray()

        ' Each row is written before the limit is checked. With no NOOFAJAXRECORDS value the loop
        ' stops after index 30, giving 31 objects. With a value of N it stops after index N+1.
        For I = 0 To m_DV1.Count - 1
            jsonWriter.WriteStartObject()
            jsonWriter.WriteMember("ID")
            ' A null ID is written as an empty string, so every array element is an object with a
            ' string ID member.
            If Not IsDBNull(m_DV(I)("ID")) Then
                iDS = m_DV(I)("ID")
            Else
                iDS = String.Empty
            End If
            jsonWriter.WriteValue(iDS)

            jsonWriter.WriteEndObject()
            ' Any error while comparing against the session limit is ignored, and the loop moves
            ' on to the next row.
            Try
                If Session("NOOFAJAXRECORDS") Is Nothing Then
                    If I > 29 Then Exit For
                Else
                    If I > Session("NOOFAJAXRECORDS") Then Exit For
                End If
            Catch
            End Try
        Next
        jsonWriter.WriteEndArray()

    End Sub
    ''' <summary>
    ''' Builds SQL that selects active Employee rows as one ID column, adds restrictions from the
    ''' request flags and the project, and loads the result into m_dt.
    ''' </summary>
    Private Sub GenerateDataTable()

        ' The budget ID and its Use_EmpfromBudgetOnly flag are used later, and only when the
        ' project has no controlled employees.
        Dim lsBudgetID As String = gf_ExecuteQueryScalar("SELECT BudgetID FROM Project WHERE ProjectID ='" & m_projectID.Replace("'", "''") & "';", m_Cn)
        Dim m_UseEmpsOnlyOnTheBudget As Boolean
        m_budgetID = lsBudgetID

        If lsBudgetID.Length <> 0 Then
            Dim lsUseEmpsOnly As String = gf_ExecuteQueryScalar("SELECT Use_EmpfromBudgetOnly FROM Project WHERE ProjectID ='" & m_projectID.Replace("'", "''") & "';", m_Cn)
            If lsUseEmpsOnly <> "" Then m_UseEmpsOnlyOnTheBudget = lsUseEmpsOnly
        End If

        ' E selects rows with IsSub not -1, V selects rows with IsSub = -1, and EV selects both
        ' and appends VEN or EMP. Each ID reads "EmployeeID |. First Last". Any other tn leaves
        ' the SQL without a SELECT.
        If m_TableName = "E" Then
            m_Sql = "SELECT EmployeeID + ' |. ' + EmpFName + ' ' + EmpLName as ID FROM Employee WHERE ((Status = 'Active' AND IsSub <> -1)) "
        Else
            If m_TableName = "V" Then
                ' JET uses iif(isnull(...)) and other providers use isnull(x,''). Either way, a
                ' missing first or last name becomes empty text instead of making the whole ID
                ' null.
                If Session("gs_DataProvider").ToString.Equals("JET") Then
                    m_Sql = "SELECT EmployeeID + ' |. ' + iif(isnull(EmpFName),'',EmpFName) + ' ' + iif(isnull(EmpLName),'',EmpLName) as ID FROM Employee WHERE ((Status = 'Active' AND IsSub = -1)) "
                Else
                    m_Sql = "SELECT EmployeeID + ' |. ' + isnull(EmpFName,'') + ' ' + isnull(EmpLName,'') as ID FROM Employee WHERE ((Status = 'Active' AND IsSub = -1)) "
                End If
            Else
                If m_TableName = "EV" Then

                    If Session("gs_DataProvider").ToString.Equals("JET") Then
                        m_Sql = "SELECT EmployeeID + ' |. ' + iif(isnull(EmpFName),'',EmpFName) + ' ' + iif(isnull(EmpLName),'',EmpLName) + ' |. ' + IIf(Employee.IsSub=-1,'VEN','EMP') as ID FROM Employee WHERE ((Status = 'Active'))"
                    Else
                        m_Sql = "SELECT EmployeeID + ' |. ' + isnull(EmpFName,'') + ' ' + isnull(EmpLName,'') + ' |. ' + (CASE WHEN Employee.IsSub='-1' then 'VEN' ELSE 'EMP' END) as ID FROM Employee WHERE ((Status = 'Active'))"
                    End If
                End If
            End If

        End If

        ' The session employee filter is appended as raw SQL right after the WHERE clause, so it
        ' must be a fragment that continues that condition.
        If Session("gs_EmpFilter") <> "" Then
            m_Sql += Session("gs_EmpFilter")
        End If

        ' When not all employee data is allowed, the list is limited to the logged-in user.
        ' Managers also get active employees of the same type whose EmpManager is that user.
        If Not m_allEmpData Then

            If m_EmpManager Then
                'Only my employees, i.e. EmpManager = my id
                If m_TableName = "E" Then
                    m_Sql += " AND (Employee.EmployeeID='" & Session("gs_UserID") & "'" & " OR (((Employee.EmployeeID) IN (SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" & m_currentUserLoggedIn.Replace("'", "''") & "' AND (Status = 'Active' AND IsSub <> -1))))) "
                Else
                    If m_TableName = "V" Then
                        m_Sql += " AND (Employee.EmployeeID='" & Session("gs_UserID") & "'" & " OR (((Employee.EmployeeID) IN (SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" & m_currentUserLoggedIn.Replace("'", "''") & "' AND (Status = 'Active' AND IsSub = -1))))) "
                    Else
                        If m_TableName = "EV" Then
                            m_Sql += " AND (Employee.EmployeeID='" & Session("gs_UserID") & "'" & " OR (((Employee.EmployeeID) IN (SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" & m_currentUserLoggedIn.Replace("'", "''") & "' AND (Status = 'Active'))))) "
                        End If
                    End If
                End If
            Else
                'Only my emplloyee id
                m_Sql = m_Sql & " AND Employee.EmployeeID='" & m_currentUserLoggedIn.Replace("'", "''") & "' "
            End If

        Else
            'check for Project Control
            If Not m_projectID = String.Empty And m_ProjectControl = True Then
                ' This counts the project's ControlType 1 entries. When project control is off or
                ' no project is given, the count is taken as 0.
                m_lsCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 1 AND ProjectID ='" & m_projectID.Replace("'", "''") & "'", m_Cn)
            Else
                m_lsCount = 0
            End If

            ' Controlled employees come first. If any exist, only they are listed, and the budget
            ' and filter rules below are skipped.
            If Not m_lsCount = "0" Then
                m_Sql = m_Sql & " AND EmployeeID IN("
                m_Sql = m_Sql & " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & m_projectID.Replace("'", "''") & "'"
                m_Sql = m_Sql & ") "
            Else
                'Regardless of any filters Ok if we are looking at only one budget
                If m_budgetID.Length <> 0 And m_UseEmpsOnlyOnTheBudget = True Then
                    Dim lsTmp As String = " AND ((EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetActivity WHERE BudgetID = '" & m_budgetID.Replace("'", "''") & "')) " & _
                                          "OR (EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN EmployeeGroupDetail ON BudgetActivity.EGID = EmployeeGroupDetail.EGID WHERE BudgetActivity.BudgetID = '" & m_budgetID.Replace("'", "''") & "'))) "
                    m_Sql = m_Sql & lsTmp
                Else
                    If m_FiltersON Then
                        ' The EMP_FILTERS setting is placed inside IN(...), so it must be a list
                        ' of SQL values. An empty setting adds no restriction.
                        m_FilterList = gf_GetSettings(m_Cn, "EMP_FILTERS", "", True, m_currentUserLoggedIn)
                        If Not m_FilterList = String.Empty Then
                            m_Sql = m_Sql & " AND (EmployeeID IN(" & m_FilterList & ")) "
                        End If
                    End If
                End If
            End If
        End If

        ' An empty SQL string leaves m_dt unchanged.
        If m_Sql <> "" Then m_dt = gf_GetDataTable(m_Cn, m_Sql, 0, 10, m_MaxRecords, True)

    End Sub

End Class
