' A dialog whose three buttons each record a choice in m_closeResult and close the window: No for
' the new-instance button, Yes for the current-instance button and Cancel for the cancel button.
' Closing the window any other way leaves the Cancel default in place.
Imports System.Windows

Partial Public Class OpenPresetsWindow
    Public m_closeResult As MessageBoxResult = MessageBoxResult.Cancel

    Private Sub btnNewIstance_Click(sender As Object, e As RoutedEventArgs) Handles btnNewIstance.Click
        m_closeResult = MessageBoxResult.No
        Close()
    End Sub

    Private Sub btnCurrentInstance_Click(sender As Object, e As RoutedEventArgs) Handles btnCurrentInstance.Click
        m_closeResult = MessageBoxResult.Yes
        Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        m_closeResult = MessageBoxResult.Cancel
        Close()
    End Sub
End Class
