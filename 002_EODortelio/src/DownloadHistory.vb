Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' The finished downloads, newest first. It is kept in My.Settings.DownloadHistory as the XML text
''' that Serialize makes.
''' </summary>
Public Class DownloadHistory
    Inherits ObservableCollection(Of DownloadedItem)

    Public Shared Function Serialize(ByVal history As DownloadHistory) As String
        Using writer As New StringWriter()
            Dim serializer As New XmlSerializer(GetType(List(Of DownloadedItem)))
            serializer.Serialize(writer, history.ToList())
            Return writer.ToString()
        End Using
    End Function

    ''' <summary>An empty or unreadable text gives an empty history.</summary>
    Public Shared Function Deserialize(ByVal text As String) As DownloadHistory
        Dim history As New DownloadHistory
        If String.IsNullOrEmpty(text) Then Return history
        Try
            Using reader As New StringReader(text)
                Dim serializer As New XmlSerializer(GetType(List(Of DownloadedItem)))
                For Each item As DownloadedItem In CType(serializer.Deserialize(reader), List(Of DownloadedItem))
                    history.Add(item)
                Next
            End Using
        Catch ex As InvalidOperationException
        End Try
        Return history
    End Function
End Class

''' <summary>One entry of the download history: its address, where it was saved and how it ended.</summary>
Public Class DownloadedItem
    Public Property Url As String
    Public Property FullPath As String
    Public Property State As String
    Public Property DateDownloaded As DateTime

    Public Sub New()
    End Sub

    Public Sub New(ByVal item As EO.WebBrowser.DownloadItem, ByVal canceled As Boolean)
        Url = item.Url
        FullPath = item.FullPath
        State = If(canceled, "Canceled", item.State.ToString())
        DateDownloaded = DateTime.Now
    End Sub

    Public ReadOnly Property FileName As String
        Get
            Return Path.GetFileName(FullPath)
        End Get
    End Property
End Class

''' <summary>The downloads in progress.</summary>
Public Class DownloadList
    Inherits ObservableCollection(Of EO.WebBrowser.DownloadItem)
End Class
