' Gives an href for a link: a trimmed absolute http or https URL, normalised and
' attribute-encoded, or "#" for anything else, including Nothing, relative paths and other
' schemes.
Option Explicit On
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports ReportSecurity
Imports System.Environment
Imports System.IO
Imports System.Web
Imports Jayrock.Json
Imports System.Security.Cryptography
Imports System.Text
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Module mdlGProc


    Private Function gf_LinkHref(ByVal pURL As String) As String
        Dim lUri As Uri = Nothing
        If pURL IsNot Nothing AndAlso Uri.TryCreate(pURL.Trim, UriKind.Absolute, lUri) AndAlso (lUri.Scheme = Uri.UriSchemeHttp OrElse lUri.Scheme = Uri.UriSchemeHttps) Then
            Return HttpUtility.HtmlAttributeEncode(lUri.AbsoluteUri)
        End If
        Return "#"
    End Function






End Module
