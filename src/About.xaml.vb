' Dialog window that closes on its button click and opens a fixed web page when the label is
' double-clicked.
Imports System.Windows

Public Class About

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)


        Close()

    End Sub

    Private Sub Label_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs)

        Process.Start("https://www.vendor-software.example/")

    End Sub


End Class
