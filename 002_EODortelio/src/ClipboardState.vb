' Saves the clipboard's HTML text and empties the clipboard, then Restore puts that HTML back
' once, only if some was present at Save.
Imports System.Windows

Public Class ClipboardState

    Private m_containedText As Boolean
    Private m_previousText As String = ""

    Public Sub Save()
        m_containedText = Clipboard.ContainsText(TextDataFormat.Html)
        If m_containedText Then m_previousText = Clipboard.GetText(TextDataFormat.Html)
        Clipboard.Clear()
    End Sub

    Public Sub Restore()
        If m_containedText Then Clipboard.SetText(m_previousText, TextDataFormat.Html)
        m_containedText = False
    End Sub

End Class
