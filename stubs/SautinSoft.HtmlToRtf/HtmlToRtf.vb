' Stand-in for the SautinSoft HTML-to-RTF converter: it writes the text of the HTML, a paragraph a
' line, as RTF, or as the plainest .docx where Docx is asked for (ConvertString, which returns text: Word's XML
' form). Serial is kept; the stand-in has no licensed mode.
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

Namespace SautinSoft
    Public Class HtmlToRtf
        Public Enum eOutputFormat
            Rtf
            Docx
        End Enum

        Public Property Serial As String
        Public Property OutputFormat As eOutputFormat = eOutputFormat.Rtf

        ''' <summary>Converts the HTML file (or web address) to the output file; 0 means success, 1 that the input could not be read.</summary>
        Public Function ConvertFile(ByVal inputFile As String, ByVal outputFile As String) As Integer
            Dim html As String
            Try
                If File.Exists(inputFile) Then
                    html = File.ReadAllText(inputFile)
                Else
                    Using client As New WebClient()
                        html = client.DownloadString(inputFile)
                    End Using
                End If
            Catch ex As Exception When TypeOf ex Is WebException OrElse TypeOf ex Is IOException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is NotSupportedException
                Return 1
            End Try
            If OutputFormat = eOutputFormat.Docx Then
                File.WriteAllBytes(outputFile, MakeDocx(Paragraphs(html)))
            Else
                File.WriteAllText(outputFile, ConvertString(html), Encoding.ASCII)
            End If
            Return 0
        End Function

        ''' <summary>The HTML as RTF text, or where Docx is asked for as a Word document in Word's XML form, which is text.</summary>
        Public Function ConvertString(ByVal html As String) As String
            If OutputFormat = eOutputFormat.Docx Then
                Return "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?><?mso-application progid=""Word.Document""?><w:wordDocument xmlns:w=""http://schemas.microsoft.com/office/word/2003/wordml""><w:body>" &
                    WordParagraphs(Paragraphs(html)) & "</w:body></w:wordDocument>"
            End If
            Dim rtf As New StringBuilder("{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0\fs22" & vbCrLf)
            For Each paragraph As String In Paragraphs(html)
                For Each c As Char In paragraph
                    Select Case c
                        Case "\"c, "{"c, "}"c
                            rtf.Append("\" & c)
                        Case Else
                            If AscW(c) < 128 Then rtf.Append(c) Else rtf.Append("\u" & CShort(AscW(c) - If(AscW(c) > 32767, 65536, 0)) & "?")
                    End Select
                Next
                rtf.Append("\par" & vbCrLf)
            Next
            Return rtf.Append("}").ToString()
        End Function

        ''' <summary>
        ''' Only text survives here: tags are stripped and block ends become line breaks, so bold,
        ''' fonts, colours, tables, links and images in the HTML are lost. The real converter
        ''' carries such formatting into its RTF or Word output.
        ''' </summary>
        Private Shared Function Paragraphs(ByVal html As String) As List(Of String)
            Dim s As String = Regex.Replace(If(html, ""), "<(script|style|title)[^>]*>.*?</\1>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            s = Regex.Replace(s, "<(br|/p|/div|/h[1-6]|/li|/tr)[^>]*>", vbLf, RegexOptions.IgnoreCase)
            s = WebUtility.HtmlDecode(Regex.Replace(s, "<[^>]*>", " "))
            Return s.Split(ChrW(10)).Select(Function(l) Regex.Replace(l, "\s+", " ").Trim()).Where(Function(l) l <> "").ToList()
        End Function

        ''' <summary>The paragraphs as Word's w:p elements, the same in both of Word's XML forms.</summary>
        Private Shared Function WordParagraphs(ByVal paragraphs As List(Of String)) As String
            Return String.Concat(paragraphs.Select(Function(p) "<w:p><w:r><w:t xml:space=""preserve"">" & SecurityElement(p) & "</w:t></w:r></w:p>"))
        End Function

        Private Shared Function MakeDocx(ByVal paragraphs As List(Of String)) As Byte()
            Using stream As New MemoryStream()
                Using zip As New ZipArchive(stream, ZipArchiveMode.Create)
                    Add(zip, "[Content_Types].xml", "<?xml version=""1.0"" encoding=""UTF-8""?><Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/><Override PartName=""/word/document.xml"" ContentType=""application/vnd.openxmlformats-officedocument.wordprocessingml.document.main+xml""/></Types>")
                    Add(zip, "_rels/.rels", "<?xml version=""1.0"" encoding=""UTF-8""?><Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument"" Target=""word/document.xml""/></Relationships>")
                    Add(zip, "word/document.xml", "<?xml version=""1.0"" encoding=""UTF-8""?><w:document xmlns:w=""http://schemas.openxmlformats.org/wordprocessingml/2006/main""><w:body>" & WordParagraphs(paragraphs) & "</w:body></w:document>")
                End Using
                Return stream.ToArray()
            End Using
        End Function

        Private Shared Function SecurityElement(ByVal text As String) As String
            Return System.Security.SecurityElement.Escape(text)
        End Function

        Private Shared Sub Add(ByVal zip As ZipArchive, ByVal name As String, ByVal text As String)
            Using writer As New StreamWriter(zip.CreateEntry(name).Open(), New UTF8Encoding(False))
                writer.Write(text)
            End Using
        End Sub
    End Class
End Namespace
