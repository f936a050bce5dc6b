' Popup window that lists addresses. Choosing an entry by click, Return or Tab strips any "label :
' " prefix from the entry's text, asks the owning MainWindow to load the remaining address, and
' then hides the popup. The three sort options are kept mutually exclusive, and each one hands the
' reordering of the list box to a new Database object. The IsSortBy functions report which option
' is currently checked.
Imports System.Windows
Imports System.Windows.Input

Public Class AddressListBoxPopup
    Inherits Window

    Public Function IsSortByAddress() As Boolean
        Return SortByAddress.IsChecked
    End Function

    Public Function IsSortByDate() As Boolean
        Return SortByDate.IsChecked
    End Function

    Public Function IsSortByVisitsCount() As Boolean
        Return SortByVisitsCount.IsChecked
    End Function

    Private Sub AddressBox_MouseUp(sender As Object, e As MouseButtonEventArgs)

        ' A left-button release counts as a choice, so a single click loads the selected address
        ' just as a double click does. The handler ignores its arguments, which is why Nothing is
        ' passed.
        If e.ChangedButton = Input.MouseButton.Left Then AddressBox_MouseDoubleClick(Nothing, Nothing)

    End Sub

    Private Sub AddressBox_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)

        If Not AddressBox.SelectedItem Is Nothing Then

            Dim strAddress As String = AddressBox.SelectedItem.ToString()

            If strAddress.Contains(" : ") Then
                Dim index As Integer = strAddress.IndexOf(" : ")
                ' Skips the space and colon after the match, and Trim removes the leading space.
                ' For example, "News : example.com" gives index 5 and the result "example.com". A
                ' match at position 0 is left untouched.
                If index > 0 Then strAddress = strAddress.Substring(index + 2).Trim()
            End If

            strAddress = strAddress.Trim()

            LoadWebSite(strAddress)

        End If

        ' The popup hides even when nothing was selected.
        Hide()

    End Sub

    Private Sub ListBoxItem_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs)

        ' Up on the first row is marked handled, so the selection cannot move above the list.
        If e.Key = Key.Up And AddressBox.SelectedIndex = 0 Then
            If Not AddressBox.HasItems Then Hide()
            e.Handled = True
        ElseIf e.Key = Key.Return OrElse e.Key = Key.Tab Then

            If Not AddressBox.SelectedItem Is Nothing Then

                Dim strAddress As String = AddressBox.SelectedItem.ToString()

                If strAddress.Contains(" : ") Then
                    Dim index As Integer = strAddress.IndexOf(" : ")
                    If index > 0 Then strAddress = strAddress.Substring(index + 2).Trim()
                End If

                LoadWebSite(strAddress.Trim())

            End If

            Hide()

        ElseIf e.Key = Key.Escape Then
            Hide()
        End If

    End Sub

    Private Sub mnuCancel_Click(sender As Object, e As RoutedEventArgs)

        Visibility = System.Windows.Visibility.Hidden

    End Sub

    Private Sub SortByAddress_Click(sender As Object, e As RoutedEventArgs)

        ' Exactly one sort option is left checked before the list is reordered.
        SortByDate.IsChecked = False
        SortByVisitsCount.IsChecked = False
        SortByAddress.IsChecked = True

        ' Sorting is delegated to a fresh Database object, which receives the list box itself to
        ' reorder.
        Dim myDatabase As New Database()
        myDatabase.SortByAddress(AddressBox)

    End Sub

    Private Sub SortByDate_Click(sender As Object, e As RoutedEventArgs)

        SortByDate.IsChecked = True
        SortByVisitsCount.IsChecked = False
        SortByAddress.IsChecked = False

        Dim myDatabase As New Database()
        myDatabase.SortByDate(AddressBox)

    End Sub

    Private Sub SortByVisitsCount_Click(sender As Object, e As RoutedEventArgs)

        SortByDate.IsChecked = False
        SortByVisitsCount.IsChecked = True
        SortByAddress.IsChecked = False

        Dim myDatabase As New Database()
        myDatabase.SortByDuplicates(AddressBox)

    End Sub


    '-----------------------------------------------------------------------------
    Public Sub LoadWebSite(ByVal address As String, Optional ByVal bCreateNewTab As Boolean = True)
        ' Owner must be a MainWindow, and the address is loaded in its current page.
        Dim main_window As MainWindow = Owner

        main_window.LoadWebSiteAtCurrentPage(address)
    End Sub

End Class
