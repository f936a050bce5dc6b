' 2.6 Download history: a finished download is kept, with how it ended, in the text saved in the settings.
Public Class DownloadTests
    <Fact>
    Public Sub FinishedDownloadsSurviveTheSettingsText()
        Dim history As New DownloadHistory
        Dim item As New EO.WebBrowser.DownloadItem("http://a.example/file.zip", "/tmp/file.zip")
        history.Insert(0, New DownloadedItem(item, True))
        Dim restored = DownloadHistory.Deserialize(DownloadHistory.Serialize(history))
        Assert.Equal("http://a.example/file.zip", restored.Single().Url)
        Assert.Equal("/tmp/file.zip", restored.Single().FullPath)
        Assert.Equal("Canceled", restored.Single().State)
    End Sub

    <Fact>
    Public Sub UnreadableSettingsTextGivesAnEmptyHistory()
        Assert.Empty(DownloadHistory.Deserialize("not a history"))
        Assert.Empty(DownloadHistory.Deserialize(Nothing))
    End Sub
End Class
