' On load, fills cbStatusList with the names from the EquipmentStatus table and preselects Active;
' the button accepts the modal dialog so ShowDialog returns True.
Imports System.Windows
Imports System.Windows.Controls

Public Class DropDownListW


    ''' <summary>
    ''' Offers the EquipmentStatus names, with Active chosen, beside the groups that the caller fills.
    ''' </summary>
    Private Sub DropDownListW_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            Using conn = New SqlConnection(Settings1.SQLDataPath)
                Using command As New SqlCommand("Select Name from EquipmentStatus order by Name")
                    Using adapter As New SqlDataAdapter()
                        command.Connection = conn
                        adapter.SelectCommand = command
                        Using table As New DataTable
                            ' Fill opens and closes the connection itself, so conn is never opened
                            ' explicitly.
                            adapter.Fill(table)
                            cbStatusList.ItemsSource = table.DefaultView
                            cbStatusList.DisplayMemberPath = "Name"
                            ' Items show and select by Name, so SelectedValue is a name string.
                            cbStatusList.SelectedValuePath = "Name"
                        End Using
                    End Using
                End Using
            End Using
            ' Set only after binding so a matching item can be found; with no Active name, nothing
            ' is selected.
            cbStatusList.SelectedValue = "Active"
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)

        Me.DialogResult = True

    End Sub

End Class
