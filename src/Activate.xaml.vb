' Activate button accepts the modal dialog; setting DialogResult to True closes it and ShowDialog
' returns True.
Imports System.Windows
Imports System.Windows.Controls

Public Class Activate


    Private Sub btnActivate_Click(sender As Object, e As RoutedEventArgs) Handles btnActivate.Click

        Me.DialogResult = True

    End Sub


End Class
