' Stand-in for the EO.Pdf renderer, which is not rebuilt: it writes the text of the HTML as a
' one-page PDF, a line of text a line of the page.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

Namespace EO.Pdf
    Public Class HtmlToPdf
        Public Sub New()
        End Sub

        ''' <summary>Reads the page at the address (a file or a web address) and writes its text as a PDF.</summary>
        Public Sub ConvertUrl(ByVal url As String, ByVal fileName As String)
            Dim address As New Uri(url)
            Dim html As String
            If address.IsFile Then
                html = File.ReadAllText(address.LocalPath)
            Else
                Using client As New WebClient()
                    html = client.DownloadString(address)
                End Using
            End If
            ConvertHtml(html, fileName)
        End Sub

        Public Sub ConvertHtml(ByVal html As String, ByVal fileName As String)
            File.WriteAllBytes(fileName, MakePdf(TextOf(html)))
        End Sub

        Private Shared Function TextOf(ByVal html As String) As String
            Dim s As String = Regex.Replace(If(html, ""), "<(script|style|title)[^>]*>.*?</\1>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            s = Regex.Replace(s, "<(br|/p|/div|/h[1-6]|/li|/tr)[^>]*>", vbLf, RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "<[^>]*>", " ")
            Return WebUtility.HtmlDecode(s)
        End Function

        ''' <summary>
        ''' Unlike EO.Pdf, which lays out the rendered page with its styles and images, this stub
        ''' writes only the first 55 non-empty text lines. They go on one A4 page in Helvetica, and
        ''' every non-ASCII character becomes "?".
        ''' </summary>
        Private Shared Function MakePdf(ByVal text As String) As Byte()
            Dim content As New StringBuilder("BT /F1 11 Tf 50 800 Td 14 TL" & vbLf)
            For Each line As String In text.Split(ChrW(10)).Select(Function(l) Regex.Replace(l, "\s+", " ").Trim()).Where(Function(l) l <> "").Take(55)
                Dim ascii As String = New String(line.Select(Function(c) If(AscW(c) < 128, c, "?"c)).ToArray())
                content.Append("(" & ascii.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & ") Tj T*" & vbLf)
            Next
            content.Append("ET")
            Dim objects() As String = {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 4 0 R >> >> /Contents 5 0 R >>",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>",
                "<< /Length " & content.Length & " >>" & vbLf & "stream" & vbLf & content.ToString() & vbLf & "endstream"}
            Dim pdf As New StringBuilder("%PDF-1.4" & vbLf)
            Dim offsets As New List(Of Integer)
            For i As Integer = 0 To objects.Length - 1
                offsets.Add(pdf.Length)
                pdf.Append((i + 1) & " 0 obj" & vbLf & objects(i) & vbLf & "endobj" & vbLf)
            Next
            Dim xref As Integer = pdf.Length
            pdf.Append("xref" & vbLf & "0 " & (objects.Length + 1) & vbLf & "0000000000 65535 f " & vbLf)
            For Each offset As Integer In offsets
                pdf.Append(offset.ToString("0000000000") & " 00000 n " & vbLf)
            Next
            pdf.Append("trailer" & vbLf & "<< /Size " & (objects.Length + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF")
            Return Encoding.ASCII.GetBytes(pdf.ToString())
        End Function
    End Class

    ''' <summary>The licence entry point: no key unlocks anything in the stand-in.</summary>
    Public NotInheritable Class Runtime
        Private Sub New()
        End Sub

        Public Shared Sub AddLicense(ByVal key As String)
        End Sub
    End Class
End Namespace
