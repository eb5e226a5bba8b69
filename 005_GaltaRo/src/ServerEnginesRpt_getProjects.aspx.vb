' Answers a type-ahead lookup with a JSON array of the projects whose ProjectID begins with the
' typed text. Page_Load reads that text and a session key from the query string, filters the
' project DataTable cached in Session under the key, and streams each match to the response.
' EscapeLikeValue makes the typed text match literally.
Imports System
Imports System.Data
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports System.Data.OleDb

Public Class ServerEnginesRpt_getProjects
    Inherits System.Web.UI.Page

	Dim m_ProjectControl As Boolean = False
	Dim m_FiltersON As Boolean = False
	Dim m_ProjectStatus As Boolean = False
	Dim m_InputDataString As String = String.Empty
	
	Dim m_sql As String = String.Empty
	Dim m_CurrentEmployeeID As String = String.Empty
	Dim m_ProjectFilterList As String = String.Empty
	Dim m_currentUserLoggedIn As String = String.Empty

	Dim m_cn As OleDbConnection
	Dim m_DV As DataView
	Dim m_DV1 As DataView
	Dim m_dt As DataTable
	Dim SnName As String = String.Empty
	
	Private m_MaxRecords As Integer
	
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    
		m_InputDataString = Request.QueryString("ids")
		
		' A blank search ends the request with no output, not even an empty array.
		If m_InputDataString.Trim = String.Empty Then
			Exit Sub
		End If
		
		SnName = Request.QueryString("SnName")
		
		If Request.QueryString("flts") IsNot Nothing Then
			m_FiltersON = Request.QueryString("flts")
		End If
		
		If Request.QueryString("psts") IsNot Nothing Then
			m_ProjectStatus = Request.QueryString("psts")
		End If

		If Request.QueryString("ceid") IsNot Nothing Then
			m_CurrentEmployeeID = Request.QueryString("ceid")
		End If

		If Request.QueryString("culi") IsNot Nothing Then
			m_currentUserLoggedIn = Request.QueryString("culi")
		End If

		m_cn = Session("cnGlobal")

		' When no entry exists, m_dt is still Nothing, so that is what gets stored under the key.
		If Session(SnName) Is Nothing Then
			Session(SnName) = m_dt	
		Else
			m_dt = Session(SnName)
		End If
		
		m_DV = New DataView(m_dt)
		
		' Wildcards are bracketed first, then single quotes are doubled for the string literal, so
		' input A*1 gives ProjectID Like 'A[*]1%'.
		m_DV.RowFilter = "ProjectID Like '" & EscapeLikeValue(m_InputDataString).Replace("'", "''") & "%'"

		m_DV1 = m_DV
		
		Dim strReturnValue As String
		Dim i As Int16

		Dim jsnwriter As JsonTextWriter = New JsonTextWriter(Response.Output)
		
		jsnwriter.WriteStartArray()
		
		For i = 0 To m_DV1.Count - 1 Step 1
		
			jsnwriter.WriteStartObject()
			jsnwriter.WriteMember("ProjectID")

			If Not IsDBNull(m_DV(i)("ProjectID")) Then
				' A null ID yields an empty string rather than a partial entry.
				strReturnValue = m_DV(i)("ProjectID") & " |. " & m_DV(i)("ProjectName")
			Else
				strReturnValue = String.Empty
			End If

			jsnwriter.WriteValue(strReturnValue)
			jsnwriter.WriteEndObject()
			
			' The limit is checked after writing, so without a session limit rows 0 to 30,
			' thirty-one in all, are returned, and errors in the check are ignored.
			Try
				If Not Session("NOOFAJAXRECORDS") Is Nothing Then
					If i > Session("NOOFAJAXRECORDS") Then
						Exit For
					End If
				Else 
					If i > 29 Then
						Exit For
					End If
				End If
			Catch ex As Exception
			End Try
		Next
		
		jsnwriter.WriteEndArray()

    End Sub

	' Wraps bracket and wildcard characters in brackets so they match literally in a Like filter.
	Private Function EscapeLikeValue(ByVal value As String) As String
		Dim sb As New System.Text.StringBuilder()
		For Each c As Char In value
			Select Case c
				Case "["c, "]"c, "*"c, "%"c
					sb.Append("[").Append(c).Append("]")
				Case Else
					sb.Append(c)
			End Select
		Next
		Return sb.ToString()
	End Function

End Class
