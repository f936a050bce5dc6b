Imports System.IO
Imports System.Xml

Namespace Global.Sgml
    ''' <summary>
    ''' Reads HTML, well-formed or not, into an XmlDocument through SgmlReader.
    ''' </summary>
    Public Class HtmlDoc
        ''' <summary>
        ''' Any HTML text, a fragment or a whole page with text around it (as the clipboard gives it),
        ''' read as the body of a document: html holds head and then body.
        ''' </summary>
        Public Shared Function GetDoc(ByVal html As String) As XmlDocument
            Return Read("<html><head></head><body>" & html & "</body></html>")
        End Function

        ''' <summary>A whole page, read as it is written, without its document type declaration.</summary>
        Public Shared Function GetReadyDoc(ByVal html As String) As XmlDocument
            Dim doc As XmlDocument = Read(html)
            If doc.DocumentType IsNot Nothing Then doc.RemoveChild(doc.DocumentType)
            Return doc
        End Function

        ''' <summary>Whitespace between elements is kept, as the callers walk the nodes by position.</summary>
        Private Shared Function Read(ByVal html As String) As XmlDocument
            Using reader As New SgmlReader()
                reader.DocType = "HTML"
                reader.CaseFolding = CaseFolding.ToLower
                reader.WhitespaceHandling = WhitespaceHandling.All
                reader.InputStream = New StringReader(If(html, ""))
                Dim doc As New XmlDocument()
                doc.PreserveWhitespace = True
                doc.XmlResolver = Nothing
                doc.Load(reader)
                Return doc
            End Using
        End Function

    End Class
End Namespace
