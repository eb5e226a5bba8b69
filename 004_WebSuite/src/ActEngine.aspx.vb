Imports System.Data.OleDb
Imports System.Web
Imports Jayrock.Json
''' <summary>
''' Autocomplete endpoint. Writes a JSON array of {"ID": ...} objects for rows of a session-cached
''' table whose ID starts with the "ids" query value.
''' </summary>
Public Class ServerEngines_ActEngine
    Inherits System.Web.UI.Page

    'Input Param
    Dim m_dt As DataTable

    'Engine Variables 
    Dim m_InputDataString As String = String.Empty
    Dim m_Sql As String = String.Empty
    Dim m_lsCount As String = String.Empty
    Dim m_budgetID As String = String.Empty
    Dim m_projectID As String = String.Empty
    Dim m_CurrentUserLogedIn As String = String.Empty
    Dim m_FilterList As String = String.Empty
    Dim m_FiltersON As Boolean = False
    Dim m_ProjectControl As Boolean = False
    Dim m_MaxRecords As Integer
    Dim m_currentUserLoggedIn As String = String.Empty
    Dim m_TableName As String = String.Empty
    Dim m_Cn As OleDbConnection

    'Output Variables
    Dim m_DV As DataView
    Dim m_DV1 As DataView, SnName As String = String.Empty

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        m_Cn = Session("cnGlobal")

        'Parameter Check
        m_InputDataString = Request.QueryString("ids")


        'Don't even bother to try if the user is just starting to type
        If m_InputDataString Is Nothing OrElse m_InputDataString.Trim = String.Empty Then Exit Sub

        ' The text goes into a DataView LIKE pattern. Quotes are doubled, and brackets, which act
        ' as escapes in such patterns, are removed. Input made only of brackets becomes empty and
        ' stops here.
        m_InputDataString = m_InputDataString.Replace("'", "''")
        m_InputDataString = m_InputDataString.Replace("[", "")
        m_InputDataString = m_InputDataString.Replace("]", "")
        m_InputDataString = m_InputDataString.Replace("*", "[*]")
        m_InputDataString = m_InputDataString.Replace("%", "[%]")

        'Don't even bother to try if the user is just starting to type
        If m_InputDataString.Length <= 0 Then Exit Sub

        m_MaxRecords = 1000


        SnName = Request.QueryString("SnName")

        If Not Request.QueryString("flts") Is Nothing Then
            m_FiltersON = CBool(Request.QueryString("flts").Trim)
        End If

        If Not Request.QueryString("cpid") Is Nothing Then m_projectID = (Request.QueryString("cpid")).Trim
        If Not Request.QueryString("pc") Is Nothing Then

            If Request.QueryString("pc") = "" Then


                m_ProjectControl = True
            Else


                m_ProjectControl = CBool(Request.QueryString("pc"))
            End If
        Else
            m_ProjectControl = True
        End If
        If Not Request.QueryString("culi") Is Nothing Then m_currentUserLoggedIn = Request.QueryString("culi")

        If Not Session("MaximumRecords") Is Nothing Then
            m_MaxRecords = CInt(Session("MaximumRecords"))
        End If
        ' The table is cached per session under the key given in SnName.
        If Session(SnName) Is Nothing Then
            Session(SnName) = m_dt
        Else
            m_dt = Session(SnName)
        End If
        'The DataView
        m_DV = New DataView(m_dt)
        'ITPM-13 'id' is the column required to do auto expand.
        m_DV.RowFilter = "ID Like '" & m_InputDataString & "%'"
        ' m_DV1 refers to the same view as m_DV.
        m_DV1 = m_DV
        Dim lsId As String
        'Receive variables in Output Format

        'ITPM-13 Auto Expand
        'Here we output the stored data table in JSON(JavaScript Notation) Format, which is very compact.
        'More on JSON format at http://www.json.org
        Dim writer As New JsonTextWriter(Response.Output)
        writer.WriteStartArray()
        Dim ctr As Integer
        For ctr = 0 To (m_DV1.Count - 1)

            writer.WriteStartObject()
            writer.WriteMember("ID")
            If Not IsDBNull(m_DV(ctr)("ID")) Then
                lsId = m_DV(ctr)("ID")
            Else
                lsId = String.Empty
            End If
            writer.WriteValue(lsId)
            writer.WriteEndObject()
            ' The limit is tested after each row is written. With the default of 29, rows 0
            ' through 30 are output, which is 31 items. A failing comparison is ignored and the
            ' loop continues.
            Try

                If Not Session("NOOFAJAXRECORDS") Is Nothing Then
                    If ctr > Session("NOOFAJAXRECORDS") Then Exit For
                Else
                    If ctr > 29 Then Exit For
                End If
            Catch
            End Try

        Next
        writer.WriteEndArray()
    End Sub
End Class
