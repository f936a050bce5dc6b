Imports System.IO
Imports System.Xml

Namespace Global.Sgml
    ''' <summary>
    ''' Reads HTML, well-formed or not, into an XmlDocument through SgmlReader.
    ''' </summary>
    Public Class HtmlDoc
        ''' <summary>The document with its whitespace text nodes, as the markup has them.</summary>
        Public Shared Function GetDoc(ByVal html As String) As XmlDocument
            Return Read(html, True)
        End Function

        ''' <summary>The document without whitespace-only text, so that its elements can be walked by position.</summary>
        Public Shared Function GetReadyDoc(ByVal html As String) As XmlDocument
            Return Read(html, False)
        End Function

        Private Shared Function Read(ByVal html As String, ByVal keepWhitespace As Boolean) As XmlDocument
            Using reader As New SgmlReader()
                reader.DocType = "HTML"
                reader.CaseFolding = CaseFolding.ToLower
                reader.WhitespaceHandling = If(keepWhitespace, WhitespaceHandling.All, WhitespaceHandling.None)
                reader.InputStream = New StringReader(If(html, ""))
                Dim doc As New XmlDocument()
                doc.PreserveWhitespace = keepWhitespace
                doc.XmlResolver = Nothing
                doc.Load(reader)
                Return doc
            End Using
        End Function
    End Class
End Namespace
