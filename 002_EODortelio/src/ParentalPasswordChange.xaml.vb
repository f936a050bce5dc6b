' Lets the user replace the parental password held in g_s_PCPassword, with Popup showing the
' window as a modal dialog over the given owner. On Replace, the old password must match, the two
' new entries must agree, the user must confirm, and ValidatePassword must accept the new value
' before ReplaceParentalPassword is called and the global is updated.
Imports System.Data.OleDb
Imports System.Data.SqlClient

Class ParentalPasswordChange
    Private Sub cmdCancel_Click(sender As Object, e As System.EventArgs)
        Me.Hide()
    End Sub
    Public Sub Popup(owner As Window)
        Me.Owner = owner
        Me.ShowDialog()
    End Sub

    ''' <summary>
    ''' The length must exceed 5, and Like needs at least one digit and one A–Z or a–z letter:
    ''' "abc12" fails on length, "abcdef" lacks a digit, "abc123" passes.
    ''' </summary>
    Private Function ValidatePassword(ByVal strPassword As String) As Boolean
        ValidatePassword = False

        If Len(strPassword) <= 5 Then
            Exit Function
        End If

        If Not strPassword Like "*[0-9]*" Then Exit Function
        If Not strPassword Like "*[A-Za-z]*" Then Exit Function

        ValidatePassword = True
    End Function
    Private Sub cmdReplace_Click(sender As Object, e As RoutedEventArgs)
        If Not txtOldParentalPassword.Password = g_s_PCPassword Then
            MessageBox.Show(Me, "You didn't enter current password correctly", "Replacing parental password", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End If
        If Not txtNewParentalPassword1.Password = txtNewParentalPassword2.Password Then
            MessageBox.Show(Me, "Passwords do not match", "Replacing parental password", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End If
        ' DefaultButton2 makes No the default, so pressing Enter declines the replacement.
        If MsgBox("Replace old password? It can not be undone. Please memorize new password and/or save it safely.", MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo + MsgBoxStyle.SystemModal, "Replacing parental password") = MsgBoxResult.Yes Then
            If ValidatePassword(txtNewParentalPassword1.Password) Then
                ReplaceParentalPassword(txtNewParentalPassword1.Password)
                g_s_PCPassword = txtNewParentalPassword1.Password
            Else
                MessageBox.Show(Me, "New password must include letters and numbers and be longer than 5 characters.", "Replacing parental password", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub

            End If
            Me.Hide()
        End If
    End Sub
    ''' <summary>
    ''' Gives live feedback while typing the confirmation; Replace repeats the comparison itself.
    ''' </summary>
    Private Sub txtNewParentalPassword2_PasswordChanged(sender As Object, e As RoutedEventArgs)
        If Not txtNewParentalPassword1.Password = txtNewParentalPassword2.Password Then
            lblNewParentalPassword2.Content = "Passwords do not match"
        Else
            lblNewParentalPassword2.Content = "Passwords match"
        End If
    End Sub
End Class
