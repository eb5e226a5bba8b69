Imports System.Data.OleDb
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports WebSuite.mdlGProc
Imports WebSuite.mdlGDataAccess

Public Class ServerEngines_getProjects
    Inherits System.Web.UI.Page

    Private m_ProjectControl As Boolean = False
    Private m_FiltersON As Boolean = False
    Private m_ProjectStatus As Boolean = False
    Private m_MatchbyName As Boolean = False
    Private m_InputDataString As String = String.Empty
    Private m_sql As String = String.Empty
    Private m_CurrentEmployeeID As String = String.Empty
    Private m_ProjectFilterList As String = String.Empty
    Private m_currentUserLoggedIn As String = String.Empty
    Private m_cn As OleDbConnection
    Private m_DV As DataView
    Private m_DV1 As DataView
    Private m_dt As DataTable
    Private SnName As String = String.Empty
    Private m_MaxRecords As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'Read the user input
        m_InputDataString = Request.QueryString("ids")
        ' An empty or whitespace-only ids value ends the request before anything is written.
        If m_InputDataString.Trim = String.Empty Then
            Exit Sub
        End If
        ' The escaping matches the employee lookup. Quotes are doubled, and brackets are removed
        ' before * and % are wrapped in brackets so they match literally in the LIKE filter.
        m_InputDataString = m_InputDataString.Replace("'", "''")
        m_InputDataString = m_InputDataString.Replace("[", "")
        m_InputDataString = m_InputDataString.Replace("]", "")
        m_InputDataString = m_InputDataString.Replace("*", "[*]")
        m_InputDataString = m_InputDataString.Replace("%", "[%]")
        If m_InputDataString.Length <= 0 Then Exit Sub

        SnName = Request.QueryString("SnName")
        'Store the post param into local variables
        If Not String.IsNullOrWhiteSpace(Request.QueryString("flts")) Then
            m_FiltersON = CBool(Request.QueryString("flts"))
        End If

        If Not String.IsNullOrWhiteSpace(Request.QueryString("psts")) Then
            m_ProjectStatus = CBool(Request.QueryString("psts"))
        End If

        If Not String.IsNullOrWhiteSpace(Request.QueryString("pc")) Then
            m_ProjectControl = CBool(Request.QueryString("pc"))
        Else
            m_ProjectControl = True
        End If

        If Request.QueryString("ceid") IsNot Nothing Then
            m_CurrentEmployeeID = Request.QueryString("ceid")
        End If

        If Request.QueryString("culi") IsNot Nothing Then
            m_currentUserLoggedIn = Request.QueryString("culi")
        End If

        If Not String.IsNullOrWhiteSpace(Request.QueryString("matchbyname")) Then
            m_MatchbyName = CBool(Request.QueryString("matchbyname"))
        Else
            m_MatchbyName = False
        End If

        'Set up the connection
        m_cn = Session("cnGlobal")

        'Get my data from the shared Variables
        If Session(SnName) Is Nothing Then
            ' This page builds no table itself. It filters the table cached in session under the
            ' SnName key, which another request must have stored.
            Session(SnName) = m_dt
        Else
            m_dt = Session(SnName)
        End If

        'Read data from the data table.

        m_DV = New DataView(m_dt)
        ' With matchbyname, the input may follow any " |. " separator in ID. For example, "Main"
        ' matches "P1 |. Main Street". Otherwise ID must start with the input.
        If m_MatchbyName = True Then
            m_DV.RowFilter = "ID Like '% |. " & m_InputDataString & "%'"
        Else
            m_DV.RowFilter = "ID Like '" & m_InputDataString & "%'"
        End If
        m_DV1 = m_DV
        'Prepare to convert the DataTable to a JSON Array
        Dim jsonWriter As New Jayrock.Json.JsonTextWriter(Response.Output)

        Dim iDS As String

        Dim I As Integer

        jsonWriter.WriteStartArray()

        ' As in the employee lookup, each row is written before the limit is checked. The default
        ' stops after index 30, giving 31 objects. A NOOFAJAXRECORDS value of N stops after index
        ' N+1.
        For I = 0 To m_DV1.Count - 1
            jsonWriter.WriteStartObject()
            jsonWriter.WriteMember("ID")
            If Not IsDBNull(m_DV(I)("ID")) Then
                iDS = m_DV(I)("ID")
            Else
                iDS = String.Empty
            End If
            jsonWriter.WriteValue(iDS)

            jsonWriter.WriteEndObject()
            ' Errors from the limit check are ignored, and the loop continues with the next row.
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

End Class
