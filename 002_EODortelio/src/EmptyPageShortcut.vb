''' <summary>
''' Holds one gallery shortcut: its address, domain, description and three image strings, each
''' starting empty.
''' </summary>
Public Class EmptyPageShortcut
    Public m_imageUrl As String = ""
    Public m_url As String = ""
    Public m_domain As String = ""
    Public m_description As String = ""
    Public m_icon As String = ""
    Public m_largeIcon As String = ""
End Class
