' Provides a dialog that saves the main window's position, size, state and tabs as a named group
' in a database, or renames an existing group. An empty OldGroupName means save mode, and a
' non-empty one means rename mode. Instance builds a single shared dialog with the parameterless
' constructor, which gives save mode, and shows it modally. The Closed handler clears the shared
' field, so each later call builds a new dialog. btnSave_Click checks the name with
' DBHandler.Validate, then renames or saves, asking before an overwrite, and closes only when no
' exception came back.
Imports System.Windows
Imports System.Windows.Interop

Public Class SaveConfiguration
    Inherits Window

    Private OldGroupName As String = String.Empty
    Private Shared m_Instance As SaveConfiguration

    ''' <summary>
    ''' The dialog opens 100 units below the owner's top and 100 in from its right edge. For an
    ''' owner with Left 0 and Width 1000 and a dialog of Width 300, Left becomes 600. ShowDialog
    ''' blocks until the dialog closes, so the instance returned is already closed.
    ''' </summary>
    Public Shared Function Instance(ByRef pOwner As Window) As SaveConfiguration

        If m_Instance Is Nothing Then
            m_Instance = New SaveConfiguration
            With m_Instance
                .Top = pOwner.Top + 100
                .Left = pOwner.Left + pOwner.Width - .Width - 100
                .ShowInTaskbar = False
                .Owner = pOwner
            End With
        End If
        m_Instance.ShowDialog()
        Return m_Instance

    End Function
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Sub New(ByVal pOldGroupName As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        OldGroupName = pOldGroupName

    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Close()
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        If txtConfigName.Text.Trim.Length = 0 Then
            MessageBox.Show("The Configuration Name can not be blank", "Configuration", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            txtConfigName.Focus()
            Return
        End If

        ' Uses the untrimmed text, so a name equal to the old one does nothing.
        If txtConfigName.Text = OldGroupName Then
            Return
        End If

        Dim DB As New DBHandler
        Dim ex As Exception = Nothing
        Dim Result As Long = 0
        Dim OverWrite As Boolean = False

        ' A nonzero result means the name already exists. In save mode that same value is later
        ' passed to SaveConfig.
        Result = DB.Validate(txtConfigName.Text.Trim, ex)

        If ex IsNot Nothing Then
            MessageBox.Show(ex.Message, App.Name, MessageBoxButton.OK, MessageBoxImage.Error)
            Return
        End If

        ' In rename mode a taken name only shows a warning. No block below matches this case, so
        ' the dialog stays open.
        If OldGroupName.Length > 0 And Result <> 0 Then
            MessageBox.Show("Database already contains the group [" & txtConfigName.Text.Trim & "]" & Constants.vbCrLf & "Type another Unique Group Name",
                            "Configuration", MessageBoxButton.OK, MessageBoxImage.Warning)
        End If

        ' Answering No leaves OverWrite False, so nothing is saved and the dialog stays open.
        If OldGroupName.Length = 0 And Result <> 0 Then
            If MessageBox.Show("Database already contains the group [" & txtConfigName.Text.Trim & "]" &
                Constants.vbCrLf & "Overwrite it?", "Action Validation",
                MessageBoxButton.YesNo, MessageBoxImage.Warning) = MessageBoxResult.Yes Then
                OverWrite = True
            End If
        End If

        If OldGroupName.Length > 0 And Result = 0 Then

            'Rename records group programatically
            ex = Nothing
            Dim BW As MainWindow = Owner

            ' Result is reused here for RenameConfig's return value, and 1 or more is reported as
            ' updated.
            Result = DB.RenameConfig(OldGroupName, txtConfigName.Text.Trim, ex)

            If Result >= 1 Then
                MessageBox.Show("Group [" & txtConfigName.Text.Trim & "] updated.", "Update configuration",
                                MessageBoxButton.OK, MessageBoxImage.Information)
            End If

            If ex IsNot Nothing Then
                MessageBox.Show(ex.Message, App.Name, MessageBoxButton.OK, MessageBoxImage.Error)
            Else
                Close()
            End If

        End If

        ' Result here is still the Validate value: zero for a new group and nonzero when
        ' overwriting.
        If OldGroupName.Length = 0 And (OverWrite Or Result = 0) Then

            ex = Nothing
            Dim BW As MainWindow = Owner

            Result = DB.SaveConfig(New SavedGroup(Nothing, txtConfigName.Text.Trim,
                                                  BW.Top, BW.Left, BW.Width, BW.Height,
                                                  BW.WindowState.ToString, False),
                                  BW.GetTabs(), Result, ex)

            If Result >= 1 Then
                MessageBox.Show("Group [" & txtConfigName.Text.Trim & "] saved.", "Save configuration")
            End If

            If ex IsNot Nothing Then
                MessageBox.Show(ex.Message, App.Name, MessageBoxButton.OK, MessageBoxImage.Error)
            Else
                Close()
            End If

        End If

    End Sub

    Private Sub txtConfigName_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        ' Save is enabled only when the text is not empty and differs from the old name. Enter
        ' calls the save handler with Nothing arguments, which that handler never reads.
        btnSave.IsEnabled = (OldGroupName <> txtConfigName.Text) And (txtConfigName.Text <> "")
        If e.Key = System.Windows.Input.Key.Enter Then
            btnSave_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnExport_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim NewGroup As New Configuration
        NewGroup.Name = "Config Export " & DateTime.Now.ToLongDateString
        NewGroup.BrowserWindow = Owner
        NewGroup.ExportToFile()

    End Sub

    Private Sub SaveConfiguration_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        txtConfigName.Text = OldGroupName
        txtConfigName.Focus()
        txtConfigName.SelectAll()
        ' Stays disabled until a key is released in the text box.
        btnSave.IsEnabled = False

    End Sub

    Private Sub SaveConfiguration_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        m_Instance = Nothing
    End Sub
End Class
