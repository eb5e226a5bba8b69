' Part of the Crystal Reports stand-in (see Engine.vb): renders a report document as a plain
' document (PDF written by hand, RTF for Word, an HTML table for Excel and the viewer, CSV, XML or
' text) listing the report's name and file, its selection formulas, formula texts, parameter
' values, tables with their logon, and the rows of any data given to it.
Imports System.IO
Imports System.Text
Imports System.Web
Imports CrystalDecisions.Shared

Namespace CrystalDecisions.CrystalReports.Engine

    Friend Module ReportExport

        ''' <summary>The report as rows of (section, name, value).</summary>
        Friend Function Rows(ByVal doc As ReportDocument) As List(Of String())
            Dim r As New List(Of String())
            r.Add({"Report", "Name", doc.Name})
            r.Add({"Report", "File", doc.FileName})
            r.Add({"Selection", "Record selection formula", doc.DataDefinition.RecordSelectionFormula})
            r.Add({"Selection", "Group selection formula", doc.DataDefinition.GroupSelectionFormula})
            For Each f As FormulaFieldDefinition In doc.DataDefinition.FormulaFields
                r.Add({"Formula", f.Name, f.Text})
            Next
            For Each p As ParameterField In doc.ParameterFields
                r.Add({"Parameter", p.Name, String.Join("; ", p.CurrentValues.Select(Function(v) Convert.ToString(v)))})
            Next
            For Each t As Table In doc.Database.Tables
                r.Add({"Table", t.Name, t.LogOnInfo.ConnectionInfo.ServerName})
            Next
            doc.ReportClientDocument.AddRows(r)
            Return r
        End Function

        ''' <summary>
        ''' Unlike the Crystal Reports engine, which lays out the designed report with its data,
        ''' every format here carries the same listing from Rows: report name and file, selection
        ''' formulas, formula texts, parameter values and table servers.
        ''' </summary>
        Friend Function Render(ByVal doc As ReportDocument, ByVal format As ExportFormatType) As Byte()
            Dim r As List(Of String()) = Rows(doc)
            Select Case format
                Case ExportFormatType.PortableDocFormat
                    Return Pdf(doc.Name, r)
                Case ExportFormatType.RichText, ExportFormatType.WordForWindows, ExportFormatType.EditableRTF
                    Return Encoding.ASCII.GetBytes(Rtf(doc.Name, r))
                Case ExportFormatType.CharacterSeparatedValues
                    Dim sb As New StringBuilder()
                    For Each row As String() In r
                        sb.AppendLine(String.Join(",", row.Select(Function(c) """" & If(c, "").Replace("""", """""") & """")))
                    Next
                    Return Encoding.UTF8.GetBytes(sb.ToString())
                Case ExportFormatType.Xml
                    Dim x As New XElement("Report", New XAttribute("Name", doc.Name),
                        r.Select(Function(row) New XElement("Row", New XAttribute("Section", row(0)), New XAttribute("Name", row(1)), If(row(2), ""))))
                    Return Encoding.UTF8.GetBytes(x.ToString())
                Case ExportFormatType.Text, ExportFormatType.TabSeperatedText
                    Dim sb As New StringBuilder()
                    For Each row As String() In r
                        sb.AppendLine(String.Join(vbTab, row))
                    Next
                    Return Encoding.UTF8.GetBytes(sb.ToString())
                Case ExportFormatType.NoFormat, ExportFormatType.CrystalReport, ExportFormatType.RPTR
                    Throw New CrystalReportsException("Invalid export format type.")
                ' The Excel formats (Excel, ExcelRecord, ExcelWorkbook) and both HTML formats land
                ' here and get an HTML page, where the library writes a spreadsheet file for the
                ' Excel types.
                Case Else
                    Return Encoding.UTF8.GetBytes("<html><body>" & Html(doc.Name, r) & "</body></html>")
            End Select
        End Function

        ''' <summary>The rows as an HTML table (the viewer and the Excel export).</summary>
        Friend Function Html(ByVal title As String, ByVal r As List(Of String())) As String
            Dim sb As New StringBuilder()
            sb.Append("<table class=""report""><caption>").Append(HttpUtility.HtmlEncode(title)).Append("</caption>")
            For Each row As String() In r
                sb.Append("<tr>")
                For Each c As String In row
                    sb.Append("<td>").Append(HttpUtility.HtmlEncode(If(c, ""))).Append("</td>")
                Next
                sb.Append("</tr>")
            Next
            sb.Append("</table>")
            Return sb.ToString()
        End Function

        Private Function Rtf(ByVal title As String, ByVal r As List(Of String())) As String
            Dim sb As New StringBuilder("{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0\fs20 ")
            sb.Append("\b ").Append(RtfText(title)).Append("\b0\par ")
            For Each row As String() In r
                sb.Append(RtfText(row(0))).Append(" - ").Append(RtfText(row(1))).Append(": ").Append(RtfText(row(2))).Append("\par ")
            Next
            sb.Append("}")
            Return sb.ToString()
        End Function

        Private Function RtfText(ByVal s As String) As String
            Dim sb As New StringBuilder()
            For Each ch As Char In If(s, "")
                Select Case ch
                    Case "\"c, "{"c, "}"c : sb.Append("\"c).Append(ch)
                    Case vbCr(0) : 
                    Case vbLf(0) : sb.Append("\line ")
                    Case Else
                        If AscW(ch) > 126 Then sb.Append("\u").Append(AscW(ch)).Append("?"c) Else sb.Append(ch)
                End Select
            Next
            Return sb.ToString()
        End Function

        ''' <summary>A PDF of text lines, 50 to a page, in Helvetica.</summary>
        Private Function Pdf(ByVal title As String, ByVal r As List(Of String())) As Byte()
            Dim lines As New List(Of String) From {title, ""}
            For Each row As String() In r
                For Each part As String In (row(0) & " - " & row(1) & ": " & If(row(2), "")).Replace(vbCr, "").Split(CChar(vbLf))
                    Do
                        lines.Add(If(part.Length > 95, part.Substring(0, 95), part))
                        part = If(part.Length > 95, part.Substring(95), "")
                    Loop While part <> ""
                Next
            Next
            Dim pages As New List(Of List(Of String))
            For i As Integer = 0 To lines.Count - 1 Step 50
                pages.Add(lines.GetRange(i, Math.Min(50, lines.Count - i)))
            Next

            Dim objects As New List(Of String)
            ' 1 catalog, 2 pages, 3 font, then a page and its content for each page
            Dim kids As New StringBuilder()
            For p As Integer = 0 To pages.Count - 1
                kids.Append(4 + 2 * p).Append(" 0 R ")
            Next
            objects.Add("<< /Type /Catalog /Pages 2 0 R >>")
            objects.Add("<< /Type /Pages /Kids [" & kids.ToString().Trim() & "] /Count " & pages.Count & " >>")
            objects.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>")
            For p As Integer = 0 To pages.Count - 1
                Dim content As New StringBuilder("BT /F1 10 Tf 40 800 Td 14 TL")
                For Each l As String In pages(p)
                    content.Append(" (").Append(PdfText(l)).Append(") '")
                Next
                content.Append(" ET")
                objects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents " & (5 + 2 * p) & " 0 R >>")
                objects.Add("<< /Length " & Encoding.GetEncoding(1252).GetByteCount(content.ToString()) & " >>" & vbLf & "stream" & vbLf & content.ToString() & vbLf & "endstream")
            Next

            Dim enc As Encoding = Encoding.GetEncoding(1252)
            Dim ms As New MemoryStream()
            Dim offsets As New List(Of Long)
            Dim write = Sub(s As String)
                            Dim b As Byte() = enc.GetBytes(s)
                            ms.Write(b, 0, b.Length)
                        End Sub
            write("%PDF-1.4" & vbLf)
            For i As Integer = 0 To objects.Count - 1
                offsets.Add(ms.Position)
                write((i + 1) & " 0 obj" & vbLf & objects(i) & vbLf & "endobj" & vbLf)
            Next
            Dim xref As Long = ms.Position
            write("xref" & vbLf & "0 " & (objects.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
            For Each o As Long In offsets
                write(o.ToString("0000000000") & " 00000 n " & vbLf)
            Next
            write("trailer" & vbLf & "<< /Size " & (objects.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
            Return ms.ToArray()
        End Function

        Private Function PdfText(ByVal s As String) As String
            Return s.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)").Replace(vbTab, " ")
        End Function

    End Module

End Namespace
