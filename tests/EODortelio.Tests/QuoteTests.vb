Imports System.IO

' 2.10 Magic copy and quotes: the copied HTML is read into a quote, its images made absolute, and
' the quotes of a session written to the quote files.
Public Class QuoteTests
    <Fact>
    Public Sub ClipboardHtmlGivesTheBodyOfTheCopiedFragment()
        ' Header lines of the clipboard HTML format come before the markup; the parser is expected
        ' to return the body element whose text holds the copied fragment.
        Dim clip = "Version:0.9" & vbCrLf & "StartHTML:00000097" & vbCrLf & "SourceURL:http://a.example/page" & vbCrLf &
                   "<html><body><!--StartFragment--><p>Quoted <b>words</b></p><!--EndFragment--></body></html>"
        Dim body = QuotationLogic.GetXMLNodeFromClipboardHTMLText(clip)
        Assert.Equal("body", body.Name.ToLower())
        Assert.Contains("Quoted words", body.InnerText)
    End Sub

    <Fact>
    Public Sub RelativeImagesOfAQuotePointAtItsSite()
        Dim html = "<html><body><p>x <img src=""/img/a.png""> <img src=""../b.png""> <img src=""http://c.example/c.png""></p></body></html>"
        ' The assertions read html afterwards, so the method must take it ByRef and rewrite it in
        ' place.
        Quote.ChangeImagesPathsFromRelativeToAbsolute(html, "a.example")
        ' A root path is joined to the site, "../b.png" climbs no higher than the site root, and
        ' an absolute address is left as it is.
        Assert.Contains("src=""http://a.example/img/a.png""", html)
        Assert.Contains("src=""http://a.example/b.png""", html)
        Assert.Contains("src=""http://c.example/c.png""", html)
    End Sub

    <Fact>
    Public Sub QuotesOfASessionGoToNewSessionFiles()
        ' A new empty folder makes this quote the first of its session, so numbering starts at 1.
        Dim folder = Path.Combine(Path.GetTempPath(), "quotes-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        GlobalVariables.g_s_Folder_Quotes = folder
        Dim first As New Quote With {.m_date = New DateTime(2026, 12, 15, 14, 5, 0), .m_source = "http://a.example/", .m_text = "Quoted words", .m_html = "<b>Quoted</b> words"}
        ' Both totals are built before the output methods run, since those methods write them to
        ' the files.
        first.m_totalText = first.GetTextQuote()
        first.m_totalHtmlBody = first.GetHTMLQuote()
        first.GetOutputFilesPaths()
        first.OutputQuotesToTxtFile()
        first.OutputQuotesToHtmlFile()
        Dim second As New Quote With {.m_date = first.m_date}
        ' With the first quote's files already in the folder, a quote with the same date is
        ' expected to get the next session number, 2.
        second.GetOutputFilesPaths()

        Assert.Equal(1, first.m_currentSessionNumber)
        Assert.Equal(2, second.m_currentSessionNumber)
        Dim text = File.ReadAllText(Directory.GetFiles(folder, "*.txt").Single())
        ' 14:05 is written in 12-hour form with AM/PM, giving "02:05:00 PM".
        Assert.Contains("Date: 2026-12-15 02:05:00 PM", text)
        Assert.Contains("Source: http://a.example/", text)
        Assert.Contains("Quoted words", text)
        Assert.Contains("<div class=""quote""><b>Quoted</b> words</div>", File.ReadAllText(first.HtmlFilePath))
    End Sub
End Class
