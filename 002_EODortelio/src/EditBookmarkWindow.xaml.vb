' Edits one bookmark. The constructor stores the original description and address, and the Loaded
' handler copies them into the two text boxes. Save compares the edited text with those originals
' before calling the shared bookmarks logic. Cancel closes with a false dialog result; Save writes
' first and then closes with true.
Imports System.Windows

Public Class EditBookmarkWindow

    Private m_description As String = ""
    Private m_address As String = ""

    Public Sub New(description As String, address As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_description = description
        m_address = address

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        Save()

        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        txtName.Text = m_description
        txtAddress.Text = m_address
    End Sub

    Private Sub Save()
        ' An unchanged address with an unchanged name writes nothing. If the address changed and
        ' another bookmark already uses the new one, that bookmark is deleted first, so the edited
        ' bookmark takes its address without leaving two entries.
        If txtAddress.Text = m_address Then
            If txtName.Text <> m_description Then
                App.Instance.m_bookmarksLogic.UpdateValues(m_address, m_description, txtAddress.Text, txtName.Text)
            End If
        Else
            If App.Instance.m_bookmarksLogic.CheckBookmarkExistingByAddress(txtAddress.Text) Then
                App.Instance.m_bookmarksLogic.DeteleBookmark(App.Instance.m_bookmarksLogic.Bookmarks.Find(Function(b) b.Url = txtAddress.Text).Idx)
            End If
            App.Instance.m_bookmarksLogic.UpdateValues(m_address, m_description, txtAddress.Text, txtName.Text)
        End If
    End Sub
End Class
