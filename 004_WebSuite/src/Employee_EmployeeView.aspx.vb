' Holds per-request state for a page deriving from BasePage: a record limit, today's date, several
' dates kept as strings, a checked flag and a custom-fields object.
Imports System.Web.Services
Imports System.Data.SqlClient
Imports Jayrock.Json
Imports MeldaZa
Imports BQTimeLock2015Netx64
Imports System.Web.UI.DataVisualization.Charting
Imports System.Web.UI

Partial Public Class Employee_EmployeeView
    Inherits BasePage


    Private fs_MaxRecords As Integer
    Private todayDate As Date
    Private TempDate As String()
    ''' <summary>
    ''' These dates are held as text, so comparing or ordering them needs parsing first.
    ''' </summary>
    Private ls_empHireDate As String
    Private ls_empRaiseDate As String
    Private ls_empReleaseDate As String
    Private ls_empDate As String
    Private ls_empImpDate As String
    Private ls_Checked As Boolean
    Private objCustomUIEmployee As clsCustomFields
End Class
