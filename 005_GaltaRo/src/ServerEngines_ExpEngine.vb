Imports System.Data.OleDb
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports GaltaRo.mdlGProc
Imports GaltaRo.mdlGDataAccess
Imports System.Data.SqlClient
''' <summary>
''' Serves the rows of a session-cached DataTable whose ID starts with the "ids" query-string text,
''' written as a JSON array of {"ID": ...} objects. Page_Load validates and escapes the input before
''' touching any session state. It reads the session data provider, connection and optional
''' query-string flags. It then filters the DataTable held under the session key given by "SnName"
''' and writes matches directly to Response.Output until the "NOOFAJAXRECORDS" limit, or an index of
''' 29, is passed.
''' </summary>
Public Class ServerEngines_ExpEngine
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Upper-cased provider name copied from the "gs_DataProvider" session value.
    ''' </summary>
    Private m_DataProvider As String = String.Empty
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

    Private m_MaxRecords As Integer


    Private m_currentUserLoggedIn As String = String.Empty
    Private m_TableName As String = String.Empty
    Private m_Cn As OleDbConnection
    Private m_DV As DataView
    Private m_DV1 As DataView

    Private SnName As String = String.Empty


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'Read the user input
        m_InputDataString = Request.QueryString("ids")
        ' The input check comes first, so blank requests exit before any session value is read.
        If m_InputDataString.Trim = String.Empty Then
            Exit Sub
        End If
        ' Escapes the text for a single-quoted LIKE literal: quotes are doubled, brackets removed,
        ' and * and % wrapped in brackets so they are not wildcards, e.g. 5%' becomes 5[%]''.
        m_InputDataString = m_InputDataString.Replace("'", "''")
        m_InputDataString = m_InputDataString.Replace("[", "")
        m_InputDataString = m_InputDataString.Replace("]", "")
        m_InputDataString = m_InputDataString.Replace("*", "[*]")
        m_InputDataString = m_InputDataString.Replace("%", "[%]")
        ' Input consisting only of brackets becomes empty after the replacements and stops here.
        If m_InputDataString.Length <= 0 Then Exit Sub

        m_DataProvider = Session("gs_DataProvider").ToString.ToUpper

        m_Cn = Session("cnGlobal")

        If Request.QueryString("flts") IsNot Nothing Then
            m_FiltersON = CBool(Request.QueryString("flts").Trim)
        End If

        If Request.QueryString("cpid") IsNot Nothing Then
            m_projectID = Request.QueryString("cpid").Trim
        End If
        ' Without a non-empty pc value, project control defaults to True.
        If Request.QueryString("pc") IsNot Nothing AndAlso Not Request.QueryString("pc") = "" Then
            m_ProjectControl = CBool(Request.QueryString("pc"))
        Else
            m_ProjectControl = True
        End If

        If Request.QueryString("culi") IsNot Nothing Then
            m_currentUserLoggedIn = Request.QueryString("culi")
        End If

        m_MaxRecords = 1000

        SnName = Request.QueryString("SnName")

        ' The default of 1000 above applies only when the session holds no "MaximumRecords" value.
        If Session("MaximumRecords") IsNot Nothing Then m_MaxRecords = Session("MaximumRecords")

        ' Reuses the DataTable cached under this session key when one exists.
        If Session(SnName) Is Nothing Then
            Session(SnName) = m_dt
        Else
            m_dt = Session(SnName)
        End If

        'Read data from the data table.

        m_DV = New DataView(m_dt)
        ' With input 12 the filter is ID Like '12%', keeping IDs such as 12, 120 and 12A.
        m_DV.RowFilter = "ID Like '" & m_InputDataString & "%'"
        m_DV1 = m_DV
        'Prepare to convert the DataTable to a JSON Array
        Dim jsonWriter As New Jayrock.Json.JsonTextWriter(Response.Output)

        Dim iDS As String
        Dim I As Integer

        jsonWriter.WriteStartArray()

        For I = 0 To m_DV1.Count - 1
            jsonWriter.WriteStartObject()
            jsonWriter.WriteMember("ID")
            ' Null IDs become empty strings.
            If Not IsDBNull(m_DV(I)("ID")) Then
                iDS = m_DV(I)("ID")
            Else
                iDS = String.Empty
            End If
            jsonWriter.WriteValue(iDS)

            jsonWriter.WriteEndObject()
            ' Each object is written before the check, so indices 0 to 30 (31 objects) pass
            ' without a session limit, and N+2 objects with a session limit of N. Any exception
            ' from the comparison is swallowed and the loop continues.
            Try
                If Session("NOOFAJAXRECORDS") Is Nothing Then
                    If I > 29 Then Exit For
                Else
                    If I > Session("NOOFAJAXRECORDS") Then Exit For
                End If
            Catch
            End Try
        Next
        ' The array is closed even when nothing matched, producing [].
        jsonWriter.WriteEndArray()

    End Sub

End Class
