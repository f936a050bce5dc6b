' Reads URL bookmarks from a bookmarks file on disk by scanning its text with plain string
' searches rather than a JSON parser. GetBookmarks finds candidate files under the local
' application data folder and hands the first one to ReadJSONDataFromFile, which walks the
' "bookmark_bar" section. That method calls ReadBookmarkFromFile once per entry, and
' ReadBookmarkFromFile calls ReadValue once per key. All three parsers share one string passed
' ByRef and consume it from the front, so each call starts where the previous one stopped and the
' order of the calls matters.
Imports System.Collections.Generic
Imports System.IO
Public Class ChromeBookmarks

    Public Sub New()

    End Sub

    Public Function GetBookmarks() As List(Of Bookmark)
        Dim result As List(Of Bookmark) = New List(Of Bookmark)()
        Dim chromeDataFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        chromeDataFolder += "\Google"
        ' The result stays an empty list when the folder is missing, no file is found, or the file
        ' has no "bookmark_bar" marker.
        If (Directory.Exists(chromeDataFolder)) Then
            Dim bkFiles As List(Of String) = GetAllBookmarksFiles(chromeDataFolder)
            ' Only the first file found is parsed: Exit For leaves the loop after one pass, so any
            ' further matching folders are ignored.
            For Each fn In bkFiles
                result = ReadJSONDataFromFile(fn)
                Exit For
            Next
        End If
        Return result
    End Function


    Private Function GetAllBookmarksFiles(ByVal path As String) As List(Of String)
        Dim result As List(Of String) = New List(Of String)()
        ' Each subdirectory whose name starts with "Chrome" contributes at most one path, its User
        ' Data\Default\Bookmarks file, and only if that file exists.
        Dim modDirs As IEnumerable(Of String) = Directory.EnumerateDirectories(path, "Chrome*")
        For Each str As String In modDirs
            Dim fileName As String = str + "\User Data\Default\Bookmarks"
            If (File.Exists(fileName)) Then
                result.Add(fileName)
            End If
        Next
        Return result
    End Function

    Private Function ReadJSONDataFromFile(ByVal filePath As String) As List(Of Bookmark)
        Dim result As List(Of Bookmark) = New List(Of Bookmark)()
        Dim bkmkFile As String = System.IO.File.ReadAllText(filePath)
        Dim markerStr As String = "bookmark_bar"
        If (bkmkFile.Contains(markerStr)) Then
            Dim idx As Integer = bkmkFile.IndexOf(markerStr)
            bkmkFile = bkmkFile.Substring(idx + markerStr.Length)
            ' Skip ahead to the "{" that opens the bookmark bar object, then to the "[" of its
            ' first array. The Length > 1 guards always leave at least one character, so reading
            ' bkmkFile(0) stays valid.
            While (bkmkFile.Length > 1 And bkmkFile(0) <> "{")
                bkmkFile = bkmkFile.Substring(1)
            End While
            If (bkmkFile.Length > 0) Then
                While (bkmkFile.Length > 1 And bkmkFile(0) <> "[")
                    bkmkFile = bkmkFile.Substring(1)
                End While
                If (bkmkFile(0) = "[") Then
                    ' Each pass reads one entry and then skips to the next "{" or to the "]" that
                    ' closes the array. The first entry that fails to parse, such as one whose
                    ' type is not "url", ends the loop, and only the bookmarks read so far are
                    ' returned.
                    While (bkmkFile.Length > 0 And bkmkFile(0) <> "]")
                        Dim bk As Bookmark = New Bookmark()
                        If (Me.ReadBookmarkFromFile(bkmkFile, bk)) Then
                            result.Add(bk)
                            While (bkmkFile.Length > 1 And bkmkFile(0) <> "{" And bkmkFile(0) <> "]")
                                bkmkFile = bkmkFile.Substring(1)
                            End While
                        Else
                            Exit While
                        End If
                    End While
                End If
            End If
        End If
        Return result
    End Function

    Private Function ReadBookmarkFromFile(ByRef text As String, ByRef bookmark As Bookmark) As Boolean
        Dim result As Boolean = False
        ' The text is consumed up to and past the next "{", then name, type and url are read in
        ' that order. The bookmark is filled only when all three are found and type equals "url";
        ' otherwise it is left untouched and False is returned.
        If (text.Contains("{")) Then
            text = text.Substring(text.IndexOf("{") + 1)
            Dim name As String = ""
            If (Me.ReadValue(text, "name", name)) Then
                Dim type As String = ""
                If (Me.ReadValue(text, "type", type)) Then
                    If (type = "url") Then
                        Dim url As String = ""
                        If (Me.ReadValue(text, "url", url)) Then
                            bookmark.Description = name
                            bookmark.Url = url
                            result = True
                        End If
                    End If
                End If
            End If
        End If
        Return result
    End Function

    Private Function ReadValue(ByRef text As String, name As String, ByRef value As String) As Boolean
        Dim result As Boolean = False
        Dim fullName As String = """" + name + """"
        If (text.Contains(fullName)) Then
            ' Skips the quoted key plus one character, the colon, then advances to the next quote.
            ' For "name": "News", the value is News and text is left starting at the quote that
            ' closes News, ready for the next key search.
            text = text.Substring(text.IndexOf(fullName) + fullName.Length + 1)
            While (text.Length > 1 And text(0) <> """")
                text = text.Substring(1)
            End While
            If (text(0) = """") Then
                text = text.Substring(1)
                If (text.Contains("""")) Then
                    Dim idx As Integer = text.IndexOf("""")
                    value = text.Substring(0, idx)
                    text = text.Substring(idx)
                    Return True
                End If
            End If
        End If
        Return result
    End Function
End Class
