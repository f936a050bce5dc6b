''' <summary>
''' Searches one phrase at two search sources side by side. m_s_SearchString1 and m_s_SearchString2
''' are the query addresses of the two sources; the phrase is appended to each.
''' </summary>
Public Class ParallelSearchWindow
    Inherits Window

    ''' <summary>
    ''' m_phrase is read on Loaded, so a caller sets it and both search strings between New and Show
    ''' for the first search to run. Search then overwrites it with each new phrase.
    ''' </summary>
    Public m_phrase As String = ""
    Public m_s_SearchString1 As String = ""
    Public m_s_SearchString2 As String = ""

    Public Event QuoteReferencesEvent(ByVal ui As UI, ByVal webView As EO.WebBrowser.WebView)
    ''' <summary>
    ''' Raised with the link's target whenever either view would open a new window, so the owner can
    ''' open it as a page instead.
    ''' </summary>
    Public Event NewPage(ByVal url As String)
    Public Event ShowReferences(ByVal word As String)

    Private ReadOnly m_views As New List(Of WebControlEx)
    Private ReadOnly m_txtSearch As New TextBox

    ''' <summary>
    ''' Row 0 holds the search box, spanning both columns; row 1 holds the two views, index 0 on the
    ''' left. The order of m_views matches m_s_SearchString1 and m_s_SearchString2.
    ''' </summary>
    Public Sub New()
        Title = "Parallel Search"
        Dim grid As New Grid
        grid.RowDefinitions.Add(New RowDefinition With {.Height = GridLength.Auto})
        grid.RowDefinitions.Add(New RowDefinition)
        m_txtSearch.SetValue(Grid.ColumnSpanProperty, 2)
        AddHandler m_txtSearch.KeyUp, AddressOf txtSearch_KeyUp
        grid.Children.Add(m_txtSearch)
        For i As Integer = 0 To 1
            grid.ColumnDefinitions.Add(New ColumnDefinition)
            Dim view As New WebControlEx
            view.SetValue(Grid.RowProperty, 1)
            view.SetValue(Grid.ColumnProperty, i)
            grid.Children.Add(view)
            m_views.Add(view)
            AddHandler view.WebView.NewWindow, AddressOf WebView_NewWindow
        Next
        Content = grid
        AddHandler Loaded, AddressOf Window_Loaded
    End Sub

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        m_txtSearch.Text = m_phrase
        Search(m_phrase)
    End Sub

    Private Sub txtSearch_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.Key = Key.Enter Then Search(m_txtSearch.Text)
    End Sub

    ''' <summary>Loads the phrase's results of both sources; an empty phrase loads nothing.</summary>
    Public Sub Search(ByVal phrase As String)
        m_phrase = phrase
        If String.IsNullOrEmpty(phrase) Then Return
        ' The trimmed phrase is escaped and appended as is, so each search string must end where
        ' the query belongs. For example, " a&b " becomes "a%26b".
        Dim query As String = Uri.EscapeDataString(phrase.Trim())
        ' A source with an empty address leaves its view showing whatever it had before.
        If m_s_SearchString1 <> "" Then m_views(0).WebView.LoadUrl(m_s_SearchString1 & query)
        If m_s_SearchString2 <> "" Then m_views(1).WebView.LoadUrl(m_s_SearchString2 & query)
    End Sub

    Private Sub WebView_NewWindow(ByVal sender As Object, ByVal e As EO.WebBrowser.NewWindowEventArgs)
        RaiseEvent NewPage(e.TargetUrl)
    End Sub
End Class
