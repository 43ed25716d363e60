' Lets users edit lookup tables, computes how far each active piece of equipment is toward its
' next service, and shows a home grid filtered by those results. The table menu handlers share one
' pattern: check UserAccessLevel, open the Data dialog on one table, and reload the matching combo
' box from the database only when the dialog returns True. HomeWindow calls GetPercent first, so
' the EquipmentPercent, TransPercent and DayPercent values it reads are current. It then calls
' Hide_Reset_Stuff, which hides every panel, and only after that makes the home panel visible.
' Every query opens its own connection from Settings1.SQLDataPath.
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Windows
Imports DevExpress.Xpf
Imports DevExpress.Xpf.Grid
Imports System.Management
Imports System.Runtime.InteropServices
Imports System.Data
Imports System.Drawing.Printing
Imports System.Windows.Forms

Namespace Equipment_Service
Partial Public Class MainWindow
    Inherits DevExpress.Xpf.Core.ThemedWindow

#Region " UC Tables Menu "

    ''' <summary>
    ''' Levels 0, 1 and 2 are turned away, and any other level continues. Level 0 is told to log in;
    ''' 1 and 2 get a permission message.
    ''' </summary>
    Private Sub biTypesTable_ItemClick(sender As Object, e As Bars.ItemClickEventArgs)
        If UserAccessLevel = 1 Or UserAccessLevel = 2 Or UserAccessLevel = 0 Then
            If UserAccessLevel = 0 Then
                MsgBox("Please login to access the selected resource.", MsgBoxStyle.Exclamation)
            Else
                MsgBox("You don't have permission to access the selected resource.", MsgBoxStyle.Exclamation)
            End If
            Exit Sub
        End If

        ' ShowDialog returns a nullable Boolean. Only an explicit True reloads the combo box, so
        ' False or Nothing leaves the current list as it is.
        Dim Result As Boolean? = New Data With {
            .Title = "Types",
            .TableName = "Types",
            .CmdString1 = "SELECT * FROM Types order by Name"
        }.ShowDialog()

        If Result = True Then
            ' The connection is never opened here; Fill opens and closes it on its own because it
            ' starts closed.
            Using Database As New SqlConnection(Settings1.SQLDataPath)
                ' Only rows with Status=1 are offered as types, while the dialog above shows every
                ' row.
                Using command As New SqlCommand("Select Name from Types where Status=1 order by Name")
                    Using adapter As New SqlDataAdapter()
                        command.Connection = Database
                        adapter.SelectCommand = command
                        Using table As New DataTable()
                            adapter.Fill(table)
                            Me.cbType.ItemsSource = table.DefaultView
                            Me.cbType.DisplayMemberPath = "Name"
                            Me.cbType.SelectedValuePath = "Name"
                        End Using
                    End Using
                End Using
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Uses the same access gate as the Types menu item: levels 0, 1 and 2 stop here.
    ''' </summary>
    Private Sub biStatusTable_ItemClick(sender As Object, e As Bars.ItemClickEventArgs)
        If UserAccessLevel = 1 Or UserAccessLevel = 2 Or UserAccessLevel = 0 Then
            If UserAccessLevel = 0 Then
                MsgBox("Please login to access the selected resource.", MsgBoxStyle.Exclamation)
            Else
                MsgBox("You don't have permission to access the selected resource.", MsgBoxStyle.Exclamation)
            End If
            Exit Sub
        End If

        ' The warning is needed because GetPercent and HomeWindow filter equipment on the literal
        ' status text 'Active'. Renaming that row would drop all equipment from both.
        MsgBox("Making changes in this table can break OBTARIX Equipment Service." & vbNewLine & vbNewLine &
               "Do not delete or edit Active or Inactive.", MsgBoxStyle.Exclamation)

        Dim Result As Boolean? = New Data With {
            .Title = "Equipment Status",
            .TableName = "EquipmentStatus",
            .CmdString1 = "SELECT * FROM EquipmentStatus order by Name"
        }.ShowDialog()

        If Result = True Then
            Using Database As New SqlConnection(Settings1.SQLDataPath)
                ' Unlike Types and Fuel, this reload has no Status filter, so every status row is
                ' listed.
                Using command As New SqlCommand("Select Name from EquipmentStatus order by Name")
                    Using adapter As New SqlDataAdapter()
                        command.Connection = Database
                        adapter.SelectCommand = command
                        Using table As New DataTable()
                            adapter.Fill(table)
                            Me.cbStatus.ItemsSource = table.DefaultView
                            Me.cbStatus.DisplayMemberPath = "Name"
                            Me.cbStatus.SelectedValuePath = "Name"
                        End Using
                    End Using
                End Using
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Same gate and reload pattern as the other tables. The Category list is reloaded without a
    ''' Status filter.
    ''' </summary>
    Private Sub biCategoryTable_ItemClick(sender As Object, e As Bars.ItemClickEventArgs)
        If UserAccessLevel = 1 Or UserAccessLevel = 2 Or UserAccessLevel = 0 Then
            If UserAccessLevel = 0 Then
                MsgBox("Please login to access the selected resource.", MsgBoxStyle.Exclamation)
            Else
                MsgBox("You don't have permission to access the selected resource.", MsgBoxStyle.Exclamation)
            End If
            Exit Sub
        End If

        Dim Result As Boolean? = New Data With {
            .Title = "Category",
            .TableName = "Category",
            .CmdString1 = "SELECT * FROM Category order by Name"
        }.ShowDialog()

        If Result = True Then
            Using Database As New SqlConnection(Settings1.SQLDataPath)
                Using command As New SqlCommand("Select Name from Category order by Name")
                    Using adapter As New SqlDataAdapter()
                        command.Connection = Database
                        adapter.SelectCommand = command
                        Using table As New DataTable()
                            adapter.Fill(table)
                            Me.cbCategory.ItemsSource = table.DefaultView
                            Me.cbCategory.DisplayMemberPath = "Name"
                            Me.cbCategory.SelectedValuePath = "Name"
                        End Using
                    End Using
                End Using
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Same gate and reload pattern as the Types menu item.
    ''' </summary>
    Private Sub biFuelTable_ItemClick(sender As Object, e As Bars.ItemClickEventArgs)
        If UserAccessLevel = 1 Or UserAccessLevel = 2 Or UserAccessLevel = 0 Then
            If UserAccessLevel = 0 Then
                MsgBox("Please login to access the selected resource.", MsgBoxStyle.Exclamation)
            Else
                MsgBox("You don't have permission to access the selected resource.", MsgBoxStyle.Exclamation)
            End If
            Exit Sub
        End If

        Dim Result As Boolean? = New Data With {
            .Title = "Fuel",
            .TableName = "Fuel",
            .CmdString1 = "SELECT * FROM Fuel order by Name"
        }.ShowDialog()

        If Result = True Then
            Using Database As New SqlConnection(Settings1.SQLDataPath)
                ' Fuel choices are limited to rows with Status=1.
                Using command As New SqlCommand("Select Name from Fuel where Status=1 order by Name")
                    Using adapter As New SqlDataAdapter()
                        command.Connection = Database
                        adapter.SelectCommand = command
                        Using table As New DataTable()
                            adapter.Fill(table)
                            Me.cbFuel.ItemsSource = table.DefaultView
                            Me.cbFuel.DisplayMemberPath = "Name"
                            Me.cbFuel.SelectedValuePath = "Name"
                        End Using
                    End Using
                End Using
            End Using
        End If
    End Sub

    ''' <summary>
    ''' This gate blocks only levels 0 and 1, so level 2 can edit default notes even though it is
    ''' refused the other tables.
    ''' </summary>
    Private Sub biDefaultNotesTable_ItemClick(sender As Object, e As Bars.ItemClickEventArgs)
        If UserAccessLevel = 1 Or UserAccessLevel = 0 Then
            If UserAccessLevel = 0 Then
                MsgBox("Please login to access the selected resource.", MsgBoxStyle.Exclamation)
            Else
                MsgBox("You don't have permission to access the selected resource.", MsgBoxStyle.Exclamation)
            End If
            Exit Sub
        End If

        Dim Result As Boolean? = New Data With {
            .Title = "Default Notes",
            .TableName = "DefaultNote",
            .CmdString1 = "SELECT * FROM DefaultNote order by Default_Note"
        }.ShowDialog()

        If Result = True Then
            Using Database As New SqlConnection(Settings1.SQLDataPath)
                ' The note text is both the displayed value and the selected value of
                ' cbInsertDefaultNote.
                Using command As New SqlCommand("Select Default_Note from DefaultNote order by Default_Note")
                    Using adapter As New SqlDataAdapter()
                        command.Connection = Database
                        adapter.SelectCommand = command
                        Using table As New DataTable()
                            adapter.Fill(table)
                            cbInsertDefaultNote.ItemsSource = table.DefaultView
                            cbInsertDefaultNote.DisplayMemberPath = "Default_Note"
                            cbInsertDefaultNote.SelectedValuePath = "Default_Note"
                        End Using
                    End Using
                End Using
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Does the same work as the Default Notes menu item but is started from a button, with the
    ''' same level 0 and 1 gate.
    ''' </summary>
    Private Sub btnEditDefaultNotes_Click(sender As Object, e As RoutedEventArgs) Handles btnEditDefaultNotes.Click
        If UserAccessLevel = 1 Or UserAccessLevel = 0 Then
            If UserAccessLevel = 0 Then
                MsgBox("Please login to access the selected resource.", MsgBoxStyle.Exclamation)
            Else
                MsgBox("You don't have permission to access the selected resource.", MsgBoxStyle.Exclamation)
            End If
            Exit Sub
        End If

        Dim Result As Boolean? = New Data With {
            .Title = "Default Notes",
            .TableName = "DefaultNote",
            .CmdString1 = "SELECT * FROM DefaultNote order by Default_Note"
        }.ShowDialog()

        If Result = True Then
            Using Database As New SqlConnection(Settings1.SQLDataPath)
                Using command As New SqlCommand("Select Default_Note from DefaultNote order by Default_Note")
                    Using adapter As New SqlDataAdapter()
                        command.Connection = Database
                        adapter.SelectCommand = command
                        Using table As New DataTable()
                            adapter.Fill(table)
                            cbInsertDefaultNote.ItemsSource = table.DefaultView
                            cbInsertDefaultNote.DisplayMemberPath = "Default_Note"
                            cbInsertDefaultNote.SelectedValuePath = "Default_Note"
                        End Using
                    End Using
                End Using
            End Using
        End If
    End Sub

    ''' <summary>
    ''' For each active equipment row, computes three usage ratios (miles since service, miles since
    ''' transmission service, days elapsed) as fractions of their intervals and writes them back to
    ''' that row. A ratio of 1.0 means the service is due now.
    ''' </summary>
    Private Sub GetPercent()
        Try
            Using ConnectionR As New SqlConnection(Settings1.SQLDataPath)
                ' The connection is opened explicitly because the UPDATE commands in the loop run
                ' on it with ExecuteNonQuery. Fill leaves an already open connection open.
                ConnectionR.Open()

                Using command As New SqlCommand("Select * from EquipmentList where Status = 'Active' order by ID")
                    Using adapter As New SqlDataAdapter()
                        command.Connection = ConnectionR
                        adapter.SelectCommand = command
                        Using table As New DataTable
                            adapter.Fill(table)

                            ' Each row is updated on its own, so an exception part way through
                            ' leaves the earlier rows already saved. A DBNull in any column passed
                            ' to CDbl or CInt throws and ends the loop in the Catch.
                            For Each row As DataRow In table.Rows
                                ' The added and subtracted interval cancel out, so this equals
                                ' (Current_Miles − Last_Service_Miles) / Equipment_Service_Miles.
                                ' For example, current 12,500, last service 10,000 and interval
                                ' 5,000 give 2,500 / 5,000 = 0.5.
                                Dim DecEquipment As Double = (CDbl(row("Current_Miles")) + CDbl(row("Equipment_Service_Miles")) -
                                                           (CDbl(row("Last_Service_Miles")) + CDbl(row("Equipment_Service_Miles")))) /
                                                           CDbl(row("Equipment_Service_Miles"))
                                ' Same simplification with the transmission columns. For example,
                                ' current 12,500, last transmission service 5,000 and interval
                                ' 10,000 give 0.75.
                                Dim DecTrans As Double = (CDbl(row("Current_Miles")) + CDbl(row("Trans_Service_Miles")) -
                                                     (CDbl(row("Last_Trans_Service_Miles")) + CDbl(row("Trans_Service_Miles")))) /
                                                     CDbl(row("Trans_Service_Miles"))
                                ' Whole days from now until the due date, which is the last
                                ' service date plus Service_Days. The result is negative once the
                                ' due date has passed.
                                Dim DecDayService As Double = DateDiff(DateInterval.Day, Date.Now, CDate(row("Last_Service_Date")).AddDays(CDbl(row("Service_Days"))))

                                ' The first DateDiff is simply Service_Days, so this is (interval
                                ' − days remaining) / interval. For example, a 90-day interval
                                ' with 30 days left gives 60 / 90 ≈ 0.67, and 10 days overdue
                                ' gives (90 + 10) / 90 ≈ 1.11.
                                Dim DecDaySince As Double = ((DateDiff(DateInterval.Day, Date.Now, Date.Now.AddDays(CDbl(row("Service_Days")))) - DecDayService) / CInt(row("Service_Days")))

                                Dim UpdateSQL As String = "UPDATE EquipmentList SET EquipmentPercent = @EquipmentPercent,
                                                         TransPercent = @TransPercent,
                                                         DayPercent = @DayPercent
                                                         Where ID = @ID"
                                Using command2 As New SqlCommand(UpdateSQL, ConnectionR)
                                    command2.Parameters.AddWithValue("@ID", row("ID"))

                                    ' A zero interval makes the division above give Infinity or
                                    ' NaN. Storing 0.0 instead keeps such equipment out of every
                                    ' threshold filter on the home grid.
                                    If CInt(row("Equipment_Service_Miles")) = 0 Then
                                        command2.Parameters.Add(New SqlParameter("@EquipmentPercent", SqlDbType.Float)).Value = 0.0
                                    Else
                                        command2.Parameters.Add(New SqlParameter("@EquipmentPercent", SqlDbType.Float)).Value = DecEquipment
                                    End If

                                    If CInt(row("Trans_Service_Miles")) = 0 Then
                                        command2.Parameters.Add(New SqlParameter("@TransPercent", SqlDbType.Float)).Value = 0.0
                                    Else
                                        command2.Parameters.Add(New SqlParameter("@TransPercent", SqlDbType.Float)).Value = DecTrans
                                    End If

                                    If CInt(row("Service_Days")) = 0 Then
                                        command2.Parameters.Add(New SqlParameter("@DayPercent", SqlDbType.Float)).Value = 0.0
                                    Else
                                        command2.Parameters.Add(New SqlParameter("@DayPercent", SqlDbType.Float)).Value = DecDaySince
                                    End If

                                    ' Runs one UPDATE per active row on the connection opened
                                    ' above.
                                    command2.ExecuteNonQuery()
                                End Using
                            Next row
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Shows the full exception text, including the stack trace.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region " Starting Locations "

    ''' <summary>
    ''' Hides the home, equipment list and add-service panels and returns every entry field on them
    ''' to its starting value. Callers must make the panel they want visible after this call.
    ''' </summary>
    Private Sub Hide_Reset_Stuff()
        Try
            gbHome.Visibility = Visibility.Hidden
            gbEquipmentList.Visibility = Visibility.Hidden
            gbAddService.Visibility = Visibility.Hidden

            ' Numeric fields are reset to "0" rather than left empty.
            tbASCurrentMiles.Text = "0"
            tbASFuel.Text = "0"
            tbASLast_Service_Miles.Text = "0"
            tbASLast_Trans_Service_Miles.Text = "0"
            tbASLast_Service_Date.EditValue = Nothing
            tbASNotes.Text = ""
            tbCategoryServiceLog.Text = ""
            tbGroupsServiceLog.Text = ""

            cbEQ1_List.SelectedIndex = -1
            cbEQID2_List.SelectedIndex = -1
            cbASLastService.IsChecked = False
            cbASLastTransService.IsChecked = False
            ' The labels are reset together with the unchecked state, so the box and its text
            ' agree.
            cbASLastService.Content = "Not Serviced"
            cbASLastTransService.Content = "Not Serviced"
            tbASServiceHours.Text = "0"
            cbASServicedBy.SelectedIndex = -1

            ' Selecting the "0" and focusing the box lets the next keystrokes replace it directly.
            tbEQ_Number.Text = "0"
            tbEQ_Number.SelectAll()
            tbEQ_Number.Focus()
            tbDescription.Text = ""
            tbManufacturer.Text = ""
            tbModel.Text = ""
            tbYear.Text = ""
            tbSerial_VIN.Text = ""
            tbLicense.Text = ""
            tbPurchaseDate.EditValue = Nothing
            tbBillRate.Text = ""
            tbEQ_Service_Miles.Text = "0"
            tbTrans_Service_Miles.Text = "0"
            tbService_Days.Text = "0"
            tbCurrentMiles.Text = "0"
            tbLast_Service_Miles.Text = "0"
            tbLast_Trans_Service_Miles.Text = "0"
            tbLast_Service_Date.EditValue = Nothing

            cbEQ_List.SelectedIndex = -1
            cbGroup.SelectedIndex = -1
            cbType.SelectedIndex = -1
            cbStatus.SelectedIndex = -1
            cbCategory.SelectedIndex = -1
            cbFuel.SelectedIndex = -1
            cbEQID1_List.SelectedIndex = -1
            rbAddNewEquipment.IsChecked = False
            rbUpdateEquipment.IsChecked = False
            rbDeleteEquipment.IsChecked = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region " Home Window "

    ''' <summary>
    ''' Reloads the grid first, then saves the chosen index to user settings so the same filter is
    ''' remembered next time.
    ''' </summary>
    Private Sub cbHomeSelect_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbHomeSelect.SelectionChanged
        HomeWindow()
        My.Settings.HomeSelectAllOrPastDue = cbHomeSelect.SelectedIndex
        My.Settings.Save()
    End Sub

    Private Sub biHome_ItemClick(sender As Object, e As Bars.ItemClickEventArgs)
        HomeWindow()
    End Sub

    ''' <summary>
    ''' Refreshes the service ratios, loads active equipment into DG2 using the filter chosen in
    ''' cbHomeSelect, groups the rows, and shows the home panel.
    ''' </summary>
    Private Sub HomeWindow()
        Try
            GetPercent()
            Using ConnectionR As New SqlConnection(Settings1.SQLDataPath)
                Dim SQLSTR As String = ""
                ' Index 0 lists all active rows. Indexes 1 to 4 keep rows where any ratio exceeds
                ' 1.0, 0.9, 0.8 or 0.7. Any other index, including −1 when nothing is selected,
                ' lists all active rows. For example, a row with EquipmentPercent 0.85 appears
                ' under indexes 3 and 4 but not under 1 or 2.
                If cbHomeSelect.SelectedIndex = 0 Then
                    SQLSTR = "Select EquipmentNumber,Groups,Category,Description,EquipmentPercent,TransPercent,DayPercent from EquipmentList where Status = 'Active' order by EquipmentNumber"
                ElseIf cbHomeSelect.SelectedIndex = 1 Then
                    SQLSTR = "Select EquipmentNumber,Groups,Category,Description,EquipmentPercent,TransPercent,DayPercent from EquipmentList where (EquipmentPercent > 1.0 or TransPercent > 1.0 or DayPercent > 1.0) and Status = 'Active' order by EquipmentNumber"
                ElseIf cbHomeSelect.SelectedIndex = 2 Then
                    SQLSTR = "Select EquipmentNumber,Groups,Category,Description,EquipmentPercent,TransPercent,DayPercent from EquipmentList where (EquipmentPercent > 0.9 or TransPercent > 0.9 or DayPercent > 0.9) and Status = 'Active' order by EquipmentNumber"
                ElseIf cbHomeSelect.SelectedIndex = 3 Then
                    SQLSTR = "Select EquipmentNumber,Groups,Category,Description,EquipmentPercent,TransPercent,DayPercent from EquipmentList where (EquipmentPercent > 0.8 or TransPercent > 0.8 or DayPercent > 0.8) and Status = 'Active' order by EquipmentNumber"
                ElseIf cbHomeSelect.SelectedIndex = 4 Then
                    SQLSTR = "Select EquipmentNumber,Groups,Category,Description,EquipmentPercent,TransPercent,DayPercent from EquipmentList where (EquipmentPercent > 0.7 or TransPercent > 0.7 or DayPercent > 0.7) and Status = 'Active' order by EquipmentNumber"
                Else
                    SQLSTR = "Select EquipmentNumber,Groups,Category,Description,EquipmentPercent,TransPercent,DayPercent from EquipmentList where Status = 'Active' order by EquipmentNumber"
                End If

                Using command As New SqlCommand(SQLSTR)
                    Using adapter As New SqlDataAdapter()
                        command.Connection = ConnectionR
                        adapter.SelectCommand = command
                        Using table As New DataTable
                            adapter.Fill(table)
                            ' The old source is cleared before the new view is assigned.
                            DG2.ItemsSource = Nothing
                            DG2.ItemsSource = table.DefaultView
                            ' Rows are grouped by Groups, then by Category within each group. Both
                            ' names must be in every SELECT list above, because the column is
                            ' looked up by name.
                            DG2.Columns("Groups").GroupIndex = 0
                            DG2.Columns("Category").GroupIndex = 1

                        End Using
                    End Using
                End Using
            End Using
            ' This reset hides gbHome as well, so the panel is made visible only after it.
            Hide_Reset_Stuff()
            gbHome.Visibility = Visibility.Visible
        Catch ex As Exception
            ' Errors here show the exception text without a message style.
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The three ratio columns are stored as fractions. The "p" display format shows them as
    ''' percentages, so 0.85 appears as 85 %, while the values themselves stay unchanged.
    ''' </summary>
    Private Sub DG2_AutoGeneratingColumn(ByVal sender As Object, ByVal e As AutoGeneratingColumnEventArgs) Handles DG2.AutoGeneratingColumn
        If e.Column.FieldName = "EquipmentPercent" Then
            e.Column.EditSettings = New DevExpress.Xpf.Editors.Settings.TextEditSettings With {.DisplayFormat = "p"}
        End If

        If e.Column.FieldName = "TransPercent" Then
            e.Column.EditSettings = New DevExpress.Xpf.Editors.Settings.TextEditSettings With {.DisplayFormat = "p"}
        End If

        If e.Column.FieldName = "DayPercent" Then
            e.Column.EditSettings = New DevExpress.Xpf.Editors.Settings.TextEditSettings With {.DisplayFormat = "p"}
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Copies each equipment row's Groups value onto every ServiceLog row with the same
    ''' EquipmentNumber. It covers all equipment, active or not, and reports completion once every
    ''' row is done.
    ''' </summary>
    Public Sub DataUpdate()
        Try
            Using ConnectionR As New SqlConnection(Settings1.SQLDataPath)
                ' The connection is opened here because the UPDATE commands in the loop run on it.
                ConnectionR.Open()
                Using command As New SqlCommand("SELECT * FROM EquipmentList order by EquipmentNumber")
                    Using adapter As New SqlDataAdapter()
                        command.Connection = ConnectionR
                        adapter.SelectCommand = command
                        Using table As New DataTable()
                            adapter.Fill(table)
                            ' Each equipment number gets its own UPDATE, and an error stops the
                            ' remaining rows while keeping the ones already done.
                            For Each row As DataRow In table.Rows
                                Dim UpdateSQL As String = "UPDATE ServiceLog SET Groups = @Groups Where EquipmentNumber = @EquipmentNumber"
                                Using command2 As New SqlCommand(UpdateSQL, ConnectionR)
                                    command2.Parameters.AddWithValue("@EquipmentNumber", row("EquipmentNumber"))
                                    ' A DBNull Groups value is passed through, so it sets Groups
                                    ' to NULL on the matching service log rows.
                                    command2.Parameters.Add(New SqlParameter("@Groups", SqlDbType.VarChar)).Value = row("Groups")
                                    command2.ExecuteNonQuery()
                                End Using
                            Next
                        End Using
                    End Using
                End Using
            End Using

            ' Reached only when every update has run without an exception.
            MsgBox("Data Update Completed.", MsgBoxStyle.Information)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

#Region " SQL Server Connection "
    ''' <summary>
    ''' Uses the same gate as the table editors: levels 0, 1 and 2 are refused. Otherwise it calls
    ''' SaveSQLConnection, and any exception from that call is shown in full.
    ''' </summary>
    Private Sub biSQLConnection_ItemClick(sender As Object, e As Bars.ItemClickEventArgs)
        Try
            If UserAccessLevel = 1 Or UserAccessLevel = 2 Or UserAccessLevel = 0 Then
                If UserAccessLevel = 0 Then
                    MsgBox("Please login to access the selected resource.", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("You don't have permission to access the selected resource.", MsgBoxStyle.Exclamation)
                End If
                Exit Sub
            End If

            SaveSQLConnection()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

End Class
End Namespace
