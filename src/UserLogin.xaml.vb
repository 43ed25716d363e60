' Login window code-behind that puts focus on the user name box and accepts the dialog by setting
' DialogResult True.
Imports System.Windows
Public Class UserLogin

    ''' <summary>
    ''' Fires when the password box loads, yet moves focus to the user name box.
    ''' </summary>
    Private Sub tbPassword_Loaded(sender As Object, e As RoutedEventArgs) Handles tbPassword.Loaded
        tbUserName.Focus()
    End Sub

    Private Sub button_Click(sender As Object, e As RoutedEventArgs) Handles button.Click
        DialogResult = True
    End Sub

    Private Sub tbPassword_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles tbPassword.KeyDown
        ' Only Return sets the result; other keys are left alone.
        If e.Key = Input.Key.Return Then
            DialogResult = True
        End If
    End Sub
End Class
