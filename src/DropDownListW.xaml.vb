Imports System.Windows
Imports System.Windows.Controls

Public Class DropDownListW


    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)

        ' Confirms with True even when either ComboBox has no selection.
        Me.DialogResult = True

    End Sub

End Class
