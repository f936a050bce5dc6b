' Asks for the parental password in a modal dialog and reports whether it matches the global
' g_s_PCPassword. Show blocks in ShowDialog until an OK or Cancel handler hides the window, then
' closes it and returns boolReturnVal, which VB converts to the String "True" or "False".
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input


''' <summary>
''' Interaction logic for ParentalPasswordValidation.xaml
''' </summary>
Partial Public Class ParentalPasswordValidation

    ''' <summary>
    ''' Starts as False and is set True only when an OK handler finds a matching password.
    ''' </summary>
    Private boolReturnVal As Boolean
    Private strEnteredPassword As String

    Public Shared Function Show(ByVal owner As Window) As String
        Dim ppvPassword As New ParentalPasswordValidation
        ppvPassword.Owner = owner
        ppvPassword.ShowDialog()
        ppvPassword.Close()

        Return ppvPassword.boolReturnVal
    End Function

    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs)
        ' On a mismatch the dialog stays open, so the user can try again.
        If g_s_PCPassword = strEnteredPassword Then
            Me.boolReturnVal = True
            Me.Hide()
        Else
            MsgBox("Password not authorized", MsgBoxStyle.Critical, "Parental Password Validation")

        End If
    End Sub

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs)
        Me.boolReturnVal = False
        Me.Hide()
    End Sub

    Private Sub Me_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If (e.Key = Key.Enter) Then
            cmdOK_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub cmdOK_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If g_s_PCPassword = strEnteredPassword Then
            Me.boolReturnVal = True
            Me.Hide()
        Else
            MsgBox("Password not authorized", MsgBoxStyle.Critical, "Parental Password Validation")

        End If
    End Sub

    Private Sub cmdCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Me.boolReturnVal = False
        Me.Hide()
    End Sub

    Private Sub pbPasswordBox_PasswordChanged(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Reads Password from the sender late-bound on every change, so OK always compares the
        ' current text.
        strEnteredPassword = sender.Password
    End Sub
End Class
