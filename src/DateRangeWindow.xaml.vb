' Modal dialog whose button accepts it, so ShowDialog returns True to the caller.
Imports System.Windows
Imports System.Windows.Controls

Public Class DateRangeWindow

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = True
    End Sub
End Class
