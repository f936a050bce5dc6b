''' <summary>
''' Holds a selected string and a search string, and hides itself borderless on load.
''' </summary>
Public Class SelectedWord
  Public SelectedSting As String
  Public SearchSting As String

  Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
    WindowStyle = Windows.WindowStyle.None
    Visibility = Windows.Visibility.Hidden

  End Sub
End Class
